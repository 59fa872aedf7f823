namespace SydeNixCSSample.Samples
{
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    using Dorrimex.WebControls;

    /// <summary>
    ///		This sample shows master-detail relationship between two ElrenexDataGrids
    ///		(The first grid displaying categories - and the second grid bound to
    ///		the first grid, displaying products belonged to the category
    /// </summary>
    public class Sample17 : System.Web.UI.Page
    {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid2;
		
		// we track CategoryID in ViewState
		// (we want to know if a category is changed since the previous request)
		private string CategoryID
		{
			get
			{
				object obj = ViewState["CategoryID"];
				if(obj!=null) 
				{
					return (string) obj  ;
				}
				else
				{
					return string.Empty;
				}
			}
			set
			{
				ViewState[ "CategoryID"] = value;
			}

		}
		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			ElrenexDataGrid2.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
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
            this.ElrenexDataGrid1.Load += new System.EventHandler(this.ElrenexDataGrid1_Load);
            this.Load += new System.EventHandler(this.Page_Load);
        }
		#endregion

        private void ElrenexDataGrid1_Load(object sender, System.EventArgs e)
		{
			DataRow row = ElrenexDataGrid1.CurrentDataRow;
			if(row!=null)
			{
				ElrenexDataGrid2.Visible = true;

				int categoryId = int.Parse( ElrenexDataGrid1.CurrentDataRow["CategoryID"].ToString());
				// !!! don't ever make user inputs as part of sql stetements 
				// because of possible sql injection attack. (even if the user is
				// malicious by design). In case an input bound to the grid 
				// was previously grabbed from the database, this is not a problem. 
				// But we parsed valid integer so even this condition is not necessary
				ElrenexDataGrid2.SQL = "Select * from Products where CategoryID=" + categoryId.ToString();
				// whenever row is changed (the user selected another grow from the first grid)
				// we should dispose edit session in the 2nd grid
				if(CategoryID != categoryId.ToString())
				{
					ElrenexDataGrid2.ClearState = true;
				}

				// this is critical for editing a child grid . we want all new
				// recors to get a master key value in ther foreign key field
				// automatically, without user interaction
				CategoryID = categoryId.ToString();
				EditFieldItem eff = new EditFieldItem();
				eff.ColumnName = "CategoryID";
				eff.DefaultValue = CategoryID;
				eff.IsReadOnly = true;
				ElrenexDataGrid2.SetEditField( eff);

				// product name is required when editing the detail grid
				eff = new EditFieldItem();
				eff.ColumnName = "ProductName";
				eff.Required = true;
				ElrenexDataGrid2.SetEditField( eff);
			}
			else
			{
				ElrenexDataGrid2.Visible = false;
			}
		}

    }
}
