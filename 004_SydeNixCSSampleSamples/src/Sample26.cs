using System;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// In this example you learn how to implement a multiple-page selection that will
	/// save selections across pages not available in the standard datagrid.
	/// This is accomplished by keeping track of all currently selected checkboxes on
	/// a given page, and adding them to our list of checked boxes from previous pages.
	/// Since we created our checkboxes with input names based on the primary key values
	/// we just need to check for the existance of the selected checkbox
	/// (ElrenexDataGrid1Chk_ID) in our list we add to the current state of viewstate.
	/// </summary>
	public class Sample26 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.Button ButtonStore;
		protected System.Web.UI.WebControls.Button ButtonClear;

		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			this.ElrenexDataGrid1.UseDataBinding = true;
			if (!this.IsPostBack) {
				// IdList holds comma-terminated ids, for example "3,17,".
				this.ViewState["IdList"]="";
			}
		}

		private void FillLabelList() {
			// Get current selection and add new selections from this page
			// The formcollection contains all post values from all checkboxes
			// not just the checked ones we added on this page - those post with
			// a false value that we don't care about.
			foreach (string myId in this.Request.Form) {
				// Only posted field names that start with the prefix and have more after it count.
				// For example, "ElrenexDataGrid1Chk_17" yields the id "17".
				if ((myId.Length>"ElrenexDataGrid1Chk".Length) && (myId.Substring(0,"ElrenexDataGrid1Chk".Length)=="ElrenexDataGrid1Chk")) {
					// This Id was pressent as being selected - check viewstate
					// value for our selections to see if it's already been added
					// from a previous page
					string[] myKeys = myId.Split("_".ToCharArray());
					string myIdValue = myKeys[1];
					if (!this.IsInIdList(myIdValue)) {
						this.AddToIdList(myIdValue);
						// The id comes from the posted form, so it is HTML-encoded before it goes
						// into the label.
						Label1.Text += Server.HtmlEncode(myIdValue) + "<br>";
					}
				}
			}
		}

		private void ButtonStore_Click(object sender, System.EventArgs e) {
			FillLabelList();
		}

		private void ButtonClear_Click(object sender, System.EventArgs e) {
			Label1.Text = "";
			// Clear resets both the label and the stored list.
			this.ViewState["IdList"]="";
		}

		#region List Management
		private bool IsInIdList(string myId) {
			// The leading comma puts a comma on both sides of every entry, so ",3,17," matches
			// ",17," but not ",7,".
			string myList = "," + this.ViewState["IdList"].ToString();
			int found = myList.IndexOf(","+myId+",");
			return (found>=0);
		}
		
		private void AddToIdList(string myId) {
			// Every id is followed by a comma, as IsInIdList expects.
			this.ViewState["IdList"] = this.ViewState["IdList"].ToString() + myId + ",";
		}
		#endregion

		#region Datagrid events
		/// <summary>
		/// This rebinds the grid, then rewrites the ClickMe cell of each row on the current page,
		/// checked when the row's id is stored.
		/// </summary>
		private void SetGridCheckBoxes() {
			this.ElrenexDataGrid1.DataBind();
			for (int i=0; i<this.ElrenexDataGrid1.CurrentDataView.Count; i++) {
				DataRow myRow = this.ElrenexDataGrid1.CurrentDataView[i].Row;
				// if the id is in our list we display the check box checked for previous selections
				if (IsInIdList(myRow["ProductId"].ToString()))
					myRow["ClickMe"] = string.Format("<input type='checkbox' checked name='ElrenexDataGrid1Chk_{0}'>",myRow["ProductId"].ToString());
				else
					// otherwise the box is not checked since the value is not currently in our viewstate
					myRow["ClickMe"] = string.Format("<input type='checkbox' name='ElrenexDataGrid1Chk_{0}'>",myRow["ProductId"].ToString());
			}
		}

		/// <summary>
		/// PreRender follows the button handlers, so the boxes reflect the ids stored during this
		/// request.
		/// </summary>
		private void Sample26_PreRender(object sender, System.EventArgs e) {
			this.SetGridCheckBoxes();
		}
		#endregion

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e) {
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
		private void InitializeComponent() {    
			this.ButtonStore.Click += new System.EventHandler(this.ButtonStore_Click);
			this.ButtonClear.Click += new System.EventHandler(this.ButtonClear_Click);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(this.Sample26_PreRender);
		}
		#endregion
	}
}
