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
	/// Summary description for Sample6.
	/// </summary>
	public class Sample6 : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			//Datagrid's properties
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			
			// Column 16 is formatted on the server: each space followed by one of these language
			// names is wrapped in a yellow span that keeps the words on one line.
			ElrenexDataGrid1.SetGridFormatCellFunction(16,"RegExpReplace, /(\\sEnglish|\\sFrench|\\sSpanish|\\sItalian|\\sJapanese|\\sGerman)/g,<nobr><span style=\"background-color:yellow\">$1</span></nobr>");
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
