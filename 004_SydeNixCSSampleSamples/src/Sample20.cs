using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// Summary description for Sample20.
	/// </summary>
	public class Sample20 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			// Set additional form edit parameter
			Dorrimex.WebControls.EditFieldItem objEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
			objEditFieldItem.ColumnName = "Notes";
			// A rich text editor replaces the plain input for Notes; its height and width are
			// given as strings.
			Dorrimex.WebControls.HtmlEditor ed = objEditFieldItem.EnableRichTextEditor();
			ed.Height = "300";
			ed.Width = "600";
			// The item is registered with the grid only after its editor has been configured.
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
