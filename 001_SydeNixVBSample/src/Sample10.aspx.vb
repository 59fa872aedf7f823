Imports Dorrimex.WebControls
Imports Dorrimex.WebGadgets
Imports System.Web.UI

Namespace SydeNixVBSample
Public Class Sample10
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
        'Configure ElrenexDataGrid to connect to database
        '
        ElrenexDataGrid1.ConnectionString = System.Configuration.ConfigurationSettings.AppSettings("ConnectionString")

        '
        'To replace the CustomerId links with links to
        'the edit page (Sample10_EditCustomer.aspx) we will
        'make these links in the customer id cells by a simple 
        'string replacement routine.
        '
        ElrenexDataGrid1.SetGridFreeFormatCellByCol(2, "<a class=""AXDBTable"" href=""Sample10_EditCustomer.aspx?CustomerId=#CustomerId#""><nobr>#CustomerId#</nobr></a>&nbsp;")

    End Sub

End Class
End Namespace
