namespace SydeNixCSSample.Samples{
	using System;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;

	/// <summary>
	///		Summary description for SkinChooser.
	/// </summary>
	public class SkinChooser : System.Web.UI.UserControl
	{
		protected System.Web.UI.WebControls.DropDownList ddlElrenexStyle;
		protected System.Web.UI.WebControls.DropDownList ddlImgDir;

		public string SelectedStyleSheet
		{
			get{return ddlElrenexStyle.SelectedValue;}
		}

		public string SelectedImgDir
		{
			get{return ddlImgDir.SelectedValue;}
		}
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// The default style and image folder are set only on the first request so a user's
			// choice is not overwritten on postback.
			if (!Page.IsPostBack) 
			{
				ddlElrenexStyle.SelectedValue = "XPGrid1";
				ddlImgDir.SelectedValue="xp";
			}
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
