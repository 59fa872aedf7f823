/*
 * Lets users insert or update rows only when the Country field is USA or UK. Both grid click
 * events run ValidateUpdate. On a bad value it turns off EditPerformUpdates, shows a page-level
 * message and adds a red note after the Country field. It also sets validationFailed, which
 * Page_PreRender reads after binding so the form shows the posted values again.
 */
namespace SydeNixCSSample.Samples {
	public class Sample19 : System.Web.UI.Page {
		protected System.Web.UI.WebControls.Label ErrorMessageLabel;
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		/// <summary>
		/// Starts false on each request because each request builds a new page object; only
		/// ValidateUpdate sets it.
		/// </summary>
		private bool validationFailed = false;

		protected override void OnInit(System.EventArgs e) {
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}

		private void InitializeComponent() {
			this.ElrenexDataGrid1.UpdateClick += new System.EventHandler(this.ElrenexDataGrid1_UpdateClick);
			this.ElrenexDataGrid1.InsertClick += new System.EventHandler(this.ElrenexDataGrid1_InsertClick);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(Page_PreRender);
		}

		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			this.ElrenexDataGrid1.UseDataBinding = true;
			// Hidden on every request, so the message appears only when this request's validation
			// fails.
			this.ErrorMessageLabel.Visible = false;
		}

		private void ValidateUpdate() {
			if ((this.ElrenexDataGrid1.GetUpdateValue("Country")!="USA") && (this.ElrenexDataGrid1.GetUpdateValue("Country")!="UK")) {
				this.ElrenexDataGrid1.EditPerformUpdates = false;
				validationFailed = true;
				ErrorMessageLabel.Text = "Only USA and UK allowed in Country Field!<br><br>";
				ErrorMessageLabel.Visible = true;
				// Fieldwise error message
				Dorrimex.WebControls.EditFieldItem objEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
				objEditFieldItem.ColumnName = "Country";
				objEditFieldItem.HtmlAfter="<font color='red'><strong>&nbsp;Only USA and UK allowed in Country Field</strong></font>";
				this.ElrenexDataGrid1.SetEditField(objEditFieldItem);
			}
		}

		private void ElrenexDataGrid1_InsertClick(object sender, System.EventArgs e) {
			ValidateUpdate();
		}

		private void ElrenexDataGrid1_UpdateClick(object sender, System.EventArgs e) {
			ValidateUpdate();
		}

		private void Page_PreRender(object sender, System.EventArgs e) {
			this.ElrenexDataGrid1.DataBind();
			this.ElrenexDataGrid1.ShowPostedValues = validationFailed;
		}
	}
}
