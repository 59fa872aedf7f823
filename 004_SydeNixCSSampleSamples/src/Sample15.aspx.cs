namespace SydeNixCSSample.Samples
{
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    /// <summary>
    ///		Using a filter. The "Products" is filtered using HTML input fields.
    ///		
    ///		The value of "SQL" property of ElrenexDataGrid depends upon user inputs.
    /// </summary>
    public class Sample15 : System.Web.UI.Page
    {
		// ordinal HTML input controls receive the user's filter input
		protected System.Web.UI.HtmlControls.HtmlInputText ProductName;
		protected System.Web.UI.HtmlControls.HtmlInputText SupplierID;
		protected System.Web.UI.WebControls.Button Search;

		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		// user supplied filter condition is stored in ViewState between requests
		private string PreviousWhereClause
		{
			get
			{
				object obj = ViewState["PreviousWhereClause"];
				if( obj != null) 
				{
					return (string) obj;
				}
				else
				{
					return string.Empty;
				}
			}
			set
			{
				ViewState[ "PreviousWhereClause"] = value;
			}

		}

		
		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			InitGrid();
		}
		
		private void InitGrid()
		{
			// compute grid's SQL from HTML editors
			string sql = "Select * From Products";
			string whereClause = string.Empty;
			
			// user supplied string for "ProductName" column
			// filtering mustn't use string comparison with wildards
			// because such comparisons are very slow in any database
			// strings comparison must be done from the left
			// To filter with right wildcard comparison use "like" keyword, as shown below
			// To filter with fixed both wildards, use sql "CONTAINS" function as shown in 
			// MS SQL Server Documentation . Be aware that "CONTAINS" is a full text search 
			// function and must be enabled for each database totall
			string productName = ProductName.Value.Trim().Replace("'", "''");
			if( productName.Length > 0) 
			{
				whereClause = string.Format( " Where ProductName Like '{0}%'", productName);
			}

			// user supplied string for "SupplierID" column
			// integer test here for safety - User input is used in sql statement
			if( SupplierID.Value.Trim() != string.Empty)
			{
				if( whereClause.Length == 0) 
				{
					whereClause += " Where";
				}
				else
				{
					whereClause += " And";
				}
				int supplierId = -1;
				try
				{
					supplierId = int.Parse( SupplierID.Value);
				}
				catch
				{
				}
				whereClause += " SupplierID=" + supplierId.ToString() ;
			}

			sql += whereClause;

			// datasource of the grid
			ElrenexDataGrid1.SQL = sql;
			if ( PreviousWhereClause != sql ) // previous where clause is retrived from ViewState
			{
				// Editing sessions should be closed if user filter conditions is changed,
				// so all grid states like edit sessions, sort state etc. are dropped.
				ElrenexDataGrid1.ClearState = true;
			} 
			
			// save current user supplied filter to the ViewState
			PreviousWhereClause = sql;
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
