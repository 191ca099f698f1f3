''' <summary>
''' Takes a numeric registration key for the serial number that SecurityManager reports, which the
''' label shows on load. The register button parses the text as a Long and asks CheckKey. Only an
''' accepted key is stored, as text, in the Color value of HKEY_CURRENT_USER\SOFTWARE\7-Zip\FM,
''' after which the form closes; a rejected key leaves it open.
''' </summary>
Public Class Form1
    Private ReadOnly Security As New SecurityManager()

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SerialLabel.Text = "Серийный номер: " & Security.GetSerial()
    End Sub

    Private Sub RegisterButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterButton.Click
        Dim Key As Long
        Dim Accepted As Boolean = False
        Try
            Key = CLng(KeyTextBox.Text)
            Accepted = Security.CheckKey(Key)
        Catch ex As Exception
            ' Не число, или CheckKey переполняется при серийном номере 0: ключ не принят.
        End Try
        If Accepted Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\FM", "Color", CStr(Key))
            MsgBox("Программа зарегистрирована!" & vbCrLf & "Лицензия вступит в силу после перезапуска Outlook.", MsgBoxStyle.Information, "Регистрация")
            Me.Close()
        Else
            MsgBox("Неверный ключ! Программа не зарегистрирована.", MsgBoxStyle.Exclamation, "Регистрация")
        End If
    End Sub

End Class
