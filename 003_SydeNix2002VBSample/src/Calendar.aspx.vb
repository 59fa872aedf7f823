Imports System.Web.UI.WebControls

Public Class Calendar
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Cal As System.Web.UI.WebControls.Calendar
    Protected WithEvents YearSelect As System.Web.UI.WebControls.DropDownList
    Protected WithEvents MonthSelect As System.Web.UI.WebControls.DropDownList
    Protected lblDate As System.Web.UI.WebControls.Label
    Protected OKButton As System.Web.UI.WebControls.Button
    Protected CancelButton As System.Web.UI.WebControls.Button
    Protected datechosen As System.Web.UI.HtmlControls.HtmlInputHidden

    'NOTE: The following procedure is required by the Web Form Designer
    'DO NOT MODIFY IT WITH THE CODE EDITOR. INSTEAD, USE THE WEB FORM DESIGNER.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim selected, id, formname As String

        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            selected = Request.QueryString("selected")
            id = Request.QueryString("id")
            formname = Request.QueryString("formname")

            Cal.FirstDayOfWeek = System.Web.UI.WebControls.FirstDayOfWeek.Default
            Try
                'default the calendar to show the passed in date
                Cal.SelectedDate = DateTime.Parse(selected)
                Cal.VisibleDate = DateTime.Parse(selected)
            Catch
                'if a date was not passed in, just show today's date
                Cal.SelectedDate = DateTime.Today
                Cal.VisibleDate = DateTime.Today
            End Try

            'fill the calendar day choices (the years and months)
            FillCalendarChoices()
            'select the default values in the dropdown lists and label
            SelectCorrectValues()

            'call this function which takes the dates and sends it back to the date textbox
            OKButton.Attributes.Add("onClick", "window.opener.SetDate('" & JsStringLiteral(formname) & "','" & JsStringLiteral(id) & "', document.Calendar.datechosen.value);")
            CancelButton.Attributes.Add("onClick", "CloseWindow()")

        End If
    End Sub
    Private Shared Function JsStringLiteral(ByVal value As String) As String
        If value Is Nothing Then Return String.Empty
        Dim sb As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            If Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c OrElse c = "."c OrElse c = " "c Then
                sb.Append(c)
            Else
                sb.Append("\u").Append(Convert.ToInt32(c).ToString("x4"))
            End If
        Next
        Return sb.ToString()
    End Function
    Private Sub FillCalendarChoices()
        Dim d As New DateTime(DateTime.Today.Year, 1, 1)
        Dim yr, count As Integer
        Dim item As ListItem

        'fill the months - must be done this weird way in order to get indexing right,
        'which is why we can't databind
        For count = 0 To 11 Step 1
            'add a list item for the month name, then increase d by 1 month
            item = New ListItem(d.ToString("MMMM"), d.Month.ToString())
            MonthSelect.Items.Add(item)

            d = d.AddMonths(1)
        Next count

        'fill the years - must be done this weird way in order to get indexing right,
        'which is why we can't databind
        'we only show up to 30 years after next year
        'this is so that people cannot put in weird years resulting in broken
        'dates e.g. 3000 years from today and maybe breaking the calendar by
        'forcing it to show a year too high.  this isn't a problem unless your
        'calendar class only works to year 9999
        For yr = 1920 To d.Year + 30
            'add a year to the list of available years
            YearSelect.Items.Add(yr.ToString())
        Next
    End Sub
    Private Sub SelectCorrectValues()
        'the calendar chooses the correct date, but the dropdown lists and label
        'still need to reflect this
        lblDate.Text = Cal.SelectedDate.ToShortDateString()
        'the value to be passed back is stored in a hidden textbox
        datechosen.Value = lblDate.Text
        'select the right month and year in the two dropdown lists
        MonthSelect.SelectedIndex = MonthSelect.Items.IndexOf(MonthSelect.Items.FindByValue(Cal.SelectedDate.Month.ToString()))
        YearSelect.SelectedIndex = YearSelect.Items.IndexOf(YearSelect.Items.FindByValue(Cal.SelectedDate.Year.ToString()))
    End Sub
    Private Sub Cal_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Cal.SelectionChanged
        Cal.VisibleDate = Cal.SelectedDate
        SelectCorrectValues()
    End Sub
    Private Sub MonthSelect_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MonthSelect.SelectedIndexChanged
        'really, you should check to see if the month has changed before
        'relaying it, but it's not important in this simple case...
        Cal.VisibleDate = New DateTime(Convert.ToInt32(YearSelect.SelectedItem.Value), Convert.ToInt32(MonthSelect.SelectedItem.Value), 1)
        Cal.SelectedDate = Cal.VisibleDate
        SelectCorrectValues()
    End Sub
    Private Sub YearSelect_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles YearSelect.SelectedIndexChanged
        'really, you should check to see if the year has changed before
        'relaying it, but it's not important in this simple case...
        Cal.VisibleDate = New DateTime(Convert.ToInt32(YearSelect.SelectedItem.Value), Convert.ToInt32(MonthSelect.SelectedItem.Value), 1)
        Cal.SelectedDate = Cal.VisibleDate
        SelectCorrectValues()
    End Sub
End Class
