' Build tool: copies the framework's reference System.Data.dll with its own System.Data.OleDb
' types moved to System.Data.OleDb.Framework, so that the compilers see only the OLE DB
' stand-in's System.Data.OleDb (stubs/OleDb). Nothing of it runs with the sites.

Module Program
    Sub Main(args As String())
        Dim source As String = args(0), target As String = args(1)
        Using assembly As AssemblyDefinition = AssemblyDefinition.ReadAssembly(source)
            For Each type As TypeDefinition In assembly.MainModule.Types
                If type.Namespace = "System.Data.OleDb" Then type.Namespace = "System.Data.OleDb.Framework"
            Next
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
            assembly.Write(target)
        End Using
    End Sub
End Module
