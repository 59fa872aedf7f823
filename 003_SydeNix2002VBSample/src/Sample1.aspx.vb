Public Class Sample1
    Inherits System.Web.UI.Page

#Region " Component Designer generated code "

    'NOTE: The following procedure is required by the Page Designer
    'It can be modified using the Page Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        '
        'Page
        '

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region
    Protected WithEvents ElrenexDataGrid1 As Dorrimex.WebControls.ElrenexDataGrid
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Page Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        ElrenexDataGrid1.ConnectionString = Configuration.ConfigurationSettings.AppSettings("ConnectionString")
    End Sub

End Class
