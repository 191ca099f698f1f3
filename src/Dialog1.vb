''' <summary>
''' Edits the add-in settings kept under HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options, and offers
''' buttons that run MailSeparator's folder operations. On load, each check box in Flags is ticked
''' when the subkey named by its Tag exists. Each text box in Fields shows the string value named by
''' its Tag, or empty text when that value is missing; when MailSeparator.RU is 0, FullCheckBox and
''' SigCheckBox are then locked ticked. OK writes that state back: ticked boxes create their subkeys
''' and unticked ones delete them without failing when absent, so with RU at 0, OK always creates
''' those two subkeys. The four action buttons call MailSeparator at once, neither saving nor
''' closing, while Cancel closes without writing. Flags must hold only check boxes, since its loops
''' cast every control, while Fields may hold other controls too.
''' </summary>
Public Class Dialog1
    ' Флажок - подраздел раздела Options, поле - его значение; имя в свойстве Tag.
    Private Const Options As String = "SOFTWARE\7-Zip\Options"

    Private Sub Dialog1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each Box As System.Windows.Forms.CheckBox In Flags.Controls
            Box.Checked = My.Computer.Registry.CurrentUser.OpenSubKey(Options & "\" & Box.Tag) IsNot Nothing
        Next
        For Each Field As System.Windows.Forms.TextBox In Fields.Controls.OfType(Of System.Windows.Forms.TextBox)()
            Field.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\" & Options, Field.Tag, "")
        Next
        ' Без регистрации каждый файл в отдельный архив и отключение подписи о программе недоступны.
        If MailSeparator.RU = 0 Then
            For Each Box In {FullCheckBox, SigCheckBox}
                Box.Checked = True
                Box.Enabled = False
            Next
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        For Each Box As System.Windows.Forms.CheckBox In Flags.Controls
            If Box.Checked Then
                My.Computer.Registry.CurrentUser.CreateSubKey(Options & "\" & Box.Tag)
            Else
                My.Computer.Registry.CurrentUser.DeleteSubKey(Options & "\" & Box.Tag, False)
            End If
        Next
        ' Пустое поле удаляет значение: настройка снова не задана.
        For Each Field As System.Windows.Forms.TextBox In Fields.Controls.OfType(Of System.Windows.Forms.TextBox)()
            If Field.Text = "" Then
                My.Computer.Registry.CurrentUser.CreateSubKey(Options).DeleteValue(Field.Tag, False)
            Else
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\" & Options, Field.Tag, Field.Text)
            End If
        Next
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PackButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PackButton.Click
        MailSeparator.PackFolderWith7Zip()
    End Sub

    Private Sub PackRarButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PackRarButton.Click
        MailSeparator.PackFolderWithWinRar()
    End Sub

    Private Sub DeleteButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteButton.Click
        MailSeparator.DeleteFolderAttachments()
    End Sub

    Private Sub CalendarButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CalendarButton.Click
        MailSeparator.DeleteCalendarDuplicates()
    End Sub

End Class
