Imports System.IO
Imports System.Security.Cryptography
Imports System.IO.Path
Imports System.Environment
Imports System.Windows
Class MainWindow
    ''' <summary>
    ''' The ASCII bytes of this constant are hashed with MD5 to give the 16-byte TripleDES key used
    ''' for every entry, so changing any character makes lines already stored in the data files
    ''' impossible to decrypt.
    ''' </summary>
    Const Contraseña As String = "DORVEREN·Password·Protect·020438294729378374927401288983475967622048509###"
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private DES As New TripleDESCryptoServiceProvider
    Private Hash As New MD5CryptoServiceProvider
    ''' <summary>
    ''' True while the four text boxes match what was last saved; the KeyDown handlers clear it, and
    ''' Window_Closed reads it to decide whether to offer a save.
    ''' </summary>
    Private Guardado As Boolean = True

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Fills ListBox1 from the names file, one item per line, so item k of the list is line k of
    ''' each of the four parallel files (names, users, passwords, notes).
    ''' </summary>
    Sub UpdatePasswords()
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\SampleVendor\DORVEREN Password Protect", "First Runned", "OK")
        ' A missing names file is treated as a first run: only a welcome message and a placeholder
        ' item are shown.
        Dim primera As Boolean = Not File.Exists("C:\ProgramData\SVDPW\SSN.dorveren")
        If primera = True Then
            MsgBox("Welcome to DORVEREN Password Protect! This application save all of your passwords in Base64. To add a password click on Add a password button.", MsgBoxStyle.Information, ":P")
            ListBox1.Items.Add("There are not any password saved!")
        Else
            Dim sr As StreamReader = File.OpenText("C:\ProgramData\SVDPW\SSN.dorveren")
            ' With ECB and the default PKCS7 padding, each line decrypts on its own; for example,
            ' a 5-byte name pads to 8 cipher bytes, which is stored as 12 Base64 characters.
            DES.Key = Hash.ComputeHash(System.Text.Encoding.ASCII.GetBytes(Contraseña))
            DES.Mode = CipherMode.ECB
            Dim desencriptador As ICryptoTransform = DES.CreateDecryptor
            Dim byteBuff As Byte()
            While sr.EndOfStream = False
                byteBuff = Convert.FromBase64String(sr.ReadLine())
                ListBox1.Items.Add(System.Text.Encoding.UTF8.GetString(desencriptador.TransformFinalBlock(byteBuff, 0, byteBuff.Length)))
            End While

            ' The reader is closed only after the loop completes, so a bad line that throws leaves
            ' the file open.
            sr.Close()
        End If

    End Sub
#Region "MENU"
    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        UpdatePasswords()
    End Sub

    Private Sub MenuItem1_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem1.Click

    End Sub

    Private Sub Label2_MouseDown(sender As System.Object, e As System.EventArgs) Handles Label2.MouseDown

    End Sub

    Private Sub MenuItem2_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem2.Click

    End Sub

    ''' <summary>
    ''' End stops the process at once, so the unsaved-changes prompt in Window_Closed does not run.
    ''' </summary>
    Private Sub ExitClick(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles ExitMenuItem.Click
        End
    End Sub
    ''' <summary>
    ''' The main window is hidden rather than closed, because closing it would run Window_Closed and
    ''' end the process.
    ''' </summary>
    Private Sub AddNewPassItem_Click(sender As System.Object, e As RoutedEventArgs) Handles AddNewPassItem.Click
        Dim pass As New NewPassword()
        pass.Show()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Removes the selected entry from all four files and then from the list, which keeps the
    ''' line-to-item alignment the other methods depend on.
    ''' </summary>
    Sub DeleteSelected()
        If ListBox1.SelectedIndex = -1 Or Not File.Exists("C:\ProgramData\SVDPW\SSN.dorveren") Then Exit Sub
        CambiarLinea("C:\ProgramData\SVDPW\SSN.dorveren", Nothing)
        CambiarLinea("C:\ProgramData\SVDPW\SSU.dorveren", Nothing)
        CambiarLinea("C:\ProgramData\SVDPW\SSP.dorveren", Nothing)
        CambiarLinea("C:\ProgramData\SVDPW\SSD.dorveren", Nothing)
        ' This must come after the CambiarLinea calls, because they read SelectedIndex to find the
        ' line and removing the item changes the selection.
        ListBox1.Items.RemoveAt(ListBox1.SelectedIndex)

    End Sub
    ' Sets line SelectedIndex of the file to linea, or removes that line when linea is Nothing.
    Sub CambiarLinea(ByVal archivo As String, ByVal linea As String)
        ' The whole file is read into a list, changed at one index, and written back, so each call
        ' rewrites the entire file.
        Dim lineas As List(Of String) = ConvertirStringArrayAList(File.ReadAllLines(archivo))
        If linea Is Nothing Then
            ' The index comes from the list box rather than a parameter, so an entry whose file
            ' has fewer lines than the list makes RemoveAt throw.
            lineas.RemoveAt(ListBox1.SelectedIndex)
        Else
            lineas(ListBox1.SelectedIndex) = linea
        End If
        File.WriteAllLines(archivo, lineas)
    End Sub
    Private Sub AboutMenuItem_Click(sender As System.Object, e As RoutedEventArgs) Handles AboutMenuItem.Click
        Me.Hide()
        Dim adw As New AcercaDe()
        adw.Show()
    End Sub
    Private Sub DeleteSelectedMenu_Click(sender As System.Object, e As RoutedEventArgs) Handles DeleteSelectedMenu.Click
        DeleteSelected()
    End Sub

    Private Sub ChangePassword_Click(sender As System.Object, e As RoutedEventArgs) Handles ChangePassword.Click
        Me.Hide()
        Dim cmp As New ChangeMasterPassword()
        cmp.Show()
    End Sub
    Private Sub Button2_Click(sender As System.Object, e As RoutedEventArgs) Handles Button2.Click
        End
    End Sub
#End Region
    ''' <summary>
    ''' Copies the array into a list in order so CambiarLinea can remove items; an empty array gives
    ''' an empty list.
    ''' </summary>
    Function ConvertirStringArrayAList(ByVal stringname As String()) As List(Of String)
        Dim list_name As New List(Of String)
        Dim item As String
        For Each item In stringname
            list_name.Add(item)
        Next
        Return list_name
    End Function
    ''' <summary>
    ''' Decrypts each Base64 line in order and returns the texts in the same order; the decryptor is
    ''' rebuilt for every line, so no state carries over between lines.
    ''' </summary>
    Function DesencriptarLista(ByVal lista As List(Of String)) As List(Of String)
        Dim textos As New List(Of String)
        For Each a As String In lista
            Dim byteBuff As Byte()
            DES.Key = Hash.ComputeHash(System.Text.Encoding.ASCII.GetBytes(Contraseña))
            DES.Mode = CipherMode.ECB
            Dim desencriptador As ICryptoTransform = DES.CreateDecryptor
            byteBuff = Convert.FromBase64String(a)
            textos.Add(System.Text.Encoding.UTF8.GetString(desencriptador.TransformFinalBlock(byteBuff, 0, byteBuff.Length)))
        Next a
        Return textos
    End Function
    ''' <summary>
    ''' Shared counterpart of the decrypt paths: it derives the same key from the same constant,
    ''' uses ECB, encrypts the UTF-8 bytes and returns Base64 text; an 8-byte text pads to 16 bytes,
    ''' giving 24 characters.
    ''' </summary>
    Friend Shared Function Encriptar(ByVal texto As String) As String
        Dim tripleDES As New TripleDESCryptoServiceProvider
        Dim md5 As New MD5CryptoServiceProvider
        tripleDES.Key = md5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(Contraseña))
        tripleDES.Mode = CipherMode.ECB
        Dim encriptador As ICryptoTransform = tripleDES.CreateEncryptor
        Dim byteBuff As Byte() = System.Text.Encoding.UTF8.GetBytes(texto)
        Return Convert.ToBase64String(encriptador.TransformFinalBlock(byteBuff, 0, byteBuff.Length))
    End Function
    ''' <summary>
    ''' Reloads all four files on each selection change, so the boxes always show what is on disk
    ''' rather than earlier unsaved edits.
    ''' </summary>
    Private Sub ListBox1_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBox1.SelectionChanged
        On Error Resume Next
        Dim nombres As List(Of String) = ConvertirStringArrayAList(File.ReadAllLines("C:\ProgramData\SVDPW\SSN.dorveren"))
        Dim usuarios As List(Of String) = ConvertirStringArrayAList(File.ReadAllLines("C:\ProgramData\SVDPW\SSU.dorveren"))
        Dim passwords As List(Of String) = ConvertirStringArrayAList(File.ReadAllLines("C:\ProgramData\SVDPW\SSP.dorveren"))
        Dim notes As List(Of String) = ConvertirStringArrayAList(File.ReadAllLines("C:\ProgramData\SVDPW\SSD.dorveren"))


        ' Each list is fully decrypted before it is indexed; when the selection is -1 the lookup
        ' fails, and On Error Resume Next moves past it, leaving that box unchanged.
        TextBox1.Text = DesencriptarLista(nombres)(ListBox1.SelectedIndex)
        TextBox2.Text = DesencriptarLista(usuarios)(ListBox1.SelectedIndex)
        TextBox3.Text = DesencriptarLista(passwords)(ListBox1.SelectedIndex)
        TextBox4.Text = DesencriptarLista(notes)(ListBox1.SelectedIndex)
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As RoutedEventArgs) Handles Button1.Click
        Dim pass As New NewPassword()
        pass.Show()
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Re-encrypts the four boxes and overwrites the selected line in each file, in the same file
    ''' order that DeleteSelected uses.
    ''' </summary>
    Sub Guardar()
        If ListBox1.SelectedIndex = -1 Or Not File.Exists("C:\ProgramData\SVDPW\SSN.dorveren") Then Exit Sub
        CambiarLinea("C:\ProgramData\SVDPW\SSN.dorveren", Encriptar(TextBox1.Text))
        CambiarLinea("C:\ProgramData\SVDPW\SSU.dorveren", Encriptar(TextBox2.Text))
        CambiarLinea("C:\ProgramData\SVDPW\SSP.dorveren", Encriptar(TextBox3.Text))
        CambiarLinea("C:\ProgramData\SVDPW\SSD.dorveren", Encriptar(TextBox4.Text))
    End Sub
    Private Sub Button3_Click(sender As System.Object, e As RoutedEventArgs) Handles Button3.Click
        Guardar()
        Guardado = True
        ' The save button stays hidden until the next keystroke in any box shows it again.
        Button3.Visibility = Windows.Visibility.Hidden
    End Sub

    ''' <summary>
    ''' Any key press, including navigation keys, counts as an edit and marks the entry unsaved.
    ''' </summary>
    Private Sub TextBox1_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox1.KeyDown
        Button3.Visibility = Windows.Visibility.Visible
        Guardado = False
    End Sub

    Private Sub TextBox2_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox2.KeyDown
        Button3.Visibility = Windows.Visibility.Visible
        Guardado = False
    End Sub

    Private Sub TextBox3_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox3.KeyDown
        Button3.Visibility = Windows.Visibility.Visible
        Guardado = False
    End Sub

    Private Sub TextBox4_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles TextBox4.KeyDown
        Button3.Visibility = Windows.Visibility.Visible
        Guardado = False
    End Sub

    ''' <summary>
    ''' Every path ends the process; when there are unsaved edits, answering Yes writes them through
    ''' Guardar first.
    ''' </summary>
    Private Sub Window_Closed(sender As System.Object, e As System.EventArgs) Handles Me.Closed
        If Guardado = True Then
            End
        Else
            Dim result As MsgBoxResult = MsgBox("Do you want to save the changes of the text?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, ":P")
            If result = MsgBoxResult.Yes Then
                Guardar()
                End
            Else
                End
            End If
        End If

    End Sub

    ''' <summary>
    ''' Opens a fixed web address through the shell, which usually starts the default browser.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Button4.Click
        Process.Start("http://www.downloads.example")
    End Sub
End Class
