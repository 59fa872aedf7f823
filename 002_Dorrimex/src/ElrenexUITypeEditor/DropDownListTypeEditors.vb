' Provides design-time drop-down pickers for string properties. Each concrete editor only lists
' fixed choices, and the shared base class does the rest. On edit, the base asks the host for the
' Windows Forms editor service, builds a ListBox, lets the subclass fill it, preselects the
' current value and shows it as a drop-down. Picking an item closes the drop-down through the
' shared service field, and the picked string becomes the new property value.
Imports System.Windows.Forms.Design
Imports System.Drawing.Design
Imports System.ComponentModel

Namespace ElrenexUITypeEditor
    Public Class LanguageControlTypeEditor
        Inherits ElrenexUITypeEditor.BaseDropDownListTypeEditor
        ''' <summary>
        ''' Items show in the order they are added, and the chosen string itself becomes the
        ''' property value, spelled and cased as written here.
        ''' </summary>
        Protected Overrides Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                           ByVal provider As IServiceProvider, _
                                           ByVal listBox As ListBox)
            listBox.Items.Add("ENG")
            listBox.Items.Add("NOR")
            listBox.Items.Add("GER")
        End Sub
    End Class

    Public Class DisplayNavbarControlTypeEditor
        Inherits ElrenexUITypeEditor.BaseDropDownListTypeEditor
        Protected Overrides Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                           ByVal provider As IServiceProvider, _
                                           ByVal listBox As ListBox)
            ' Each item added here is one possible property value; removing or renaming one
            ' changes what the designer can store.
            listBox.Items.Add("both")
            listBox.Items.Add("top")
            listBox.Items.Add("bottom")
            listBox.Items.Add("none")
        End Sub
    End Class

    Public Class DisplayNavBarTextControlTypeEditor
        Inherits ElrenexUITypeEditor.BaseDropDownListTypeEditor
        Protected Overrides Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                           ByVal provider As IServiceProvider, _
                                           ByVal listBox As ListBox)
            listBox.Items.Add("both")
            listBox.Items.Add("records")
            listBox.Items.Add("pages")
            listBox.Items.Add("none")
        End Sub
    End Class

    Public Class RecPerPagePlacementControlTypeEditor
        Inherits ElrenexUITypeEditor.BaseDropDownListTypeEditor
        Protected Overrides Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                           ByVal provider As IServiceProvider, _
                                           ByVal listBox As ListBox)
            listBox.Items.Add("top")
            listBox.Items.Add("bottom")
        End Sub
    End Class

    Public Class RowClickActionControlTypeEditor
        Inherits ElrenexUITypeEditor.BaseDropDownListTypeEditor
        Protected Overrides Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                           ByVal provider As IServiceProvider, _
                                           ByVal listBox As ListBox)
            ' The empty string is a real choice, so the property can be set back to blank from the
            ' list.
            listBox.Items.Add("")
            listBox.Items.Add("openform")
        End Sub
    End Class

    Public Class DisplayTypeControlTypeEditor
        Inherits ElrenexUITypeEditor.BaseDropDownListTypeEditor
        Protected Overrides Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                           ByVal provider As IServiceProvider, _
                                           ByVal listBox As ListBox)
            ' Adding an item here needs no other change, because the base class returns whatever
            ' string is selected.
            listBox.Items.Add("default")
            listBox.Items.Add("form")
            listBox.Items.Add("grid")
        End Sub
    End Class

    Public Class EditOptionsControlTypeEditor
        Inherits ElrenexUITypeEditor.BaseDropDownListTypeEditor
        Protected Overrides Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                           ByVal provider As IServiceProvider, _
                                           ByVal listBox As ListBox)
            listBox.Items.Add("")
            ' Each entry is a space-separated set of words, and the whole string is returned as
            ' one value rather than split.
            listBox.Items.Add("add update delete")
            listBox.Items.Add("add update delete noview")
            listBox.Items.Add("update")
            listBox.Items.Add("update noview")
            listBox.Items.Add("add update")
            listBox.Items.Add("add update noview")
            listBox.Items.Add("update delete")
            listBox.Items.Add("update delete noview")
        End Sub
    End Class

    ''' <summary>
    ''' Subclasses supply only FillInList. The edit style, service lookup, drop-down display and
    ''' result handling are shared here.
    ''' </summary>
    Public MustInherit Class BaseDropDownListTypeEditor
        Inherits UITypeEditor
        ''' <summary>
        ''' Kept as a field so that ValueChanged, which runs as a ListBox event while the drop-down
        ''' is open, can close the drop-down opened by EditValue.
        ''' </summary>
        Private edSvc As IWindowsFormsEditorService
        Protected MustOverride Sub FillInList(ByVal context As ITypeDescriptorContext, _
                                              ByVal provider As IServiceProvider, _
                                              ByVal listBox As ListBox)

        Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            ' DropDown makes the property grid show an arrow button and call EditValue when it is
            ' pressed.
            Return UITypeEditorEditStyle.DropDown
        End Function 'GetEditStyle

        Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
                                                      ByVal provider As IServiceProvider, _
                                                      ByVal value As Object) As Object
            ' If the provider has no such service, the block is skipped and the incoming value is
            ' returned unchanged.
            edSvc = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)

            If Not edSvc Is Nothing Then
                Dim lstBoxDropDown As New ListBox()
                ' The handler is attached before the list is filled, so any selection made in the
                ' open list closes the drop-down.
                AddHandler lstBoxDropDown.SelectedValueChanged, AddressOf ValueChanged

                FillInList(context, provider, lstBoxDropDown)

                ' Preselects the current value when it equals one of the listed items.
                lstBoxDropDown.SelectedItem = value

                ' Blocks until the drop-down closes, either through ValueChanged or when the user
                ' dismisses it.
                edSvc.DropDownControl(lstBoxDropDown)
                ' Dismissed without a pick, the property keeps its value.
                If lstBoxDropDown.SelectedItem Is Nothing Then Return value
                Return lstBoxDropDown.SelectedItem
            End If

            Return value
        End Function 'EditValue

        ''' <summary>
        ''' Closing on the first selection change makes a single click commit the choice, with no
        ''' separate confirm step.
        ''' </summary>
        Private Sub ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
            If Not edSvc Is Nothing Then
                edSvc.CloseDropDown()
            End If
        End Sub 'ValueChanged
    End Class
End Namespace
