Imports Dorrimex.WebControls
Imports Dorrimex.WebGadgets
Imports System.Web.UI

Namespace SydeNixVBSample
Public Class Sample10_EditCustomer
    Inherits System.Web.UI.Page

    Protected WithEvents ElrenexDataGrid1 As ElrenexDataGrid

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        '
        'Setup select and edit SQL
        '
        ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("ConnectionString")
        ElrenexDataGrid1.SQL = "Select * FROM Customers WHERE CustomerId='" & Replace(Request("CustomerId"), "'", "''") & "'"
        ElrenexDataGrid1.EditSQL = "Select * FROM Customers"

        '
        'Set edit options to Update only and no view (after update or insert go back to form view)
        '
        ElrenexDataGrid1.EditOptions = "UPDATE NOVIEW"

        'Set the initial page display type
        ElrenexDataGrid1.DisplayType = "form"
        'Turn off the excel icon
        ElrenexDataGrid1.DisplayExcelIcon = False
        'Assign CustomerId as the primary key of the Customers table
        ElrenexDataGrid1.EditPrimaryKeys = "CustomerId"
        'We wish to have two columns in form view the widths of 100 and 400 pixels
        ElrenexDataGrid1.FormCellWidths = "100,400"
        'Display ElrenexDataGrid Navigator in both the top and the bottom of the form view.
        ElrenexDataGrid1.DisplayNavBar = "both"

        'We are not interested in seeing the number of records selection for a single record.
        ElrenexDataGrid1.DisplayRecordsPerPageSelect = False
    End Sub

End Class
End Namespace
