Class Application

    ' MainWindow closes itself in its constructor when it can't run, and the program then ends
    ' with it; only a MainWindow that is still open is shown.
    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Dim oMainWindow As New MainWindow()
        If MainWindow Is oMainWindow Then
            oMainWindow.Show()
        End If
    End Sub

End Class
