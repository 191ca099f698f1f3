''' <summary>
''' Fills an about dialog from the assembly's metadata when the form loads. The OK button closes it,
''' and clicking the logo opens a web page in the default handler. The company label shows a licence
''' number read from a per-user registry value, but only when that value is nonzero.
''' </summary>
Public NotInheritable Class AboutBox1

    Private Sub AboutBox1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Вывести заголовок формы, используя сведения о сборке приложения.
        Dim ApplicationTitle As String
        ' An empty assembly title falls back to the assembly name with any extension removed.
        If My.Application.Info.Title <> "" Then
            ApplicationTitle = My.Application.Info.Title
        Else
            ApplicationTitle = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        Me.Text = String.Format("О программе {0}", ApplicationTitle)
        ' Инициализация всего текста, выводимого в окне "О программе", по сведениям о сборке.
        LabelProductName.Text = My.Application.Info.ProductName
        LabelVersion.Text = String.Format("Версия {0}", My.Application.Info.Version.ToString)
        LabelCopyright.Text = My.Application.Info.Copyright
        TextBoxDescription.Text = My.Application.Info.Description
        Dim key As String = CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\FM", _
 "Color", Nothing))
        ' A missing registry value becomes Nothing, which converts to zero, so the company name is
        ' shown. Any other numeric value is shown after the licence prefix.
        If CDbl(key) <> 0 Then
            LabelCompanyName.Text = "Лицензия № " + key
        Else
            LabelCompanyName.Text = My.Application.Info.CompanyName
        End If
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Me.Close()
    End Sub

    Private Sub LogoPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LogoPictureBox.Click
        Process.Start("http://www.product-site.example")
    End Sub

End Class
