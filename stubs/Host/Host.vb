' Stand-in for Outlook as the add-in's host. It loads the add-in into an AppDomain of its own, as Office does, runs
' its lifecycle, creates its ribbons and runs the Windows Forms message loop of Outlook's interface thread. Commands
' come from standard input, one a line (README.md lists them); each is carried out on that thread and prints what
' it did. An exception that leaves one of the add-in's handlers is printed, and the host goes on.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Outlook = Microsoft.Office.Interop.Outlook

Module Host
    <STAThread>
    Sub Main(args As String())
        Dim domain = AppDomain.CreateDomain("AddIn", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Dim session = CType(domain.CreateInstanceAndUnwrap(GetType(Session).Assembly.FullName, GetType(Session).FullName), Session)
        session.Run(Path.GetFullPath(args(0)))
    End Sub
End Module

Public Class Session
    Inherits MarshalByRefObject
    Implements IServiceProvider

    Private ReadOnly App As New Outlook.Application()
    Private ReadOnly Formats As New Dictionary(Of String, Outlook.OlBodyFormat) From {
        {"plain", Outlook.OlBodyFormat.olFormatPlain}, {"html", Outlook.OlBodyFormat.olFormatHTML}, {"rtf", Outlook.OlBodyFormat.olFormatRichText}}
    Private ReadOnly Ribbons As New List(Of RibbonBase)
    Private AddIn As Object
    Private Last As Outlook.MailItem      ' the mail that attach, body and format apply to
    Private Composed As Outlook.MailItem  ' the mail that send sends
    Private UI As Control

    ' The reader thread hands the interface thread one line at a time, and takes the next when the interface thread
    ' waits for input: no command is in progress, or the latest one waits in a dialog that it opened.
    Private ReadOnly Gate As New Object()
    Private ReadOnly Ready As New AutoResetEvent(False)
    Private Posted As Boolean
    Private ReadOnly Running As New Stack(Of Integer)  ' for each command in progress, the windows open as it began

    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        Return If(serviceType Is GetType(Outlook.Application), App, Nothing)
    End Function

    Public Sub Run(addInPath As String)
        Console.InputEncoding = New UTF8Encoding(False)
        Console.OutputEncoding = New UTF8Encoding(False)
        Handlers.Failed = AddressOf Failed
        AddHandler Application.ThreadException, Sub(sender, e) Failed(e.Exception)
        Try
            Dim types = Assembly.LoadFrom(addInPath).GetTypes()
            AddIn = Activator.CreateInstance(types.First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False)), New Microsoft.Office.Tools.Outlook.Factory(), Me)
            For Each stage In {"Initialize", "InitializeDataBindings", "FinishInitialization"}
                Start(stage)
            Next
            For Each type In types.Where(Function(t) t.IsSubclassOf(GetType(RibbonBase)))
                Dim ribbon = CType(Activator.CreateInstance(type), RibbonBase)
                Ribbons.Add(ribbon)
                ribbon.PerformLoad()
            Next
        Catch ex As Exception
            ' A failure while loading the add-in or creating its ribbons is only printed, and the
            ' host still starts its message loop with whatever was loaded, whereas Office does not
            ' keep an add-in loaded whose startup throws.
            Failed(ex)
        End Try
        UI = New Control()
        UI.CreateControl()
        AddHandler Application.Idle, AddressOf Idle
        Dim reader As New Thread(AddressOf Read) With {.IsBackground = True}
        reader.Start()
        Console.WriteLine("ready")
        Application.Run()
    End Sub

    ''' <summary>Calls one of the add-in's lifecycle methods, as Office does.</summary>
    Private Sub Start(stage As String)
        AddIn.GetType().GetMethod(stage, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(AddIn, Nothing)
    End Sub

    Private Sub Failed(ex As Exception)
        If TypeOf ex Is TargetInvocationException Then ex = ex.InnerException
        Console.WriteLine("error: " & ex.GetType().Name & ": " & ex.Message)
    End Sub

    Private Sub Read()
        Do
            Ready.WaitOne()
            Dim line = If(Console.ReadLine(), "quit")
            SyncLock Gate
                Posted = True
                Ready.Reset()
            End SyncLock
            UI.BeginInvoke(New Action(Sub() Execute(line.Trim())))
        Loop
    End Sub

    Private Sub Idle(sender As Object, e As EventArgs)
        Dim windows = OpenWindows()
        SyncLock Gate
            If Not Posted AndAlso (Running.Count = 0 OrElse (windows.Count > Running.Peek() AndAlso
                    windows.Last().Modal AndAlso windows.Last().DialogResult = DialogResult.None)) Then Ready.Set()
        End SyncLock
    End Sub

    Private Sub Execute(line As String)
        SyncLock Gate
            Posted = False
        End SyncLock
        Running.Push(OpenWindows().Count)
        Try
            Dim verb = line.Split(" "c)(0)
            Dim rest = line.Substring(Math.Min(line.Length, verb.Length + 1))
            Dim parts = rest.Split("|"c)
            Select Case verb
                Case ""
                Case "ribbon"
                    For Each ribbonTab In Ribbons.SelectMany(Function(r) r.Tabs)
                        Console.WriteLine("tab " & ribbonTab.Label)
                        For Each group In ribbonTab.Groups
                            Console.WriteLine(" group " & group.Label)
                            For Each control In group.Items.Where(Function(c) Not TypeOf c Is RibbonSeparator)
                                Console.WriteLine("  " & Describe(control))
                            Next
                        Next
                    Next
                Case "click"
                    Dim control = Ribbons.SelectMany(Function(r) r.Tabs).SelectMany(Function(t) t.Groups).SelectMany(Function(g) g.Items).First(Function(c) c.Label = rest)
                    control.PerformClick()
                    Console.WriteLine("clicked " & Describe(control))
                Case "folder"
                    App.ActiveExplorer().CurrentFolder = Outlook.Application.Folder(rest)
                    Console.WriteLine("folder " & rest & " open")
                Case "mail"
                    Last = New Outlook.MailItem With {.Subject = rest}
                    App.ActiveExplorer().CurrentFolder.Items.Add(Last)
                    Console.WriteLine("mail " & rest & " received")
                Case "compose"
                    Last = New Outlook.MailItem With {.To = parts(0), .Subject = parts(1)}
                    Composed = Last
                    Composed.Display()
                    Console.WriteLine("composing " & rest)
                Case "attach"
                    Dim attachment = Last.Attachments.Add(rest)
                    Console.WriteLine("attached " & Describe(attachment))
                Case "body"
                    Last.Body = rest
                    Console.WriteLine("body set")
                Case "format"
                    Last.BodyFormat = Formats(rest)
                    Console.WriteLine("format " & rest)
                Case "appt"
                    Outlook.Application.Folder("Calendar").Items.Add(New Outlook.AppointmentItem With {.Subject = parts(0), .Start = CDate(parts(1)), .Categories = parts(2)})
                    Console.WriteLine("appointment " & parts(0))
                Case "select"
                    App.ActiveExplorer().SelectAll()
                    Console.WriteLine("selected " & App.ActiveExplorer().Selection.Count & " items")
                Case "send"
                    If rest = "inline" Then App.ActiveInspector()?.Close() Else Composed.Display()
                    Dim cancelled = App.RaiseItemSend(Composed)
                    App.ActiveInspector()?.Close()
                    If Not cancelled Then Outlook.Application.Folder("Sent Items").Items.Add(Composed)
                    Console.WriteLine(If(cancelled, "send cancelled", "sent " & Composed.Subject))
                Case "list"
                    List()
                Case "save"
                    Directory.CreateDirectory(rest)
                    For Each mail In App.ActiveExplorer().CurrentFolder.Items.OfType(Of Outlook.MailItem)()
                        For Each attachment As Outlook.Attachment In mail.Attachments
                            attachment.SaveAsFile(Path.Combine(rest, attachment.FileName))
                            Console.WriteLine("saved " & Path.Combine(rest, attachment.FileName))
                        Next
                    Next
                Case "press"
                    Dim window = OpenWindows().Last()
                    Show(window)
                    Dim control = Find(window, rest)
                    If Not control.Enabled Then Throw New InvalidOperationException(rest & " is locked")
                    control.GetType().GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, {EventArgs.Empty})
                    Console.WriteLine("pressed " & rest)
                Case "key"
                    Dim window = OpenWindows().Last()
                    Show(window)
                    window.GetType().GetMethod("ProcessDialogKey", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(window, {[Enum].Parse(GetType(Keys), rest)})
                    Console.WriteLine("key " & rest)
                Case "type"
                    Find(OpenWindows().Last(), parts(0)).Text = parts(1)
                    Console.WriteLine("typed " & rest)
                Case "quit"
                    Try
                        Start("OnShutdown")
                    Finally
                        Console.WriteLine("quit")
                        Environment.Exit(0)
                    End Try
                Case Else
                    Console.WriteLine("unknown command: " & verb)
            End Select
        Catch ex As Exception
            Failed(ex)
        Finally
            Running.Pop()
        End Try
    End Sub

    Private Function Describe(control As RibbonControl) As String
        Dim checked = If(TypeOf control Is RibbonToggleButton, "checked=" & CType(control, RibbonToggleButton).Checked & ", ", "")
        Dim image = If(control.Image Is Nothing, "none", CType(control.Image, Drawing.Bitmap).GetPixel(0, 0).ToArgb().ToString("X8").Substring(2))
        Return control.Label & ": " & checked & "visible=" & control.Visible & ", image=" & image
    End Function

    Private Function Describe(attachment As Outlook.Attachment) As String
        Return attachment.FileName & " (" & attachment.Size & " bytes)"
    End Function

    ''' <summary>The open folder's items, one a line.</summary>
    Private Sub List()
        Dim items = App.ActiveExplorer().CurrentFolder.Items
        Console.WriteLine(items.Count & " items")
        For Each item In items
            If TypeOf item Is Outlook.AppointmentItem Then
                Dim appointment As Outlook.AppointmentItem = item
                Console.WriteLine("- " & appointment.Subject & " | " & appointment.Start.ToString("yyyy-MM-dd HH:mm") & " | " & appointment.Categories)
            Else
                Dim mail As Outlook.MailItem = item
                Dim format = Formats.First(Function(f) f.Value = mail.BodyFormat).Key
                Dim body = If(format = "plain", mail.Body, mail.HTMLBody).Replace(vbCr, "").Replace(vbLf, "\n")
                Dim attachments = String.Join(", ", mail.Attachments.Cast(Of Outlook.Attachment)().Select(AddressOf Describe))
                Console.WriteLine("- " & mail.Subject & " | to " & mail.To & " | " & format & " | " & body & " | attachments: " & attachments &
                                  If(mail.ReadReceiptRequested, " | read receipt", "") & If(mail.OriginatorDeliveryReportRequested, " | delivery report", ""))
            End If
        Next
    End Sub

    Private Function OpenWindows() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
    End Function

    Private Function All(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(All(c)))
    End Function

    Private Function Find(window As Form, name As String) As Control
        Dim found = All(window).FirstOrDefault(Function(c) c.Name = name OrElse c.Text.Replace("&", "") = name)
        If found Is Nothing Then Throw New ArgumentException("no " & name & " in window " & window.Text)
        Return found
    End Function

    ''' <summary>Prints the window: its title, its message, and each control that shows a text.</summary>
    Private Sub Show(window As Form)
        Console.WriteLine("window " & window.Text)
        Dim message = window.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)  ' Mono's MessageBox
        If message IsNot Nothing Then Console.WriteLine("  " & CStr(message.GetValue(window)).Replace(vbCr, "").Replace(vbLf, "\n"))
        For Each control In All(window)
            If TypeOf control Is CheckBox Then
                Console.WriteLine("  [" & If(CType(control, CheckBox).Checked, "x", " ") & "] " & control.Text & If(control.Enabled, "", " (locked)"))
            ElseIf control.Text <> "" Then
                Console.WriteLine("  " & control.Name & ": " & control.Text.Replace(vbCr, "").Replace(vbLf, "\n"))
            End If
        Next
    End Sub
End Class
