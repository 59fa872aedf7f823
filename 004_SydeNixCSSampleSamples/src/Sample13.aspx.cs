namespace SydeNixCSSample.Samples
{
    using System;
    using System.ComponentModel;
    using System.Data.OleDb;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    /// <summary>
    ///		Execute a Stored Procedure from an ElrenexDataGrid. This sample shows how to 
    ///		use "StoredProcCommand" property to execute a specific SP.
    ///		This SP accepts a single parameter and returns a result set.
    /// </summary>
    public class Sample13 : System.Web.UI.Page
    {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			
			// in "SQL" sets the name of the stored procedure that ELRENEXDataGrid executes 
			ElrenexDataGrid1.SQL = "CustOrderHist2";

			// StoredProcCommand is the command object that is used to query DB. If 
			// you want to supply parameters to a stored procedure, you should add them
			// to the "Parameters" collection of this command.
			OleDbParameter parm ;

			// SP argument is a fixed customer id
			parm = ElrenexDataGrid1.StoredProcCommand.Parameters.Add( "@CustomerID", OleDbType.Char,  5 );
			parm.Value = "ERNSH";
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
