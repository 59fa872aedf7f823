''' <summary>
''' Records the name of each page lifecycle event and each ElrenexDataGrid1 event in ListBox1 as it
''' is raised, so the list shows their order on a request. Page_Load gives the grid its connection
''' string from the application settings and registers one required edit field. Every other handler
''' only appends its own name to the list. ListBox1 is the shared log that all handlers write to.
''' </summary>
Public Class Sample12
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'DO NOT MODIFY IT WITH THE CODE EDITOR. INSTEAD, USE THE WEB FORM DESIGNER.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' The entry is added after InitializeComponent, so the page's Init entry comes after
        ' designer setup. As in every other handler, the text is the event's name.
        ListBox1.Items.Add("Page_Init")
    End Sub

#End Region

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below can bind to the grid's events. The field
    ''' name must match the control's ID in the markup for ASP.NET to wire it to the page.
    ''' </summary>
    Protected WithEvents ElrenexDataGrid1 As Dorrimex.WebControls.ElrenexDataGrid
    ''' <summary>
    ''' Every handler in this page appends one entry here.
    ''' </summary>
    Protected WithEvents ListBox1 As System.Web.UI.WebControls.ListBox

    ''' <summary>
    ''' Runs on every request, postbacks included. So the connection string and edit field are set
    ''' again each time, before the grid raises its postback click events.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        ElrenexDataGrid1.ConnectionString = Configuration.ConfigurationSettings.AppSettings("ConnectionString")

        'for regular users to edit
        Dim editfield1 As New Dorrimex.WebControls.EditFieldItem
        ' Describes one editable column for the grid: ProductName, flagged as required.
        With editfield1
            .ColumnName = "ProductName"
            .Required = True
        End With
        ' Hands the configured field to the grid. This page registers only this one column.
        ElrenexDataGrid1.SetEditField(editfield1)

        ListBox1.Items.Add("Page_Load")
    End Sub
    ''' <summary>
    ''' PreRender follows postback event handling, so this entry comes after any click or record
    ''' entries logged on the same request.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ListBox1.Items.Add("Page_PreRender")
    End Sub

    ''' <summary>
    ''' This click handler and those below only log the event name. They do not touch the grid or
    ''' its data.
    ''' </summary>
    Private Sub ElrenexDataGrid1_AddClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.AddClick
        ListBox1.Items.Add("ElrenexDataGrid1.AddClick")
    End Sub
    Private Sub ElrenexDataGrid1_DeleteClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.DeleteClick
        ListBox1.Items.Add("ElrenexDataGrid1.DeleteClick")
    End Sub
    Private Sub ElrenexDataGrid1_EditClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.EditClick
        ListBox1.Items.Add("ElrenexDataGrid1.EditClick")
    End Sub
    Private Sub ElrenexDataGrid1_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.Init
        ListBox1.Items.Add("ElrenexDataGrid1.Init")
    End Sub
    Private Sub ElrenexDataGrid1_InsertClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.InsertClick
        ListBox1.Items.Add("ElrenexDataGrid1.InsertClick")
    End Sub
    Private Sub ElrenexDataGrid1_CopyClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.CopyClick
        ListBox1.Items.Add("ElrenexDataGrid1.CopyClick")
    End Sub
    Private Sub ElrenexDataGrid1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.Load
        ListBox1.Items.Add("ElrenexDataGrid1.Load")
    End Sub
    Private Sub ElrenexDataGrid1_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.PreRender
        ListBox1.Items.Add("ElrenexDataGrid1.PreRender")
    End Sub
    Private Sub ElrenexDataGrid1_UpdateClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ElrenexDataGrid1.UpdateClick
        ListBox1.Items.Add("ElrenexDataGrid1.UpdateClick")
    End Sub

    ''' <summary>
    ''' The Before and After record handlers receive UpdateRecordEventArgs but leave e untouched,
    ''' logging only their own name.
    ''' </summary>
    Private Sub ElrenexDataGrid1_BeforeUpdateRecord(ByVal sender As Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.BeforeUpdateRecord
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeUpdateRecord")
    End Sub
    Private Sub ElrenexDataGrid1_BeforeInsertRecord(ByVal sender As Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.BeforeInsertRecord
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeInsertRecord")
    End Sub
    Private Sub ElrenexDataGrid1_BeforeDeleteRecord(ByVal sender As Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.BeforeDeleteRecord
        ListBox1.Items.Add("ElrenexDataGrid1.BeforeDeleteRecord")
    End Sub
    Private Sub ElrenexDataGrid1_AfterUpdateRecord(ByVal sender As Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.AfterUpdateRecord
        ListBox1.Items.Add("ElrenexDataGrid1.AfterUpdateRecord")
    End Sub
    Private Sub ElrenexDataGrid1_AfterInsertRecord(ByVal sender As Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.AfterInsertRecord
        ListBox1.Items.Add("ElrenexDataGrid1.AfterInsertRecord")
    End Sub
    Private Sub ElrenexDataGrid1_AfterDeleteRecord(ByVal sender As Object, ByVal e As Dorrimex.WebControls.UpdateRecordEventArgs) Handles ElrenexDataGrid1.AfterDeleteRecord
        ListBox1.Items.Add("ElrenexDataGrid1.AfterDeleteRecord")
    End Sub
End Class
