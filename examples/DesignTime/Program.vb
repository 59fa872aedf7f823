''' <summary>Does a visual designer's part for the grid: its design-time HTML and its property editors.</summary>
Module Program
    Sub Main(args As String())
        If args.Length = 2 AndAlso args(0) = "patch" Then PatchSystemDesign(args(1)) Else ShowDesignTime()
    End Sub

    Sub ShowDesignTime()
        Dim grid As New ElrenexDataGrid()
        Dim designer = CType(TypeDescriptor.CreateDesigner(grid, GetType(IDesigner)), Design.ElrenexDataGridDesigner)
        designer.Initialize(grid)
        Console.WriteLine("Design-time HTML:")
        Console.WriteLine(designer.GetDesignTimeHtml())

        ' As a designer does: set the property, then tell the grid's designer of the change.
        Dim recordsPerPage = TypeDescriptor.GetProperties(grid)("RecordsPerPage")
        Dim oldRecordsPerPage = recordsPerPage.GetValue(grid)
        recordsPerPage.SetValue(grid, 3)
        designer.OnComponentChanged(grid, New ComponentChangedEventArgs(grid, recordsPerPage, oldRecordsPerPage, 3))
        Console.WriteLine("Design-time HTML after RecordsPerPage = 3:")
        Console.WriteLine(designer.GetDesignTimeHtml())

        For Each name In {"Language", "DisplayNavBar", "DisplayNavBarTextOptions", "RecordsPerPageSelectPlacement", "RowClickAction", "DisplayType", "EditOptions"}
            Dim prop = TypeDescriptor.GetProperties(grid)(name)
            Dim editor = CType(prop.GetEditor(GetType(UITypeEditor)), UITypeEditor)
            Dim services As New DesignerServices(grid, prop)
            Dim oldValue = prop.GetValue(grid)
            Dim newValue = editor.EditValue(services, services, oldValue)
            prop.SetValue(grid, newValue)
            Console.WriteLine("{0}: list [{1}] old ""{2}"" new ""{3}""", name, String.Join("|", services.Entries), oldValue, newValue)
        Next
    End Sub

    ''' <summary>
    ''' Stands in for the visual designer's services: the edited property's context, and the
    ''' drop-down service, which picks the second entry of the list that the editor shows.
    ''' </summary>
    Class DesignerServices
        Implements ITypeDescriptorContext, IWindowsFormsEditorService
        Private ReadOnly grid As Object, prop As PropertyDescriptor
        Public ReadOnly Entries As New List(Of String)

        Sub New(grid As Object, prop As PropertyDescriptor)
            Me.grid = grid : Me.prop = prop
        End Sub

        Sub DropDownControl(control As Control) Implements IWindowsFormsEditorService.DropDownControl
            Dim list = CType(control, ListBox)
            For Each item In list.Items
                Entries.Add(CStr(item))
            Next
            list.SelectedIndex = 1
        End Sub

        Sub CloseDropDown() Implements IWindowsFormsEditorService.CloseDropDown
        End Sub

        Function ShowDialog(dialog As Form) As DialogResult Implements IWindowsFormsEditorService.ShowDialog
            Return DialogResult.Cancel
        End Function

        Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            Return If(serviceType Is GetType(IWindowsFormsEditorService), Me, Nothing)
        End Function

        ReadOnly Property Container As IContainer Implements ITypeDescriptorContext.Container
        ReadOnly Property Instance As Object Implements ITypeDescriptorContext.Instance
            Get
                Return grid
            End Get
        End Property
        ReadOnly Property PropertyDescriptor As PropertyDescriptor Implements ITypeDescriptorContext.PropertyDescriptor
            Get
                Return prop
            End Get
        End Property
        Function OnComponentChanging() As Boolean Implements ITypeDescriptorContext.OnComponentChanging
            Return True
        End Function
        Sub OnComponentChanged() Implements ITypeDescriptorContext.OnComponentChanged
        End Sub
    End Class

    ''' <summary>
    ''' Mono's System.Design leaves the base of ASP.NET control designers unimplemented: each member
    ''' of HtmlControlDesigner and ControlDesigner, even the constructor, throws
    ''' NotImplementedException. The build writes a copy beside the program (Mono loads it before its
    ''' own) in which those Subs do what .NET's do with no design view open: Initialize keeps the
    ''' component (ComponentDesigner.Initialize), the others nothing.
    ''' </summary>
    Sub PatchSystemDesign(target As String)
        Dim source = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Object).Assembly.Location), "System.Design.dll")
        Using assembly = AssemblyDefinition.ReadAssembly(source)
            Dim module1 = assembly.MainModule
            Dim baseInitialize = module1.GetType("System.ComponentModel.Design.ComponentDesigner").Methods.First(Function(m) m.Name = "Initialize")
            For Each designerName In {"HtmlControlDesigner", "ControlDesigner"}
                For Each method In module1.GetType("System.Web.UI.Design." & designerName).Methods
                    If Not method.HasBody OrElse method.ReturnType.FullName <> "System.Void" Then Continue For
                    Dim il = method.Body.Instructions
                    Dim thrown = il.FirstOrDefault(Function(i) i.OpCode = OpCodes.Newobj AndAlso
                        CType(i.Operand, MethodReference).DeclaringType.Name = "NotImplementedException")
                    If thrown Is Nothing Then Continue For
                    ' What comes before the throw (the constructor's base call) stays.
                    Dim at = il.IndexOf(thrown)
                    While il.Count > at
                        il.RemoveAt(at)
                    End While
                    If designerName = "ControlDesigner" AndAlso method.Name = "Initialize" Then
                        il.Add(Instruction.Create(OpCodes.Ldarg_0))
                        il.Add(Instruction.Create(OpCodes.Ldarg_1))
                        il.Add(Instruction.Create(OpCodes.Call, baseInitialize))
                    End If
                    il.Add(Instruction.Create(OpCodes.Ret))
                Next
            Next
            assembly.Write(target)
        End Using
    End Sub
End Module
