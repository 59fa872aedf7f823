namespace SydeNixCSSample.Samples{
	using System;
	using System.ComponentModel;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using Dorrimex.WebControls;
	using System.Data.SqlClient;
	using System.Data.OleDb;

	/// <summary>
	/// Summary description for Sample7.
	/// </summary>
	public class Sample7 : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			//Datagrid's properties
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			
			// Column 3 is shown as currency with no decimal places.
			ElrenexDataGrid1.SetGridFormatCellFunction(3,"FormatCurrency,0");
			ElrenexDataGrid1.SetGridColAttributes(4,"align=left");
			// Column 4 becomes a bar image whose width comes from the cell value via #px#, so the
			// value acts as the bar length in pixels.
			ElrenexDataGrid1.SetGridFreeFormatCellByCol(4,"<img height=10 width=#px# src='../gfx/chartel.gif'>");
		}

		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
	}
}
