''' <summary>
''' Saves an entry by passing the name and the three other text boxes through MainWindow.Encriptar,
''' then appending each result to its own file in a fixed ProgramData folder, which is created first
''' if absent. Each save adds to all four files together. Only an empty name is refused. Any close
''' opens a new MainWindow.
''' </summary>
Public Class NewPassword

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        If TextBox1.Text = "" Then
            MsgBox("Please insert a name!", MsgBoxStyle.Critical, ":P")
        Else
            Directory.CreateDirectory("C:\ProgramData\SVDPW")
            File.AppendAllLines("C:\ProgramData\SVDPW\SSN.dorveren", {MainWindow.Encriptar(TextBox1.Text)})
            File.AppendAllLines("C:\ProgramData\SVDPW\SSU.dorveren", {MainWindow.Encriptar(TextBox2.Text)})
            File.AppendAllLines("C:\ProgramData\SVDPW\SSP.dorveren", {MainWindow.Encriptar(TextBox3.Text)})
            File.AppendAllLines("C:\ProgramData\SVDPW\SSD.dorveren", {MainWindow.Encriptar(TextBox4.Text)})
            Me.Close()
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Dim mainWindow As New MainWindow
        mainWindow.Show()
    End Sub
End Class
