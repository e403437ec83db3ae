''' <summary>
''' Stores a new master password as the Password value under a current-user registry key, but only
''' when both boxes are non-empty and equal. Otherwise, a critical message box appears and the
''' window stays open. Either button closes the window, and any close opens a new MainWindow.
''' </summary>
Public Class ChangeMasterPassword

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        If PasswordBox1.Password = "" Or PasswordBox2.Password = "" Then
            MsgBox("Please insert a password!", MsgBoxStyle.Critical, ":P")
        ElseIf PasswordBox1.Password = PasswordBox2.Password Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "Password", PasswordBox1.Password)
            Me.Close()
        Else
            MsgBox("The passwords don't match! Please re-write it again!", MsgBoxStyle.Critical, ":P")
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
