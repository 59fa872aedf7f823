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
	/// Summary description for Sample3.
	/// </summary>
	public class Sample3 : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		/// <summary>
		/// The connection and edit settings are applied on every request, postbacks included.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			//Datagrid's properties
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database


			
				/**
			 * Example: How to set an EditFieldItem. As this field has an unique index, we won't allow
			 * the user to input an already existing value (Required = true)
			 */
			EditFieldItem ItemTmp = new EditFieldItem();
			// Marking ProductName required means the grid will not accept an empty product name
			// when a record is inserted or edited.
			ItemTmp.ColumnName = "ProductName";
			ItemTmp.Required = true;
			ElrenexDataGrid1.SetEditField(ItemTmp);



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
