/*
 * Customer and orders page: grid 1 lists customers, each rendered as a link that passes its
 * CustomerId to setLinkField, and grid 2 lists and edits that customer's orders. Grid 2 is
 * configured in grid 1's Load handler, which runs after Page_Load has set up grid 1. The customer
 * key comes from the request, or else from grid 1's first row. PrevCustId in ViewState records the
 * last requested key, so grid 2's state is cleared only when the selection changes.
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
	/// Summary description for Sample9.
	/// </summary>
	public class Sample9 : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid2;
		/// <summary>
		/// Starts empty on each request. When it stays empty, grid 2's query matches no rows.
		/// </summary>
		protected string CustomerId=string.Empty;

		/// <summary>
		/// Last CustomerId taken from the request, kept across postbacks; "" before any has been
		/// seen.
		/// </summary>
		private string PrevCustId
		{
			get
			{
				if (ViewState["PrevCustId"] != null) 
					return ViewState["PrevCustId"].ToString();
				else
					return "";
			}
			set { ViewState["PrevCustId"] = value; }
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
		}

		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			ElrenexDataGrid1.SQL="SELECT CustomerId,CompanyName FROM Customers";
			ElrenexDataGrid1.GridCellWidths = "0,160";
			ElrenexDataGrid1.DisplayType = "grid";
			ElrenexDataGrid1.DisplayNavBar = "top";
			ElrenexDataGrid1.GridDisplayIndex = false;
			ElrenexDataGrid1.GridFieldsShow = "2";
			ElrenexDataGrid1.OrderByFields = "2";
			ElrenexDataGrid1.GridColsNoSort="*";

			// The #CustomerId# and #CompanyName# placeholders are filled from each row's columns.
			ElrenexDataGrid1.SetGridFreeFormatCellByCol(2,"<a class=\"AXDBTable\" href=\"\" onclick=\"return(setLinkField('#CustomerId#'))\">#CompanyName#</a>");	
		}

		private void ElrenexDataGrid1_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid2.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database

			// Gets the Primary Key from the URL or the first record
			if (CustomerId == string.Empty && ElrenexDataGrid1.CurrentDataView.Count>0) 
			{
				// This default is applied before the request check, so a CustomerId in the request
				// always replaces it.
				CustomerId = ElrenexDataGrid1.CurrentDataView[0]["CustomerId"].ToString();
			}

			if (Request["CustomerId"]!= null) 
			{
				CustomerId = Request["CustomerId"];

				// This prevents loosing changes after record navigation
				if (CustomerId != PrevCustId) 
				{
					// Switching from key A to key B clears grid 2. The very first key, while
					// PrevCustId is still "", only records itself.
					if (PrevCustId != "")
						ElrenexDataGrid2.ClearState = true;
					
					PrevCustId = CustomerId;
				}
			}

			string ssql = "Select OrderId, CustomerId, OrderDate, RequiredDate, ShippedDate, Freight FROM Orders";
			if (CustomerId != string.Empty) 
			{
				// Doubling quotes keeps the value inside the literal; for example O'X becomes
				// WHERE CustomerId='O''X'.
				ssql = ssql + " WHERE CustomerId='" + CustomerId.Replace("'", "''") + "'";
			}
			else
			{
				// 1=2 is never true, so grid 2 shows an empty list when no customer is known.
				ssql += " WHERE 1=2";
			}

			ElrenexDataGrid2.SQL = ssql;

			EditFieldItem ItemTmp = new EditFieldItem();
			ItemTmp.ColumnName = "CustomerId";
			// New orders default to the selected customer, whose column is hidden and read-only in
			// the form.
			ItemTmp.DefaultValue = CustomerId; 
			ElrenexDataGrid2.SetEditField(ItemTmp);


			ElrenexDataGrid2.GridFieldsHide			= "1";
			ElrenexDataGrid2.EditSQL				= "Select * FROM Orders";
			ElrenexDataGrid2.DeleteSQL				= "Delete From Orders";
			ElrenexDataGrid2.EditOptions			= "ALL NOVIEW";
			ElrenexDataGrid2.EditNewPKStatement		= "autoincrement";
			ElrenexDataGrid2.DisplayExcelIcon		= false;
			ElrenexDataGrid2.EditPrimaryKeys		= "OrderID";
			// Fields 1 and 2 are both hidden and read-only in the form.
			ElrenexDataGrid2.FormFieldsHide			= "1,2";
			ElrenexDataGrid2.FormCellWidths			= "100,400"; 
			ElrenexDataGrid2.EditFieldsReadOnly		= "1,2";
			ElrenexDataGrid2.DisplayNavBar			= "both";
			ElrenexDataGrid2.DisplayRecordsPerPageSelect = true;
			ElrenexDataGrid2.RowRollOverEffect		= true;
			ElrenexDataGrid2.RowClickAction			= "openform";
			ElrenexDataGrid2.GridDisplayIndex		= false;
			
			// Access joins strings with &, while the other branch uses +, so the lookup's display
			// expression depends on the engine.
			if (ElrenexDataGrid2.AxConnection.DatabaseEngine=="ACCESS")
			{
				ElrenexDataGrid2.AddEditLookup("EmployeeId","Employees","EmployeeId","FirstName & ' ' & LastName","2",true);
			}
			else
			{
				ElrenexDataGrid2.AddEditLookup("EmployeeId","Employees","EmployeeId","FirstName + ' ' + LastName","2",true);
			}
			ElrenexDataGrid2.AddEditLookup("ShipVia","Shippers","ShipperID","CompanyName","2",true);

		}

	}
}
