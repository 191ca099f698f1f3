' Stand-in for Outlook's object model (Microsoft.Office.Interop.Outlook), which is not on this machine.
' A mail store in memory that every Application sees, with the members that the add-in and the host call.
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Tools

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlBodyFormat
        olFormatPlain
        olFormatHTML
        olFormatRichText
    End Enum

    Public Enum OlDefaultFolders
        olFolderCalendar
    End Enum

    <ComVisible(True), ProgId("Outlook.Application")>
    Public Class Application
        Private Shared ReadOnly Folders As New Dictionary(Of String, MAPIFolder)
        Private Shared ReadOnly Explorer As New Explorer()
        Friend Shared Inspector As Inspector

        Public Event ItemSend(ByVal Item As Object, ByRef Cancel As Boolean)

        ''' <summary>The folder of that name; Inbox, Sent Items, Calendar or any other is made when first asked for.</summary>
        Public Shared Function Folder(name As String) As MAPIFolder
            If Not Folders.ContainsKey(name) Then Folders(name) = New MAPIFolder()
            Return Folders(name)
        End Function

        Public Function GetNamespace(Type As String) As [NameSpace]
            Return New [NameSpace]()
        End Function

        Public Function ActiveExplorer() As Explorer
            If Explorer.CurrentFolder Is Nothing Then Explorer.CurrentFolder = Folder("Inbox")
            Return Explorer
        End Function

        Public Function ActiveInspector() As Inspector
            Return Inspector
        End Function

        ''' <summary>Raises ItemSend as Outlook does on a send, and answers whether a handler cancelled it.</summary>
        Public Function RaiseItemSend(item As Object) As Boolean
            Dim args() As Object = {item, False}
            Handlers.Raise(ItemSendEvent, args)
            Return CBool(args(1))
        End Function
    End Class

    Public Class [NameSpace]
        ''' <summary>Answers with the folder open in the explorer, as the user's pick.</summary>
        Public Function PickFolder() As MAPIFolder
            Return New Application().ActiveExplorer().CurrentFolder
        End Function

        Public Function GetDefaultFolder(FolderType As OlDefaultFolders) As MAPIFolder
            Return Application.Folder("Calendar")
        End Function
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Items As New Items(Me)
    End Class

    ''' <summary>A collection that counts from 1, as Outlook's do.</summary>
    Public MustInherit Class OutlookCollection(Of T)
        Implements IEnumerable
        Friend ReadOnly List As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                Return List(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function
    End Class

    Public Class Items
        Inherits OutlookCollection(Of OutlookItem)
        Private ReadOnly Folder As MAPIFolder

        Friend Sub New(folder As MAPIFolder)
            Me.Folder = folder
        End Sub

        ''' <summary>Puts the item into this folder, taking it out of the one it was in.</summary>
        Public Sub Add(item As OutlookItem)
            If item.Parent IsNot Nothing Then item.Parent.Items.List.Remove(item)
            item.Parent = Folder
            List.Add(item)
        End Sub

        ''' <summary>Orders the items by the value of the named property.</summary>
        Public Sub Sort([Property] As String, Optional Descending As Object = False)
            Dim sorted = List.OrderBy(Function(item) CallByName(item, [Property], CallType.Get)).ToList()
            If True.Equals(Descending) Then sorted.Reverse()
            List.Clear()
            List.AddRange(sorted)
        End Sub
    End Class

    Public MustInherit Class OutlookItem
        Public Property Subject As String = ""
        Public Property Parent As MAPIFolder

        ''' <summary>The store is in memory: a change is kept as soon as it is made.</summary>
        Public Sub Save()
        End Sub

        Public Sub Delete()
            Parent.Items.List.Remove(Me)
        End Sub
    End Class

    Public Class AppointmentItem
        Inherits OutlookItem
        Public Property Start As Date
        Public Property Categories As String = ""
    End Class

    Public Class MailItem
        Inherits OutlookItem
        Public Property [To] As String = ""
        Public Property ReceivedTime As Date = Now
        Public Property ReadReceiptRequested As Boolean
        Public Property OriginatorDeliveryReportRequested As Boolean
        Public ReadOnly Property Attachments As New Attachments()
        Private Format As OlBodyFormat = OlBodyFormat.olFormatHTML
        ' Plain text for a plain-text mail, else HTML (a rich-text mail keeps its text as HTML here).
        Private Text As String = ""

        Public Property BodyFormat As OlBodyFormat
            Get
                Return Format
            End Get
            Set(value As OlBodyFormat)
                Text = If(value = OlBodyFormat.olFormatPlain, Body, HTMLBody)
                Format = value
            End Set
        End Property

        Public Property Body As String
            Get
                If Format = OlBodyFormat.olFormatPlain Then Return Text
                Return WebUtility.HtmlDecode(Regex.Replace(Text, "<[^>]*>", ""))
            End Get
            Set(value As String)
                Text = If(Format = OlBodyFormat.olFormatPlain, value, Html(value))
            End Set
        End Property

        ''' <summary>Setting it makes a plain-text or rich-text mail an HTML mail, as in Outlook.</summary>
        Public Property HTMLBody As String
            Get
                Return If(Format = OlBodyFormat.olFormatPlain, Html(Text), Text)
            End Get
            Set(value As String)
                Text = value
                Format = OlBodyFormat.olFormatHTML
            End Set
        End Property

        Private Shared Function Html(plain As String) As String
            Return "<html><body>" & Escape(plain) & "</body></html>"
        End Function

        Private Shared Function Escape(plain As String) As String
            Return plain.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;")
        End Function

        ''' <summary>Inserts text at the end of the body, in the mail's own format.</summary>
        Friend Sub Insert(plain As String)
            Text &= If(Format = OlBodyFormat.olFormatPlain, plain, Escape(plain))
        End Sub

        ''' <summary>Opens the mail in an inspector, which becomes the active one.</summary>
        Public Sub Display()
            Application.Inspector = New Inspector(Me)
        End Sub
    End Class

    Public Class Attachments
        Inherits OutlookCollection(Of Attachment)

        ''' <summary>Attaches the file at the given path.</summary>
        Public Function Add(Source As Object) As Attachment
            Dim attachment As New Attachment(Me, Path.GetFileName(CStr(Source)), File.ReadAllBytes(CStr(Source)))
            List.Add(attachment)
            Return attachment
        End Function
    End Class

    Public Class Attachment
        Private ReadOnly Owner As Attachments
        Private ReadOnly Data As Byte()
        Public ReadOnly Property FileName As String

        Friend Sub New(owner As Attachments, fileName As String, data As Byte())
            Me.Owner = owner
            Me.FileName = fileName
            Me.Data = data
        End Sub

        Public ReadOnly Property Size As Integer
            Get
                Return Data.Length
            End Get
        End Property

        ''' <summary>Writes the file. A Windows path such as C:\7-zip mail\a.txt names the file a.txt in the
        ''' folder that Mono knows as "C:\7-zip mail\".</summary>
        Public Sub SaveAsFile(Path As String)
            Dim cut = Path.LastIndexOf("\"c) + 1
            If cut > 0 Then Path = Path.Substring(0, cut) & "/" & Path.Substring(cut)
            File.WriteAllBytes(Path, Data)
        End Sub

        Public Sub Delete()
            Owner.List.Remove(Me)
        End Sub
    End Class

    Public Class Explorer
        Public Event SelectionChange()
        Public Property CurrentFolder As MAPIFolder
        Public ReadOnly Property Selection As New List(Of Object)

        ''' <summary>Selects every item of the open folder and raises SelectionChange.</summary>
        Public Sub SelectAll()
            Selection.Clear()
            Selection.AddRange(CurrentFolder.Items.List)
            Handlers.Raise(SelectionChangeEvent)
        End Sub
    End Class

    Public Class Inspector
        Public ReadOnly Property CurrentItem As MailItem
        Public ReadOnly Property CommandBars As Core.CommandBars

        Friend Sub New(item As MailItem)
            CurrentItem = item
            CommandBars = New Core.CommandBars(item)
        End Sub

        Public Sub Close()
            If Application.Inspector Is Me Then Application.Inspector = Nothing
        End Sub
    End Class

End Namespace
