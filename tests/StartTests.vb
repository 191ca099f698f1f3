Imports System.IO
Imports Xunit

''' <summary>The add-in started as Outlook starts it: its ribbon, its options, about box and registration form.</summary>
Public Class StartTests

    ''' <summary>
    ''' The same Outlook object is reused for all three runs, so keys written by clicks in one run
    ''' are what the next run reads at start.
    ''' </summary>
    <Fact>
    Public Sub RibbonShowsTheTabAndItsTogglesKeepTheirKeys()
        Dim outlook As New Outlook()
        ' The ribbon is listed before the clicks run, so this first listing shows both toggles
        ' unchecked even though the same run then checks them.
        Dim first = outlook.Run("ribbon", "click Сжатие", "click Шифр")
        Assert.Contains("tab 7-zip" & vbLf & " group Параметры" & vbLf &
                        "  Сжатие: checked=False, visible=True, image=00A000" & vbLf &
                        "  Шифр: checked=False, visible=True, image=0000C0" & vbLf &
                        "  Опции: visible=True, image=C0C000" & vbLf &
                        "  Инфо: visible=True, image=00C0C0" & vbLf &
                        "  Регистрация: visible=True, image=C000C0", first)
        Assert.Contains("clicked Сжатие: checked=True", first)
        ' A new start reads the keys that the clicks made, and a click takes its key away again.
        Dim second = outlook.Run("ribbon", "click Шифр")
        Assert.Contains("Сжатие: checked=True", second)
        Assert.Contains("Шифр: checked=True", second)
        ' This third run only lists the ribbon, and Шифр is unchecked here because the click in
        ' the second run removed the key that the first run had written.
        Assert.Contains("Шифр: checked=False", outlook.Run("ribbon"))
    End Sub

    <Fact>
    Public Sub NewUserPacksAnAttachmentOnSend()
        Dim outlook As New Outlook()
        outlook.MakeFile("report.doc", 5000)
        ' The typed name Отчёты becomes the archive name, so the sent attachment must read
        ' Отчёты.7z.
        Dim output = outlook.Run("click Сжатие", "click Опции", "type NameTextBox|Отчёты", "press ОК",
                                 "compose anna@example.org|Отчёт", "attach report.doc", "send", "folder Sent Items", "list", "save out")
        ' For a new user with nothing stored, the one-archive option is already checked and
        ' locked.
        Assert.Contains("[x] Все вложения в один архив (locked)", output)
        Assert.Contains("- Отчёт | to anna@example.org | html | ", output)
        Assert.Contains("attachments: Отчёты.7z (", output)
        ' The archiver itself lists the saved archive: " 5000 " is the size that MakeFile gave
        ' report.doc, and exit 0 shows the listing succeeded.
        Dim listing = outlook.SevenZip("l out/Отчёты.7z")
        Assert.Contains(" 5000 ", listing)
        Assert.Contains("report.doc", listing)
        Assert.EndsWith("exit 0", listing)
    End Sub

    <Fact>
    Public Sub OptionsAreLoadedAndOnlyOkWritesThem()
        ' These seeded entries are what the first dialog must load: Req checked, Name Архив and
        ' Size 5.
        Dim outlook As New Outlook("Options\Req", "Options\Name=Архив", "Options\Size=5")
        Dim output = outlook.Run("click Опции", "press Сжимать WinRAR вместо 7-Zip", "press Запрашивать уведомления о прочтении и доставке",
                                 "type PwdTextBox|секрет", "type NameTextBox|", "press Все вложения в один архив", "press ОК", "ribbon",
                                 "click Опции", "press Проверять, подписано ли письмо", "type UsTextBox|Иван", "press Отмена",
                                 "click Опции", "press Отмена")
        Assert.Contains("  [x] Запрашивать уведомления о прочтении и доставке" & vbLf, output)
        Assert.Contains("  NameTextBox: Архив" & vbLf, output)
        ' Pressing the locked box raises an exception that is printed into the output, and the
        ' commands after it still run.
        Assert.Contains("error: InvalidOperationException: Все вложения в один архив is locked", output)
        ' The ribbon listed after OK already shows a different Сжатие image from the new user's
        ' 00A000, following the WinRAR choice that OK saved.
        Assert.Contains("Сжатие: checked=False, visible=True, image=A00000", output)
        ' The last Опции window belongs to the third opening, so it shows only what the first OK
        ' saved; the Проверять and Иван changes were cancelled.
        Dim reopened = output.Substring(output.LastIndexOf("window Опции"))
        Assert.Contains("  [x] Сжимать WinRAR вместо 7-Zip" & vbLf, reopened)
        Assert.Contains("  [ ] Запрашивать уведомления о прочтении и доставке" & vbLf, reopened)
        Assert.Contains("  [x] Все вложения в один архив (locked)" & vbLf, reopened)
        Assert.Contains("  [x] Добавлять подпись о программе (locked)" & vbLf, reopened)
        Assert.Contains("  [ ] Проверять, подписано ли письмо" & vbLf, reopened)
        Assert.Contains("  SizeTextBox: 5" & vbLf & "  PwdLabel: Пароль архива" & vbLf & "  PwdTextBox: секрет" & vbLf & "  NameLabel", reopened)
        ' Neither text box gets a line here: the name was saved empty and the user text was
        ' cancelled.
        Assert.DoesNotContain("NameTextBox", reopened)
        Assert.DoesNotContain("UsTextBox", reopened)
        ' The next start shows WinRAR's image, and the dialog that switches WinRAR off brings 7-Zip's back.
        Dim switched = outlook.Run("ribbon", "click Опции", "press Сжимать WinRAR вместо 7-Zip", "press ОК", "ribbon").Split({"clicked Опции"}, StringSplitOptions.None)
        Assert.Contains("Сжатие: checked=False, visible=True, image=A00000", switched(0))
        Assert.Contains("Сжатие: checked=False, visible=True, image=00A000", switched(1))
    End Sub

    <Fact>
    Public Sub AboutBoxShowsTheAddInAndItsLogoOpensTheSite()
        Dim outlook As New Outlook()
        ' Pressing the logo opens the site, which Browsed then reports.
        Dim output = outlook.Run("click Инфо", "press LogoPictureBox", "press OKButton")
        Assert.Contains("window О программе 7-zip Outlook" & vbLf & "  LabelProductName: 7-zip Outlook" & vbLf & "  LabelVersion: Версия 1.0.0.0" & vbLf &
                        "  LabelCopyright: Copyright © 2026" & vbLf & "  LabelCompanyName: 7-zip Outlook" & vbLf & "  TextBoxDescription: Сжатие и шифрование", output)
        Assert.Equal("http://www.product-site.example", outlook.Browsed())
        ' A stored key is shown as the licence number, and the registration button is hidden.
        Dim registered = New Outlook("FM\Color=123456").Run("ribbon", "click Инфо", "key Escape")
        Assert.Contains("Регистрация: visible=False", registered)
        Assert.Contains("  LabelCompanyName: Лицензия № 123456", registered)
        ' OK and Esc close it.
        For Each closed In {output, registered}
            Assert.Contains("clicked Инфо", closed)
        Next
    End Sub

    <Fact>
    Public Sub RegistrationRefusesAKeyThatDoesNotFit()
        Dim outlook As New Outlook()
        ' Each run tries twice: once with no key and once with 12345 confirmed by Enter, each
        ' refusal closed with OK.
        Dim commands = {"click Регистрация", "press Зарегистрировать", "press OK", "type KeyTextBox|12345", "key Enter", "press OK"}
        ' With no BIOS version the serial is 0 and CheckKey overflows; with one, CheckKey answers. The serial counts
        ' digits and the letters A to F by their place; other characters only take a place.
        Dim withoutBios = outlook.Run(commands)
        ' The BIOS file is written between the two runs of the same instance, so only the second
        ' run can see a version.
        File.WriteAllText(outlook.Bios, "a1-G2" & vbLf)
        Dim withBios = outlook.Run(commands)
        Assert.Contains("  SerialLabel: Серийный номер: 0", withoutBios)
        Assert.Contains("  SerialLabel: Серийный номер: 108", withBios)
        For Each output In {withoutBios, withBios}
            ' Three pieces means the refusal window appears exactly twice, once for each attempt,
            ' with and without a BIOS version.
            Assert.Equal(3, output.Split({"window Регистрация" & vbLf & "  Неверный ключ! Программа не зарегистрирована."}, StringSplitOptions.None).Length)
        Next
        Assert.StartsWith("http://www.addin-support.example/contact.html", outlook.Browsed())
        ' Neither refused key changes the ribbon, so the registration button stays visible.
        Assert.Contains("Регистрация: visible=True", outlook.Run("ribbon"))
    End Sub

End Class
