/*
 * Runs a titles editor where the grid displays the data but the page writes inserts, updates and
 * deletes itself through OleDb commands. Page_Load configures the grid and loads the table through
 * SetDataSource. The grid's click events route to InsertRecord, UpdateRecord or DeleteRecord,
 * which read posted values with GetUpdateValue. A failed insert or update clears isInputValid,
 * which BeforeFormEditRender turns into an error header and reposted values.
 */
using System;
using System.Data;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.OleDb;

namespace SydeNixCSSample.Samples {
	public class Sample21b : System.Web.UI.Page {
		protected Dorrimex.WebControls.ElrenexDataGrid ElrenexDataGrid1;
		/// <summary>
		/// Filled in Page_Load; SetDataSource and the record methods open their own connections
		/// with it, so they depend on Page_Load having run first.
		/// </summary>
		private string connectionString;
		private enum TestTypes: int {
			SQLCommand = 0,
			ManualDataSource = 1,
			StoredProcedure = 2
		}
		/// <summary>
		/// Chooses the branch in SetDataSource; it is only ever read, so every request fills the
		/// grid from an adapter.
		/// </summary>
		private TestTypes testType = TestTypes.ManualDataSource;

		protected override void OnInit(EventArgs e) {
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
			this.ElrenexDataGrid1.UpdateClick += new EventHandler(this.ElrenexDataGrid1_UpdateClick);
			this.ElrenexDataGrid1.DeleteClick += new EventHandler(this.ElrenexDataGrid1_DeleteClick);
			this.ElrenexDataGrid1.InsertClick += new EventHandler(this.ElrenexDataGrid1_InsertClick);
			this.ElrenexDataGrid1.BeforeFormEditRender += new Dorrimex.WebControls.ElrenexDataGrid.BeforeFormEditRenderEventHandler(this.ElrenexDataGrid1_BeforeFormEditRender);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new EventHandler(Page_PreRender);
		}

		private void Page_Load(object sender, System.EventArgs e) {
			// Connect string to SQL_Server
			connectionString = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
			ElrenexDataGrid1.EditOptions = "ALL NOVIEW";
			ElrenexDataGrid1.UseDataBinding = true;
			// Turned off here; the writes happen in the click handlers below through separate
			// OleDb commands.
			ElrenexDataGrid1.EditPerformUpdates = false;
			this.ElrenexDataGrid1.ConnectionString = connectionString;
			this.ElrenexDataGrid1.EditSQL = "Select * from titles";
			this.ElrenexDataGrid1.DeleteSQL = "Delete From titles";
			this.ElrenexDataGrid1.EditPrimaryKeys = "title_id";
			this.ElrenexDataGrid1.EditNewPKStatement = "autoincrement"; // Set option for getting primary key if insert fails
			this.ElrenexDataGrid1.RowRollOverEffect = true;
			this.ElrenexDataGrid1.RowClickAction = "openform";
			this.ElrenexDataGrid1.DisplayNavBar = "both"; // top, bottom or both
			SetDataSource("");
		}

		private void Page_PreRender(object sender, EventArgs e) {
			// PreRender follows the event-handling stage, so the grid binds to the source left by
			// Page_Load or by a click handler.
			ElrenexDataGrid1.DataBind();
		}


		private void SetDataSource(string pk) {
			string sql = "SELECT * FROM titles";
			// The key is appended as-is, so a new id of 42 gives SELECT * FROM titles WHERE
			// title_id=42.
			if (pk != string.Empty) sql += " WHERE title_id=" + pk;

			switch (testType) {
				case TestTypes.SQLCommand:
				{
					ElrenexDataGrid1.SQL = sql;
					break;
				}
				case TestTypes.ManualDataSource:
				{
					OleDbDataAdapter adapter = new OleDbDataAdapter(sql,connectionString);
					DataTable dt = new DataTable();
					adapter.Fill(dt);
					ElrenexDataGrid1.DataSource = dt;
					break;
				}
				case TestTypes.StoredProcedure:
				{
					// Add our parameter manually - StoredProcCommand exists already after setting SQL once
					if (ElrenexDataGrid1.StoredProcCommand == null) {
						ElrenexDataGrid1.SQL = "GetTitles";
					} else {
						// On later calls the command still carries the previous title_id
						// parameter, so it is cleared before one is added again.
						ElrenexDataGrid1.StoredProcCommand.Parameters.Clear();
					}
					if (pk != string.Empty) {
						ElrenexDataGrid1.StoredProcCommand.Parameters.Add("title_id",pk);
					} else {
						ElrenexDataGrid1.StoredProcCommand.Parameters.Add("title_id",-1);
					}
					break;
				}
			}
		}

		private void InsertRecord() {
			// to manually control your queries for example checking if the record already
			// exists in the database we'll use a seperate OleDB command object.
			// this is not really SydeNix related, but eh very nice feature :)
			// note that we use ? placeholders here because it's a OleDb example
			try {
				OleDbCommand myInsertCommand = new OleDbCommand();
				myInsertCommand.Connection = new OleDbConnection(connectionString);
				// The second statement returns the new identity, which ExecuteScalar picks up as
				// the result.
				myInsertCommand.CommandText="INSERT INTO titles (title, pub_id, anumber) VALUES (?,?,?)\nSelect SCOPE_IDENTITY()";
				myInsertCommand.Parameters.Add("title",ElrenexDataGrid1.GetUpdateValue("title"));
				myInsertCommand.Parameters.Add("pub_id",ElrenexDataGrid1.GetUpdateValue("pub_id"));
				myInsertCommand.Parameters.Add("anumber",ElrenexDataGrid1.GetUpdateValue("anumber"));
				myInsertCommand.Connection.Open();
				// int.Parse throws if the scalar is null or not numeric, which lands in the catch
				// and marks the input invalid.
				int newTitleId = int.Parse(myInsertCommand.ExecuteScalar().ToString()); // AutoNumber Update
				myInsertCommand.Connection.Close();
				// Reloads the grid with just the inserted row.
				SetDataSource(newTitleId.ToString());
			} catch {
				// Any failure while building the command, connecting or inserting ends here;
				// BeforeFormEditRender reads the flag later.
				this.isInputValid = false;
			}
		}

		private void UpdateRecord() {
			try {
				OleDbCommand myUpdateCommand = new OleDbCommand();
				myUpdateCommand.Connection = new OleDbConnection(connectionString);
				myUpdateCommand.CommandText="UPDATE titles SET title=?, pub_id=?, anumber=? WHERE title_id=?";
				myUpdateCommand.Parameters.Add("title",ElrenexDataGrid1.GetUpdateValue("title"));
				myUpdateCommand.Parameters.Add("pub_id",ElrenexDataGrid1.GetUpdateValue("pub_id"));
				myUpdateCommand.Parameters.Add("anumber",ElrenexDataGrid1.GetUpdateValue("anumber"));
				myUpdateCommand.Parameters.Add("title_id",ElrenexDataGrid1.GetUpdateValue("title_id"));
				myUpdateCommand.Connection.Open();
				myUpdateCommand.ExecuteNonQuery();
				myUpdateCommand.Connection.Close();

			} catch {
				this.isInputValid = false;
			}
		}

		private void DeleteRecord() {
			OleDbCommand myDeleteCommand = new OleDbCommand();
			myDeleteCommand.Connection = new OleDbConnection(connectionString);
			myDeleteCommand.CommandText="DELETE FROM titles WHERE title_id=?";
			myDeleteCommand.Parameters.Add("title_id",ElrenexDataGrid1.GetUpdateValue("title_id"));
			myDeleteCommand.Connection.Open();
			myDeleteCommand.ExecuteNonQuery();
			myDeleteCommand.Connection.Close();
			// Reloads all titles; an exception from the delete skips this and is not caught in
			// this method.
			SetDataSource("");
		}

		private void ElrenexDataGrid1_BeforeFormEditRender(object sender, System.EventArgs e) {
			// Posted values are shown again only after a failed write, so the user sees what they
			// typed beside the error header.
			ElrenexDataGrid1.ShowPostedValues = !isInputValid;
			if (!this.isInputValid) {
				ElrenexDataGrid1.HeaderText = "<font color='red'><b>Invalid Data</b></font>";
				ElrenexDataGrid1.UpdateErrorMessage = "Please correct the errors.";
			} else {
				ElrenexDataGrid1.UpdateMessage = "Data was saved to database";
			}
		}

		private void ElrenexDataGrid1_InsertClick(object sender, System.EventArgs e) {
			InsertRecord();
		}

		private void ElrenexDataGrid1_UpdateClick(object sender, System.EventArgs e) {
			UpdateRecord();
		}

		private void ElrenexDataGrid1_DeleteClick(object sender, System.EventArgs e) {
			DeleteRecord();
		}

		/// <summary>
		/// True at the start of each request; only the catch blocks in InsertRecord and
		/// UpdateRecord clear it.
		/// </summary>
		private bool isInputValid = true;
	}
}
