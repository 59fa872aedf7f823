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
    ///		Sample 10: Grid with a hyperlink column.
    ///		
    ///		Column 2 of each row contains the value of the "CustomerId" column,
    ///		formatted in a well known HTML style - A element with href attribute.
    ///		This column can be used to jump to the record form in the "Sample10_EditCustomer.aspx" page
    ///		to display edit form for specified customer.
    ///		In "Sample10_EditCustomer.aspx" page ,see how this customer is filtered using submitted
    ///		query string in Page_Load event.
    /// </summary>
    public class Sample10 : System.Web.UI.Page
    {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			ElrenexDataGrid1.SetGridFreeFormatCellByCol(2, "<a class=\"AXDBTable\" href=\"Sample10_EditCustomer.aspx?CustomerId=#CustomerId#\"><nobr>#CustomerId#</nobr></a>&nbsp;");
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
