Imports Dorrimex.WebControls
Imports Dorrimex.WebGadgets
Imports System.Web.UI

Namespace SydeNixVBSample
Public Class Sample11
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

        'Setup the lookup combo from the edit Employees table based on users security roles
        'ReportsTo control will be a combo box. Rows in the Employees list can be selected
        'only if SecRoleId=2 and the sec role belongs to the user.
        'Display to user Employees.Name (concatenates first and last name), value is Employees.EmployeeID.
        ElrenexDataGrid1.AddEditLookup("ReportsTo", "Employees", "EmployeeID", "FirstName + ' ' + LastName AS Name", "2", True)

        'Customize field edit display parameters
        SetEditFields()
    End Sub

    '
    'In the load event subroutine call this subroutine to set some of the display
    'aspects of the fields. You can also use all the event subroutines as an
    'alternative way to set these fields.
    Protected Sub SetEditFields()
        '
        'Set City default value to London
        '
        Dim ed1 As New EditFieldItem
        With ed1
            .ColumnName = "City"
            .DefaultValue = "London"
        End With
        ElrenexDataGrid1.SetEditField(ed1)
        'Give the ReportsTo field a caption and a default value
        Dim ed2 As New EditFieldItem
        With ed2
            .ColumnName = "ReportsTo"
            .Caption = "Reports to"
            .DefaultValue = 1
        End With
        ElrenexDataGrid1.SetEditField(ed2)
        '
        'Make the HireDate to display today's date
        '
        Dim ed3 As New EditFieldItem
        With ed3
            .ColumnName = "HireDate"
            .DefaultValue = Date.Today
        End With
        ElrenexDataGrid1.SetEditField(ed3)
        '
        'Set Notes to display in ten lines
        '
        Dim ed4 As New EditFieldItem
        With ed4
            .ColumnName = "Notes"
            .Rows = 10
        End With
        ElrenexDataGrid1.SetEditField(ed4)
        '
        'Set LastName and FirstName to be required, we use
        '.Required properry.
        '
        Dim ed5 As New EditFieldItem
        With ed5
            .ColumnName = "LastName"
            .Required = True
        End With
        ElrenexDataGrid1.SetEditField(ed5)

        Dim ed6 As New EditFieldItem
        With ed6
            .ColumnName = "FirstName"
            .Required = True
        End With
        ElrenexDataGrid1.SetEditField(ed6)

    End Sub


End Class
End Namespace
