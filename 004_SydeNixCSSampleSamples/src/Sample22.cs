/*
 * Shows a products grid with a shaded, right-aligned column and a required ProductName in the edit
 * form. In grid mode, the grid's Load handler rewrites each row in the current view. ASP.NET
 * raises that handler after the page's Load. MyLink gets an edit pencil image, and Available gets
 * a red bullet or a green check depending on Discontinued. Discontinued is then hidden, and
 * sorting on Available is routed to it.
 */
using System;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// Summary description for Sample22.
	/// </summary>
	public class Sample22 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			ElrenexDataGrid1.SetGridColAttributes(1,"style=\"text-align:right;padding-right:4px;background-color:#d4d0c8;border-top:#ffffff 1px solid;border-left: #ffffff 1px solid;\"");
			// Set additional FormEdit parameter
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
			this.ElrenexDataGrid1.Load += new System.EventHandler(this.ElrenexDataGrid1_Load);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		#region DataGrid Events
		private void ElrenexDataGrid1_Load(object sender, System.EventArgs e) {
			if (ElrenexDataGrid1.CurrentMode=="grid") {
				for (int i=0; i<this.ElrenexDataGrid1.CurrentDataView.Count; i++) {
					DataRow myRow = this.ElrenexDataGrid1.CurrentDataView[i].Row;
					if (myRow["MyLink"]!=null) myRow["MyLink"] = "<img alt=\"Edit\" border=\"0\" src=\"../gfx/pencil.gif\">";
					// The text of Discontinued must parse as a boolean, such as "True" or "False";
					// bool.Parse throws on anything else.
					if (bool.Parse(myRow["Discontinued"].ToString())) {
						myRow["Available"] = "<img alt=\"Discontinued\" border=\"0\" src=\"../gfx/bullet_red.gif\">";
					} else {
						myRow["Available"] = "<img border=\"0\" src=\"../gfx/checkmark_green.gif\">";
					}
				}
				this.ElrenexDataGrid1.GridColumns["MyLink"].Caption = " ";
				this.ElrenexDataGrid1.GridColumns["Discontinued"].Visible = false;
				this.ElrenexDataGrid1.GridColumns["Available"].Caption = "Avail";
				// Available now holds image HTML, so sorting it directly would order by markup;
				// sorting by Discontinued groups rows by status instead.
				this.ElrenexDataGrid1.GridColumns["Available"].SortExpression = "Discontinued";
			}
		}
		#endregion
	}
}
