namespace SydeNixCSSample.Samples{
	using System;
	using System.ComponentModel;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using Dorrimex.WebControls;
	using Dorrimex.WebGadgets;
	using System.Data.SqlClient;
	using System.Data.OleDb;

	/// <summary>
	/// Summary description for Sample29b.
	/// </summary>
	public class Sample29b : System.Web.UI.Page
	{
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected Dorrimex.WebGadgets.LinkSelector LinkSelector1;
	
		/// <summary>
		/// With no WHERE in the base query, the letter filter below has to start with WHERE rather
		/// than AND.
		/// </summary>
		private string baseSql = "SELECT * FROM Products";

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
		/// The stored filter is seeded only on the first request so that the first PreRender does
		/// not see a change and clear the grid.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			//Datagrid's properties
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"]; //Connect to the Northwind database
			ElrenexDataGrid1.UseDataBinding=true;

			if (!Page.IsPostBack)
			{
				Filter1Value = LinkSelector1.SelectedItem;
			}
		}

		private void Page_PreRender(object sender, System.EventArgs e)
		{
			//We have to refresh the grid if the filter value changes
			if (LinkSelector1.SelectedItem!=Filter1Value)
				ElrenexDataGrid1.ClearState = true;

			Filter1Value = LinkSelector1.SelectedItem;

			string SqlWhereStatement = string.Empty;
			// "All" and anything that is not exactly one character leave the product list
			// unfiltered; quotes are doubled before the letter goes into the SQL text.
			if (Filter1Value!="All" && Filter1Value.Length==1)
			{
				SqlWhereStatement = SqlWhereStatement + " WHERE ProductName LIKE '" + Filter1Value.Replace("'", "''") + "%'";
			}
			
			ElrenexDataGrid1.SQL = baseSql + SqlWhereStatement;
			
			ElrenexDataGrid1.DataBind();
		}
	}
}
