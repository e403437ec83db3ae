Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Windows
Imports System.Windows.Input

''' <summary>
''' Gates entry to MainWindow behind a master password stored in the program's registry key under
''' HKEY_CURRENT_USER, checked against PasswordBox1 when Button1 is clicked or Enter is pressed.
''' Button3 resets the password: after a correct answer to the stored security question, it builds a
''' new numeric password with SecureNext, shows it and writes it to the same key. Closing this
''' window or pressing Button2 ends the whole process.
''' </summary>
Public Class Password

    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        End
    End Sub

    Private Sub Button3_Click(sender As Object, e As RoutedEventArgs) Handles Button3.Click

        Dim SmtpServer As New SmtpClient()
        SmtpServer.Host = "smtp.live.com"

        Dim RandomGenerator As RNGCryptoServiceProvider = New RNGCryptoServiceProvider()
        ' Two random values below Integer.MaxValue are joined as text, so 1234 and 56789 give
        ' 123456789 and the length varies.
        Dim MasterPassword As String = SecureNext(RandomGenerator, Integer.MaxValue) & SecureNext(RandomGenerator, Integer.MaxValue)
        Dim Answer As String

        Do
            ' The stored question has its ComboBoxItem text prefix removed; cancelling the box
            ' returns an empty string, so the loop keeps asking.
            Answer = InputBox((My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "Question", "")).ToString.Replace("System.Windows.Controls.ComboBoxItem:", "") & "?", "Answer this question without CAPITAL letters!")
            If Answer <> "" Then Exit Do
            MsgBox("Please insert the answer for this question!", MsgBoxStyle.Information, ":P")
        Loop

        ' Only the stored answer is lowercased, so the typed answer must already be lowercase to
        ' match.
        If Answer = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "Answer", "").ToString.ToLower Then
            MsgBox("Your new master password: " & MasterPassword, MsgBoxStyle.Exclamation, "Change the master password if you want")
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect\", "Password", MasterPassword)

        Else

            MsgBox("Incorrect answer!", MsgBoxStyle.Exclamation, ":(")
        End If

    End Sub

    Private Shared Function SecureNext(rng As RNGCryptoServiceProvider, maxValue As Integer) As Integer
        Dim buffer(3) As Byte
        ' For Integer.MaxValue, UInteger.MaxValue Mod maxValue is 1, so limit is 4294967294;
        ' rejecting the top two values leaves exactly two full ranges, so the result is uniform.
        ' maxValue must be positive, or CUInt or Mod throws.
        Dim limit As UInteger = UInteger.MaxValue - (UInteger.MaxValue Mod CUInt(maxValue))
        Dim value As UInteger
        Do
            rng.GetBytes(buffer)
            value = BitConverter.ToUInt32(buffer, 0)
        Loop While value >= limit
        Return CInt(value Mod CUInt(maxValue))
    End Function

    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click

        If (PasswordBox1.Password = Convert.ToString(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect\", "Password", ""))) Then
            ' The window is hidden rather than closed, because Window_Closed would end the
            ' process.
            Me.Hide()
            Dim MainWindow = New MainWindow
            MainWindow.Show()
        Else
            MsgBox("The password is incorrect! Try again!", MsgBoxStyle.Exclamation, "Wrong Password")
        End If

    End Sub

    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        End
    End Sub

    Private Sub PasswordBox1_PasswordChanged(sender As Object, e As RoutedEventArgs) Handles PasswordBox1.PasswordChanged

    End Sub

    Private Sub PasswordBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles PasswordBox1.KeyDown
        If e.Key = Key.Return Then
            If (PasswordBox1.Password = Convert.ToString(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect\", "Password", ""))) Then
                Me.Hide()
                Dim MainWindow = New MainWindow
                MainWindow.Show()
            Else
                MsgBox("The password is incorrect! Try again!", MsgBoxStyle.Exclamation, "Wrong Password")
            End If
        End If
    End Sub
End Class
