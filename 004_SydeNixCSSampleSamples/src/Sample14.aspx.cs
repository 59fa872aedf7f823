namespace SydeNixCSSample.Samples
{
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Data.OleDb;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    /// <summary>
    ///		Using a custom datasource. ElrenexDataGrid assignes a user supplied ADO.NET Datatable to 
    ///		its 'DataSource' object
    /// </summary>
    public class Sample14 : System.Web.UI.Page
    {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
        private void Page_Load(object sender, System.EventArgs e)
        {
			OleDbDataAdapter da = new OleDbDataAdapter(
				"Select * From Products", 
				System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]);
			
			DataTable dt = new DataTable();
			da.Fill( dt);

			// DataSource property is settting to a user supplied datatabale,
			// so ElrenexDataGrid will use this datatable for all database activities
			ElrenexDataGrid1.DataSource = dt;
			
			// when ElrenexDataGrid uses a custom datasource  for its database activites, it ignores
			// common database properties like SQL, EditSQL etc.
			// Editing custom data sources is really problematic when using sources
			// that involve multiple tables and SQL joins. But when using a single tables 
			// as in this sample , a built-in editing engine can be used to edit records
			// using a values from an assigned datasource.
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
