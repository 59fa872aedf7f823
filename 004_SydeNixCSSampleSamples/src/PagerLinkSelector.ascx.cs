namespace SydeNixCSSample.Samples
{
    using System;
    using System.Web;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    /// <summary>
    ///		Summary description for PagerLinkSelector.
    ///		
    ///		Not really a sample. The PagerLinkSelector is a custom control used in all 
    ///		samples to navigate between grid pages.
    ///		
    ///		The ElrenexDataGrid already supports paging features, but I didn't want to use
    ///		the buildin navigator bar in the ElrenexDataGrid, because I wanted to control 
    ///		the appearance of navigation myself.
    /// </summary>
    public class PagerLinkSelector : System.Web.UI.UserControl
    {
	    protected Dorrimex.WebGadgets.LinkSelector LinkSelector1;
	    public Dorrimex.WebControls.ElrenexDataGrid ConnectedGrid;

	    public int RecordCount = 0;
	    public int NumberOfPages = 0;
	    public int PageLinksPerSection = 5;	

	    // texts used in navigation links
	    private string previousPageText = "\xab"; // don't use "«"
	    private string previousPageToolTip = "Previous Page";
	    private string nextPageText = "\xbb";
	    private string nextPageToolTip = "Next Page";
	    private string firstPageText = "First";
	    private string firstPageToolTip = "First Page";
	    private string lastPageText = "Last";
	    private string lastPageToolTip = "Last Page";

	    private int fromPageLink;
	    private int toPageLink;
		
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
            this.LinkSelector1.Click += new System.EventHandler(this.LinkSelector1_Click);
            this.Load += new System.EventHandler(this.Page_Load);
        }

        #endregion

        private void Page_Load(object sender, System.EventArgs e)
        {
        }
        
        public void FillPager()
        {
            InitializePager();
            SetPagerItems();

            LinkSelector1.SelectedItem = (ConnectedGrid.CurrentPageIndex +1).ToString();
        }
		
        private void InitializePager()
        {
            fromPageLink = ConnectedGrid.CurrentPageIndex / PageLinksPerSection * PageLinksPerSection + 1;
            toPageLink = fromPageLink + PageLinksPerSection - 1;
            if (toPageLink > NumberOfPages)
	        {
		        toPageLink = NumberOfPages;
	        }

            LinkSelector1.Enabled = ConnectedGrid.CurrentMode != "formedit";
        }
        
        private void SetPagerItems()
        {
            LinkSelector1.LinkItems.Clear();
            if (NumberOfPages > 1)
            {
                Dorrimex.WebGadgets.LinkItem item = new Dorrimex.WebGadgets.LinkItem(firstPageText);
                item.ToolTip = firstPageToolTip;
                LinkSelector1.LinkItems.Add(item);

                item = new Dorrimex.WebGadgets.LinkItem(previousPageText);
                item.ToolTip = previousPageToolTip;
                item.Enabled = ( ConnectedGrid.CurrentPageIndex > 0);
                LinkSelector1.LinkItems.Add(item);
                
                for (int i = fromPageLink; i <= toPageLink; i++)
                {
                    LinkSelector1.LinkItems.Add( new Dorrimex.WebGadgets.LinkItem(i.ToString()));
                }
                
                item = new Dorrimex.WebGadgets.LinkItem(nextPageText);
                item.ToolTip = nextPageToolTip;
                item.Enabled = ( ConnectedGrid.CurrentPageIndex < NumberOfPages-1);
                LinkSelector1.LinkItems.Add( item);

                item = new Dorrimex.WebGadgets.LinkItem(lastPageText);
                item.ToolTip = lastPageToolTip;
                LinkSelector1.LinkItems.Add( item);
            }
        }
        
        private void LinkSelector1_Click(object sender, System.EventArgs e)
        {
            if (LinkSelector1.SelectedItem == this.firstPageText)
            {
                ConnectedGrid.CurrentPageIndex = 0;
                return;
            }

            if (LinkSelector1.SelectedItem == this.previousPageText)
            {
                ConnectedGrid.CurrentPageIndex--;
                return;
            }

            if (LinkSelector1.SelectedItem == this.nextPageText)
            {
                ConnectedGrid.CurrentPageIndex++;
                return;
            }

            if (LinkSelector1.SelectedItem == this.lastPageText)
            {
                ConnectedGrid.CurrentPageIndex = NumberOfPages-1;
                return;
            }

            ConnectedGrid.CurrentPageIndex = int.Parse(LinkSelector1.SelectedItem) - 1;

        }
    }
}
