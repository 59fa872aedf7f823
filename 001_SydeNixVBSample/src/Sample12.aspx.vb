Imports Dorrimex.WebControls
Imports Dorrimex.WebGadgets
Imports System.Web.UI

Namespace SydeNixVBSample
''' <summary>
''' Records the order of the page's and the grid's events by having each handler add one entry to
''' ListBox1 when it runs. Page_Init and Page_Load set up and log the page, the grid handlers log
''' lifecycle, navigation, record and render events, and Page_PreRender logs the page's last step.
''' None of the handlers reads its event arguments or changes what the grid does. The only shared
''' state is ListBox1's item list, so the entries it shows follow the order in which ASP.NET and the
''' grid raise the events.
''' </summary>
Public Class Sample12
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' WithEvents is required for the Handles clauses on the grid handlers below. The control is
    ''' assigned from the page markup, not created in this class.
    ''' </summary>
    Protected WithEvents ElrenexDataGrid1 As ElrenexDataGrid
    ''' <summary>
    ''' Every handler in the class appends to this list box, so it must exist before the first
    ''' handler runs.
    ''' </summary>
    Protected WithEvents ListBox1 As System.Web.UI.WebControls.ListBox

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

        ' ASP.NET raises Init on child controls before the page's own Init, so the grid's Init
        ' entry, when logged, comes before this one.
        ListBox1.Items.Add("Page_Init")
    End Sub
#Region "Page and ElrenexDataGrid1 events"
    ''' <summary>
    ''' Runs on every request, including postbacks, because no IsPostBack check guards the
    ''' configuration. The grid is therefore configured fresh on each request rather than relying on
    ''' earlier settings.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '
        'Configure ElrenexDataGrid to connect to database
        '
        ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("ConnectionString")

        ' A new field item is built on each request, so the Required rule is present again on
        ' every postback.
        Dim f1 As New EditFieldItem
        f1.ColumnName = "ProductName"
        f1.Required = True
        ' The page's Load runs before its child controls' Load, so the grid already has this field
        ' rule and connection string when ElrenexDataGrid1_Load logs its entry.
        ElrenexDataGrid1.SetEditField(f1)

        ' Logged after the configuration lines, so an exception in them leaves this entry out of
        ' the list.
        ListBox1.Items.Add("Page_Load")
    End Sub

    ''' <summary>
    ''' Page PreRender follows all postback event handlers, so this entry appears after any click or
    ''' record entries from the same request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ListBox1.Items.Add("Page_PreRender")
    End Sub

    ''' <summary>
    ''' The grid's click handlers are raised only by a postback from the grid. On a first GET
    ''' request, their entries do not appear.
    ''' </summary>
    Private Sub ElrenexDataGrid1_AddClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.AddClick
        ListBox1.Items.Add("ElrenexDataGrid1.AddClick")
    End Sub

    Private Sub ElrenexDataGrid1_DeleteClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.DeleteClick
        ListBox1.Items.Add("ElrenexDataGrid1.DeleteClick")
    End Sub

    Private Sub ElrenexDataGrid1_EditClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.EditClick
        ListBox1.Items.Add("ElrenexDataGrid1.EditClick")
    End Sub

    Private Sub ElrenexDataGrid1_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.Init
        ListBox1.Items.Add("ElrenexDataGrid1.Init")
    End Sub

    Private Sub ElrenexDataGrid1_InsertClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.InsertClick
        ListBox1.Items.Add("ElrenexDataGrid1.InsertClick")
    End Sub

    Private Sub ElrenexDataGrid1_CopyClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.CopyClick
        ListBox1.Items.Add("ElrenexDataGrid1.CopyClick")
    End Sub

    Private Sub ElrenexDataGrid1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.Load
        ListBox1.Items.Add("ElrenexDataGrid1.Load")
    End Sub

    Private Sub ElrenexDataGrid1_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.PreRender
        ListBox1.Items.Add("ElrenexDataGrid1.PreRender")
    End Sub

    Private Sub ElrenexDataGrid1_UpdateClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.UpdateClick
        ListBox1.Items.Add("ElrenexDataGrid1.UpdateClick")
    End Sub

    ''' <summary>
    ''' The Before and After record handlers take UpdateRecordEventArgs, but none of its members are
    ''' read. These handlers only log, and they do not alter the record or the outcome of the
    ''' operation.
    ''' </summary>
    Private Sub ElrenexDataGrid1_BeforeUpdateRecord(ByVal sender As System.Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.BeforeUpdateRecord
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeUpdateRecord")
    End Sub

    Private Sub ElrenexDataGrid1_BeforeInsertRecord(ByVal sender As System.Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.BeforeInsertRecord
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeInsertRecord")
    End Sub

    Private Sub ElrenexDataGrid1_BeforeDeleteRecord(ByVal sender As System.Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.BeforeDeleteRecord
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeDeleteRecord")
    End Sub

    Private Sub ElrenexDataGrid1_AfterUpdateRecord(ByVal sender As System.Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.AfterUpdateRecord
        ListBox1.Items.Add("ElrenexDataGrid1.AfterUpdateRecord")
    End Sub

    Private Sub ElrenexDataGrid1_AfterInsertRecord(ByVal sender As System.Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.AfterInsertRecord
        ListBox1.Items.Add("ElrenexDataGrid1.AfterInsertRecord")
    End Sub

    Private Sub ElrenexDataGrid1_AfterDeleteRecord(ByVal sender As System.Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.AfterDeleteRecord
        ListBox1.Items.Add("ElrenexDataGrid1.AfterDeleteRecord")
    End Sub

    ''' <summary>
    ''' The navigation handlers (First, Last, List, Close, Next and Previous) all follow the same
    ''' pattern and only log that the grid raised them.
    ''' </summary>
    Private Sub ElrenexDataGrid1_FirstClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.FirstClick
        ListBox1.Items.Add("ElrenexDataGrid1.FirstClick")
    End Sub

    Private Sub ElrenexDataGrid1_LastClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.LastClick
        ListBox1.Items.Add("ElrenexDataGrid1.LastClick")
    End Sub

    Private Sub ElrenexDataGrid1_ListClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.ListClick
        ListBox1.Items.Add("ElrenexDataGrid1.ListClick")
    End Sub

    Private Sub ElrenexDataGrid1_CloseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.CloseClick
        ListBox1.Items.Add("ElrenexDataGrid1.CloseClick")
    End Sub

    Private Sub ElrenexDataGrid1_NextClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.NextClick
        ListBox1.Items.Add("ElrenexDataGrid1.NextClick")
    End Sub

    Private Sub ElrenexDataGrid1_PreviousClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.PreviousClick
        ListBox1.Items.Add("ElrenexDataGrid1.PreviousClick")
    End Sub

    ''' <summary>
    ''' The three Before...Render handlers log the grid's own render notifications. Which of them
    ''' appear depends on which view the grid is about to draw.
    ''' </summary>
    Private Sub ElrenexDataGrid1_BeforeFormEditRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.BeforeFormEditRender
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeFormEditRender")
    End Sub

    Private Sub ElrenexDataGrid1_BeforeFormViewRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.BeforeFormViewRender
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeFormViewRender")
    End Sub

    Private Sub ElrenexDataGrid1_BeforeGridRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.BeforeGridRender
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeGridRender")
    End Sub
#End Region

End Class
End Namespace
