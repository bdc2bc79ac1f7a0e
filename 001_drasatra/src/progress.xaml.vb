Imports System.Windows

Public Class Progress
    Private _mainWindow As MainWindow = Nothing

    Public Sub New(mainWindow As MainWindow)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._mainWindow = mainWindow
    End Sub

    Private Sub ProgressWindowButton_Click(sender As Object, e As RoutedEventArgs) Handles ProgressWindowButton.Click
        ' Only FailedProgressBar's visibility decides whether the main window is shown again or
        ' closed.
        If FailedProgressBar.IsVisible = True Then
            _mainWindow.Show()
            Close()
        Else
            _mainWindow.Close()
            Close()
        End If
    End Sub
End Class
