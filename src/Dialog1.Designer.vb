<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dialog1
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    ' Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    ' Для ее изменения используйте конструктор форм Windows Form.  
    ' Не изменяйте ее с помощью редактора исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.Flags = New System.Windows.Forms.FlowLayoutPanel()
        Me.Fields = New System.Windows.Forms.TableLayoutPanel()
        Me.Actions = New System.Windows.Forms.FlowLayoutPanel()
        Me.Answer = New System.Windows.Forms.FlowLayoutPanel()
        Me.WinrarCheckBox = New System.Windows.Forms.CheckBox()
        Me.FullCheckBox = New System.Windows.Forms.CheckBox()
        Me.RarCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReqCheckBox = New System.Windows.Forms.CheckBox()
        Me.AsCheckBox = New System.Windows.Forms.CheckBox()
        Me.SubCheckBox = New System.Windows.Forms.CheckBox()
        Me.SigCheckBox = New System.Windows.Forms.CheckBox()
        Me.GreetCheckBox = New System.Windows.Forms.CheckBox()
        Me.HtCheckBox = New System.Windows.Forms.CheckBox()
        Me.SizeLabel = New System.Windows.Forms.Label()
        Me.SizeTextBox = New System.Windows.Forms.TextBox()
        Me.PwdLabel = New System.Windows.Forms.Label()
        Me.PwdTextBox = New System.Windows.Forms.TextBox()
        Me.NameLabel = New System.Windows.Forms.Label()
        Me.NameTextBox = New System.Windows.Forms.TextBox()
        Me.DateLabel = New System.Windows.Forms.Label()
        Me.DateTextBox = New System.Windows.Forms.TextBox()
        Me.UsLabel = New System.Windows.Forms.Label()
        Me.UsTextBox = New System.Windows.Forms.TextBox()
        Me.UtroLabel = New System.Windows.Forms.Label()
        Me.UtroTextBox = New System.Windows.Forms.TextBox()
        Me.DenLabel = New System.Windows.Forms.Label()
        Me.DenTextBox = New System.Windows.Forms.TextBox()
        Me.VecherLabel = New System.Windows.Forms.Label()
        Me.VecherTextBox = New System.Windows.Forms.TextBox()
        Me.PackButton = New System.Windows.Forms.Button()
        Me.PackRarButton = New System.Windows.Forms.Button()
        Me.DeleteButton = New System.Windows.Forms.Button()
        Me.CalendarButton = New System.Windows.Forms.Button()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.LayoutPanel.SuspendLayout()
        Me.Flags.SuspendLayout()
        Me.Fields.SuspendLayout()
        Me.Actions.SuspendLayout()
        Me.Answer.SuspendLayout()
        Me.SuspendLayout()
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.Controls.Add(Me.Flags)
        Me.LayoutPanel.Controls.Add(Me.Fields)
        Me.LayoutPanel.Controls.Add(Me.Actions)
        Me.LayoutPanel.Controls.Add(Me.Answer)
        Me.LayoutPanel.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.LayoutPanel.Name = "LayoutPanel"
        '
        'Flags
        '
        Me.Flags.AutoSize = True
        Me.Flags.Controls.Add(Me.WinrarCheckBox)
        Me.Flags.Controls.Add(Me.FullCheckBox)
        Me.Flags.Controls.Add(Me.RarCheckBox)
        Me.Flags.Controls.Add(Me.ReqCheckBox)
        Me.Flags.Controls.Add(Me.AsCheckBox)
        Me.Flags.Controls.Add(Me.SubCheckBox)
        Me.Flags.Controls.Add(Me.SigCheckBox)
        Me.Flags.Controls.Add(Me.GreetCheckBox)
        Me.Flags.Controls.Add(Me.HtCheckBox)
        Me.Flags.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.Flags.Name = "Flags"
        '
        'WinrarCheckBox
        '
        Me.WinrarCheckBox.AutoSize = True
        Me.WinrarCheckBox.Name = "WinrarCheckBox"
        Me.WinrarCheckBox.Tag = "Winrar"
        Me.WinrarCheckBox.Text = "Сжимать WinRAR вместо 7-Zip"
        '
        'FullCheckBox
        '
        Me.FullCheckBox.AutoSize = True
        Me.FullCheckBox.Name = "FullCheckBox"
        Me.FullCheckBox.Tag = "Full"
        Me.FullCheckBox.Text = "Все вложения в один архив"
        '
        'RarCheckBox
        '
        Me.RarCheckBox.AutoSize = True
        Me.RarCheckBox.Name = "RarCheckBox"
        Me.RarCheckBox.Tag = "rar"
        Me.RarCheckBox.Text = "Не сжимать файлы, которые уже являются архивами"
        '
        'ReqCheckBox
        '
        Me.ReqCheckBox.AutoSize = True
        Me.ReqCheckBox.Name = "ReqCheckBox"
        Me.ReqCheckBox.Tag = "Req"
        Me.ReqCheckBox.Text = "Запрашивать уведомления о прочтении и доставке"
        '
        'AsCheckBox
        '
        Me.AsCheckBox.AutoSize = True
        Me.AsCheckBox.Name = "AsCheckBox"
        Me.AsCheckBox.Tag = "As"
        Me.AsCheckBox.Text = "Проверять, подписано ли письмо"
        '
        'SubCheckBox
        '
        Me.SubCheckBox.AutoSize = True
        Me.SubCheckBox.Name = "SubCheckBox"
        Me.SubCheckBox.Tag = "Sub"
        Me.SubCheckBox.Text = "Тема письма из имён вложений, если она пуста"
        '
        'SigCheckBox
        '
        Me.SigCheckBox.AutoSize = True
        Me.SigCheckBox.Name = "SigCheckBox"
        Me.SigCheckBox.Tag = "Sig"
        Me.SigCheckBox.Text = "Добавлять подпись о программе"
        '
        'GreetCheckBox
        '
        Me.GreetCheckBox.AutoSize = True
        Me.GreetCheckBox.Name = "GreetCheckBox"
        Me.GreetCheckBox.Tag = "Greet"
        Me.GreetCheckBox.Text = "Приветствие по времени суток"
        '
        'HtCheckBox
        '
        Me.HtCheckBox.AutoSize = True
        Me.HtCheckBox.Name = "HtCheckBox"
        Me.HtCheckBox.Tag = "Ht"
        Me.HtCheckBox.Text = "Преобразовывать выбранные текстовые письма в HTML"
        '
        'Fields
        '
        Me.Fields.AutoSize = True
        Me.Fields.ColumnCount = 2
        Me.Fields.Controls.Add(Me.SizeLabel, 0, 0)
        Me.Fields.Controls.Add(Me.SizeTextBox, 1, 0)
        Me.Fields.Controls.Add(Me.PwdLabel, 0, 1)
        Me.Fields.Controls.Add(Me.PwdTextBox, 1, 1)
        Me.Fields.Controls.Add(Me.NameLabel, 0, 2)
        Me.Fields.Controls.Add(Me.NameTextBox, 1, 2)
        Me.Fields.Controls.Add(Me.DateLabel, 0, 3)
        Me.Fields.Controls.Add(Me.DateTextBox, 1, 3)
        Me.Fields.Controls.Add(Me.UsLabel, 0, 4)
        Me.Fields.Controls.Add(Me.UsTextBox, 1, 4)
        Me.Fields.Controls.Add(Me.UtroLabel, 0, 5)
        Me.Fields.Controls.Add(Me.UtroTextBox, 1, 5)
        Me.Fields.Controls.Add(Me.DenLabel, 0, 6)
        Me.Fields.Controls.Add(Me.DenTextBox, 1, 6)
        Me.Fields.Controls.Add(Me.VecherLabel, 0, 7)
        Me.Fields.Controls.Add(Me.VecherTextBox, 1, 7)
        Me.Fields.Name = "Fields"
        Me.Fields.RowCount = 8
        '
        'SizeLabel
        '
        Me.SizeLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.SizeLabel.AutoSize = True
        Me.SizeLabel.Name = "SizeLabel"
        Me.SizeLabel.Text = "Наименьший размер вложения для сжатия, КБ"
        '
        'SizeTextBox
        '
        Me.SizeTextBox.Name = "SizeTextBox"
        Me.SizeTextBox.Size = New System.Drawing.Size(200, 20)
        Me.SizeTextBox.Tag = "Size"
        '
        'PwdLabel
        '
        Me.PwdLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.PwdLabel.AutoSize = True
        Me.PwdLabel.Name = "PwdLabel"
        Me.PwdLabel.Text = "Пароль архива"
        '
        'PwdTextBox
        '
        Me.PwdTextBox.Name = "PwdTextBox"
        Me.PwdTextBox.Size = New System.Drawing.Size(200, 20)
        Me.PwdTextBox.Tag = "Pwd"
        '
        'NameLabel
        '
        Me.NameLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.NameLabel.AutoSize = True
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.Text = "Имя общего архива"
        '
        'NameTextBox
        '
        Me.NameTextBox.Name = "NameTextBox"
        Me.NameTextBox.Size = New System.Drawing.Size(200, 20)
        Me.NameTextBox.Tag = "Name"
        '
        'DateLabel
        '
        Me.DateLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DateLabel.AutoSize = True
        Me.DateLabel.Name = "DateLabel"
        Me.DateLabel.Text = "Формат даты в имени архива"
        '
        'DateTextBox
        '
        Me.DateTextBox.Name = "DateTextBox"
        Me.DateTextBox.Size = New System.Drawing.Size(200, 20)
        Me.DateTextBox.Tag = "Date"
        '
        'UsLabel
        '
        Me.UsLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.UsLabel.AutoSize = True
        Me.UsLabel.Name = "UsLabel"
        Me.UsLabel.Text = "Имя подписи"
        '
        'UsTextBox
        '
        Me.UsTextBox.Name = "UsTextBox"
        Me.UsTextBox.Size = New System.Drawing.Size(200, 20)
        Me.UsTextBox.Tag = "Us"
        '
        'UtroLabel
        '
        Me.UtroLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.UtroLabel.AutoSize = True
        Me.UtroLabel.Name = "UtroLabel"
        Me.UtroLabel.Text = "Утреннее приветствие"
        '
        'UtroTextBox
        '
        Me.UtroTextBox.Name = "UtroTextBox"
        Me.UtroTextBox.Size = New System.Drawing.Size(200, 20)
        Me.UtroTextBox.Tag = "Utro"
        '
        'DenLabel
        '
        Me.DenLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DenLabel.AutoSize = True
        Me.DenLabel.Name = "DenLabel"
        Me.DenLabel.Text = "Дневное приветствие"
        '
        'DenTextBox
        '
        Me.DenTextBox.Name = "DenTextBox"
        Me.DenTextBox.Size = New System.Drawing.Size(200, 20)
        Me.DenTextBox.Tag = "Den"
        '
        'VecherLabel
        '
        Me.VecherLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.VecherLabel.AutoSize = True
        Me.VecherLabel.Name = "VecherLabel"
        Me.VecherLabel.Text = "Вечернее приветствие"
        '
        'VecherTextBox
        '
        Me.VecherTextBox.Name = "VecherTextBox"
        Me.VecherTextBox.Size = New System.Drawing.Size(200, 20)
        Me.VecherTextBox.Tag = "Vecher"
        '
        'Actions
        '
        Me.Actions.AutoSize = True
        Me.Actions.Controls.Add(Me.PackButton)
        Me.Actions.Controls.Add(Me.PackRarButton)
        Me.Actions.Controls.Add(Me.DeleteButton)
        Me.Actions.Controls.Add(Me.CalendarButton)
        Me.Actions.Name = "Actions"
        '
        'PackButton
        '
        Me.PackButton.AutoSize = True
        Me.PackButton.Name = "PackButton"
        Me.PackButton.Text = "Сжать вложения папки 7-Zip"
        '
        'PackRarButton
        '
        Me.PackRarButton.AutoSize = True
        Me.PackRarButton.Name = "PackRarButton"
        Me.PackRarButton.Text = "Сжать вложения папки WinRAR"
        '
        'DeleteButton
        '
        Me.DeleteButton.AutoSize = True
        Me.DeleteButton.Name = "DeleteButton"
        Me.DeleteButton.Text = "Удалить вложения папки"
        '
        'CalendarButton
        '
        Me.CalendarButton.AutoSize = True
        Me.CalendarButton.Name = "CalendarButton"
        Me.CalendarButton.Text = "Удалить дубликаты календаря"
        '
        'Answer
        '
        Me.Answer.AutoSize = True
        Me.Answer.Controls.Add(Me.OK_Button)
        Me.Answer.Controls.Add(Me.Cancel_Button)
        Me.Answer.Name = "Answer"
        '
        'OK_Button
        '
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Text = "ОК"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Text = "Отмена"
        '
        'Dialog1
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.LayoutPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dialog1"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Опции"
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.Flags.ResumeLayout(False)
        Me.Flags.PerformLayout()
        Me.Fields.ResumeLayout(False)
        Me.Fields.PerformLayout()
        Me.Actions.ResumeLayout(False)
        Me.Actions.PerformLayout()
        Me.Answer.ResumeLayout(False)
        Me.Answer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Flags As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Fields As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Actions As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents Answer As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents WinrarCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FullCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RarCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ReqCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SubCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SigCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GreetCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HtCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents SizeLabel As System.Windows.Forms.Label
    Friend WithEvents SizeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PwdLabel As System.Windows.Forms.Label
    Friend WithEvents PwdTextBox As System.Windows.Forms.TextBox
    Friend WithEvents NameLabel As System.Windows.Forms.Label
    Friend WithEvents NameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DateLabel As System.Windows.Forms.Label
    Friend WithEvents DateTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UsLabel As System.Windows.Forms.Label
    Friend WithEvents UsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents UtroLabel As System.Windows.Forms.Label
    Friend WithEvents UtroTextBox As System.Windows.Forms.TextBox
    Friend WithEvents DenLabel As System.Windows.Forms.Label
    Friend WithEvents DenTextBox As System.Windows.Forms.TextBox
    Friend WithEvents VecherLabel As System.Windows.Forms.Label
    Friend WithEvents VecherTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PackButton As System.Windows.Forms.Button
    Friend WithEvents PackRarButton As System.Windows.Forms.Button
    Friend WithEvents DeleteButton As System.Windows.Forms.Button
    Friend WithEvents CalendarButton As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
