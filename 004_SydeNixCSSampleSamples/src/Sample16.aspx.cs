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
    ///		Using filter with ASP.NET server controls. This is identical to Sample15 except
    ///		that ordinal HTML input fields are replaced with ASP.NET Server controls
    ///		and the grid uses data binding.
    /// </summary>
    public class Sample16 : System.Web.UI.Page
    {
		protected System.Web.UI.WebControls.TextBox ProductName;
		protected System.Web.UI.WebControls.TextBox SupplierID;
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
			ElrenexDataGrid1.UseDataBinding = true;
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
			// To filter with fixed both wildards, use MS SQL Server "CONTAINS" function
			// NOTE: CONTAINS function must be enabled for each database totall in order it works
			string productName = ProductName.Text.Trim().Replace("'", "''");
			if( productName.Length > 0) 
			{
				whereClause = string.Format( " Where ProductName Like '{0}%'", productName);
			}

			// user supplied string for "SupplierID" column
			// integer test is maden in order to avoid sql injection hacks
			if( SupplierID.Text.Trim() != string.Empty)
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
					supplierId = int.Parse( SupplierID.Text);
				}
				catch
				{
				}
				whereClause += " SupplierID=" + supplierId.ToString() ;
			}

			sql += whereClause;

			// datasource of the grid
			ElrenexDataGrid1.SQL = sql;
			if ( PreviousWhereClause != sql )
			{
				// Editing sessions should be closed if user filter conditions is changed
				ElrenexDataGrid1.ClearState = true;
			} 
			// save current user supplied filter to the ViewState
			PreviousWhereClause = sql;
			ElrenexDataGrid1.DataBind();
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			InitGrid();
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
			this.PreRender += new System.EventHandler(this.Page_PreRender);
		}
		
		#endregion

    }
}
