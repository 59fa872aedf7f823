Public Class Sample11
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

        'Add a lookup that a regular user can understand to use for editing 
        ElrenexDataGrid1.AddEditLookup("ReportsTo", "Employees", "EmployeeID", "FirstName + ' ' + LastName AS Name", "2", True)

        SetEditFields()
    End Sub

    Protected Sub SetEditFields()
        Dim editfield1 As New Dorrimex.WebControls.EditFieldItem
        With editfield1
            .ColumnName = "City"
            .DefaultValue = "London"
        End With
        ElrenexDataGrid1.SetEditField(editfield1)

        Dim editfield2 As New Dorrimex.WebControls.EditFieldItem
        With editfield2
            .ColumnName = "ReportsTo"
            .Caption = "Reports to"
            .DefaultValue = "1"
        End With
        ElrenexDataGrid1.SetEditField(editfield2)

        Dim editfield3 As New Dorrimex.WebControls.EditFieldItem
        With editfield3
            .ColumnName = "HireDate"
            .DefaultValue = DateTime.Today
        End With
        ElrenexDataGrid1.SetEditField(editfield3)

        Dim editfield4 As New Dorrimex.WebControls.EditFieldItem
        With editfield4
            .ColumnName = "Notes"
            .Rows = 10
        End With
        ElrenexDataGrid1.SetEditField(editfield4)

        Dim editfield5 As New Dorrimex.WebControls.EditFieldItem
        With editfield5
            .ColumnName = "LastName"
            .Required = True
        End With
        ElrenexDataGrid1.SetEditField(editfield5)

        Dim editfield6 As New Dorrimex.WebControls.EditFieldItem
        With editfield6
            .ColumnName = "FirstName"
            .Required = True
        End With
        ElrenexDataGrid1.SetEditField(editfield6)
    End Sub

End Class
