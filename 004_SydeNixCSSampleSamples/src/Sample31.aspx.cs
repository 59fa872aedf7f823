namespace SydeNixCSSample.Samples{
	using System;
	using System.ComponentModel;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using Dorrimex.WebControls;
	using System.Data.SqlClient;
	using System.Data.OleDb;

	/// <summary>
	/// Summary description for Sample31.
	/// </summary>
	public class Sample31 : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected PagerLinkSelector Pager1;
		protected PagerLinkSelector Pager2;

		/// <summary>
		/// This count is read by ElrenexDataGrid1_Load, so the grid Load event has to fire after
		/// InitPaging has set it.
		/// </summary>
		private int recordCount=0;

		private void Page_Load(object sender, System.EventArgs e)
		{
			//Datagrid's properties
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			ElrenexDataGrid1.AddEditLookup("SupplierId","Suppliers","SupplierId","CompanyName","2",true);
			ElrenexDataGrid1.AddEditLookup("CategoryId","Categories","CategoryId","CategoryName","2",false);

			/**
			 * Example: How to set an EditFieldItem. As this field has an unique index, we won't allow
			 * the user to input an already existing value (Required = true)
			 */
			EditFieldItem ItemTmp = new EditFieldItem();
			ItemTmp.ColumnName = "ProductName";
			ItemTmp.Required = true;
			ElrenexDataGrid1.SetEditField(ItemTmp);

			ElrenexDataGrid1.UseDataBinding=true;

			// The list of page sizes offered must allow the page counts below to make sense; a
			// size of 30 or less gives at least one page for the 30 records.
			ElrenexDataGrid1.RecordsPerPageOptions = "2,3,4,5,7,10,15,20,30";

			InitPaging();

		}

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
			this.ElrenexDataGrid1.Load += new System.EventHandler(this.ElrenexDataGrid1_Load);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Page_PreRender);
		}

		/// <summary>
		/// Initialices the pagers connected to Elrenex
		/// </summary>
		private void InitPaging() 
		{

			// NOTE: Do not use the data grid paging. Set the RecordCount property.
			recordCount = GetRecordCount("SELECT COUNT(*) FROM Products");
			// The grid gets the real product count, while the pagers get the reduced count set
			// just below.
			ElrenexDataGrid1.RecordCount		= recordCount;

			//Demo. Forzamos que el count esté limitado a 30 filas
			recordCount=30;

			Pager1.ConnectedGrid		= ElrenexDataGrid1;
			Pager1.RecordCount			= recordCount;

			Pager2.ConnectedGrid		= ElrenexDataGrid1;
			Pager2.RecordCount			= recordCount;
		}

		/// <summary>
		/// Returns the number of records in the cmdText table
		/// </summary>
		/// <param name="cmdText">SQL statement to input</param>
		/// <returns>The number of records in the recordset</returns>
		private int GetRecordCount(string cmdText)
		{
			int recCount=0;
			OleDbConnection conn = new OleDbConnection(System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]);
			OleDbCommand cmd = new OleDbCommand(cmdText,conn);
			conn.Open();
			// CloseConnection means closing the reader also closes the connection opened above.
			OleDbDataReader rdr = cmd.ExecuteReader(CommandBehavior.CloseConnection);
			if (rdr.Read())
			{
				// An empty result leaves the count at 0.
				recCount = int.Parse(rdr[0].ToString());
			}
			rdr.Close();
			return recCount;
		}

		/// <summary>
		/// Handles the PreRender event
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void Page_PreRender(object sender, System.EventArgs e)
		{
			// The grid is bound before the pagers are filled so that the pagers reflect this
			// request's page.
			ElrenexDataGrid1.DataBind();  
			Pager1.FillPager();
			Pager2.FillPager();
		}

		/// <summary>
		/// Handles the Load event to initialize pagers
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void ElrenexDataGrid1_Load(object sender, System.EventArgs e)
		{
			// A final partial page counts as a page; for example 30 records at 7 per page give 5
			// pages.
			Pager1.NumberOfPages = (recordCount + ElrenexDataGrid1.PageSize - 1) / ElrenexDataGrid1.PageSize;
			Pager2.NumberOfPages = (recordCount + ElrenexDataGrid1.PageSize - 1) / ElrenexDataGrid1.PageSize;
		}

	}
}
