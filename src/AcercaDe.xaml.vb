''' <summary>
''' A dialog whose button closes it; any close of this window opens a new MainWindow.
''' </summary>
Public Class AcercaDe

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Dim mainWindow As New MainWindow
        mainWindow.Show()
    End Sub
End Class
