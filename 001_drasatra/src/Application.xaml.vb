Class Application

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        ' Attach the resolver first, before any embedded assembly is needed.
        InitEmbeddedDllHandler()
    End Sub

End Class
