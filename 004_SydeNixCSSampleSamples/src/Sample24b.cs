using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// Summary description for Sample24b.
	/// This example shows how to use the new "Skin" functionality.
	/// </summary>
	public class Sample24b : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected SkinChooser SkinChooser1;
		
		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			// Set your skin
			this.ElrenexDataGrid1.ImageDir = "../gfx/" + SkinChooser1.SelectedImgDir + "/";
			// Set additional formedit parameter
			Dorrimex.WebControls.EditFieldItem objEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
			objEditFieldItem.ColumnName = "ProductName";
			objEditFieldItem.Required = true;
			this.ElrenexDataGrid1.SetEditField(objEditFieldItem);
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e) {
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
		private void InitializeComponent() {
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
