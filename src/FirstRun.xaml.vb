Option Explicit On
Imports System.Windows

Partial Public Class FirstRun
    Public Enum Rseverv
        Disable = 0
        Enable = 1
    End Enum
    Public Enum Position
        rmclose = 6
    End Enum

    Public Structure xPont
        Dim x As Long, y As Long
    End Structure
    Private Const MF_POSITION = &H400
    Public Declare Function RemoveMenu Lib "user32" (ByVal menu As _
                                                                 Integer, ByVal Pos As Integer, ByVal u As Integer) As Integer
    Public Declare Function GetSystemMenu Lib "user32" (ByVal hwnd As _
                                                                Integer, ByVal rseve As Integer) As Integer
    Public Declare Function SetSystemMenu Lib "user32" (ByVal hwnd As _
                                                         Integer, ByVal txt As String) As Integer
    Public Declare Function WindowFromPoint Lib "user32" _
(ByVal x As Long, _
 ByVal y As Long) As Integer
    Public Declare Function GetWindowTextA Lib "user32" ( _
ByVal app As String, _
ByVal hwnd As Integer) As Integer


    Private Sub Button2_Click(sender As Object, e As RoutedEventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Window_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The "First Runned" value decides what happens at startup. If it reads "", this is the
        ' first launch, so it is set to "OK" and this setup window stays open. If it reads "OK",
        ' setup was already done, so this window is hidden and the password prompt is shown. Any
        ' other value, such as "Cancelled", matches neither branch, so the setup window stays
        ' visible.
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "First Runned", "") = "" Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "First Runned", "OK")
        ElseIf My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "First Runned", "") = "OK" Then
            Me.Hide()
            Dim passwordWindow As New Password
            passwordWindow.Show()
        End If
    End Sub

    ''' <summary>
    ''' This runs whenever the window closes, including through Button2, and sets the flag to
    ''' "Cancelled". The next Window_Loaded then shows setup again instead of the password prompt.
    ''' Hiding the window does not raise Closed, so the hides elsewhere leave the flag alone.
    ''' </summary>
    Private Sub Window_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "First Runned", "Cancelled")
    End Sub


    Private Sub Button1_Click(sender As Object, e As RoutedEventArgs) Handles Button1.Click
        ' The checks run in order: the answer text first, then that both password boxes are
        ' filled, then that they match. Only when all of them pass are the question, answer and
        ' password written under the same key Window_Loaded reads.
        If TextBox1.Text = "" Then
            MsgBox("Please select any question and answer it!", MsgBoxStyle.Critical, ":P")
        ElseIf PasswordBox1.Password = "" Or PasswordBox2.Password = "" Then
            MsgBox("Please insert a password!", MsgBoxStyle.Critical, ":P")
        ElseIf PasswordBox1.Password = PasswordBox2.Password Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "Question", ComboBox1.SelectedItem)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "Answer", TextBox1.Text)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "Password", PasswordBox1.Password)
            ' Hide is used rather than Close so that Window_Closed does not overwrite the saved
            ' flag with "Cancelled".
            Me.Hide()
            Dim passwordWindow As New Password
            passwordWindow.Show()
        Else
            ' This is reached only when both password boxes are filled but differ, so nothing is
            ' saved and the window stays open.
            MsgBox("The passwords don't match! Please re-write it again!", MsgBoxStyle.Critical, ":P")
        End If
    End Sub
End Class
