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
	public class Sample27 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.Label Label3;
		
		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];

			// Get The posted value for the button clicked row id and data value
			if (this.IsPostBack) {
				// The posted row id has the form prefix_key; the part after the first underscore
				// is shown.
				if ((this.Request.Form["ElrenexDataGrid1RowId"]!=null) && (this.Request.Form["ElrenexDataGrid1RowId"].Trim()!=string.Empty)) {
					// Parse our the Primary Key Value
					string[] ary = this.Request.Form["ElrenexDataGrid1RowId"].ToString().Split("_".ToCharArray());
					Label1.Text = Server.HtmlEncode(ary[1]);
				} else {
					Label1.Text = "none";
				}
				// The posted data value is HTML-encoded before it is displayed.
				if ((this.Request.Form["ElrenexDataGrid1DataVal"]!=null) && (this.Request.Form["ElrenexDataGrid1DataVal"].Trim()!=string.Empty)) {
					// Show the value of the clicked row
					Label2.Text = Server.HtmlEncode(this.Request.Form["ElrenexDataGrid1DataVal"].ToString());
				} else {
					Label2.Text = "none";
				}
			}
		}

		/// <summary>
		/// On postback, this looks for the posted data value among the rows of the current view.
		/// Label3 ends as "none" when a non-empty view has no match, and is left unchanged when the
		/// view is empty.
		/// </summary>
		private void ElrenexDataGrid1_Load(object sender, System.EventArgs e) {
			// Search our grid's CurrentDataView for the clicked row's Primary Key Value
			if (this.IsPostBack && (this.Request.Form["ElrenexDataGrid1DataVal"]!=null) && (this.Request.Form["ElrenexDataGrid1DataVal"].Trim()!=string.Empty)) {
				string myPrimaryKeyValue = this.Request.Form["ElrenexDataGrid1DataVal"];
				for (int i=0; i < ElrenexDataGrid1.CurrentDataView.Count; i++) {
					if (ElrenexDataGrid1.CurrentDataView[i]["ProductID"].ToString()==myPrimaryKeyValue) {
						Label3.Text = Server.HtmlEncode(ElrenexDataGrid1.CurrentDataView[i]["ProductName"].ToString());
						break;
					} else {
						Label3.Text = "none";
					}
				}
			}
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
			this.ElrenexDataGrid1.Load += new System.EventHandler(this.ElrenexDataGrid1_Load);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
