Imports System.IO
Imports System.Reflection


Module MLogger

    ''' <summary>
    ''' For example, a plugin named "My Plugin" logs to %windir%\temp\My_PluginInstaller_Log.log,
    ''' since ".log" is added on each write.
    ''' </summary>
    Private baseLogDir As String = Environment.ExpandEnvironmentVariables("%windir%\temp\") + My.Resources.PLUGIN_NAME.Replace(" ", "_") + "Installer_Log"
    Public Sub Log(ByVal entry As String, Optional ByVal eventType As String = "Info")
        Dim Reader As StreamWriter = Nothing
        Try
            ' Appends, and opens and closes the file for each entry.
            Reader = New StreamWriter(baseLogDir + ".log", True)
            Reader.WriteLine(String.Format("{0}  [{1}]  {2}", DateTime.Now, eventType, entry))
            Reader.Close()
        Catch e As Exception
        End Try

        Reader = Nothing
    End Sub
    Public Sub Log(ByVal e As Exception)
        Dim Reader As StreamWriter = Nothing
        Try
            Reader = New StreamWriter(baseLogDir + ".log", True)
            Reader.WriteLine(String.Format("{0}  [{1}]  {2}{3}{4}", DateTime.Now, "Error", e.Message, vbNewLine, e.StackTrace))
            Reader.Close()
        Catch ex As Exception
        End Try

        Reader = Nothing
    End Sub

End Module
