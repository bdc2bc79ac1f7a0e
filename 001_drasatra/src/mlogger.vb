' Appends timestamped lines to one log file in the Windows temp folder. Each call opens the file,
' writes one entry and closes it again. Any exception while writing is caught and dropped, so a
' logging failure never reaches the caller.
Imports System.IO
Imports System.Reflection


Module MLogger

    ''' <summary>
    ''' A PLUGIN_NAME of "My Plugin" gives a path ending in My_PluginInstaller_Log, and each write
    ''' adds ".log".
    ''' </summary>
    Private baseLogPath As String = Environment.ExpandEnvironmentVariables("%windir%\temp\") + My.Resources.PLUGIN_NAME.Replace(" ", "_") + "Installer_Log"
    Public Sub Log(ByVal entry As String, Optional ByVal eventType As String = "Info")
        Dim Writer As StreamWriter = Nothing
        Try
            Writer = New StreamWriter(baseLogPath + ".log", True)
            Writer.WriteLine(String.Format("{0}  [{1}]  {2}", DateTime.Now, eventType, entry))
            Writer.Close()
        Catch e As Exception
        End Try

        Writer = Nothing
    End Sub
    Public Sub Log(ByVal e As Exception)
        Dim Writer As StreamWriter = Nothing
        Try
            Writer = New StreamWriter(baseLogPath + ".log", True)
            ' The entry is tagged "Error", and the stack trace starts on its own line below the
            ' message.
            Writer.WriteLine(String.Format("{0}  [{1}]  {2}{3}{4}", DateTime.Now, "Error", e.Message, vbNewLine, e.StackTrace))
            Writer.Close()
        Catch ex As Exception
        End Try

        Writer = Nothing
    End Sub

End Module
