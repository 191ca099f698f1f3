Imports System.IO
Imports Xunit

''' <summary>What the add-in does to whole folders: on selection, and from the buttons of its options dialog.</summary>
Public Class FolderTests

    ''' <summary>
    ''' Two mails are made in the open folder: one in plain text whose body holds "&lt;", and one
    ''' already in HTML. With Options\Ht set, selecting them turns the plain one into HTML with
    ''' "&lt;" escaped as &amp;lt;, and the HTML one keeps its body.
    ''' </summary>
    <Fact>
    Public Sub SelectedPlainTextMailsBecomeHtml()
        Dim commands = {"mail Письмо", "format plain", "body a < b", "mail Уже HTML", "body html", "select", "list"}
        Dim output = New Outlook("Options\Ht").Run(commands)
        Assert.Contains("selected 2 items", output)
        Assert.Contains("- Письмо | to  | html | <html><body>a &lt; b</body></html> |", output)
        Assert.Contains("- Уже HTML | to  | html | <html><body>html</body></html> |", output)
        ' A new Outlook with no settings has no Options\Ht, so the same commands leave the mail in
        ' plain text.
        Assert.Contains("- Письмо | to  | plain | a < b |", New Outlook().Run(commands))
    End Sub

    ''' <summary>
    ''' With Options\Size=2 each 3000-byte a.doc goes into an archive of its own, and the 100-byte
    ''' small.txt stays. The count of 2 is of packed attachments, one per mail.
    ''' </summary>
    <Fact>
    Public Sub FolderAttachmentsArePackedOneArchiveEach()
        ' Each archive is named after the packed file, then today's date as _dd.MM.yyyy, then the
        ' archiver's extension.
        Dim day = Now.ToString("_dd.MM.yyyy")
        For Each archiver In {"7-Zip", "WinRAR"}
            Dim outlook As New Outlook("Options\Size=2")
            outlook.MakeFile("a.doc", 3000)
            outlook.MakeFile("small.txt", 100)
            Dim output = outlook.Run("folder Архив", "mail Первое", "attach a.doc", "attach small.txt", "mail Второе", "attach a.doc",
                                     "click Опции", "press Сжать вложения папки " & archiver, "press OK", "press Отмена", "list", "save out")
            Dim archive = "a.doc" & day & If(archiver = "7-Zip", ".7z", ".rar")
            Assert.Contains("  2 вложений в выбранной папке сжато!", output)
            Assert.Contains("- Первое | to  | html |  | attachments: small.txt (100 bytes), " & archive & " (", output)
            Assert.Contains("- Второе | to  | html |  | attachments: " & archive & " (", output)
            ' The archive that save wrote to out/ holds the whole 3000-byte file.
            Assert.Contains(" 3000 ", outlook.SevenZip("l out/" & archive))
        Next
    End Sub

    ''' <summary>
    ''' Under Options\rar, b.zip and c.7z are left because they are archives, so only a.doc is
    ''' packed and it moves behind them. With Options\PSW, Pwd=secret locks the archive.
    ''' </summary>
    <Fact>
    Public Sub FolderPackingLeavesArchivesUsesThePasswordAndNeedsTheArchiver()
        For Each archiver In {"7-Zip", "WinRAR"}
            Dim outlook As New Outlook("Options\rar", "Options\PSW", "Options\Pwd=secret")
            For Each name In {"a.doc", "b.zip", "c.7z"}
                outlook.MakeFile(name, 10)
            Next
            Dim commands = {"folder Архив", "mail Первое", "attach a.doc", "attach b.zip", "attach c.7z",
                            "click Опции", "press Сжать вложения папки " & archiver, "press OK", "press Отмена", "list", "save out"}
            Dim archive = "out/a.doc" & Now.ToString("_dd.MM.yyyy") & If(archiver = "7-Zip", ".7z", ".rar")
            Dim output = outlook.Run(commands)
            Assert.Contains("  1 вложений в выбранной папке сжато!", output)
            Assert.Contains("attachments: b.zip (10 bytes), c.7z (10 bytes), a.doc", output)
            Assert.EndsWith("exit 0", outlook.SevenZip("t -psecret " & archive))
            ' SevenZip ends its answer with an exit line, so the last line shows whether 7z
            ' accepted the wrong password.
            Assert.NotEqual("exit 0", outlook.SevenZip("t -pwrong " & archive).Split(vbLf).Last())
            Dim program = If(archiver = "7-Zip", "C:\Program Files\7-Zip\7zG.exe", "C:\Program Files\WinRAR\WinRAR.exe")
            ' An archiver that the user cancels (code 255) leaves the attachment, and a missing temp folder is reported.
            File.WriteAllText(Path.Combine(outlook.Folder, program.Replace("\", "/")), "#!/bin/sh" & vbLf & "exit 255" & vbLf)
            Dim cancelled = outlook.Run(commands)
            Assert.Contains("  0 вложений в выбранной папке сжато!", cancelled)
            ' With the temp folder gone, the exception's message is printed instead of a count.
            Directory.Delete(Path.Combine(outlook.Folder, "C:\7-zip mail\"))
            Dim noTemp = outlook.Run(commands)
            Assert.Contains("  Could not find a part of the path", noTemp)
            ' Both failures leave all three attachments in the order they were attached.
            For Each failed In {cancelled, noTemp}
                Assert.Contains("attachments: a.doc (10 bytes), b.zip (10 bytes), c.7z (10 bytes)", failed)
            Next
            ' Without the archiver its message is all.
            File.Delete(Path.Combine(outlook.Folder, program))
            ' With the archiver's program file deleted, its warning is the only message, no count
            ' line is printed and nothing is packed.
            Dim missing = outlook.Run(commands)
            Assert.Contains("  Внимание! " & If(archiver = "7-Zip", "7-zip", "WinRar") & " не обнаружен!", missing)
            Assert.DoesNotContain("сжато", missing)
            Assert.Contains("attachments: a.doc (10 bytes), b.zip (10 bytes), c.7z (10 bytes)", missing)
        Next
    End Sub

    ''' <summary>
    ''' a.doc is attached twice to the first mail and once to the second. The count of 3 is of
    ''' attachments, and both mails end with none.
    ''' </summary>
    <Fact>
    Public Sub FolderAttachmentsAreDeleted()
        Dim outlook As New Outlook()
        outlook.MakeFile("a.doc", 10)
        Dim output = outlook.Run("folder Архив", "mail Первое", "attach a.doc", "attach a.doc", "mail Второе", "attach a.doc",
                                 "click Опции", "press Удалить вложения папки", "press OK", "press Отмена", "list")
        Assert.Contains("  3 вложений в выбранной папке удалено!", output)
        Assert.Equal({"- Первое | to  | html |  | attachments: ", "- Второе | to  | html |  | attachments: "}, Outlook.Items(output))
    End Sub

    ''' <summary>
    ''' Of six appointments three remain: one Встреча at each of its two times, and Обед.
    ''' Assert.Equal also checks the order in which the list prints them.
    ''' </summary>
    <Fact>
    Public Sub CalendarDuplicatesAreDeleted()
        ' The same subject at another time is no duplicate.
        Dim output = New Outlook().Run("appt Встреча|2026-01-12 10:00|", "appt Встреча|2026-01-10 10:00|", "appt Встреча|2026-01-12 10:00|", "appt Старое|2001-01-01 01:00|",
                                       "appt Импорт|2026-01-11 09:00|Календарь", "appt Обед|2026-01-12 13:00|", "folder Calendar",
                                       "click Опции", "press Удалить дубликаты календаря", "press OK", "press Отмена", "list")
        ' The report window's title comes first, then its message on the next line, indented by
        ' two spaces.
        Assert.Contains("window Удаление дубликатов календаря" & vbLf & "  3 дубликатов удалено!", output)
        Assert.Equal({"- Встреча | 2026-01-10 10:00 | ", "- Встреча | 2026-01-12 10:00 | ", "- Обед | 2026-01-12 13:00 | "}, Outlook.Items(output))
    End Sub

End Class
