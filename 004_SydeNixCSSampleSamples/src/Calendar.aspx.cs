/*
 * Runs a popup date picker that returns the chosen date to the window that opened it. On the first
 * request Page_Load reads the start date and the target form and field names from the query
 * string, then fills the month and year lists and syncs them to the calendar. The calendar and the
 * two lists each drive the others through their change handlers, all ending in
 * SelectCorrectValues. That method keeps the label, the hidden datechosen field and both lists
 * matching Cal.SelectedDate. The OK button's client script reads the hidden field, so that field
 * must be updated on every change.
 */
namespace SydeNixCSSample.Samples
{
    using System;
    using System.Web;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;

    /// <summary>
    ///		Summary description for Calendar.
    ///		
    ///		Not really a sample. Actually this page is used as a calendar popup 
    ///		when a user clicks on the calendar icon in edit form.
    /// </summary>
    public class Calendar : System.Web.UI.Page
    {
        protected System.Web.UI.WebControls.DropDownList MonthSelect;
        protected System.Web.UI.WebControls.DropDownList YearSelect;
        protected System.Web.UI.WebControls.Calendar Cal;
        protected System.Web.UI.WebControls.Label lblDate;
        protected System.Web.UI.WebControls.Button OKButton;
        protected System.Web.UI.WebControls.Button CancelButton;
        protected System.Web.UI.HtmlControls.HtmlInputHidden datechosen;
		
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
            this.MonthSelect.SelectedIndexChanged += new System.EventHandler(this.MonthSelect_SelectedIndexChanged);
            this.YearSelect.SelectedIndexChanged += new System.EventHandler(this.YearSelect_SelectedIndexChanged);
            this.Cal.SelectionChanged += new System.EventHandler(this.Cal_SelectionChanged);
            this.Load += new System.EventHandler(this.Page_Load);

        }

        #endregion

        private void Page_Load(object sender, System.EventArgs e)
        {
            // Runs only on the first request; after that the lists and calendar keep their state
            // across postbacks and the change handlers keep them in step.
            if (!Page.IsPostBack)
            {
                string selected = Request.QueryString["selected"];
                string id = Request.QueryString["id"].ToString();
                string formname = Request.QueryString["formname"].ToString();

                Cal.FirstDayOfWeek = FirstDayOfWeek.Default;
                // A missing or unparsable "selected" value makes DateTime.Parse throw, and the
                // catch falls back to today.
                try
                {
                    Cal.SelectedDate = DateTime.Parse(selected);
                    Cal.VisibleDate = DateTime.Parse(selected);
                }
                catch (Exception)
                {
                    Cal.SelectedDate = DateTime.Today;
                    Cal.VisibleDate = DateTime.Today;
                }
                
                // The lists must be filled before SelectCorrectValues runs, or it finds no items
                // to select.
                FillCalendarChoices();
                SelectCorrectValues();
                
                // add referrence string to the ok button
                this.OKButton.Attributes.Add("onClick", "window.opener.SetDate('" + EncodeJsString(formname) + "','" + EncodeJsString(id) + "', document.Calendar.datechosen.value);");
                // The OK script above passes the form name, the field id and the hidden field's
                // value to the opener's SetDate function; Cancel calls a client-side CloseWindow
                // function.
                this.CancelButton.Attributes.Add("onClick", "CloseWindow()");
            }
        }

        private static string EncodeJsString(string value)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder(value.Length);
            foreach (char c in value)
            {
                if (char.IsLetterOrDigit(c) || c == '_' || c == '-' || c == '.' || c == ' ')
                {
                    sb.Append(c);
                }
                else
                {
                    sb.Append("\\u").Append(((int)c).ToString("x4"));
                }
            }
            return sb.ToString();
        }

        /// <summary>
        /// After the month loop temp has moved to January of next year, so the years run from 1920
        /// to the current year plus 31.
        /// </summary>
        private void FillCalendarChoices()
        {
            System.DateTime temp = new System.DateTime( DateTime.Today.Year, 1, 1);
            System.Web.UI.WebControls.ListItem item;
            for (int i = 0; i <= 11; i++)
            {
                // The text is the month name in the current culture and the value is its number
                // "1" to "12"; the change handlers parse that value back.
                item = new System.Web.UI.WebControls.ListItem(temp.ToString("MMMM"), temp.Month.ToString());
                MonthSelect.Items.Add(item);
                temp = temp.AddMonths(1);
            }
            for (int j = 1920; j <= temp.Year + 30; j++)
            {
                YearSelect.Items.Add(j.ToString());
            }
        }

        private void SelectCorrectValues()
        {
            lblDate.Text = Cal.SelectedDate.ToShortDateString();
            datechosen.Value = lblDate.Text;
            // If no item matches, for example a year before 1920, FindByValue returns null and
            // IndexOf gives -1, which leaves the list with no selection.
            MonthSelect.SelectedIndex = MonthSelect.Items.IndexOf(MonthSelect.Items.FindByValue(Cal.SelectedDate.Month.ToString()));
            YearSelect.SelectedIndex = YearSelect.Items.IndexOf(YearSelect.Items.FindByValue(Cal.SelectedDate.Year.ToString()));
        }

        private void Cal_SelectionChanged(object sender, System.EventArgs e)
        {
            // Moves the visible month to the clicked day so the lists and calendar show the same
            // month.
            Cal.VisibleDate = Cal.SelectedDate;
            SelectCorrectValues(); 
        }

        private void MonthSelect_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Any change of month or year selects day 1 of that month; with month value 3 and year
            // value Y the calendar shows and selects the 1st of month 3 in year Y.
            Cal.VisibleDate = new DateTime(Convert.ToInt32(YearSelect.SelectedItem.Value), Convert.ToInt32(MonthSelect.SelectedItem.Value),1);
            Cal.SelectedDate = Cal.VisibleDate;
            SelectCorrectValues();
        }

        private void YearSelect_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            Cal.VisibleDate = new DateTime(Convert.ToInt32(YearSelect.SelectedItem.Value), Convert.ToInt32(MonthSelect.SelectedItem.Value),1);
            Cal.SelectedDate = Cal.VisibleDate;
            SelectCorrectValues();
        }
    }
}
