using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// This example shows you how you can select a specific row on your own and
	/// select it or edit it. The selected primary key value will be posted with
	/// asp:Button click. Other additions to enable multiple selection groups and
	/// limit the action are also show here.
	/// </summary>
	public class Sample27b : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label2;
		
		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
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
			this.ElrenexDataGrid1.SelectRowClick += new EventHandler(this.ElrenexDataGrid1_SelectRowClick);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		#region Event Handlers
		private void ElrenexDataGrid1_SelectRowClick(object sender, EventArgs e) {
			// The key values arrive as a single string and are compared with the text of
			// ProductId.
			string mykeyvalue = (((Dorrimex.WebControls.RowClickEventArgs) e).PrimaryKeyValues);
			Label1.Text = Server.HtmlEncode(mykeyvalue);
			// Only rows in the current view are searched; Label2 keeps its text when no row
			// matches.
			for (int i=0; i < this.ElrenexDataGrid1.CurrentDataView.Count; i++) {
				if (this.ElrenexDataGrid1.CurrentDataView[i]["ProductId"].ToString()==mykeyvalue) {
					Label2.Text = Server.HtmlEncode(this.ElrenexDataGrid1.CurrentDataView[i]["ProductName"].ToString());
					break;
				}
			}
		}
		#endregion
	}
}
