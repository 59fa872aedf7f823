Public Class Sample10_EditCustomer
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
    End Sub

#End Region

    Protected WithEvents ElrenexDataGrid1 As Dorrimex.WebControls.ElrenexDataGrid

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        ElrenexDataGrid1.ConnectionString = Configuration.ConfigurationSettings.AppSettings("ConnectionString")
        'The SQL for the customers edit/view
        ElrenexDataGrid1.SQL = "Select * FROM Customers WHERE CustomerId='" & Replace(Request("CustomerId"), "'", "''") & "'"

        'In this Case i want to edit the Customers Table
        ElrenexDataGrid1.EditSQL = "Select * FROM Customers"
        'The datagrid will be used as an edit datagrid only so i can set NOVIEW
        ElrenexDataGrid1.EditOptions = "UPDATE NOVIEW"
        'Diplay Type: form
        ElrenexDataGrid1.DisplayType = "form"
        'Do not display the Excel Icon 
        ElrenexDataGrid1.DisplayExcelIcon = False
        'Since it is an edit datagrid we have to provide the primary keys for the table
        ElrenexDataGrid1.EditPrimaryKeys = "CustomerId"
        'Set the cell widths for the edit form
        ElrenexDataGrid1.FormCellWidths = "100,400"
        'Show the record navigator top and bottom
        ElrenexDataGrid1.DisplayNavBar = "both"
        'Don't display the recordsPerPageList
        ElrenexDataGrid1.DisplayRecordsPerPageSelect = False
    End Sub

End Class
