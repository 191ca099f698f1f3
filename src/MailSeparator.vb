Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class MailSeparator
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ''' <summary>
    ''' The task-pane collection is created in InitializeControls, opened and closed for
    ''' initialization in BeginInitialization and EndInitialization, and disposed in OnShutdown
    ''' before the base shutdown runs. All three of those dereference it, so they rely on
    ''' InitializeControls having run first.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    ''' <summary>
    ''' This is the host Outlook application, assigned in Initialize through GetHostItem. The
    ''' Startup handler attaches the ItemSend handlers to it and takes the active explorer from it,
    ''' and the send handlers ask it for the active inspector. The Shared folder and calendar
    ''' commands cannot reach this instance field, so they open their own Outlook object through
    ''' CreateObject instead.
    ''' </summary>
    Friend WithEvents Application As Outlook.Application

    ''' <summary>
    ''' The base constructor receives the factory together with the literal "AddIn" and "ThisAddIn"
    ''' names. The factory is also stored in Globals.Factory, because InitializeControls later
    ''' creates the task-pane collection through that global rather than through a field of this
    ''' class.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' This must be set before Initialize runs, since InitializeControls reads Globals.Factory
        ' to build CustomTaskPanes.
        Globals.Factory = factory
    End Sub

    ''' <summary>
    ''' The order of steps matters. The base is initialized first, then Application is fetched and
    ''' the instance is published in Globals, and only then are cached data, controls, components
    ''' and data set up. So InitializeControls finds the factory ready, and the Startup handler
    ''' later finds Application set.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = Me.GetHostItem(Of Outlook.Application)(GetType(Outlook.Application), "Application")
        ' This publishes the running instance, so code outside the class can reach the add-in
        ' through Globals.MailSeparator.
        Globals.MailSeparator = Me
        ' Visual styles are switched on before the add-in creates any Windows Forms window, since
        ' the setting applies only to controls created after the call.
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    ''' <summary>
    ''' OnStartup raises the Startup event, which MailSeparator_Startup handles to attach the send
    ''' handlers and the explorer hook.
    ''' </summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub

    ''' <summary>
    ''' BindToData runs between BeginInitialization and EndInitialization. Those open and close the
    ''' initialization phase of this add-in and of CustomTaskPanes in mirrored order: this object
    ''' first and the panes second on entry, the panes first and this object last on exit.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Protected Overrides Sub InitializeDataBindings()
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    ''' <summary>
    ''' Without a data host there is no cache and the method returns. With one, cached members are
    ''' filled only when the host reports its cache as initialized, so a run with an uninitialized
    ''' cache leaves them at their defaults.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeCachedData()
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    ''' <summary>
    ''' This has no steps, yet Initialize still calls it as its final step.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub InitializeData()
    End Sub

    ''' <summary>
    ''' This has no steps, yet InitializeDataBindings still calls it between the begin and end of
    ''' initialization.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub BindToData()
    End Sub

    ''' <summary>
    ''' This forwards to the data host, with this instance as the owner. Like StopCaching, IsCached
    ''' and NeedsFill, it dereferences DataHost directly, so DataHost has to be set when it is
    ''' called.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    ''' <summary>
    ''' This is the counterpart of StartCaching and passes the same owner and member name to the
    ''' data host.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    ''' <summary>
    ''' The answer comes from the data host for this owner and the given member name.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    ''' <summary>
    ''' Initialization begins on this object before the pane collection. EndInitialization closes
    ''' them in the reverse order, so the begin and end calls stay nested.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub EndInitialization()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' The pane collection is built through the factory saved by the constructor, with this add-in
    ''' passed as its owner.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub InitializeComponents()
    End Sub

    ''' <summary>
    ''' This asks the data host, for this owner, whether the named member still has to be filled.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    ''' <summary>
    ''' The panes are disposed before MyBase.OnShutdown, so they are released before the base class
    ''' finishes shutting the add-in down.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never), _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
    Protected Overrides Sub OnShutdown()
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

    ''' <summary>
    ''' This is set at startup to Outlook's active explorer. Its SelectionChange event drives
    ''' explorer_SelectionChange, which reads Explorer.Selection.
    ''' </summary>
    Private WithEvents Explorer As Outlook.Explorer = Nothing
    Private selectedItems As New ArrayList()

    ' Endings of files that already are archives, as Right(FileName, 3) gives them: with the option "rar" such
    ' attachments are not packed again.
    Friend Const RarEnding As String = "rar"
    Friend Const ZipEnding As String = "zip"
    ''' <summary>
    ''' Two-letter extensions keep their dot, so every constant is three characters long, matching
    ''' Right(FileName, 3). For "data.7z" that call gives ".7z", for "data.xz" it gives ".xz", and
    ''' for "data.rar" it gives "rar".
    ''' </summary>
    Friend Const SevenZipEnding As String = ".7z"
    Friend Const GzEnding As String = ".gz"
    Friend Const Bz2Ending As String = "bz2"
    Friend Const XzEnding As String = ".xz"
    Friend Const TarEnding As String = "tar"
    Friend Const CabEnding As String = "cab"
    Friend Const ArjEnding As String = "arj"
    Friend Const LzhEnding As String = "lzh"

    ' The licence: the key stored in HKCU\SOFTWARE\7-Zip\FM, value Color, when SecurityManager accepts it, else 0.
    Friend Shared RU As Long

    ''' <summary>
    ''' Six ItemSend handlers are registered, so all of them run on every send. The four packing
    ''' handlers gate on keys under HKCU\SOFTWARE\7-Zip. Options\Winrar picks WinRAR.exe over
    ''' 7zG.exe, Options\Full picks one archive for all attachments over one archive each, and all
    ''' four also need the Outlook key, so at most one of them changes a given mail. The
    ''' per-attachment pair further needs RU to be non-zero. None of the handlers sets cancel, so
    ''' the send always continues.
    ''' </summary>
    Private Sub MailSeparator_Startup() Handles Me.Startup
        AddHandler Application.ItemSend, AddressOf PackEachAttachmentWith7Zip
        AddHandler Application.ItemSend, AddressOf PackAllAttachmentsWith7Zip
        AddHandler Application.ItemSend, AddressOf PackEachAttachmentWithWinRar
        AddHandler Application.ItemSend, AddressOf PackAllAttachmentsWithWinRar
        AddHandler Application.ItemSend, AddressOf RequestReceipts
        AddHandler Application.ItemSend, AddressOf AddSignatureSubjectAndGreeting
        Explorer = Application.ActiveExplorer()
        ' From here on, every change of selection in this explorer calls explorer_SelectionChange.
        AddHandler Explorer.SelectionChange, AddressOf explorer_SelectionChange
        Try
            ' A missing value yields the default 0, and a missing key yields Nothing, which also
            ' converts to 0 on assignment to Long. A stored string that is not a number raises
            ' here instead.
            Dim key As Long = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\FM", "Color", 0)
            ' RU changes only when CheckKey accepts the number. Otherwise it keeps 0, and the two
            ' per-attachment send handlers return at once on every send.
            If New SecurityManager().CheckKey(key) Then RU = key
        Catch ex As Exception
            ' A stored value that is not a number, or CheckKey's overflow when the serial is 0: no licence either.
        End Try
    End Sub

    ''' <summary>
    ''' A Shared command that packs the large attachments of every item in a folder the user picks,
    ''' each into its own .7z archive made by 7zG.exe. Items and attachments are walked from the
    ''' last index down. Each qualifying attachment is saved to the shared temp directory, archived,
    ''' attached back to its item, and removed when the archiver exits with 0, and the item is saved
    ''' after every attachment. Because the temp directory is emptied before the loop and after each
    ''' attachment, the scan for .7z files only finds the archive just made.
    ''' </summary>
    Public Shared Sub PackFolderWith7Zip()
        Try
            Dim F As String
            Dim Num As Integer

            ' The archiver is looked for only at this fixed path. If it is absent the user is
            ' told, and nothing in any folder is touched.
            If Not File.Exists("C:\Program Files\7-Zip\7zG.exe") Then
                MsgBox("Внимание! 7-zip не обнаружен!" & vbCrLf &
                       "Установите 7-zip в папку по умолчанию!" & vbCrLf &
                       "C:\Program Files\7-Zip\7zG.exe")
                Return
            End If

            ' This fixed work directory is shared by every packing method in the class.
            ' Directory.GetFiles raises if the directory does not exist, and the Catch below then
            ' shows the exception text.
            Dim TempDir As String = "C:\7-zip mail\"

            ' A Shared method cannot use the instance Application field, so it obtains an Outlook
            ' application object through COM automation.
            Dim OL As Outlook.Application = CreateObject("Outlook.Application")

            Dim NS As Outlook.NameSpace = OL.GetNamespace("MAPI")
            ' PickFolder returns Nothing when the dialog is cancelled. The Return then leaves the
            ' Try and skips both the count message and the Beep after End Try.
            Dim selectedFolder As Outlook.MAPIFolder = NS.PickFolder()
            If selectedFolder Is Nothing Then Return
            Dim items As Object = selectedFolder.Items
            ' An empty folder ends the command the same way, without a message or a beep.
            If items.Count = 0 Then Return
            Num = 0
            ' Leftovers from an earlier run are cleared first, because the scan after archiving
            ' attaches every .7z file it finds in this directory.
            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

            ' The upper bound is evaluated only once. Walking downward means that changes made to
            ' item i never move the items still ahead at lower indexes.
            For i As Integer = items.Count To 1 Step -1
                Dim objSubItem As Object = items.Item(i)

                ' The Options\rar key chooses how already packed files are recognised. Without it,
                ' only names ending in "7z" are skipped; with it, names ending in any of the ten
                ' constants above are skipped. The key is reopened for every item.
                Dim reg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\rar", False)

                If reg Is Nothing Then

                    ' The walk goes downward again. Deleting attachment j leaves attachments 1 to
                    ' j-1 where they are, and archives added during the pass sit beyond the bound
                    ' fixed at the start, so they are never revisited.
                    For j As Integer = objSubItem.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = objSubItem.Attachments(j)

                        ' The threshold is stored in kilobytes, and the product is kept as a
                        ' String that the comparison below converts back to a number. With Size
                        ' "500", SaveSize is "512000", so a 614400-byte attachment qualifies and a
                        ' 100000-byte one does not.
                        Dim Size As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

                        Dim SaveSize As String = Size * 1024

                        ' And evaluates both sides. Right(FileName, 2) is "7z" for "data.7z", so
                        ' an existing .7z archive is left alone. "report.pdf" gives "df" and is
                        ' packed once it reaches the threshold.
                        If Attach.Size >= SaveSize And (Right(Attach.FileName, 2) <> "7z") Then
                            ' Only the file-name part is kept, so the copy lands directly in the
                            ' temp directory under the attachment's own name.
                            Dim AttachName As String = Path.GetFileName(Attach.FileName)
                            Attach.SaveAsFile(TempDir & AttachName)

                            ' If the save left the directory empty, the whole command returns.
                            ' Neither the remaining attachments and items nor the count message
                            ' are then processed.
                            If Directory.GetFiles(TempDir).Length = 0 Then Return

                            Dim psi As New ProcessStartInfo()
                            ' The archive name is the attachment name, then the item's received
                            ' time in "_dd.MM.yyyy" form, then ".7z". So "report.pdf" becomes
                            ' "report.pdf_" followed by the received day, month and year and
                            ' ".7z", inside the temp directory.
                            Dim ArchivePath As String = TempDir & AttachName & Format(objSubItem.ReceivedTime, "_dd.MM.yyyy") & ".7z"
                            psi.FileName = "C:\Program Files\7-Zip\7zG.exe"

                            ' The Options\PSW key switches password protection on. The password
                            ' itself comes from the Pwd value under Options.
                            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                            If reg1 Is Nothing Then
                                psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                            Else
                                Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                                ' Each double quote inside the password becomes a backslash and a
                                ' quote, so the quoted "-p…" argument reaches the archiver as one
                                ' argument. A password without quotes is passed unchanged.
                                psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """ ""-p" & Replace(Password, """", "\""") & """"
                            End If

                            psi.WindowStyle = ProcessWindowStyle.Normal
                            ' UseShellExecute has to be False for the three Redirect settings that
                            ' follow to be allowed.
                            psi.UseShellExecute = False
                            psi.RedirectStandardInput = True
                            psi.RedirectStandardError = True
                            psi.RedirectStandardOutput = True

                            Dim pro As Process = Process.Start(psi)
                            ' This blocks until the archiver process ends, so the archive is
                            ' complete before it is attached. Outlook waits during that time.
                            pro.WaitForExit()

                            ' The archive is attached whenever its file exists, before the exit
                            ' code is checked. The .7z extension alone selects it, so the saved
                            ' copy of the original is not attached again.
                            For Each fileName As String In Directory.GetFiles(TempDir)
                                Dim Ext As New FileInfo(fileName)
                                F = Ext.Extension

                                If F = ".7z" Then
                                    objSubItem.Attachments.Add(fileName)
                                End If

                            Next

                            ' Only exit code 0 removes the original attachment and counts it. A
                            ' failed run leaves the original in place.
                            If pro.ExitCode = 0 Then
                                Attach.Delete()
                                Num = Num + 1
                            End If
                            pro.Close()

                            ' Saving after every attachment writes each change to the store at
                            ' once, rather than once per item.
                            objSubItem.Save()

                            ' The directory is emptied here so that the next attachment's scan
                            ' sees only its own archive.
                            For Each fileName As String In Directory.GetFiles(TempDir)
                                File.Delete(fileName)
                            Next

                        End If

                    Next
                Else

                    ' The steps are the same as in the branch above; only the test for already
                    ' packed files differs.
                    For j As Integer = objSubItem.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = objSubItem.Attachments(j)

                        Dim Size As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

                        Dim SaveSize As String = Size * 1024

                        ' With the option set, the last three characters are compared with every
                        ' ending constant. "backup.tar" ends in "tar" and is skipped, "data.7z"
                        ' ends in ".7z" and is skipped, and "photo.jpg" ends in "jpg" and is
                        ' packed if large enough.
                        If Attach.Size >= SaveSize And (Right(Attach.FileName, 3) <> RarEnding And
                                                        Right(Attach.FileName, 3) <> ZipEnding And
                                                        Right(Attach.FileName, 3) <> SevenZipEnding And
                                                        Right(Attach.FileName, 3) <> GzEnding And
                                                        Right(Attach.FileName, 3) <> Bz2Ending And
                                                        Right(Attach.FileName, 3) <> XzEnding And
                                                        Right(Attach.FileName, 3) <> TarEnding And
                                                        Right(Attach.FileName, 3) <> CabEnding And
                                                        Right(Attach.FileName, 3) <> ArjEnding And
                                                        Right(Attach.FileName, 3) <> LzhEnding) Then

                            Dim AttachName As String = Path.GetFileName(Attach.FileName)
                            Attach.SaveAsFile(TempDir & AttachName)

                            If Directory.GetFiles(TempDir).Length = 0 Then Return

                            Dim psi As New ProcessStartInfo()
                            ' The name is built as in the other branch: the attachment name, the
                            ' received date and ".7z".
                            Dim ArchivePath As String = TempDir & AttachName & Format(objSubItem.ReceivedTime, "_dd.MM.yyyy") & ".7z"

                            psi.FileName = "C:\Program Files\7-Zip\7zG.exe"

                            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                            If reg1 Is Nothing Then
                                psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                            Else
                                Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                                ' The password is quoted and escaped exactly as in the branch
                                ' above.
                                psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """ ""-p" & Replace(Password, """", "\""") & """"
                            End If

                            psi.WindowStyle = ProcessWindowStyle.Normal
                            psi.UseShellExecute = False
                            psi.RedirectStandardInput = True
                            psi.RedirectStandardError = True
                            psi.RedirectStandardOutput = True

                            Dim pro As Process = Process.Start(psi)
                            pro.WaitForExit()

                            For Each fileName As String In Directory.GetFiles(TempDir)
                                Dim Ext As New FileInfo(fileName)
                                F = Ext.Extension

                                If F = ".7z" Then
                                    objSubItem.Attachments.Add(fileName)
                                End If

                            Next

                            ' As above, only exit code 0 removes and counts the original.
                            If pro.ExitCode = 0 Then
                                Attach.Delete()
                                Num = Num + 1
                            End If
                            pro.Close()

                            objSubItem.Save()

                            ' The directory is emptied after each attachment, as in the first
                            ' branch.
                            For Each fileName As String In Directory.GetFiles(TempDir)
                                File.Delete(fileName)
                            Next
                        End If
                    Next
                End If

            Next
            ' Num counts only attachments whose archiver exited with 0, summed over all items of
            ' the folder.
            MsgBox(Num & " вложений в выбранной папке сжато!")
        Catch ex As Exception
            ' Any failure ends the whole command with the exception text, for example a missing
            ' temp directory or an item without Attachments. Items already handled keep their
            ' changes.
            MsgBox(ex.Message)
        End Try
        ' The beep comes after the count message and after the error message, but not after the
        ' early Returns inside the Try.
        Beep()
    End Sub

    ''' <summary>
    ''' A Shared command like PackFolderWith7Zip, except that WinRAR.exe makes a .rar archive per
    ''' attachment. Without the Options\rar key, only names ending in "rar" are skipped; with it,
    ''' the ten ending constants are skipped. The -df switch has WinRAR delete the saved copy after
    ''' archiving, so the temp directory then holds the .rar alone. The cleanup loops still empty
    ''' the directory after each attachment.
    ''' </summary>
    Public Shared Sub PackFolderWithWinRar()
        Try
            Dim F As String
            Dim Num As Integer

            ' The archiver is checked only at this fixed path.
            If Not File.Exists("C:\Program Files\WinRAR\WinRAR.exe") Then
                MsgBox("Внимание! WinRar не обнаружен!" & vbCrLf &
                       "Установите Winrar в папку по умолчанию!" & vbCrLf &
                       "C:\Program Files\WinRAR\WinRaR.exe")
                Return
            End If

            ' This is the same work directory the 7zG.exe methods use. Since each packing method
            ' empties it, two of them running at the same time would remove each other's files.
            Dim TempDir As String = "C:\7-zip mail\"

            ' An automation object is needed for the same reason as in PackFolderWith7Zip.
            Dim OL As Outlook.Application = CreateObject("Outlook.Application")

            Dim NS As Outlook.NameSpace = OL.GetNamespace("MAPI")
            Dim selectedFolder As Outlook.MAPIFolder = NS.PickFolder()
            ' A cancelled picker returns silently, skipping the message and the beep.
            If selectedFolder Is Nothing Then Return
            Dim items As Object = selectedFolder.Items
            If items.Count = 0 Then Return
            Num = 0
            ' The directory is cleared first, because every .rar file found in it after archiving
            ' gets attached.
            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

            ' Items are walked downward, so changes made to item i leave lower indexes in place.
            For i As Integer = items.Count To 1 Step -1
                Dim objSubItem As Object = items.Item(i)

                Dim reg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\rar", False)

                If reg Is Nothing Then

                    For j As Integer = objSubItem.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = objSubItem.Attachments(j)

                        Dim Size As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

                        Dim SaveSize As String = Size * 1024

                        ' Right(FileName, 3) is "rar" for "old.rar", so such a file is skipped.
                        ' "notes.txt" gives "txt" and is packed when large enough.
                        If Attach.Size >= SaveSize And (Right(Attach.FileName, 3) <> "rar") Then

                            Dim AttachName As String = Path.GetFileName(Attach.FileName)
                            Attach.SaveAsFile(TempDir & AttachName)

                            If Directory.GetFiles(TempDir).Length = 0 Then Return

                            Dim psi As New ProcessStartInfo()

                            ' The name is the attachment name, the received date in "_dd.MM.yyyy"
                            ' form and ".rar".
                            Dim ArchivePath As String = TempDir & AttachName & Format(objSubItem.ReceivedTime, "_dd.MM.yyyy") & ".rar"

                            psi.FileName = "C:\Program Files\WinRAR\WinRAR.exe"

                            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                            If reg1 Is Nothing Then
                                ' "a" adds to the archive at ArchivePath. -ep1 stores the file
                                ' without its directory, and -df deletes the saved copy once it is
                                ' archived.
                                psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                            Else
                                Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                                ' -hp sets the password and also encrypts the file names stored in
                                ' the archive. Quotes in the password are escaped as in the
                                ' 7zG.exe methods.
                                psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & (AttachName & """ ""-hp" & Replace(Password, """", "\""") & """")
                            End If

                            psi.WindowStyle = ProcessWindowStyle.Normal
                            psi.UseShellExecute = False
                            psi.RedirectStandardInput = True
                            psi.RedirectStandardError = True
                            psi.RedirectStandardOutput = True

                            Dim pro As Process = Process.Start(psi)
                            ' The wait keeps the .rar from being attached before WinRAR has
                            ' finished writing it.
                            pro.WaitForExit()

                            For Each fileName As String In Directory.GetFiles(TempDir)
                                Dim Ext As New FileInfo(fileName)
                                F = Ext.Extension

                                ' Thanks to -df, the only file left is normally the .rar, and it
                                ' is attached here.
                                If F = ".rar" Then
                                    objSubItem.Attachments.Add(fileName)
                                End If
                            Next

                            ' The original attachment is deleted and counted only when WinRAR
                            ' exits with 0.
                            If pro.ExitCode = 0 Then
                                Attach.Delete()
                                Num = Num + 1
                            End If
                            pro.Close()

                            objSubItem.Save()

                            ' The directory is emptied so the next attachment's scan finds only
                            ' its own archive.
                            For Each fileName As String In Directory.GetFiles(TempDir)
                                File.Delete(fileName)
                            Next
                        End If

                    Next
                Else

                    For j As Integer = objSubItem.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = objSubItem.Attachments(j)

                        Dim Size As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

                        Dim SaveSize As String = Size * 1024

                        ' This is the same ten-ending test as in the 7zG.exe folder command.
                        ' "data.zip" gives "zip" and is skipped, while "data.doc" is packed.
                        If Attach.Size >= SaveSize And (Right(Attach.FileName, 3) <> RarEnding And
                                                        Right(Attach.FileName, 3) <> ZipEnding And
                                                        Right(Attach.FileName, 3) <> SevenZipEnding And
                                                        Right(Attach.FileName, 3) <> GzEnding And
                                                        Right(Attach.FileName, 3) <> Bz2Ending And
                                                        Right(Attach.FileName, 3) <> XzEnding And
                                                        Right(Attach.FileName, 3) <> TarEnding And
                                                        Right(Attach.FileName, 3) <> CabEnding And
                                                        Right(Attach.FileName, 3) <> ArjEnding And
                                                        Right(Attach.FileName, 3) <> LzhEnding) Then

                            Dim AttachName As String = Path.GetFileName(Attach.FileName)
                            Attach.SaveAsFile(TempDir & AttachName)

                            If Directory.GetFiles(TempDir).Length = 0 Then Return

                            Dim psi As New ProcessStartInfo()
                            ' The name is again the attachment name, the received date and ".rar".
                            Dim ArchivePath As String = TempDir & AttachName & Format(objSubItem.ReceivedTime, "_dd.MM.yyyy") & ".rar"

                            psi.FileName = "C:\Program Files\WinRAR\WinRAR.exe"

                            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                            If reg1 Is Nothing Then
                                psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                            Else
                                Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                                ' This is the header-encrypting password variant, with quotes
                                ' escaped.
                                psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & (AttachName & """ ""-hp" & Replace(Password, """", "\""") & """")
                            End If

                            psi.WindowStyle = ProcessWindowStyle.Normal
                            psi.UseShellExecute = False
                            psi.RedirectStandardInput = True
                            psi.RedirectStandardError = True
                            psi.RedirectStandardOutput = True

                            Dim pro As Process = Process.Start(psi)
                            pro.WaitForExit()

                            For Each fileName As String In Directory.GetFiles(TempDir)
                                Dim Ext As New FileInfo(fileName)
                                F = Ext.Extension

                                ' Only files with the .rar extension are attached.
                                If F = ".rar" Then
                                    objSubItem.Attachments.Add(fileName)
                                End If
                            Next

                            ' Only exit code 0 removes and counts the original.
                            If pro.ExitCode = 0 Then
                                Attach.Delete()
                                Num = Num + 1
                            End If
                            pro.Close()

                            objSubItem.Save()

                            ' The cleanup runs after the Add, so the temp file is removed once it
                            ' has been attached.
                            For Each fileName As String In Directory.GetFiles(TempDir)
                                File.Delete(fileName)
                            Next

                        End If
                    Next
                End If
            Next
            ' The count covers every item in the folder, but only attachments whose archiver
            ' exited with 0.
            MsgBox(Num & " вложений в выбранной папке сжато!")

        Catch ex As Exception
            ' The first error ends the command and shows its text; changes already saved remain.
            MsgBox(ex.Message)
        End Try
        ' The beep is reached after either message box, but not after an early Return.
        Beep()
    End Sub

    ''' <summary>
    ''' A Shared command that removes every attachment from every item of a folder the user picks.
    ''' Items and attachments are walked from the last index down, so deletions never shift the ones
    ''' still to be visited, and the item is saved after each removal. Errors are swallowed by the
    ''' empty Catch, so a failure stops the command with no message.
    ''' </summary>
    Public Shared Sub DeleteFolderAttachments()
        Try
            Dim Num As Integer = 0
            Dim OL As Outlook.Application = CreateObject("Outlook.Application")

            Dim NS As Outlook.NameSpace = OL.GetNamespace("MAPI")
            ' When the picker is cancelled, selectedFolder is Nothing, and reading its Items
            ' raises an exception that the empty Catch absorbs.
            Dim selectedFolder As Outlook.MAPIFolder = NS.PickFolder()

            Dim items As Object = selectedFolder.Items
            ' An empty folder returns without a beep or a message.
            If items.Count = 0 Then Return

            For i As Integer = items.Count To 1 Step -1

                Dim objSubItem As Object = items.Item(i)

                ' Attachments is reached late-bound. An item type that lacks it raises here and
                ' silently ends the command.
                For j As Integer = objSubItem.Attachments.Count To 1 Step -1

                    Dim Attach As Outlook.Attachment = objSubItem.Attachments(j)

                    Attach.Delete()
                    ' Saving after each removal stores the change at once, so attachments removed
                    ' before a later failure stay removed.
                    objSubItem.Save()

                    ' Num counts attachments, not items: two items with three attachments each
                    ' give 6.
                    Num = Num + 1

                Next
            Next
            ' The beep sounds before the message box appears.
            Beep()

            MsgBox(Num & " вложений в выбранной папке удалено!")

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A Shared command that cleans the default calendar in three passes over one sorted Items
    ''' collection. It first deletes appointments starting at one fixed moment, then those whose
    ''' Categories is exactly "Календарь", then the later item of each adjacent pair with equal
    ''' Subject and Start after sorting by subject. All three passes add to one count shown at the
    ''' end. There is no Try, so any exception goes to the caller.
    ''' </summary>
    Public Shared Sub DeleteCalendarDuplicates()
        Dim app As Outlook.Application = CreateObject("Outlook.Application")

        ' Get a reference to the calendar folder.
        Dim ns As Outlook.NameSpace = app.GetNamespace("MAPI")
        ' Sorting, deleting and indexing all act on this one Items object, so the order set by
        ' Sort holds for the loops that index into it.
        Dim myCalendarItems As Outlook.Items = ns.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderCalendar).Items

        ' Sort by subject.
        myCalendarItems.Sort("Subject", Type.Missing)
        Dim DelCount As Int32 = 0

        ' This second Sort replaces the subject order set just before it, so the first two passes
        ' run in Start order.
        myCalendarItems.Sort("Start", Type.Missing)

        Dim appt As Outlook.AppointmentItem = Nothing

        ' Going from Count down to 1 lets an appointment be deleted without shifting the ones at
        ' lower indexes that are still to be checked.
        For i As Int32 = myCalendarItems.Count To 1 Step -1
            ' CType requires every entry to be an AppointmentItem; any other item type in the
            ' calendar raises InvalidCastException here.
            appt = CType(myCalendarItems(i), Outlook.AppointmentItem)

            ' Start is a Date, so the string is converted to a Date under the current culture
            ' before the comparison. Whether anything matches therefore depends on that culture
            ' reading this dotted form.
            If appt.Start = "01.01.2001 1:00:00" Then
                appt.Delete()

                DelCount = DelCount + 1
            End If

        Next

        ' Count is read again here, so the second pass covers only what the first pass left.
        For i As Integer = myCalendarItems.Count To 1 Step -1
            appt = CType(myCalendarItems(i), Outlook.AppointmentItem)

            ' The whole Categories string is compared, so an appointment that carries this
            ' category alongside others is not matched.
            If appt.Categories = "Календарь" Then
                appt.Delete()

                DelCount = DelCount + 1
            End If

        Next

        ' Sort by subject.
        myCalendarItems.Sort("Subject", Type.Missing)
        Dim appt1 As Outlook.AppointmentItem = Nothing
        Dim appt2 As Outlook.AppointmentItem = Nothing
        ' After the subject sort, items with equal subjects are neighbours. Walking from Count
        ' down to 2, item i is deleted when it matches item i-1 on both Subject and Start, and
        ' deleting i leaves i-1 in place for the next comparison. Three identical copies at
        ' indexes 3, 2 and 1 lose 3 (against 2) and then 2 (against 1), keeping one.
        For i As Integer = myCalendarItems.Count To 2 Step -1
            appt1 = CType(myCalendarItems(i), Outlook.AppointmentItem)
            appt2 = CType(myCalendarItems(i - 1), Outlook.AppointmentItem)

            With appt1
                ' And evaluates both sides, and the Start test is an exact Date equality, so a
                ' copy that starts a minute later survives.
                If .Subject = appt2.Subject And .Start = appt2.Start Then
                    .Delete()
                    DelCount = DelCount + 1
                End If
            End With

        Next

        ' The total includes deletions from all three passes.
        MsgBox(DelCount & " дубликатов удалено!", MsgBoxStyle.OkOnly, "Удаление дубликатов календаря")
    End Sub

    ''' <summary>
    ''' This runs on every explorer selection change. Only when the Options\Ht key exists does each
    ''' selected mail in plain-text format get its HTMLBody assigned back to itself and then get
    ''' saved. TryCast skips items that are not mail, and the empty Catch drops any error.
    ''' </summary>
    Private Sub explorer_SelectionChange()
        ' selectedItems is emptied on every call, before the key is even checked.
        selectedItems.Clear()
        Try
            Dim reg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Ht", False)
            If (reg IsNot Nothing) Then
            Else
                Return
            End If
            For Each selectedItem As Object In Explorer.Selection
                Dim Item As Outlook.MailItem = TryCast(selectedItem, Outlook.MailItem)

                If Item IsNot Nothing AndAlso Item.BodyFormat = Outlook.OlBodyFormat.olFormatPlain Then

                    ' The self-assignment is what converts the mail: reading HTMLBody of a
                    ' plain-text mail yields Outlook's HTML rendering of it, and writing that back
                    ' switches the body format to HTML.
                    Item.HTMLBody = Item.HTMLBody

                    ' Saving keeps the new format on the stored item, not only in the open view.
                    Item.Save()
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An ItemSend handler that packs each large attachment of the outgoing mail into its own .7z
    ''' archive with 7zG.exe, replacing the original when the archiver exits with 0. It acts only
    ''' with a licence (RU non-zero), without the Options\Winrar and Options\Full keys, and with the
    ''' Outlook key, which leaves the other three packing handlers idle for the same mail. Unlike
    ''' the folder command, the archive name carries the current time in the pattern stored in the
    ''' Date value, and the item is not saved here.
    ''' </summary>
    Public Sub PackEachAttachmentWith7Zip(ByVal item As Outlook.MailItem, ByRef cancel As Boolean)
        Try

            Dim F As String

            Dim TempDir As String = "C:\7-zip mail\"

            ' Without an accepted licence the handler returns before touching the mail.
            If Not (RU <> 0) Then Return

            Dim reg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Winrar", False)
            ' The empty Then branch makes the code go on only when the Winrar key is absent. When
            ' it is present, the WinRAR handlers take the mail instead.
            If (reg Is Nothing) Then
            Else
                Return
            End If

            Dim rek As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Outlook", False)

            ' The Outlook key is the master switch for packing on send.
            If rek Is Nothing Then Return

            Dim rek1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Full", False)
            ' When Full is present, PackAllAttachmentsWith7Zip does the work, so this handler
            ' steps aside.
            If (rek1 Is Nothing) Then
            Else
                Return
            End If

            ' A mail with no attachments goes out untouched.
            If item.Attachments.Count = 0 Then Return

            ' This check runs on every send that reaches it, so the warning appears each time
            ' until the archiver is installed at this path.
            If Not File.Exists("C:\Program Files\7-Zip\7zG.exe") Then
                MsgBox("Внимание! 7-zip не обнаружен!" & vbCrLf &
                       "Для работы программы установите 7-zip в папку по умолчанию!" & vbCrLf &
                       "C:\Program Files\7-Zip\7zG.exe")
                Return
            End If

            ' The directory is cleared before packing, because every .7z file found in it
            ' afterwards is attached to the outgoing mail.
            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

            ' The Options\rar key selects the test for already packed files, exactly as in the
            ' folder commands.
            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\rar", False)

            If reg1 Is Nothing Then

                ' Attachments are walked downward, so deleting the current one does not move those
                ' still to come, and archives added at the end lie beyond the fixed bound.
                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    Dim Size As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

                    ' The threshold is in kilobytes, so Size "300" gives "307200" bytes. It is
                    ' read again for every attachment.
                    Dim SaveSize As String = Size * 1024

                    ' Only names ending in "7z" are treated as already packed in this branch.
                    If Attach.Size >= SaveSize And (Right(Attach.FileName, 2) <> "7z") Then
                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        Attach.SaveAsFile(TempDir & AttachName)

                        ' This Return ends the handler and skips every GC call below it. The mail
                        ' is then sent with whatever was packed so far.
                        If Directory.GetFiles(TempDir).Length = 0 Then Return

                        Dim psi As New ProcessStartInfo()

                        ' A missing Date value comes back as Nothing, which the = test treats as
                        ' equal to "", so no time is added to the name.
                        Dim dater As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Date", Nothing)
                        Dim formattedTime As String

                        If dater = "" Then
                            formattedTime = ""
                        Else
                            ' Format applies the stored pattern to the current time. With
                            ' "_yyyyMMdd" stored, "report.pdf" gets an underscore plus the year,
                            ' month and day appended before ".7z".
                            formattedTime = Format(Now, dater)
                        End If

                        ' The archive path is the temp directory, the attachment name, the
                        ' optional time text and ".7z".
                        Dim ArchivePath As String = TempDir & AttachName & formattedTime & ".7z"
                        psi.FileName = "C:\Program Files\7-Zip\7zG.exe"

                        Dim reg2 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                        If reg2 Is Nothing Then
                            psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                        Else
                            Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                            ' The password value is quoted, with inner quotes escaped as a
                            ' backslash and a quote.
                            psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """ ""-p" & Replace(Password, """", "\""") & """"
                        End If

                        psi.WindowStyle = ProcessWindowStyle.Normal
                        psi.UseShellExecute = False
                        psi.RedirectStandardInput = True
                        psi.RedirectStandardError = True
                        psi.RedirectStandardOutput = True

                        Dim pro As Process = Process.Start(psi)
                        ' Sending waits here until the archiver has finished.
                        pro.WaitForExit()

                        For Each fileName As String In Directory.GetFiles(TempDir)
                            Dim Ext As New FileInfo(fileName)
                            F = Ext.Extension

                            ' The new archive is the only .7z in the freshly emptied directory, so
                            ' it is what gets attached.
                            If F = ".7z" Then
                                item.Attachments.Add(fileName)
                            End If

                        Next

                        ' The original goes away only on exit code 0. On failure the mail keeps
                        ' it.
                        If pro.ExitCode = 0 Then
                            Attach.Delete()
                        End If
                        pro.Close()

                        ' The directory is emptied after the Add, once the archive has been
                        ' attached.
                        For Each fileName As String In Directory.GetFiles(TempDir)
                            File.Delete(fileName)
                        Next

                    End If
                Next

                ' Two rounds of collecting and finalizing release the COM wrappers of the
                ' attachments handled in the loop; the second round collects what the first
                ' round's finalizers freed. This branch runs the pair twice, once here and once
                ' after End Try.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                GC.WaitForPendingFinalizers()
            Else

                ' The steps are the same as above, but any of the ten ending constants marks a
                ' file as already packed.
                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    Dim Size As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

                    Dim SaveSize As String = Size * 1024

                    ' For example, "a.cab" gives "cab" and "b.gz" gives ".gz", so both are
                    ' skipped, while "c.xlsx" gives "lsx" and is packed.
                    If Attach.Size >= SaveSize And (Right(Attach.FileName, 3) <> RarEnding And
                                                    Right(Attach.FileName, 3) <> ZipEnding And
                                                    Right(Attach.FileName, 3) <> SevenZipEnding And
                                                    Right(Attach.FileName, 3) <> GzEnding And
                                                    Right(Attach.FileName, 3) <> Bz2Ending And
                                                    Right(Attach.FileName, 3) <> XzEnding And
                                                    Right(Attach.FileName, 3) <> TarEnding And
                                                    Right(Attach.FileName, 3) <> CabEnding And
                                                    Right(Attach.FileName, 3) <> ArjEnding And
                                                    Right(Attach.FileName, 3) <> LzhEnding) Then

                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        Attach.SaveAsFile(TempDir & AttachName)

                        ' As in the other branch, this Return ends the whole handler and skips the
                        ' GC calls.
                        If Directory.GetFiles(TempDir).Length = 0 Then Return

                        Dim psi As New ProcessStartInfo()
                        Dim dater As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Date", Nothing)
                        Dim formattedTime As String
                        If dater = "" Then
                            formattedTime = ""
                        Else
                            formattedTime = Format(Now, dater)
                        End If
                        ' The name uses the same optional time suffix from the Date value.
                        Dim ArchivePath As String = TempDir & AttachName & formattedTime & ".7z"
                        psi.FileName = "C:\Program Files\7-Zip\7zG.exe"

                        Dim reg2 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                        If reg2 Is Nothing Then
                            psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                        Else
                            Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                            ' This password variant matches the one in the other branch.
                            psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & AttachName & """ ""-p" & Replace(Password, """", "\""") & """"
                        End If

                        psi.WindowStyle = ProcessWindowStyle.Normal
                        psi.UseShellExecute = False
                        psi.RedirectStandardInput = True
                        psi.RedirectStandardError = True
                        psi.RedirectStandardOutput = True

                        Dim pro As Process = Process.Start(psi)
                        ' The wait lasts until 7zG.exe exits.
                        pro.WaitForExit()

                        For Each fileName As String In Directory.GetFiles(TempDir)
                            Dim Ext As New FileInfo(fileName)
                            F = Ext.Extension

                            If F = ".7z" Then
                                item.Attachments.Add(fileName)
                            End If

                        Next

                        ' The original is removed only on exit code 0.
                        If pro.ExitCode = 0 Then
                            Attach.Delete()
                        End If
                        pro.Close()

                        ' The directory is emptied after attaching.
                        For Each fileName As String In Directory.GetFiles(TempDir)
                            File.Delete(fileName)
                        Next

                    End If

                Next

            End If

        Catch ex As Exception
            ' The error is shown, yet the send still goes ahead because cancel is never set.
            MsgBox(ex.Message)

        End Try
        ' These calls run after a normal end and after the Catch, but not after a Return inside
        ' the Try.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' An ItemSend handler that packs every large attachment of the outgoing mail into one 7zG.exe
    ''' archive, named from the Name and Date values under Options. It needs the Outlook and
    ''' Options\Full keys and no Options\Winrar key, but no licence. Qualifying attachments are
    ''' first saved to the temp directory, the directory is packed as a whole, and the archive is
    ''' attached. On exit code 0, the attachments that pass the same size and ending test are
    ''' deleted.
    ''' </summary>
    Public Sub PackAllAttachmentsWith7Zip(ByVal item As Outlook.MailItem, ByRef cancel As Boolean)
        Try

            Dim TempDir As String = "C:\7-zip mail\"
            Dim SizeKb As String
            Dim Size As String

            Dim reg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Winrar", False)
            ' When the Winrar key is present, PackAllAttachmentsWithWinRar handles the mail
            ' instead.
            If (reg Is Nothing) Then
            Else
                Return
            End If

            Dim rek As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Outlook", False)

            ' Without the Outlook key, no packing happens on send.
            If rek Is Nothing Then Return
            Dim rek1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Full", False)

            ' Without Full, PackEachAttachmentWith7Zip is the handler that acts.
            If rek1 Is Nothing Then Return
            If item.Attachments.Count = 0 Then Return

            If Not File.Exists("C:\Program Files\7-Zip\7zG.exe") Then
                MsgBox("Внимание! 7-zip не обнаружен!" & vbCrLf &
                       "Для работы программы установите 7-zip в папку по умолчанию!" & vbCrLf &
                       "C:\Program Files\7-Zip\7zG.exe")
                Return
            End If

            ' The threshold is read once for the whole mail and reused in both the saving and the
            ' deleting loops.
            SizeKb = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

            ' For example, "500" becomes "512000", and the comparisons convert it to a number.
            Size = SizeKb * 1024

            ' The directory is cleared first, because the archiver later packs everything in it.
            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

            ' rek2 is kept because the same choice has to be applied again when the originals are
            ' deleted.
            Dim rek2 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\rar", False)

            If rek2 Is Nothing Then
                ' Attachments are saved from the last index down, which decides which of two equal
                ' names receives the suffix.
                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    If Attach.Size >= Size And (Right(Attach.FileName, 2) <> "7z") Then
                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        ' Two attachments named "scan.jpg" at indexes 3 and 1: index 3 is saved
                        ' first as "scan.jpg", then index 1 finds that file and is saved as "scan
                        ' (1).jpg", so both reach the archive. The suffix is the attachment's own
                        ' index, so different duplicates get different names.
                        If Directory.GetFiles(TempDir, AttachName).Length > 0 Then AttachName = Path.GetFileNameWithoutExtension(AttachName) & " (" & i & ")" & Path.GetExtension(AttachName)
                        Attach.SaveAsFile(TempDir & AttachName)
                    End If
                Next
            Else

                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    ' This applies the ten-ending test. "data.arj" ends in "arj" and is neither
                    ' saved nor later deleted.
                    If Attach.Size >= Size And (Right(Attach.FileName, 3) <> RarEnding And
                                                Right(Attach.FileName, 3) <> ZipEnding And
                                                Right(Attach.FileName, 3) <> SevenZipEnding And
                                                Right(Attach.FileName, 3) <> GzEnding And
                                                Right(Attach.FileName, 3) <> Bz2Ending And
                                                Right(Attach.FileName, 3) <> XzEnding And
                                                Right(Attach.FileName, 3) <> TarEnding And
                                                Right(Attach.FileName, 3) <> CabEnding And
                                                Right(Attach.FileName, 3) <> ArjEnding And
                                                Right(Attach.FileName, 3) <> LzhEnding) Then
                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        ' Name clashes are resolved the same way as in the other branch.
                        If Directory.GetFiles(TempDir, AttachName).Length > 0 Then AttachName = Path.GetFileNameWithoutExtension(AttachName) & " (" & i & ")" & Path.GetExtension(AttachName)
                        Attach.SaveAsFile(TempDir & AttachName)
                    End If
                Next

            End If

            ' When nothing qualified, the handler returns and the mail goes out unchanged. This
            ' also skips the GC calls after End Try.
            If Directory.GetFiles(TempDir).Length = 0 Then Return

            Dim psi As New ProcessStartInfo()

            ' A missing or empty Date value means no time text is added.
            Dim DateFormat As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Date", Nothing)
            Dim ArchiveName As String

            ' With Name "Files" and Date "_yyyyMMdd", the archive is named "Files" followed by an
            ' underscore and the current year, month and day.
            If DateFormat <> "" Then
                ArchiveName = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Name", Nothing) & Format(Now, DateFormat)
            Else
                ArchiveName = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Name", Nothing)
            End If

            ' The single archive goes into the same temp directory as the files it packs.
            Dim ArchivePath As String = TempDir & ArchiveName & ".7z"

            psi.FileName = "C:\Program Files\7-Zip\7zG.exe"

            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

            If reg1 Is Nothing Then
                ' The trailing * makes the archiver take every file in the temp directory, which
                ' means all attachments saved above.
                psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & "*"""
            Else
                Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                ' This password variant uses the same quote escaping.
                psi.Arguments = "a -ssw -mx9 """ & ArchivePath & """ """ & TempDir & "*"" ""-p" & Replace(Password, """", "\""") & """"
            End If

            psi.WindowStyle = ProcessWindowStyle.Normal
            psi.UseShellExecute = False
            psi.RedirectStandardInput = True
            psi.RedirectStandardError = True
            psi.RedirectStandardOutput = True

            Dim pro As Process = Process.Start(psi)
            ' The wait ensures the archive is complete before the scan below.
            pro.WaitForExit()

            ' The saved originals never end in .7z, since that ending fails both saving tests, so
            ' only the new archive is attached.
            For Each fileName As String In Directory.GetFiles(TempDir)
                Dim Ext As New FileInfo(fileName)
                Dim F As String = Ext.Extension

                If F = ".7z" Then
                    item.Attachments.Add(fileName)
                End If

            Next

            ' The deletion test mirrors the saving test, so exactly the packed originals are
            ' removed. The new archive ends in "7z" and fails both tests, so it survives, as does
            ' every attachment below the threshold.
            If pro.ExitCode = 0 Then
                If rek2 Is Nothing Then
                    For i As Integer = item.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = item.Attachments(i)

                        If (Right(Attach.FileName, 2) <> "7z") And Attach.Size >= Size Then
                            Attach.Delete()
                        End If
                    Next

                Else

                    ' These are the same ten endings that governed the saving loop.
                    For i As Integer = item.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = item.Attachments(i)

                        If Attach.Size >= Size And (Right(Attach.FileName, 3) <> RarEnding And
                                                    Right(Attach.FileName, 3) <> ZipEnding And
                                                    Right(Attach.FileName, 3) <> SevenZipEnding And
                                                    Right(Attach.FileName, 3) <> GzEnding And
                                                    Right(Attach.FileName, 3) <> Bz2Ending And
                                                    Right(Attach.FileName, 3) <> XzEnding And
                                                    Right(Attach.FileName, 3) <> TarEnding And
                                                    Right(Attach.FileName, 3) <> CabEnding And
                                                    Right(Attach.FileName, 3) <> ArjEnding And
                                                    Right(Attach.FileName, 3) <> LzhEnding) Then
                            Attach.Delete()
                        End If
                    Next
                End If
            End If
            ' The process is closed whatever its exit code was.
            pro.Close()
            ' The directory is cleared after the Add, which has already copied the archive into
            ' the mail.
            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

        Catch ex As Exception
            ' The error is shown and the send continues.
            MsgBox(ex.Message)
        End Try

        ' The collection rounds release the COM wrappers used above. They are skipped when a
        ' Return inside the Try ended the handler.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' An ItemSend handler that packs each large attachment of the outgoing mail into its own .rar
    ''' archive with WinRAR.exe. It needs a licence (RU non-zero), the Options\Winrar and Outlook
    ''' keys, and no Options\Full key. The threshold is read once before the loop. With -df, WinRAR
    ''' removes each saved copy after archiving, so the temp directory holds just the new .rar when
    ''' it is scanned.
    ''' </summary>
    Public Sub PackEachAttachmentWithWinRar(ByVal item As Outlook.MailItem, ByRef cancel As Boolean)
        Try

            Dim F As String

            Dim TempDir As String = "C:\7-zip mail\"

            ' Without an accepted licence the handler does nothing.
            If Not (RU <> 0) Then Return

            Dim reg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Winrar", False)
            ' The empty Then branch means the code continues only when the Winrar key exists.
            If reg IsNot Nothing Then
            Else
                Return
            End If

            Dim rek As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Outlook", False)

            ' The Outlook key is required, as in every packing handler.
            If rek Is Nothing Then Return

            Dim rek1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Full", False)
            ' When Full is present, PackAllAttachmentsWithWinRar takes the mail instead.
            If (rek1 Is Nothing) Then
            Else
                Return
            End If

            ' A mail without attachments is left alone.
            If item.Attachments.Count = 0 Then Return

            ' The executable is looked for only at this path, and the warning repeats on every
            ' send until it is found.
            If Not File.Exists("C:\Program Files\WinRAR\WinRAR.exe") Then
                MsgBox("Внимание! WinRar не обнаружен!" & vbCrLf &
                       "Для работы программы установите Winrar в папку по умолчанию!" & vbCrLf &
                       "C:\Program Files\WinRAR\WinRaR.exe")
                Return
            End If

            ' The directory is cleared, because every .rar found there afterwards is attached.
            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

            ' The Size value is in kilobytes.
            Dim SizeKb As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

            ' For example, "200" gives "204800" bytes, a threshold used for every attachment of
            ' this mail.
            Dim Size As String = SizeKb * 1024

            ' The Options\rar key switches between the "rar"-only test and the ten-ending test.
            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\rar", False)

            If reg1 Is Nothing Then

                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    ' An attachment whose name ends in "rar" is never packed again in this branch.
                    If Attach.Size >= Size And (Right(Attach.FileName, 3) <> "rar") Then
                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        Attach.SaveAsFile(TempDir & AttachName)

                        ' This Return ends the handler and skips the GC calls.
                        If Directory.GetFiles(TempDir).Length = 0 Then Return

                        Dim psi As New ProcessStartInfo()

                        ' An empty or missing Date value leaves the time text out of the name.
                        Dim dater As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Date", Nothing)
                        Dim formattedTime As String

                        If dater = "" Then
                            formattedTime = ""
                        Else
                            formattedTime = Format(Now, dater)
                        End If
                        ' The archive name is the attachment name, the optional time text and
                        ' ".rar".
                        Dim ArchivePath As String = TempDir & AttachName & formattedTime & ".rar"

                        psi.FileName = "C:\Program Files\WinRAR\WinRAR.exe"

                        Dim reg2 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                        If reg2 Is Nothing Then
                            ' -df removes the saved copy once it is archived, so only the .rar is
                            ' left for the scan.
                            psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                        Else
                            Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                            ' -hp protects the archive with the stored password and hides the file
                            ' names inside it.
                            psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & (AttachName & """ ""-hp" & Replace(Password, """", "\""") & """")
                        End If

                        psi.WindowStyle = ProcessWindowStyle.Normal
                        psi.UseShellExecute = False
                        psi.RedirectStandardInput = True
                        psi.RedirectStandardError = True
                        psi.RedirectStandardOutput = True

                        Dim pro As Process = Process.Start(psi)
                        ' Sending waits for WinRAR to exit.
                        pro.WaitForExit()

                        For Each fileName As String In Directory.GetFiles(TempDir)
                            Dim Ext As New FileInfo(fileName)
                            F = Ext.Extension

                            ' Only the .rar is attached.
                            If F = ".rar" Then
                                item.Attachments.Add(fileName)
                            End If
                        Next

                        ' The original is replaced only on exit code 0.
                        If pro.ExitCode = 0 Then
                            Attach.Delete()
                        End If
                        pro.Close()

                        ' The directory is emptied after attaching, ready for the next attachment.
                        For Each fileName As String In Directory.GetFiles(TempDir)
                            File.Delete(fileName)
                        Next

                    End If

                Next
                ' The same double collection as in the 7zG.exe handler runs here and again after
                ' End Try.
                GC.Collect()
                GC.WaitForPendingFinalizers()
                GC.Collect()
                GC.WaitForPendingFinalizers()

            Else

                ' This branch uses the ten-ending test and follows the same steps.
                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    ' For example, "logs.lzh" ends in "lzh" and is skipped, while "draft.docx"
                    ' ends in "ocx" and is packed.
                    If Attach.Size >= Size And (Right(Attach.FileName, 3) <> RarEnding And
                                                Right(Attach.FileName, 3) <> ZipEnding And
                                                Right(Attach.FileName, 3) <> SevenZipEnding And
                                                Right(Attach.FileName, 3) <> GzEnding And
                                                Right(Attach.FileName, 3) <> Bz2Ending And
                                                Right(Attach.FileName, 3) <> XzEnding And
                                                Right(Attach.FileName, 3) <> TarEnding And
                                                Right(Attach.FileName, 3) <> CabEnding And
                                                Right(Attach.FileName, 3) <> ArjEnding And
                                                Right(Attach.FileName, 3) <> LzhEnding) Then

                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        Attach.SaveAsFile(TempDir & AttachName)

                        ' An empty directory ends the handler here as well.
                        If Directory.GetFiles(TempDir).Length = 0 Then Return

                        Dim psi As New ProcessStartInfo()
                        Dim dater As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Date", Nothing)
                        Dim formattedTime As String

                        If dater = "" Then
                            formattedTime = ""
                        Else
                            formattedTime = Format(Now, dater)
                        End If

                        ' The name pattern is the same as in the other branch.
                        Dim ArchivePath As String = TempDir & AttachName & formattedTime & ".rar"

                        psi.FileName = "C:\Program Files\WinRAR\WinRAR.exe"

                        Dim reg2 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

                        If reg2 Is Nothing Then
                            psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & AttachName & """"
                        Else
                            Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                            ' This is the same -hp password argument.
                            psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & AttachName & """ ""-hp" & Replace(Password, """", "\""") & """"
                        End If

                        psi.WindowStyle = ProcessWindowStyle.Normal
                        psi.UseShellExecute = False
                        psi.RedirectStandardInput = True
                        psi.RedirectStandardError = True
                        psi.RedirectStandardOutput = True

                        ' The process is started and waited for before the scan.
                        Dim pro As Process = Process.Start(psi)
                        pro.WaitForExit()

                        For Each fileName As String In Directory.GetFiles(TempDir)
                            Dim Ext As New FileInfo(fileName)
                            F = Ext.Extension

                            ' The .rar is attached.
                            If F = ".rar" Then
                                item.Attachments.Add(fileName)
                            End If

                        Next

                        ' The original is deleted only on exit code 0.
                        If pro.ExitCode = 0 Then
                            Attach.Delete()
                        End If
                        pro.Close()

                        ' The directory is emptied after each attachment.
                        For Each fileName As String In Directory.GetFiles(TempDir)
                            File.Delete(fileName)
                        Next

                    End If
                Next

            End If

        Catch ex As Exception
            ' The error is shown, and the send still goes on.
            MsgBox(ex.Message)
        End Try
        ' These calls run only when the Try was not left by a Return.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' An ItemSend handler that packs every large attachment of the outgoing mail into one .rar
    ''' archive named from the Name and Date values under Options. It needs the Options\Winrar,
    ''' Outlook and Options\Full keys, but no licence. The flow matches PackAllAttachmentsWith7Zip:
    ''' save, pack the whole temp directory, attach the archive, and on exit code 0 delete the
    ''' originals that pass the same test. With -df, WinRAR also deletes the saved copies.
    ''' </summary>
    Public Sub PackAllAttachmentsWithWinRar(ByVal item As Outlook.MailItem, ByRef cancel As Boolean)
        Try
            Dim TempDir As String = "C:\7-zip mail\"
            Dim SizeKb As String
            Dim DateFormat As String
            Dim Size As String
            Dim ArchiveName As String

            Dim reg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Winrar", False)
            ' The empty Then branch means the code continues only when the Winrar key exists.
            If reg IsNot Nothing Then
            Else
                Return
            End If

            Dim rek As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Outlook", False)

            ' The Outlook key is required.
            If rek Is Nothing Then Return

            Dim rek1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Full", False)
            ' Without Full, PackEachAttachmentWithWinRar is the handler that acts.
            If (rek1 Is Nothing) Then
                Return
            End If
            ' A mail without attachments is sent untouched.
            If item.Attachments.Count = 0 Then Return

            ' The WinRAR.exe executable is checked only at its fixed path.
            If Not File.Exists("C:\Program Files\WinRAR\WinRAR.exe") Then
                MsgBox("Внимание! WinRar не обнаружен!" & vbCrLf &
                       "Для работы программы установите Winrar в папку по умолчанию!" & vbCrLf &
                       "C:\Program Files\WinRAR\WinRaR.exe")
                Return
            End If

            ' The threshold is read once, in kilobytes.
            SizeKb = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Size", Nothing)

            ' It is turned into bytes: "100" becomes "102400".
            Size = SizeKb * 1024

            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

            ' rek2 is kept so the deleting loop can apply the same test as the saving loop.
            Dim rek2 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\rar", False)

            If rek2 Is Nothing Then
                ' Attachments are saved from the last index down.
                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    ' Without the option, only names ending in "rar" are treated as packed.
                    If (Right(Attach.FileName, 3) <> "rar") And Attach.Size >= Size Then
                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        ' A duplicate name gets its index as a suffix: a second "a.txt" at index 2
                        ' is saved as "a (2).txt".
                        If Directory.GetFiles(TempDir, AttachName).Length > 0 Then AttachName = Path.GetFileNameWithoutExtension(AttachName) & " (" & i & ")" & Path.GetExtension(AttachName)
                        Attach.SaveAsFile(TempDir & AttachName)
                    End If
                Next
            Else

                ' This branch uses the ten-ending test instead.
                For i As Integer = item.Attachments.Count To 1 Step -1
                    Dim Attach As Outlook.Attachment = item.Attachments(i)

                    ' "pack.bz2" gives "bz2" and is skipped; "image.png" gives "png" and is saved
                    ' when large enough.
                    If Attach.Size >= Size And (Right(Attach.FileName, 3) <> RarEnding And
                                                Right(Attach.FileName, 3) <> ZipEnding And
                                                Right(Attach.FileName, 3) <> SevenZipEnding And
                                                Right(Attach.FileName, 3) <> GzEnding And
                                                Right(Attach.FileName, 3) <> Bz2Ending And
                                                Right(Attach.FileName, 3) <> XzEnding And
                                                Right(Attach.FileName, 3) <> TarEnding And
                                                Right(Attach.FileName, 3) <> CabEnding And
                                                Right(Attach.FileName, 3) <> ArjEnding And
                                                Right(Attach.FileName, 3) <> LzhEnding) Then
                        Dim AttachName As String = Path.GetFileName(Attach.FileName)
                        ' Clashing names are renamed the same way.
                        If Directory.GetFiles(TempDir, AttachName).Length > 0 Then AttachName = Path.GetFileNameWithoutExtension(AttachName) & " (" & i & ")" & Path.GetExtension(AttachName)
                        Attach.SaveAsFile(TempDir & AttachName)
                    End If
                Next
            End If

            ' When nothing was saved, the mail goes out unchanged and the GC calls are skipped.
            If Directory.GetFiles(TempDir).Length = 0 Then Return

            Dim psi As New ProcessStartInfo()
            ' A missing or empty Date value leaves just the Name value as the archive name.
            DateFormat = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Date", Nothing)

            ' For example, Name "Docs" with Date "_HHmm" gives "Docs" plus an underscore and the
            ' current hour and minute.
            If DateFormat <> "" Then
                ArchiveName = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Name", Nothing)

                ArchiveName = ArchiveName & Format(Now, DateFormat)
            Else
                ArchiveName = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Name", Nothing)
            End If

            ' The archive is written inside the temp directory it packs.
            Dim ArchivePath As String = TempDir & ArchiveName & ".rar"

            psi.FileName = "C:\Program Files\WinRAR\WinRAR.exe"

            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\PSW", False)

            If reg1 Is Nothing Then
                ' The * takes every saved file, and -df then deletes them, so the later scan sees
                ' only the .rar.
                psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & "*"""
            Else
                Dim Password As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Pwd", Nothing)
                ' -hp applies the stored password, with quotes escaped.
                psi.Arguments = "a -s -ep1 -df -m5 """ & ArchivePath & """ """ & TempDir & "*"" ""-hp" & Replace(Password, """", "\""") & """"
            End If

            psi.WindowStyle = ProcessWindowStyle.Normal
            psi.UseShellExecute = False
            psi.RedirectStandardInput = True
            psi.RedirectStandardError = True
            psi.RedirectStandardOutput = True

            Dim pro As Process = Process.Start(psi)
            ' The wait lasts until WinRAR has written the archive.
            pro.WaitForExit()

            ' Only the .rar extension is attached.
            For Each fileName As String In Directory.GetFiles(TempDir)
                Dim Ext As New FileInfo(fileName)
                Dim F As String = Ext.Extension

                If F = ".rar" Then
                    item.Attachments.Add(fileName)
                End If
            Next

            ' The originals are removed only when WinRAR succeeded.
            If pro.ExitCode = 0 Then
                ' This mirrors the saving test: the new archive ends in "rar", so it is kept.
                If rek2 Is Nothing Then
                    For i As Integer = item.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = item.Attachments(i)

                        ' Attachments below the threshold and other .rar files stay as they are.
                        If (Right(Attach.FileName, 3) <> "rar") And Attach.Size >= Size Then
                            Attach.Delete()
                        End If
                    Next

                Else

                    ' In the ten-ending branch, the new ".rar" ends in "rar" and is kept for the
                    ' same reason.
                    For i As Integer = item.Attachments.Count To 1 Step -1
                        Dim Attach As Outlook.Attachment = item.Attachments(i)

                        ' The same endings as in the saving loop decide which originals go.
                        If Attach.Size >= Size And (Right(Attach.FileName, 3) <> RarEnding And
                                                    Right(Attach.FileName, 3) <> ZipEnding And
                                                    Right(Attach.FileName, 3) <> SevenZipEnding And
                                                    Right(Attach.FileName, 3) <> GzEnding And
                                                    Right(Attach.FileName, 3) <> Bz2Ending And
                                                    Right(Attach.FileName, 3) <> XzEnding And
                                                    Right(Attach.FileName, 3) <> TarEnding And
                                                    Right(Attach.FileName, 3) <> CabEnding And
                                                    Right(Attach.FileName, 3) <> ArjEnding And
                                                    Right(Attach.FileName, 3) <> LzhEnding) Then
                            Attach.Delete()
                        End If
                    Next
                End If
            End If
            ' The process is closed whatever its exit code.
            pro.Close()

            ' The directory is cleared after the archive has been attached.
            For Each fileName As String In Directory.GetFiles(TempDir)
                File.Delete(fileName)
            Next

        Catch ex As Exception
            ' The error is shown, and the send is not cancelled.
            MsgBox(ex.Message)
        End Try
        ' The COM wrappers are released unless a Return inside the Try ended the handler first.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' An ItemSend handler that asks for read and delivery receipts on every outgoing mail while
    ''' the Options\Req key exists. Errors are dropped by the empty Catch.
    ''' </summary>
    Public Sub RequestReceipts(ByVal item As Outlook.MailItem, ByRef cancel As Boolean)
        Try
            ' The key's presence is all that matters; its values are not read.
            Dim reg1 As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Req", False)

            If reg1 IsNot Nothing Then

                ' Both flags are set together, so the sender gets a read receipt and a delivery
                ' report.
                item.ReadReceiptRequested = True
                item.OriginatorDeliveryReportRequested = True
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' An ItemSend handler with four independent steps, each switched by its own key under Options.
    ''' As offers to insert a signature into a nearly empty body, Sub puts attachment names into an
    ''' empty subject, Sig appends a version tag when the mail has attachments, and Greet prefixes a
    ''' greeting chosen by the hour. item is typed Object, so every member access is late-bound.
    ''' Body-format checks go through the inspector's command bars.
    ''' </summary>
    Public Sub AddSignatureSubjectAndGreeting(ByVal item As Object, ByRef cancel As Boolean)
        Try
            ' The presence of the As key turns on the signature check.
            Dim [As] As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\As", False)
            If [As] IsNot Nothing Then

                Dim d As String

                ' The body is read late-bound from the outgoing item.
                d = item.Body

                ' Len of Nothing is 0, so a body that is empty or up to three characters long,
                ' such as "ok", counts as unsigned.
                If (Len(d) <= 3) Then
                    ' The Us value is the signature name, both shown in the question and used to
                    ' find the menu entry.
                    Dim Sign As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Us", Nothing)

                    Dim vopros As String
                    vopros = "Письмо не подписано!" & vbCrLf &
                             "Вставить подпись " & Sign.ToString() & " ?"

                    ' MsgBoxSetForeground brings the question to the front while the send is in
                    ' progress.
                    If (MsgBox(vopros, MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.MsgBoxSetForeground, "Проверка подписи") = MsgBoxResult.Yes) Then

                        Dim ins As Microsoft.Office.Interop.Outlook.Inspector = Application.ActiveInspector()
                        Dim Comm As Microsoft.Office.Core.CommandBars = ins.CommandBars
                        ' This finds the command-bar control with Id 5608 and runs its child
                        ' control named by the Us value, late-bound through CObj.
                        CObj(Comm.FindControl(Id:=5608)).Controls(Sign).Execute()
                        ' The COM references are released at once instead of waiting for garbage
                        ' collection.
                        Marshal.ReleaseComObject(Comm)
                        Marshal.ReleaseComObject(ins)
                    End If

                End If
            End If

        Catch exMsg As Exception

            ' Any error in the signature step is shown. The Try ends here, so the subject, tag and
            ' greeting steps still run.
            System.Windows.Forms.MessageBox.Show(exMsg.Message, "Проверка подписи")

        End Try

        ' The presence of the Sub key turns on filling an empty subject.
        Dim [Sub] As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Sub", False)

        ' And evaluates both sides, so Subject is read even when the key is missing. This part is
        ' not inside a Try.
        If Not ([Sub] Is Nothing) And (item.Subject.ToString().Length = 0) Then
            Try
                For Each Attach As Object In item.Attachments
                    ' Each name is put in front of the current subject, so the result runs in
                    ' reverse. With "a.pdf" then "b.doc", the subject goes "" → "a.pdf " → "b.doc
                    ' a.pdf ".
                    item.Subject = Attach.FileName & " " & item.Subject
                Next
            Catch ex As Exception
            End Try
        End If

        ' Without an open inspector the handler returns here, skipping the tag, the greeting and
        ' both saves.
        Dim inspector As Microsoft.Office.Interop.Outlook.Inspector = Application.ActiveInspector()
        If inspector Is Nothing Then Return
        ' These command bars are used to learn the body format from which format button is
        ' pressed.
        Dim Commandbars As Microsoft.Office.Core.CommandBars = inspector.CommandBars
        ' Both the Sig key and the Outlook key have to exist for the tag to be added.
        Dim Sig As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Sig", False)
        Dim rek As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Outlook", False)
        Try
            ' Exit Try skips the plain-text tag when Sig is missing.
            If Sig Is Nothing Then Exit Try

            ' GetPressedMso tells whether the plain-text format button is pressed. Only mails with
            ' attachments get the tag.
            If item.Attachments.Count > 0 And Commandbars.GetPressedMso("MessageFormatPlainText") And (Not (rek Is Nothing)) Then
                ' The tag ends with " в. " and the add-in's assembly version.
                item.Body = item.Body & "7-zip Outlook" & String.Format(" в. {0}", My.Application.Info.Version.ToString())
            End If
        Catch ex As Exception
        End Try

        If Sig Is Nothing Then
        Else
            Try

                ' For HTML mails, a small link with the version is appended after the existing
                ' HTML.
                If item.Attachments.Count > 0 And Commandbars.GetPressedMso("MessageFormatHtml") And (Not (rek Is Nothing)) Then
                    item.HTMLBody = item.HTMLBody & "<a href=""http://www.mailpack.example""><small>7-zip Outlook</small></a>" &
                        String.Format("<small> в. {0}</small></a>", My.Application.Info.Version.ToString())
                End If

            Catch ex As Exception
            End Try
        End If

        If Sig Is Nothing Then
        Else

            Try
                ' For rich-text mails, the same HTML tag is appended to HTMLBody, and the
                ' rich-text format command is then run twice through a fresh inspector.
                If item.Attachments.Count > 0 And Commandbars.GetPressedMso("MessageFormatRichText") And (Not (rek Is Nothing)) Then

                    ' A separate inspector reference is fetched for this step and released right
                    ' after.
                    Dim ins As Microsoft.Office.Interop.Outlook.Inspector = Application.ActiveInspector()
                    Dim Comm As Microsoft.Office.Core.CommandBars = ins.CommandBars
                    item.HTMLBody = item.HTMLBody & "<a href=""http://www.mailpack.example""><small>7-zip Outlook</small></a>" &
                        String.Format("<small> в. {0}</small></a>", My.Application.Info.Version.ToString())
                    Comm.ExecuteMso("MessageFormatRichText")
                    Comm.ExecuteMso("MessageFormatRichText")
                    Marshal.ReleaseComObject(Comm)
                    Marshal.ReleaseComObject(ins)
                End If
            Catch ex As Exception
            End Try

            ' The shared inspector and its command bars are released and the item is saved only
            ' when Sig exists. Without Sig, those references are left to the runtime.
            Marshal.ReleaseComObject(Commandbars)
            Marshal.ReleaseComObject(inspector)
            item.Save()

        End If
        ' A fresh inspector and command bars are fetched here, because the earlier ones may have
        ' been released just above.
        Dim insp As Microsoft.Office.Interop.Outlook.Inspector = Application.ActiveInspector()
        Dim Commandbar As Microsoft.Office.Core.CommandBars = insp.CommandBars
        ' The presence of the Greet key turns on the greeting step.
        Dim Greet As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\7-Zip\Options\Greet", False)

        Try
            If Commandbar.GetPressedMso("MessageFormatHtml") And (Not (Greet Is Nothing)) Then

                ' HH gives a two-digit hour. "00" and "19" to "23" fall to Case Else. At 14:30, HH
                ' is "14", so the Den value is used.
                Select Case Format(DateTime.Now, "HH")
                    Case "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11"
                        Dim Utro As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Utro", Nothing)

                        ' The greeting goes in front of the whole HTML: the stored text, the To
                        ' line, " !" and then the old body.
                        item.HTMLBody = Utro & item.To & " !" & item.HTMLBody

                    Case "12", "13", "14", "15", "16", "17", "18"
                        Dim Den As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Den", Nothing)

                        item.HTMLBody = Den & item.To & " !" & item.HTMLBody

                    Case Else
                        Dim Vecher As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Vecher", Nothing)

                        item.HTMLBody = Vecher & item.To & " !" & item.HTMLBody
                End Select
            End If

        Catch ex As Exception
        End Try

        Try
            If Commandbar.GetPressedMso("MessageFormatPlainText") And (Not (Greet Is Nothing)) Then

                ' Plain-text mails use the same hour ranges and the same three values.
                Select Case Format(DateTime.Now, "HH")
                    Case "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11"

                        Dim Utro As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Utro", Nothing)

                        ' In plain text, the greeting is prefixed to Body instead of HTMLBody.
                        item.Body = Utro & item.To & " !" & item.Body

                    Case "12", "13", "14", "15", "16", "17", "18"

                        Dim Den As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Den", Nothing)
                        item.Body = Den & item.To & " !" & item.Body

                    Case Else
                        Dim Vecher As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Vecher", Nothing)

                        item.Body = Vecher & item.To & " !" & item.Body
                End Select
            End If

        Catch ex As Exception
        End Try
        Try
            If Commandbar.GetPressedMso("MessageFormatRichText") And (Not (Greet Is Nothing)) Then

                Select Case Format(DateTime.Now, "HH")
                    Case "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11"

                        Dim Utro As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Utro", Nothing)

                        ' Rich-text mails get the greeting through HTMLBody, like HTML mails.
                        item.HTMLBody = Utro & item.To & " !" & item.HTMLBody

                    Case "12", "13", "14", "15", "16", "17", "18"
                        Dim Den As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Den", Nothing)

                        item.HTMLBody = Den & item.To & " !" & item.HTMLBody

                    Case Else
                        Dim Vecher As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\SOFTWARE\7-Zip\Options", "Vecher", Nothing)

                        item.HTMLBody = Vecher & item.To & " !" & item.HTMLBody
                End Select

                ' Another inspector reference is taken just to run the rich-text command once
                ' after the greeting.
                Dim in1 As Microsoft.Office.Interop.Outlook.Inspector = Application.ActiveInspector()

                Dim Co1 As Microsoft.Office.Core.CommandBars = in1.CommandBars

                ' The rich-text format command is executed once after the greeting has been
                ' inserted.
                Co1.ExecuteMso("MessageFormatRichText")
                Marshal.ReleaseComObject(Co1)
                Marshal.ReleaseComObject(in1)
            End If

        Catch ex As Exception
        End Try
        ' This release and save run whether or not Sig existed, so with Sig present the item is
        ' saved twice.
        Marshal.ReleaseComObject(Commandbar)
        Marshal.ReleaseComObject(insp)
        ' The final save stores the subject and greeting changes before the mail is sent.
        item.Save()

    End Sub

End Class
