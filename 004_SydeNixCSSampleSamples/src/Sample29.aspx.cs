namespace SydeNixCSSample.Samples{
	using System;
	using System.ComponentModel;
	using System.Data;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using Dorrimex.WebControls;
	using Dorrimex.WebGadgets;
	using System.Data.SqlClient;
	using System.Data.OleDb;

	/// <summary>
	/// Summary description for Sample29.
	/// </summary>
	public class Sample29 : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected Dorrimex.WebGadgets.LinkSelector LinkSelector1;
		protected Dorrimex.WebGadgets.LinkSelector LinkSelector2;
	
		/// <summary>
		/// The joined query already has a WHERE clause, so every filter below is appended with a
		/// leading AND.
		/// </summary>
		private string baseSql = "SELECT P.ProductId, C.CategoryName, P.ProductName, S.CompanyName "
			+ "FROM Products P, Categories C, Suppliers S "
			+ "WHERE P.CategoryID=C.CategoryID AND P.SupplierID=S.SupplierID";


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

		/// <summary>
		/// Returns or establishes the first filter value into the ViewState
		/// </summary>
		private string Filter1Value
		{
			get
			{
				// A missing entry means no filter has been stored yet; it reads as empty, which
				// never equals "All" and has length 0, so no clause is added.
				object o = ViewState["Filter1Value"];
				if (o!=null)
				{
					return (string)o;
				}
				return string.Empty;
			}
			set{ViewState["Filter1Value"] = value;}
		}

		/// <summary>
		/// Returns or establishes the second filter value into the ViewState
		/// </summary>
		private string Filter2Value
		{
			get
			{
				object o = ViewState["Filter2Value"];
				if (o!=null)
				{
					return (string)o;
				}
				return string.Empty;
			}
			set{ViewState["Filter2Value"] = value;}
		}

		/// <summary>
		/// Grid setup runs on every request because these settings are not kept between postbacks;
		/// the filter values are only seeded on the first request.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			//Datagrid's properties
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			ElrenexDataGrid1.UseDataBinding=true;
			ElrenexDataGrid1.AddEditLookup("SupplierId","Suppliers","SupplierId","CompanyName","2",true);
			ElrenexDataGrid1.AddEditLookup("CategoryId","Categories","CategoryId","CategoryName","2",false);

			if (!Page.IsPostBack)
			{
				// The category links are added on the first request only; the selector keeps its
				// items in its view state.
				FillCategoriesLinkSelector();

				Filter1Value = LinkSelector1.SelectedItem;
				Filter2Value = LinkSelector2.SelectedItem;
			}
		}

		/// <summary>
		/// Fills the Categories link selector.
		/// </summary>
		private void FillCategoriesLinkSelector()
		{
			OleDbDataAdapter da = new OleDbDataAdapter("Select CategoryID,CategoryName From Categories",System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]);
			DataTable dt = new DataTable();
			da.Fill(dt);

			foreach(DataRow row in dt.Rows)
			{
				LinkItem item = new LinkItem(row["CategoryID"].ToString());
				item.Text = row["CategoryName"].ToString();
				LinkSelector2.LinkItems.Add(item);
			}
			// "All" is added after the category ids so it appears last; PreRender skips it because
			// it fails the integer parse.
			LinkSelector2.LinkItems.Add(new LinkItem("All"));
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			/* We have to check if one of the filter values is different
			 *  from the filter value kept in the VewState. In this case
			 *  the datagrid must go to grid mode and ClearState must be set.
			 */
			if (LinkSelector1.SelectedItem!=Filter1Value ||
				LinkSelector2.SelectedItem!=Filter2Value)
			{
				// A changed filter resets the grid to grid mode and clears its saved state, so
				// paging or an open form from the old result set is not carried over.
				ElrenexDataGrid1.ClearState = true;
				ElrenexDataGrid1.CurrentMode = "grid";
			}

			// The current selections are stored only after the comparison above, so the next
			// postback compares against this request's values.
			Filter1Value = LinkSelector1.SelectedItem;
			Filter2Value = LinkSelector2.SelectedItem;

			string SqlWhereStatement = string.Empty;
			// Only a single character is treated as a letter filter, for example "C" becomes LIKE
			// 'C%'; quotes are doubled before the value goes into the SQL text.
			if (Filter1Value!="All" && Filter1Value.Length==1)
			{
				SqlWhereStatement = SqlWhereStatement + " AND P.ProductName LIKE '" + Filter1Value.Replace("'", "''") + "%'";
			}
			int categoryId;
			// Only integer category ids are added to the SQL; any other value adds no clause.
			if (Filter2Value!="All" && int.TryParse(Filter2Value, out categoryId))
			{
				SqlWhereStatement = SqlWhereStatement + " AND P.CategoryID =" + categoryId;
			}
			
			ElrenexDataGrid1.SQL = baseSql + SqlWhereStatement;
			
			ElrenexDataGrid1.DataBind();
		}
	}
}
