namespace SydeNixCSSample.Samples
{
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    using Dorrimex.WebControls;

    /// <summary>
    ///		Simple form edit sample.
    ///		
    ///		Grid allows users to add new records in "Employees" table. If a user clicks
    ///		on the "Add" button, the edit form appears. The user fills form data, the form
    ///		is validated, and resulting record is added into the database.
    /// </summary>

    public class Sample11 : System.Web.UI.Page
    {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			ElrenexDataGrid1.AddEditLookup("ReportsTo", "Employees", "EmployeeID", "FirstName + ' ' + LastName AS Name", "2", true);
			SetEditFields();
		}

		private void SetEditFields()
		{
			EditFieldItem eff;
			eff = new EditFieldItem();
			eff.ColumnName = "City";
			eff.DefaultValue = "London"; //each column mass have the correct 'native' datatype or this will fail
			ElrenexDataGrid1.SetEditField( eff);

			eff = new EditFieldItem();
			eff.ColumnName = "ReportsTo";
			eff.Caption = "Reports to";
			eff.DefaultValue = "1"; //each column mass have the correct 'native' datatype or this will fail
			ElrenexDataGrid1.SetEditField( eff);

			eff = new EditFieldItem();
			eff.ColumnName = "HireDate";
			eff.DefaultValue = DateTime.Today; //each column mass have the correct 'native' datatype or this will fail
			ElrenexDataGrid1.SetEditField( eff);

			eff = new EditFieldItem();
			eff.ColumnName = "Notes";
			eff.Rows = 10; //multiple lines when editing
			ElrenexDataGrid1.SetEditField( eff);

			eff = new EditFieldItem();
			eff.ColumnName = "LastName";
			eff.Required = true;
			ElrenexDataGrid1.SetEditField( eff);

			eff = new EditFieldItem();
			eff.ColumnName = "FirstName";
			eff.Required = true;
			ElrenexDataGrid1.SetEditField( eff);

		}

		#region Web Form Designer generated code
		
		protected override void OnInit(EventArgs e)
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
