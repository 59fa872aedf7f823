/*
 * Logs the page's and the data grid's lifecycle and command events into ListBox1, one entry per
 * event, in the order the handlers run. InitializeComponent attaches one handler for each grid
 * event plus the page's Load and PreRender. Each handler only appends its own name, so the list
 * ends up as a trace of one request. Page_Load also configures the grid, so the trace follows a
 * normal editing session.
 */
namespace SydeNixCSSample.Samples
{
    using System;
    using System.ComponentModel;
    using System.Web;
    using System.Web.SessionState;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    using Dorrimex.WebControls;

    /// <summary>
    ///		Track component events. See ListBox1 items to trace events triggered 
    ///		by each step of ASP.NET page processing.
    /// </summary>
    public class Sample12 : System.Web.UI.Page
    {
		/// <summary>
		/// Receives one text entry per event; its item order is the trace.
		/// </summary>
		protected System.Web.UI.WebControls.ListBox ListBox1;

		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		#region Web Form Designer generated code
		
		/// <summary>
		/// InitializeComponent runs before the "Page OnInit" entry and before base.OnInit, so every
		/// handler is attached before the page raises its Init event.
		/// </summary>
		protected override void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			ListBox1.Items.Add( "Page OnInit");
			base.OnInit(e);
		}
		        
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.ElrenexDataGrid1.BeforeFormEditRender += new Dorrimex.WebControls.ElrenexDataGrid.BeforeFormEditRenderEventHandler(this.ElrenexDataGrid1_BeforeFormEditRender);
			this.ElrenexDataGrid1.LastClick += new System.EventHandler(this.ElrenexDataGrid1_LastClick);
			this.ElrenexDataGrid1.PreRender += new System.EventHandler(this.ElrenexDataGrid1_PreRender);
			this.ElrenexDataGrid1.InsertClick += new System.EventHandler(this.ElrenexDataGrid1_InsertClick);
			this.ElrenexDataGrid1.BeforeDeleteRecord += new Dorrimex.WebControls.ElrenexDataGrid.BeforeDeleteRecordEventHandler(this.ElrenexDataGrid1_BeforeDeleteRecord);
			this.ElrenexDataGrid1.FirstClick += new System.EventHandler(this.ElrenexDataGrid1_FirstClick);
			this.ElrenexDataGrid1.CopyClick += new System.EventHandler(this.ElrenexDataGrid1_CopyClick);
			this.ElrenexDataGrid1.BeforeGridRender += new Dorrimex.WebControls.ElrenexDataGrid.BeforeGridRenderEventHandler(this.ElrenexDataGrid1_BeforeGridRender);
			this.ElrenexDataGrid1.NextClick += new System.EventHandler(this.ElrenexDataGrid1_NextClick);
			this.ElrenexDataGrid1.Load += new System.EventHandler(this.ElrenexDataGrid1_Load);
			this.ElrenexDataGrid1.BeforeFormViewRender += new Dorrimex.WebControls.ElrenexDataGrid.BeforeFormViewRenderEventHandler(this.ElrenexDataGrid1_BeforeFormViewRender);
			this.ElrenexDataGrid1.AddClick += new System.EventHandler(this.ElrenexDataGrid1_AddClick);
			this.ElrenexDataGrid1.AfterInsertRecord += new Dorrimex.WebControls.ElrenexDataGrid.AfterInsertRecordEventHandler(this.ElrenexDataGrid1_AfterInsertRecord);
			this.ElrenexDataGrid1.ListClick += new System.EventHandler(this.ElrenexDataGrid1_ListClick);
			this.ElrenexDataGrid1.DeleteClick += new System.EventHandler(this.ElrenexDataGrid1_DeleteClick);
			this.ElrenexDataGrid1.EditClick += new System.EventHandler(this.ElrenexDataGrid1_EditClick);
			this.ElrenexDataGrid1.BeforeUpdateRecord += new Dorrimex.WebControls.ElrenexDataGrid.BeforeUpdateRecordEventHandler(this.ElrenexDataGrid1_BeforeUpdateRecord);
			this.ElrenexDataGrid1.PreviousClick += new System.EventHandler(this.ElrenexDataGrid1_PreviousClick);
			this.ElrenexDataGrid1.CloseClick += new System.EventHandler(this.ElrenexDataGrid1_CloseClick);
			this.ElrenexDataGrid1.Init += new System.EventHandler(this.ElrenexDataGrid1_Init);
			this.ElrenexDataGrid1.UpdateClick += new System.EventHandler(this.ElrenexDataGrid1_UpdateClick);
			this.ElrenexDataGrid1.AfterUpdateRecord += new Dorrimex.WebControls.ElrenexDataGrid.AfterUpdateRecordEventHandler(this.ElrenexDataGrid1_AfterUpdateRecord);
			this.ElrenexDataGrid1.BeforeInsertRecord += new Dorrimex.WebControls.ElrenexDataGrid.BeforeInsertRecordEventHandler(this.ElrenexDataGrid1_BeforeInsertRecord);
			this.ElrenexDataGrid1.AfterDeleteRecord += new Dorrimex.WebControls.ElrenexDataGrid.AfterDeleteRecordEventHandler(this.ElrenexDataGrid1_AfterDeleteRecord);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Page_PreRender);

		}


		private void Page_Load(object sender, System.EventArgs e)
		{
			// Gives the grid its connection string from the app settings on every request,
			// postbacks included.
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];

			// Marks ProductName as required in the edit form, so inserts and updates through the
			// grid exercise its validation along with the events logged below.
			EditFieldItem eff = new EditFieldItem();
			eff.ColumnName = "ProductName";
			eff.Required = true;
			ElrenexDataGrid1.SetEditField( eff);
			ListBox1.Items.Add( "Page_Load");

		}

		/// <summary>
		/// Page PreRender comes after the grid's click and record events of a postback, so this
		/// entry lets them be seen in order before rendering.
		/// </summary>
		private void Page_PreRender(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "Page_PreRender");
		}
		
		/// <summary>
		/// The click handlers from here on log grid command buttons; which of them appear depends
		/// on the button the user pressed.
		/// </summary>
		private void ElrenexDataGrid1_AddClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_AddClick");
		}

		private void ElrenexDataGrid1_DeleteClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_DeleteClick");
		}

		private void ElrenexDataGrid1_EditClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_EditClick");
		}

		protected void ElrenexDataGrid1_Init(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_Init");
		}

		private void ElrenexDataGrid1_InsertClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add("ElrenexDataGrid1_InsertClick");
		}

		private void ElrenexDataGrid1_CopyClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_CopyClick");
		}

		private void ElrenexDataGrid1_Load(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_Load");
		}

		private void ElrenexDataGrid1_PreRender(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_PreRender");
		}

		private void ElrenexDataGrid1_UpdateClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add("ElrenexDataGrid1_UpdateClick");
		}

		/// <summary>
		/// The record handlers share UpdateRecordEventArgs for delete, insert and update, both
		/// before and after; here the args are ignored and only the event name is logged.
		/// </summary>
		private void ElrenexDataGrid1_AfterDeleteRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_AfterDeleteRecord");
		}

		private void ElrenexDataGrid1_AfterInsertRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_AfterInsertRecord");
		}

		private void ElrenexDataGrid1_AfterUpdateRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_AfterUpdateRecord");
		}

		private void ElrenexDataGrid1_BeforeDeleteRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_BeforeDeleteRecord");
		}

		private void ElrenexDataGrid1_BeforeInsertRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_BeforeInsertRecord");
		}

		private void ElrenexDataGrid1_BeforeUpdateRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_BeforeUpdateRecord");
		}

		/// <summary>
		/// First, Last, List, Next and Previous are navigation commands; each only adds its name,
		/// so paging leaves a visible mark in the trace.
		/// </summary>
		private void ElrenexDataGrid1_FirstClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_FirstClick");
		}

		private void ElrenexDataGrid1_LastClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_LastClick");
		}

		private void ElrenexDataGrid1_ListClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_ListClick");
		}

		private void ElrenexDataGrid1_NextClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_NextClick");
		}

		private void ElrenexDataGrid1_PreviousClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_PreviousClick");
		}

		/// <summary>
		/// The three render events log which view the grid is about to draw: the edit form, the
		/// read-only form or the grid.
		/// </summary>
		private void ElrenexDataGrid1_BeforeFormEditRender(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_BeforeFormEditRender");
		}

		private void ElrenexDataGrid1_BeforeFormViewRender(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_BeforeFormViewRender");
		}

		private void ElrenexDataGrid1_BeforeGridRender(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_BeforeGridRender");
		}

		private void ElrenexDataGrid1_CloseClick(object sender, System.EventArgs e)
		{
			ListBox1.Items.Add( "ElrenexDataGrid1_CloseClick");
		}

		#endregion

    }
}
