using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// This example shows how to attach a small button next to a date field on the
	/// formedit that opens a "popup" window with a calendar to select a date
	/// different from the date picker found in Sample1.
	/// Make sure you use the same ElrenexDataGrid1.Tag in the function call so we can
	/// figure out who's calling and add the ID to the field. The ID is Dorrimex+Tag+"_Form_"+columnName.
	/// The calendar is in "HTMLSamples/dropcalendar.htm" which also has the necessary three scripts.
	/// </summary>
	public class Sample23 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			// Set additional form edit parameter
			CreateDatePickBtn(this.ElrenexDataGrid1,"BirthDate");
			CreateDatePickBtn(this.ElrenexDataGrid1,"HireDate");
		}

		private void CreateDatePickBtn(Dorrimex.WebControls.ElrenexDataGrid Grid, string ColumnName) {
			Dorrimex.WebControls.EditFieldItem objEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
			objEditFieldItem.ColumnName = ColumnName;
			// The id must match the form field id the grid builds: "Dorrimex" + Tag + "_Form_" +
			// column name. For example, Tag "1" and HireDate give "Dorrimex1_Form_HireDate".
			// Returning false keeps the "#" link from navigating.
			objEditFieldItem.HtmlAfter="&nbsp;<a onclick=\"OpenCalendar('Dorrimex" + Grid.Tag + "_Form_" + ColumnName + "');return false;\" href=\"#\"><img src=\"../gfx/iconcalendar.gif\" border=\"0\"></a>";
			Grid.SetEditField(objEditFieldItem);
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
