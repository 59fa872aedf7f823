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
    ///		This sample displays one customer record in the form view. Displayed customer
    ///		depends on query string "CustomerId" parameter.
    /// </summary>
    public class Sample10_EditCustomer : System.Web.UI.Page
    {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			ElrenexDataGrid1.SQL = "Select * FROM Customers WHERE CustomerId='" + ("" + Request["CustomerId"]).Replace("'", "''") + "'";
			ElrenexDataGrid1.EditSQL = "Select * FROM Customers";
			ElrenexDataGrid1.EditOptions = "UPDATE NOVIEW";
			ElrenexDataGrid1.DisplayType = "form";
			ElrenexDataGrid1.DisplayExcelIcon = false;
			ElrenexDataGrid1.EditPrimaryKeys = "CustomerId";
			ElrenexDataGrid1.FormCellWidths = "100,400";
			ElrenexDataGrid1.DisplayNavBar = "both";
			ElrenexDataGrid1.DisplayRecordsPerPageSelect = false;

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
