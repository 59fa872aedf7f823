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
	/// Summary description for Sample3b.
	/// </summary>
	public class Sample3b : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			//Datagrid's properties
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			// The final true on the supplier lookup is the only flag that differs from the
			// category lookup.
			ElrenexDataGrid1.AddEditLookup("SupplierId","Suppliers","SupplierId","CompanyName","2",true);
			ElrenexDataGrid1.AddEditLookup("CategoryId","Categories","CategoryId","CategoryName","2",false);

			/**
			 * Example: How to set an EditFieldItem. As this field has an unique index, we won't allow
			 * the user to input an already existing value (Required = true)
			 */
			EditFieldItem ItemTmp = new EditFieldItem();
			// ProductName has a unique index, so the field is marked required to keep empty names
			// out.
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
