/*
 * Shows a product list in grid 1 and one product as an editable form in grid 2. Each product name
 * in grid 1 is rendered as a link that passes its ProductId to the client-side setLinkField. When
 * grid 1 loads, the product key is taken from the request or from grid 1's first row, saved in
 * Session, and used to filter grid 2's SQL. Page_Load must configure grid 1 before its Load
 * handler reads grid 1's data view; ASP.NET raises the page's Load before its child controls' Load
 * events. Inserts, updates and deletes in grid 2 rebind grid 1 so the list shows the change.
 */
namespace SydeNixCSSample.Samples{
	using System;
	using System.ComponentModel;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using Dorrimex.WebControls;
	using System.Data.SqlClient;
	using System.Data.OleDb;

	/// <summary>
	/// Summary description for Sample8.
	/// </summary>
	public class Sample8 : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid2;
		/// <summary>
		/// Set fresh on every request; it stays empty when the request has no ProductId and grid 1
		/// has no rows.
		/// </summary>
		protected string ProductId=string.Empty;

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
			this.ElrenexDataGrid2.DeleteClick += new System.EventHandler(this.ElrenexDataGrid2_DeleteClick);
			this.ElrenexDataGrid2.UpdateClick += new System.EventHandler(this.ElrenexDataGrid2_UpdateClick);
			this.ElrenexDataGrid2.InsertClick += new System.EventHandler(this.ElrenexDataGrid2_InsertClick);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			ElrenexDataGrid1.SQL = "SELECT * FROM Products";
			ElrenexDataGrid1.GridCellWidths = "100";
			ElrenexDataGrid1.DisplayType = "grid";
			ElrenexDataGrid1.DisplayNavBar = "top";
			ElrenexDataGrid1.GridDisplayIndex = false;
			ElrenexDataGrid1.GridFieldsShow = "2";
			ElrenexDataGrid1.OrderByFields = "2";
			// With % as the delimiter, %ProductId% and %ProductName% in the template below are
			// filled from each row's columns.
			ElrenexDataGrid1.GridFreeFormatCellDataFieldDelimiter = "%";
			ElrenexDataGrid1.SetGridFreeFormatCellByCol(2,"<a class=\"AXDBTable\" href=\"#\" onclick=\"return(setLinkField('%ProductId%'))\">%ProductName%</a>");	
		}

		/// <summary>
		/// Runs after Page_Load, so grid 1 already has its SQL and settings when CurrentDataView is
		/// read here.
		/// </summary>
		private void ElrenexDataGrid1_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid2.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database

			// Gets the Primary Key from the URL or the first record
			if (Request["ProductId"]!=null) 
			{
				// Session holds the key from the previous request, which lets the check below tell
				// a new selection from a repeated one.
				ProductId = Request["ProductId"];

				//If the user navigates between pages in the first datagrid the grid is
				//set to grid display mode (ClearState = true)
				if (Convert.ToString(Session["ProductId"]) != ProductId)
					ElrenexDataGrid2.ClearState = true;
			}
			else
			{
				if (ElrenexDataGrid1.CurrentDataView.Count>0)
				{
					// The fallback is the first row of grid 1's current view.
					ProductId = ElrenexDataGrid1.CurrentDataView[0]["ProductId"].ToString();
				}
			}

			// Saved every time, including when it is empty, so the next request compares against
			// this request's key.
			Session["ProductId"] = ProductId;
			
			//
			//Config of the second DataGrid
			//
			ElrenexDataGrid2.SQL = "Select * FROM Products";
			int productKey;
			// Only a numeric key is appended, so "7" gives "Select * FROM Products WHERE
			// ProductId=7"; an empty or non-numeric value leaves grid 2 unfiltered.
			if (ProductId != string.Empty && int.TryParse(ProductId, out productKey))
				ElrenexDataGrid2.SQL = ElrenexDataGrid2.SQL + " WHERE ProductId=" + productKey; 
			
			ElrenexDataGrid2.EditSQL 					= "Select * FROM Products";
			ElrenexDataGrid2.DeleteSQL 					= "Delete From Products";
			ElrenexDataGrid2.DisplayType 				= "form";
			ElrenexDataGrid2.EditOptions 				= "ALL NOVIEW";
			ElrenexDataGrid2.FormFieldsHide 				= "ProductId";
			ElrenexDataGrid2.EditNewPKStatement 			= "autoincrement";
			// Edits are keyed on ProductId, which the form also hides.
			ElrenexDataGrid2.EditPrimaryKeys 				= "ProductId";
			ElrenexDataGrid2.FormCellWidths 				= "100,300";
			ElrenexDataGrid2.DisplayNavBar 				= "none";
			ElrenexDataGrid2.DisplayRecordsPerPageSelect 		= false;

			ElrenexDataGrid2.AddEditLookup("SupplierId","Suppliers","SupplierId","CompanyName","2",false);
			ElrenexDataGrid2.AddEditLookup("CategoryId","Categories","CategoryId","CategoryName","2",false);

			EditFieldItem ItemTmp = new EditFieldItem();
			ItemTmp.ColumnName = "ProductName";
			ItemTmp.Required = true;
			ElrenexDataGrid2.SetEditField(ItemTmp);

		}

		/// <summary>
		/// Turns data binding on only for this rebind and turns it off again afterwards. The
		/// connection is closed and reopened, and RecordCount is set to -1, before DataBind runs.
		/// </summary>
		private void RefreshGrid1() 
		{
			ElrenexDataGrid1.UseDataBinding = true;
			ElrenexDataGrid1.AxConnection.Connection.Close();
			ElrenexDataGrid1.AxConnection.Connection.Open();
			ElrenexDataGrid1.RecordCount = -1;
			ElrenexDataGrid1.DataBind();
			ElrenexDataGrid1.UseDataBinding = false;
		}

		/// <summary>
		/// All three edit handlers share RefreshGrid1, so grid 1 is rebound in the same request
		/// that changed the data.
		/// </summary>
		private void ElrenexDataGrid2_InsertClick(object sender, System.EventArgs e)
		{
			RefreshGrid1();
		}

		private void ElrenexDataGrid2_UpdateClick(object sender, System.EventArgs e)
		{
			RefreshGrid1();
		}

		private void ElrenexDataGrid2_DeleteClick(object sender, System.EventArgs e)
		{
			RefreshGrid1();		
		}
	}
}
