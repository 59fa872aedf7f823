using System;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace SydeNixCSSample.Samples {
	/// <summary>
	/// Summary description for Sample25.
	/// </summary>
	public class Sample25 : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		
		private void Page_Load(object sender, System.EventArgs e) {
			// Set your connection string
			this.ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			// Add additional field validation
			Dorrimex.WebControls.EditFieldItem objEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
			objEditFieldItem.ColumnName = "ProductName";
			objEditFieldItem.Required = true;
			this.ElrenexDataGrid1.SetEditField(objEditFieldItem);
			// SupplierId is edited through a lookup on Suppliers, which shows CompanyName.
			this.ElrenexDataGrid1.AddEditLookup("SupplierId","Suppliers","SupplierId","CompanyName","2",true);
			Dorrimex.WebControls.EditFieldItem efi = new Dorrimex.WebControls.EditFieldItem();
			efi.ColumnName = "SupplierId";
			// The form shows supplier 1 and does not let it be changed; SetHardCodedValues also
			// forces the value that is saved.
			efi.DefaultValue=1;
			efi.IsReadOnly=true;
			efi.IsHardCoded=true;
			ElrenexDataGrid1.SetEditField(efi);
			Dorrimex.WebControls.EditFieldItem objNewEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
			objNewEditFieldItem.ColumnName = "CategoryId";
			// CategoryId is hidden here, yet SetHardCodedValues still sets it to 2.
			objNewEditFieldItem.Visible=false;
			this.ElrenexDataGrid1.SetEditField(objNewEditFieldItem);
		}
		/// <summary>
		/// This reuses an existing edit field item for the column so its other settings are kept.
		/// </summary>
		private void SetColumnErrorMessage(Dorrimex.WebControls.ElrenexDataGrid grid, string columnName, string errorMessage) {
			// find it in the collection of edit fields to get the EditFieldItem object	
			bool foundIt = false;
			int i=0;
			for (; i < grid.EditFields.Count; i++) {
				if (grid.EditFields[i].ColumnName==columnName) {
					foundIt = true;
					break;
				}
			}
			Dorrimex.WebControls.EditFieldItem objEditFieldItem;
			if (foundIt) {
				// it's already there, just reference
				objEditFieldItem = grid.EditFields[i];
			} else {
				// it's not there, create New EditFieldItemEntry
				objEditFieldItem = new Dorrimex.WebControls.EditFieldItem();
				objEditFieldItem.ColumnName = columnName;
				this.ElrenexDataGrid1.SetEditField(objEditFieldItem);
			}
			// Add error message with HTML
			string str = string.Format("<span style=\"font-weight:bold; color:red;\">{0}</span>",errorMessage);
			// A null HtmlAfter takes the else branch and gets a leading &nbsp;. In both branches,
			// any earlier HtmlAfter text is replaced.
			if ((objEditFieldItem.HtmlAfter!=null) && objEditFieldItem.HtmlAfter.Length == 0) {
				// there is no previous message
				objEditFieldItem.HtmlAfter = str;
			} else {
				objEditFieldItem.HtmlAfter = "&nbsp;" + str;
			}
		}
		private void ValidateFields() {
			// A missing or blank value passes; only non-blank text has to parse as an int.
			if ((ElrenexDataGrid1.UpdateFields["QuantityPerUnit"]!=null) && (ElrenexDataGrid1.UpdateFields["QuantityPerUnit"].ColumnValue.Trim().Length>0)) {
				// validate integer
				try {
					int.Parse(ElrenexDataGrid1.UpdateFields["QuantityPerUnit"].ColumnValue);
				} catch {
					// This aborts the insert or update, so the record is not saved.
					ElrenexDataGrid1.AbortCommandExecution();
					SetColumnErrorMessage(this.ElrenexDataGrid1,"QuantityPerUnit","Must be a number");
				}
			}
		}
		private void SetHardCodedValues() {
			// SupplierId
			if (ElrenexDataGrid1.UpdateFields["SupplierId"]!=null) {
				ElrenexDataGrid1.UpdateFields["SupplierId"].ColumnValue = "1";
			}
			if (ElrenexDataGrid1.UpdateFields["CategoryId"]!=null) {
				ElrenexDataGrid1.UpdateFields["CategoryId"].ColumnValue = "2";
			}
		}

		/// <summary>
		/// Validation runs before the hard-coded values are written.
		/// </summary>
		private void ElrenexDataGrid1_BeforeInsertRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e) {
			ValidateFields();
			SetHardCodedValues();
		}

		private void ElrenexDataGrid1_BeforeUpdateRecord(object sender, Dorrimex.WebControls.UpdateRecordEventArgs e) {
			ValidateFields();
			SetHardCodedValues();
		}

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
			this.ElrenexDataGrid1.BeforeUpdateRecord += new Dorrimex.WebControls.ElrenexDataGrid.BeforeUpdateRecordEventHandler(this.ElrenexDataGrid1_BeforeUpdateRecord);
			this.ElrenexDataGrid1.BeforeInsertRecord += new Dorrimex.WebControls.ElrenexDataGrid.BeforeInsertRecordEventHandler(this.ElrenexDataGrid1_BeforeInsertRecord);
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion
	}
}
