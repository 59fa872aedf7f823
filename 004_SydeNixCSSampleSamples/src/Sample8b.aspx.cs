/*
 * Products master-detail page where a row click in grid 1 selects the product that grid 2 shows as
 * a form. The selected key is kept in ViewState across postbacks. The event handlers only set
 * flags and ClearState. All binding happens in Page_PreRender, which ASP.NET runs after postback
 * events, so the flags from this request are already set there.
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
	/// Summary description for Sample8b.
	/// </summary>
	public class Sample8b : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid2;

		/// <summary>
		/// Both flags start false on every request and are set only by this request's events.
		/// </summary>
		private bool _rowClicked=false;
		private bool _grid1MustBeRefreshed = false;

		/// <summary>
		/// Keeps the selected key in ViewState; it is empty until a row has been clicked.
		/// </summary>
		private string ProductId
		{
			get
			{
				object itemId = ViewState["ProductId"];
				if (itemId!=null)
				{
					return(string)itemId;
				}
				return string.Empty;
			}
			set{ViewState["ProductId"] = value;}
		}


		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database

			ElrenexDataGrid2.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			ElrenexDataGrid2.AddEditLookup("SupplierId","Suppliers","SupplierId","CompanyName","2",false);
			ElrenexDataGrid2.AddEditLookup("CategoryId","Categories","CategoryId","CategoryName","2",false);

		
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
			this.ElrenexDataGrid2.UpdateClick += new System.EventHandler(this.ElrenexDataGrid2_UpdateClick);
			this.ElrenexDataGrid2.DeleteClick += new System.EventHandler(this.ElrenexDataGrid2_DeleteClick);
			this.ElrenexDataGrid2.InsertClick += new System.EventHandler(this.ElrenexDataGrid2_InsertClick);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Page_PreRender);

		}

		private void ElrenexDataGrid1_SelectRowClick(object sender, System.EventArgs e)
		{
			// Stores the clicked row's key and resets grid 2's state so the new product is shown.
			ProductId = ((RowClickEventArgs)e).PrimaryKeyValues;
			ElrenexDataGrid2.ClearState = true;
			_rowClicked = true;
		}

		private void Grid2DataBind()
		{
			int productKey;
			// An empty or non-numeric key falls back to listing all products.
			if (ProductId.Length>0 && int.TryParse(ProductId, out productKey))
			{
				ElrenexDataGrid2.SQL = String.Format("Select * From Products Where ProductId={0}", productKey);
			}
			else
			{
				ElrenexDataGrid2.SQL = "Select * From Products";
			}


			// Grid 2 opens in formedit mode only on the request in which a row was clicked.
			if (_rowClicked)
				ElrenexDataGrid2.CurrentMode = "formedit";
			
			ElrenexDataGrid2.DataBind();
		}

		private void RefreshGrid1() 
		{
			ElrenexDataGrid1.UseDataBinding = true;
			ElrenexDataGrid1.AxConnection.Connection.Close();
			ElrenexDataGrid1.AxConnection.Connection.Open();
			ElrenexDataGrid1.RecordCount = -1;
			ElrenexDataGrid1.DataBind();
			ElrenexDataGrid1.UseDataBinding = false;
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			// Grid 2 is always bound; grid 1 is rebound only after an edit in grid 2.
			Grid2DataBind();
			if (_grid1MustBeRefreshed)
				RefreshGrid1();
		}

		private void ElrenexDataGrid2_InsertClick(object sender, System.EventArgs e)
		{
			// Inserts and deletes change which rows grid 1 holds, so they also clear grid 1's
			// state; an update only requests a refresh.
			_grid1MustBeRefreshed = true;
			ElrenexDataGrid1.ClearState = true;
		}

		private void ElrenexDataGrid2_UpdateClick(object sender, System.EventArgs e)
		{
			_grid1MustBeRefreshed = true;
		}

		private void ElrenexDataGrid2_DeleteClick(object sender, System.EventArgs e)
		{
			_grid1MustBeRefreshed = true;
			ElrenexDataGrid1.ClearState = true;
		
		}

		
	}
}
