Imports System.IO

Class MainWindow
    ' The folder the library's clsPlugin loads plugins from.
    Private pluginDir As String = Environment.GetEnvironmentVariable("Programfiles") + "\Evvalin\Plugins\"

    ''' <summary>
    ''' Copies the plugin DLL from the installer's own folder into pluginDir, overwriting any
    ''' earlier copy. It then fills the Progress window: the full install bar and a done message on
    ''' success, or the failure bar and the exception message on error.
    ''' </summary>
    Private Sub InstallButton_Click(sender As Object, e As RoutedEventArgs) Handles InstallButton.Click
        Dim progressWindow As New Progress(Me)
        Try
            ' The plugin's DLL is shipped beside the installer.
            Dim dllName As String = My.Resources.PLUGIN_NAME + ".dll"
            Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dllName)
            MLogger.Log("Installing " + source + " to " + pluginDir)
            ' CreateDirectory does nothing when the folder already exists, so a reinstall still
            ' reaches the copy.
            Directory.CreateDirectory(pluginDir)
            File.Copy(source, pluginDir + dllName, True)
            MLogger.Log("Installed " + pluginDir + dllName)

            progressWindow.InstallProgressBar.Value = progressWindow.InstallProgressBar.Maximum
            progressWindow.FailedProgressBar.Visibility = Visibility.Collapsed
            progressWindow.ProgressLabel.Content = My.Resources.PLUGIN_NAME + " is installed."
        Catch ex As Exception
            MLogger.Log(ex)
            progressWindow.InstallProgressBar.Visibility = Visibility.Collapsed
            progressWindow.FailedProgressBar.Visibility = Visibility.Visible
            progressWindow.FailedProgressBar.Value = progressWindow.FailedProgressBar.Maximum
            progressWindow.FeedbackLabel.Content = ex.Message
        End Try
        ' Runs on both paths, so the main window always hides and the progress window shows,
        ' whatever the outcome.
        Hide()
        progressWindow.Show()
    End Sub
End Class
