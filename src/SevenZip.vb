' Keeps ribbon controls in step with flag keys under the current user's SOFTWARE registry hive. On
' load, the two toggle buttons take their state from whether their keys exist, and each toggle
' click creates or deletes its key. The presence of an Options\Winrar key picks the compression
' button's image, both at load and after the settings dialog closes. The other buttons open the
' about box, the settings dialog, or a form together with a support web page.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools.Ribbon
Imports System.Management


Public Class SevenZip
    Dim SecondForm As Boolean = True
    Dim Dialog As Boolean = True
    Private Sub Ribbon1_Load(sender As Object, e As RibbonUIEventArgs) Handles MyBase.Load
        'Обновление состояния ribbon-панели при ее создании
        'Проверка есть ли галочка "Опции/Шифр/Подписи"
        If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW") Is Nothing Then
            ToggleButton2.Checked = False
        Else
            ToggleButton2.Checked = True
        End If
        If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Outlook") Is Nothing Then
            ToggleButton1.Checked = False
        Else
            ToggleButton1.Checked = True
        End If
        Dim Lang As Boolean
        ' GetValue returns Nothing when the key or value is absent, and Nothing converts to False;
        ' a nonzero value hides Button3.
        Lang = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\FM", "Color", Nothing)
        If Lang Then
            Button3.Visible = False
        End If

        If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Winrar") IsNot Nothing Then
            Me.ToggleButton1.Image = My.Resources.Resource1._7zipRar
        End If
    End Sub
  

    Private Sub ToggleButton1_Click(sender As Object, e As RibbonControlEventArgs) Handles ToggleButton1.Click
        'Кнопка "Сжатие" флаг в реестр
        Try
            If ToggleButton1.Checked = True Then
                ' Close releases the handle that CreateSubKey opens, and the key itself stays
                ' behind as the on flag.
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\7-Zip\Outlook").Close()

            Else

                ' DeleteSubKey throws if the key is already gone, and the empty Catch discards
                ' that and any other error.
                My.Computer.Registry.CurrentUser.DeleteSubKey("SOFTWARE\7-Zip\Outlook")

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ToggleButton2_Click(sender As Object, e As RibbonControlEventArgs) Handles ToggleButton2.Click
        'Кнопка "Шифр" флаг в реестр
        Try
            If ToggleButton2.Checked = True Then
                My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\7-Zip\Options\PSW").Close()

            Else

                My.Computer.Registry.CurrentUser.DeleteSubKey("SOFTWARE\7-Zip\Options\PSW")

            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As RibbonControlEventArgs) Handles Button1.Click
        If SecondForm = True Then
            Dim AboutBox As New AboutBox1
            Try
                ' Finally disposes the modal form even if ShowDialog throws.
                AboutBox.ShowDialog()
            Finally
                AboutBox.Dispose()
            End Try
        End If


    End Sub

    Private Sub Button2_Click(sender As Object, e As RibbonControlEventArgs) Handles Button2.Click
        If Dialog = True Then
            Dim MyDialog As New Dialog1
            Try
                MyDialog.ShowDialog()
                ' Checked again after the dialog closes, setting either image, whereas Load only
                ' ever switches to the Rar image.
                If My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Winrar") IsNot Nothing Then
                    Me.ToggleButton1.Image = My.Resources.Resource1._7zipRar
                Else
                    Me.ToggleButton1.Image = My.Resources.Resource1._7zipAr
                End If
            Finally
                MyDialog.Dispose()
            End Try
        End If

    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As Microsoft.Office.Tools.Ribbon.RibbonControlEventArgs) Handles Button3.Click


        Dim Form As New Form1
        ' Show is modeless, so the browser opens at once while the form stays open.
        Form.Show()
        System.Diagnostics.Process.Start("http://www.addin-support.example/contact.html")

    End Sub

End Class
