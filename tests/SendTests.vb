Imports System.IO
Imports Xunit

''' <summary>What the add-in does on every send, run through the host with the add-in unregistered.</summary>
Public Class SendTests
    ''' <summary>
    ''' Plain-text mails get this text appended right after the body as their signature line.
    ''' </summary>
    Private Const Version As String = "7-zip Outlook в. 1.0.0.0"

    ''' <summary>
    ''' Options\Size=2 sets the cut: big.txt at 2048 bytes is packed and small.txt at 2047 stays.
    ''' old.7z stays at any size because it is already an archive. Every packed file goes into the
    ''' one archive that Options\PSW and Pwd lock.
    ''' </summary>
    <Fact>
    Public Sub SevenZipPacksAllLargeAttachmentsIntoOneArchiveWithThePassword()
        Dim outlook As New Outlook("Outlook", "Options\Full", "Options\PSW", "Options\Size=2", "Options\Pwd=Се""крет",
                                   "Options\Name=Письма", "Options\Date=_yyyy")
        outlook.MakeFile("big.doc", 4096)
        outlook.MakeFile("big.txt", 2048)
        outlook.MakeFile("small.txt", 2047)
        outlook.MakeFile("old.7z", 3000)
        ' A second big.doc from another folder, and a file that an earlier run left in the temp folder.
        Directory.CreateDirectory(Path.Combine(outlook.Folder, "copy"))
        outlook.MakeFile("copy/big.doc", 3500)
        ' A file already in the temp folder before the send must not end up in the archive.
        File.WriteAllText(Path.Combine(outlook.Folder, "C:\7-zip mail\", "left.txt"), "left")
        ' The name is the Options\Name value plus the date in the Options\Date pattern, so _yyyy
        ' adds the current year: Письма_, then the year, then .7z.
        Dim archive = "Письма_" & Now.Year & ".7z"
        Dim output = outlook.Run("compose anna@example.org|Отчёт", "attach big.doc", "attach big.txt", "attach small.txt", "attach old.7z",
                                 "attach copy/big.doc", "send", "folder Sent Items", "list", "save out")
        ' Attachments left as they are keep their order, and the archive is added after them.
        Assert.Contains("attachments: small.txt (2047 bytes), old.7z (3000 bytes), " & archive & " (", output)
        ' The password holds a double quote, which is escaped with a backslash inside the quoted
        ' -p switch given to 7z.
        Dim listing = outlook.SevenZip("l ""-pСе\""крет"" out/" & archive)
        Assert.Contains("big.doc", listing)
        Assert.Contains(" 3500 ", listing)
        Assert.Contains(" 4096 ", listing)
        ' The two files named big.doc are told apart by their sizes, 4096 and 3500, and the second
        ' is stored as big (1).doc.
        Assert.Contains("big (1).doc", listing)
        Assert.Contains("big.txt", listing)
        Assert.DoesNotContain("small.txt", listing)
        Assert.DoesNotContain("left.txt", listing)
        Assert.NotEqual("exit 0", outlook.SevenZip("t -pwrong out/" & archive).Split(vbLf).Last())
    End Sub

    ''' <summary>
    ''' Options\Winrar makes a .rar archive. With no Options\Size even the 1000-byte b.xls is
    ''' packed, and with no Options\Date the name is just Почта.rar.
    ''' </summary>
    <Fact>
    Public Sub WinRarPacksAllAttachmentsIntoOneArchiveWithItsNamesHidden()
        Dim outlook As New Outlook("Outlook", "Options\Full", "Options\Winrar", "Options\PSW", "Options\Pwd=secret", "Options\Name=Почта")
        outlook.MakeFile("a.doc", 3000)
        outlook.MakeFile("b.xls", 1000)
        Directory.CreateDirectory(Path.Combine(outlook.Folder, "copy"))
        outlook.MakeFile("copy/a.doc", 2000)
        File.WriteAllText(Path.Combine(outlook.Folder, "C:\7-zip mail\", "left.txt"), "left")
        Dim output = outlook.Run("compose anna@example.org|Отчёт", "attach a.doc", "attach b.xls", "attach copy/a.doc", "send", "folder Sent Items", "list", "save out")
        Assert.Contains("attachments: Почта.rar (", output)
        Dim listing = outlook.SevenZip("l -psecret out/Почта.rar")
        Assert.Contains("a.doc", listing)
        Assert.Contains("a (1).doc", listing)
        Assert.Contains(" 2000 ", listing)
        Assert.DoesNotContain("left.txt", listing)
        Assert.Contains("b.xls", listing)
        ' Even a listing fails with the wrong password, since the names are hidden along with the
        ' data.
        Assert.NotEqual("exit 0", outlook.SevenZip("l -pwrong out/Почта.rar").Split(vbLf).Last())
    End Sub

    <Fact>
    Public Sub OneArchivePerFileStaysOffWhileUnregistered()
        ' A key in the registry that SecurityManager does not accept registers nothing: with no BIOS version CheckKey
        ' overflows, with one (the WinRAR run) it answers no.
        For Each settings In {New String() {"Outlook", "FM\Color=123456"}, New String() {"Outlook", "FM\Color=123456", "Options\Winrar"}}
            Dim outlook As New Outlook(settings)
            outlook.MakeFile("a.doc", 3000)
            ' The BIOS file is written only for the WinRAR run, so the other run finds no version.
            If settings.Contains("Options\Winrar") Then File.WriteAllText(outlook.Bios, "A1")
            Dim output = outlook.Run("compose anna@example.org|Отчёт", "attach a.doc", "send", "folder Sent Items", "list")
            ' In both runs the 3000-byte a.doc goes unpacked.
            Assert.Contains("attachments: a.doc (3000 bytes)", output)
        Next
    End Sub

    <Fact>
    Public Sub FilesThatAreArchivesAreLeftAsTheyAre()
        ' Options\rar leaves a.zip as it is, while b.txt is packed into all.7z.
        Dim withRule As New Outlook("Outlook", "Options\Full", "Options\rar", "Options\Name=all")
        withRule.MakeFile("a.zip", 1000)
        withRule.MakeFile("b.txt", 1000)
        Assert.Contains("attachments: a.zip (1000 bytes), all.7z (",
                        withRule.Run("compose anna@example.org|x", "attach a.zip", "attach b.txt", "send", "folder Sent Items", "list"))
        ' Without the rule only 7-Zip's own archives are left.
        Dim withoutRule As New Outlook("Outlook", "Options\Full", "Options\Name=all")
        withoutRule.MakeFile("a.zip", 1000)
        withoutRule.MakeFile("c.7z", 1000)
        Dim output = withoutRule.Run("compose anna@example.org|x", "attach a.zip", "attach c.7z", "send", "folder Sent Items", "list", "save out")
        Assert.Contains("attachments: c.7z (1000 bytes), all.7z (", output)
        ' Without the rule a.zip is packed into all.7z, while c.7z stays.
        Assert.Contains("a.zip", withoutRule.SevenZip("l out/all.7z"))
    End Sub

    ''' <summary>
    ''' With Options\Full but no Outlook key, the off mail goes unpacked. Clicking Сжатие then turns
    ''' packing on, but 7zG.exe is deleted, so the next send shows the 7-zip warning. press OK
    ''' answers it, and the missing mail goes with a.doc unpacked.
    ''' </summary>
    <Fact>
    Public Sub NothingIsPackedWithCompressionOffOrWithoutTheArchiverOrWhenPackingFails()
        Dim outlook As New Outlook("Options\Full", "Options\Name=all")
        outlook.MakeFile("a.doc", 3000)
        File.Delete(Path.Combine(outlook.Folder, "C:\Program Files\7-Zip\7zG.exe"))
        Dim output = outlook.Run("compose anna@example.org|off", "attach a.doc", "send",
                                 "click Сжатие", "compose anna@example.org|missing", "attach a.doc", "send", "press OK",
                                 "folder Sent Items", "list")
        Assert.Contains("- off | to anna@example.org | html |  | attachments: a.doc (3000 bytes)", output)
        ' VB strings have no escape sequences, so the expected text holds a backslash and an n
        ' between the two lines of the message.
        Assert.Contains("  Внимание! 7-zip не обнаружен!\nДля работы программы установите 7-zip", output)
        Assert.Contains("- missing | to anna@example.org | html | ", output)
        ' Exactly two listed items, off and missing, end with the unpacked a.doc.
        Assert.Equal(2, Outlook.Items(output).Count(Function(line) line.EndsWith("attachments: a.doc (3000 bytes)")))
        ' An archiver that the user cancels (code 255), and a missing temp folder, which is reported: the attachment stays.
        For Each winRar In {False, True}
            ' Each archiver is tried in turn. Without Options\Winrar, the 7-Zip program is the one
            ' replaced by the failing script.
            Dim failing As New Outlook(If(winRar, {"Outlook", "Options\Full", "Options\Winrar"}, {"Outlook", "Options\Full"}))
            failing.MakeFile("a.doc", 3000)
            Dim archiver = If(winRar, "C:/Program Files/WinRAR/WinRAR.exe", "C:/Program Files/7-Zip/7zG.exe")
            File.WriteAllText(Path.Combine(failing.Folder, archiver), "#!/bin/sh" & vbLf & "exit 255" & vbLf)
            Dim cancelled = failing.Run("compose anna@example.org|x", "attach a.doc", "send", "folder Sent Items", "list")
            Directory.Delete(Path.Combine(failing.Folder, "C:\7-zip mail\"))
            ' press OK answers the window that reports the missing temp folder.
            Dim noTemp = failing.Run("compose anna@example.org|x", "attach a.doc", "send", "press OK", "folder Sent Items", "list")
            Assert.Contains("  Could not find a part of the path", noTemp)
            For Each failed In {cancelled, noTemp}
                Assert.Contains("- x | to anna@example.org | html |  | attachments: a.doc (3000 bytes)", failed)
            Next
        Next
    End Sub

    ''' <summary>
    ''' With Options\Req the sent mail shows a read receipt and a delivery report after its empty
    ''' attachments column.
    ''' </summary>
    <Fact>
    Public Sub ReceiptsAreRequested()
        Dim outlook As New Outlook("Options\Req")
        Assert.Contains("attachments:  | read receipt | delivery report",
                        outlook.Run("compose anna@example.org|Отчёт", "send", "folder Sent Items", "list"))
    End Sub

    ''' <summary>
    ''' Options\As and Us=Иван take the signature from Signatures\Иван.txt. Yes puts its text in the
    ''' body and No sends the mail empty. The third mail has its own body and opens no window, as
    ''' the count of two shows.
    ''' </summary>
    <Fact>
    Public Sub UnsignedMailIsOfferedTheSignature()
        Dim outlook As New Outlook("Options\As", "Options\Us=Иван")
        File.WriteAllText(Path.Combine(outlook.Folder, "Signatures", "Иван.txt"), "С уважением, Иван")
        Dim output = outlook.Run("compose anna@example.org|yes", "format plain", "send", "press Yes",
                                 "compose anna@example.org|no", "format plain", "send", "press No",
                                 "compose anna@example.org|signed", "format plain", "body Текст", "send",
                                 "folder Sent Items", "list")
        Assert.Contains("window Проверка подписи" & vbLf & "  Письмо не подписано!\nВставить подпись Иван ?", output)
        Assert.Equal(2, output.Split(vbLf).Count(Function(line) line = "window Проверка подписи"))
        Assert.Contains("- yes | to anna@example.org | plain | С уважением, Иван |", output)
        Assert.Contains("- no | to anna@example.org | plain |  |", output)
        Assert.Contains("- signed | to anna@example.org | plain | Текст |", output)
    End Sub

    ''' <summary>
    ''' With Options\Sub the empty subject is built from the attachment names, last attached first,
    ''' each followed by a space. That gives b.xls, a space, a.doc and a space, and then the list's
    ''' own space before its bar.
    ''' </summary>
    <Fact>
    Public Sub EmptySubjectIsTakenFromTheAttachments()
        Dim outlook As New Outlook("Options\Sub")
        outlook.MakeFile("a.doc", 10)
        outlook.MakeFile("b.xls", 10)
        Assert.Contains("- b.xls a.doc  | to anna@example.org",
                        outlook.Run("compose anna@example.org|", "attach a.doc", "attach b.xls", "send", "folder Sent Items", "list"))
    End Sub

    ''' <summary>
    ''' With Options\Sig, a line is appended to plain, HTML and RTF mails that carry attachments.
    ''' The none mail has no attachment and is left as it was.
    ''' </summary>
    <Fact>
    Public Sub SignatureLineIsAppendedInTheMailsOwnFormat()
        Dim outlook As New Outlook("Outlook", "Options\Sig")
        outlook.MakeFile("a.doc", 10)
        Dim output = outlook.Run("compose anna@example.org|plain", "format plain", "body Текст", "attach a.doc", "send",
                                 "compose anna@example.org|html", "body Текст", "attach a.doc", "send",
                                 "compose anna@example.org|rtf", "format rtf", "body Текст", "attach a.doc", "send",
                                 "compose anna@example.org|none", "format plain", "body Текст", "send",
                                 "compose anna@example.org|inline", "format plain", "body Текст", "attach a.doc", "send inline",
                                 "folder Sent Items", "list")
        ' HTML and RTF mails get this HTML line after the body; the RTF mail's body is listed in
        ' HTML as well.
        Dim line = "<a href=""http://www.mailpack.example""><small>7-zip Outlook</small></a><small> в. 1.0.0.0</small></a>"
        Assert.Contains("- plain | to anna@example.org | plain | Текст" & Version & " |", output)
        Assert.Contains("- html | to anna@example.org | html | <html><body>Текст</body></html>" & line & " |", output)
        Assert.Contains("- rtf | to anna@example.org | rtf | <html><body>Текст</body></html>" & line & " |", output)
        Assert.Contains("- none | to anna@example.org | plain | Текст |", output)
        ' A reply written in the reading pane has no inspector: it goes as it is.
        Assert.Contains("- inline | to anna@example.org | plain | Текст |", output)
        ' None of the five sends may print an error.
        Assert.DoesNotContain("error:", output)
    End Sub

    ''' <summary>
    ''' Options\Greet puts the greeting for the hour, the recipient and " !" before the body, ahead
    ''' of the html tag in HTML and RTF mails alike.
    ''' </summary>
    <Fact>
    Public Sub GreetingByTheHourComesBeforeTheBody()
        Dim outlook As New Outlook("Options\Greet", "Options\Utro=Доброе утро, ", "Options\Den=Добрый день, ", "Options\Vecher=Добрый вечер, ")
        Dim hour = Now.Hour
        ' The hour picks the value: 1 to 11 takes Utro, 12 to 18 takes Den, and any other hour, 0
        ' included, takes Vecher. At 14 the greeting is "Добрый день, ".
        Dim greeting = If(hour >= 1 AndAlso hour <= 11, "Доброе утро, ", If(hour >= 12 AndAlso hour <= 18, "Добрый день, ", "Добрый вечер, "))
        Dim output = outlook.Run("compose anna@example.org|html", "body Текст", "send",
                                 "compose anna@example.org|plain", "format plain", "body Текст", "send",
                                 "compose anna@example.org|rtf", "format rtf", "body Текст", "send",
                                 "folder Sent Items", "list")
        Assert.Contains("- html | to anna@example.org | html | " & greeting & "anna@example.org !<html><body>Текст</body></html> |", output)
        Assert.Contains("- plain | to anna@example.org | plain | " & greeting & "anna@example.org !Текст |", output)
        Assert.Contains("- rtf | to anna@example.org | rtf | " & greeting & "anna@example.org !<html><body>Текст</body></html> |", output)
    End Sub

End Class
