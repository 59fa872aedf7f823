Imports System.Data.OleDb

Public Class Sample13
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
        ElrenexDataGrid1.SQL = "CustOrderHist2"
        ' Create a new parameter and set the value
        Dim myParameter As OleDbParameter = ElrenexDataGrid1.StoredProcCommand.Parameters.Add("@CustomerID", OleDbType.Char, 5)
        myParameter.Value = "ERNSH"

    End Sub

End Class
