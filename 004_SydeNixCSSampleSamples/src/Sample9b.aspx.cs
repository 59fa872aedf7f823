/*
 * Customer and orders page where a row click in grid 1, not a link, picks the customer whose
 * orders grid 2 lists and edits. The selected CustomerId is kept in ViewState. Grid 2's query and
 * the default CustomerId for new orders are rebuilt in Page_PreRender, after postback events have
 * run, so a click in the same request is included.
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
	/// Summary description for Sample9b.
	/// </summary>
	public class Sample9b : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid2;

		/// <summary>
		/// True only on the request in which grid 1 raised SelectRowClick.
		/// </summary>
		private bool _rowClicked=false;

		/// <summary>
		/// Empty until a row is clicked, which makes grid 2's query match no rows.
		/// </summary>
		private string CustomerId
		{
			get
			{
				object custId = ViewState["CustomerId"];
				if (custId!=null)
				{
					return(string)custId;
				}
				return string.Empty;
			}
			set{ViewState["CustomerId"] = value;}
		}


		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database

			ElrenexDataGrid2.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			// The employee lookup joins first and last name with & on Access and with + otherwise.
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

		private void ElrenexDataGrid1_SelectRowClick(object sender, System.EventArgs e)
		{
			// Storing the clicked key and clearing grid 2's state makes the next bind show that
			// customer's orders.
			CustomerId = ((RowClickEventArgs)e).PrimaryKeyValues;
			ElrenexDataGrid2.ClearState = true;
			_rowClicked = true;
		}

		private void Grid2DataBind()
		{
			// Set at bind time, so new orders default to the customer selected in this request.
			EditFieldItem ItemTmp = new EditFieldItem();
			ItemTmp.ColumnName = "CustomerId";
			ItemTmp.DefaultValue = CustomerId; 
			ElrenexDataGrid2.SetEditField(ItemTmp);


			string ssql = "Select OrderId, CustomerId, OrderDate, RequiredDate, ShippedDate, Freight FROM Orders";
			if (CustomerId != string.Empty) 
			{
				// Quotes in the key are doubled so it stays inside the SQL literal.
				ssql = ssql + " WHERE CustomerId='" + CustomerId.Replace("'", "''") + "'";
			}
			else
			{
				// 1=2 matches nothing, so no orders are listed before a customer is chosen.
				ssql += " WHERE 1=2";
			}

			ElrenexDataGrid2.SQL = ssql;
			// A fresh selection returns grid 2 to grid mode.
			if (_rowClicked)
				ElrenexDataGrid2.CurrentMode = "grid";
			ElrenexDataGrid2.DataBind();
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			Grid2DataBind();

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
			this.ElrenexDataGrid1.SelectRowClick += new System.EventHandler(this.ElrenexDataGrid1_SelectRowClick);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Page_PreRender);
		}
	}
}
