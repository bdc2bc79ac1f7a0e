' Lets the program load assemblies that are packed inside its own executable as manifest
' resources. InitEmbeddedDllHandler records the resource names, logs each one and hooks
' AssemblyResolve, so the runtime calls the handler when it cannot find a requested assembly.
' InitEmbeddedDllHandler must run before such an assembly is needed.
Imports System.Reflection
Imports System.IO


Module MLoadEmbeddedDLLs
    ' Embedded DLLs (put in list so we can dynamically load them)
    Public Resources As ArrayList

    Public Sub InitEmbeddedDllHandler()
        Resources = New ArrayList(Assembly.GetExecutingAssembly().GetManifestResourceNames)
        For Each resource As String In Resources
            MLogger.Log(resource)
        Next
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf CurrentDomain_AssemblyResolve
    End Sub

    Public Function CurrentDomain_AssemblyResolve(ByVal sender As Object, ByVal e As System.ResolveEventArgs) As [Assembly]
        Dim EmbeddedDll As String = String.Format("{0}.{1}.dll", System.Reflection.Assembly.GetExecutingAssembly().GetName().Name, e.Name.Split(","c)(0))

        If Resources.Contains(EmbeddedDll) Then
            Using Stream As Stream = System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream(EmbeddedDll)
                Dim Block As Byte() = New Byte(CInt(Stream.Length)) {}
                Stream.Read(Block, 0, CInt(Stream.Length))
                Return System.Reflection.Assembly.Load(Block)
            End Using
        Else
            ' Returning Nothing tells the runtime this handler cannot supply the assembly.
            Return Nothing
        End If
    End Function

End Module
