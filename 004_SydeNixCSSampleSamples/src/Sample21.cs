using System;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.OleDb;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// This is the Sample page for how to deal with image fields in a datagrid.
	/// </summary>
	public class Sample21 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		private void Page_Load(object sender, System.EventArgs e) {
			// Put user code to initialize the page here
			string sql = "Select EmployeeID,TitleOfCourtesy,FirstName,LastName,Title From Employees";
			// Fill opens and closes the connection itself; the query does not select the Photo
			// column.
			OleDbDataAdapter adapter = new OleDbDataAdapter(sql,System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]);
			DataTable dt = new DataTable();
			adapter.Fill(dt);
			ElrenexDataGrid1.DataSource = dt;
			// Important!!! Must set ElrenexDataGrid1.ConnectionString even though you pass
			//              along your own DataTable.
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			// Photo is also hidden in the edit form.
			Dorrimex.WebControls.EditFieldItem objEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
			objEditFieldItem.ColumnName = "Photo";
			objEditFieldItem.Visible = false;
			ElrenexDataGrid1.SetEditField(objEditFieldItem);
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
