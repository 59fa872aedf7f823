namespace SydeNixCSSample.Samples{
	using System;
	using System.ComponentModel;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	using Dorrimex.WebControls;
	using Dorrimex.WebGadgets;

	/// <summary>
	/// Summary description for Sample30.
	/// </summary>
	public class Sample30 : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.RadioButtonList RadioButtonList1;
		protected System.Web.UI.WebControls.CheckBox showCatalan;
		protected System.Web.UI.WebControls.TextBox customText;
		protected System.Web.UI.WebControls.Button ok;
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;

		private void Page_Load(object sender, System.EventArgs e)
		{
			ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];

			//Adds a custom UI string taken from the text box
			// The custom string is added only when the box has text, so an empty box leaves the
			// grid's default label for records per page.
			if (customText.Text.Length>0)
				ElrenexDataGrid1.UICustomStrings.Add("RecordsPerPage",customText.Text);

			
			//Determines the culture to be used (english,spanish,french,catalan)
			if (showCatalan.Checked) 
			{
				// The Catalan option uses resource files from this folder through the grid's own
				// culture setting instead of changing the thread culture.
				ElrenexDataGrid1.UIResxUrl = "~/resources/";
				ElrenexDataGrid1.UICulture = "es-CA";
			}
			else
			{
				//Possible chosen cultures are: es-ES,fr-FR,en-US
				if (RadioButtonList1.SelectedIndex>=0) 
				{
					// Setting the thread culture changes the grid text as well as date and number
					// formats for the rest of this request; with no selection the server default
					// stays in effect.
					System.Globalization.CultureInfo culture = new System.Globalization.CultureInfo(RadioButtonList1.SelectedValue);

					System.Threading.Thread.CurrentThread.CurrentUICulture = culture;
					System.Threading.Thread.CurrentThread.CurrentCulture = culture;
				}
			}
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
			this.showCatalan.CheckedChanged += new System.EventHandler(this.showCatalan_CheckedChanged);
			this.Load += new System.EventHandler(this.Page_Load);
		}

		private void showCatalan_CheckedChanged(object sender, System.EventArgs e)
		{
			//Unselects RadioButtonList and greys it out if check box is checkd
			RadioButtonList1.SelectedIndex = -1;
			RadioButtonList1.Enabled = !showCatalan.Checked;
		}

	}
}
