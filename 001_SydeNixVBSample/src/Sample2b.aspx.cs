using System;
using System.ComponentModel;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Dorrimex.WebControls;
using System.Configuration;

namespace SydeNixVBSample
{
	public class Sample2b : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		/// <summary>
		/// Runs on every request, postbacks included, so the connection, required field and lookups
		/// are applied again each time rather than relying on earlier state.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// A missing "ConnectionString" key in AppSettings yields null here.
			ElrenexDataGrid1.ConnectionString = ConfigurationSettings.AppSettings["ConnectionString"];

			EditFieldItem item = new EditFieldItem();
			item.ColumnName="ProductName";
			item.Required=true;
			ElrenexDataGrid1.SetEditField(item);


			// Editors pick SupplierId by CompanyName from Suppliers instead of typing the ID.
			ElrenexDataGrid1.AddEditLookup("SupplierId", "Suppliers", "SupplierId",
			   "CompanyName", "2", true);

			ElrenexDataGrid1.AddEditLookup("CategoryId", "Categories", "CategoryId",
			   "CategoryName", "2", false);
		}

		#region Web Form Designer generated code
		/// <summary>
		/// InitializeComponent attaches Page_Load during Init, so it is in place before Load fires.
		/// </summary>
		override protected void OnInit(EventArgs e)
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
		#endregion
	}
}
