/*
 * Sets up a products grid from the configured connection, then restyles its columns once the grid
 * has loaded. Page_Load only supplies the connection string. ElrenexDataGrid1_Load is raised by
 * ASP.NET after the page's own Load. It hides the two ID columns, puts IDs and names in green
 * bold, and gives the form view its own caption and borders. It also edits the rows in the current
 * view so the word boxes is highlighted.
 */
namespace SydeNixCSSample.Samples {
	public class Sample18 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
		}

		protected override void OnInit(System.EventArgs e) {
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent() {
			this.ElrenexDataGrid1.Load += new System.EventHandler(this.ElrenexDataGrid1_Load);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		private void ElrenexDataGrid1_Load(object sender, System.EventArgs e) {
			this.ElrenexDataGrid1.GridColumns["UnitPrice"].FormatCellFunction = "FormatCurrency";
			this.ElrenexDataGrid1.GridColumns["UnitPrice"].Wrap = false;
			this.ElrenexDataGrid1.GridColumns["QuantityPerUnit"].Wrap = false;
			this.ElrenexDataGrid1.GridColumns["SupplierID"].Visible = false;
			this.ElrenexDataGrid1.GridColumns["CategoryID"].Visible = false;
			this.ElrenexDataGrid1.GridColumns["ProductID"].FreeFormatCell = "<b style='color:green'>#ProductID#</b>";
			this.ElrenexDataGrid1.GridColumns["ProductName"].FreeFormatCell = "<b style='color:green'>#ProductName#</b>";
			// Form view columns are styled separately from grid columns, so the same field can
			// look different in the form view than in the list.
			this.ElrenexDataGrid1.FormViewColumns["ProductName"].FreeFormatCell = "<b style='color:red'>#ProductName#</b>";
			this.ElrenexDataGrid1.FormViewColumns["ProductName"].Caption = "Product Name";
			this.ElrenexDataGrid1.FormViewColumns["ProductName"].CellHtmlAttributes = "style='border:1px solid yellow'";
			this.ElrenexDataGrid1.FormViewColumns["ProductName"].GridHeadHtmlAttributes = "style='border:1px solid yellow'";
			this.ElrenexDataGrid1.FormViewColumns["UnitPrice"].GridHeadHtmlAttributes = "style='background-color:white;font-weight:bold'";
			this.ElrenexDataGrid1.FormViewColumns["UnitPrice"].CellHtmlAttributes = "style='background-color:yellow'";
			// Edits the DataRow behind each row in the current view, so the change shows wherever
			// that row is rendered; with no rows the loop does nothing.
			for (int i=0; i<this.ElrenexDataGrid1.CurrentDataView.Count; i++) {
				System.Data.DataRow myRow = this.ElrenexDataGrid1.CurrentDataView[i].Row;
				if (this.ElrenexDataGrid1.CurrentDataView.Table.Columns.Contains("QuantityPerUnit")) {	// if contains column
					// Replace is case-sensitive: "12 boxes" becomes "12 <b ...>boxes</b>", while
					// "Boxes" is left unchanged.
					myRow["QuantityPerUnit"] = myRow["QuantityPerUnit"].ToString().Replace("boxes","<b style='background-color:yellow'>boxes</b>");
				}
			}
		}
	}
}
