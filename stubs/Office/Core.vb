' Stand-in for Office's shared library (Microsoft.Office.Core), which is not on this machine: the command bars of
' a mail's window, and the ribbon's control size.
Imports System.IO
Imports Microsoft.Office.Interop.Outlook

Namespace Microsoft.Office.Core

    Public Enum RibbonControlSize
        RibbonControlSizeLarge
    End Enum

    Public Class CommandBars
        Private Shared ReadOnly Formats As New Dictionary(Of String, OlBodyFormat) From {
            {"MessageFormatPlainText", OlBodyFormat.olFormatPlain},
            {"MessageFormatHtml", OlBodyFormat.olFormatHTML},
            {"MessageFormatRichText", OlBodyFormat.olFormatRichText}}
        Private ReadOnly Mail As MailItem

        Friend Sub New(mail As MailItem)
            Me.Mail = mail
        End Sub

        ''' <summary>Whether the format button is pressed: the inspected mail is in that format.</summary>
        Public Function GetPressedMso(idMso As String) As Boolean
            Return Mail.BodyFormat = Formats(idMso)
        End Function

        ''' <summary>Presses the format button: the inspected mail takes that format.</summary>
        Public Sub ExecuteMso(idMso As String)
            Mail.BodyFormat = Formats(idMso)
        End Sub

        ''' <summary>Control 5608 is the signature menu.</summary>
        Public Function FindControl(Optional Id As Object = Nothing) As CommandBarControl
            If Id = 5608 Then Return New CommandBarControl(Mail, Nothing)
            Return Nothing
        End Function
    End Class

    ''' <summary>The signature menu, and each signature in it. Outlook keeps its signatures as files: here
    ''' Signatures/NAME.txt in the folder that the host runs in.</summary>
    Public Class CommandBarControl
        Private ReadOnly Mail As MailItem
        Private ReadOnly Name As String

        Friend Sub New(mail As MailItem, name As String)
            Me.Mail = mail
            Me.Name = name
        End Sub

        Public ReadOnly Property Controls(Index As Object) As CommandBarControl
            Get
                Return New CommandBarControl(Mail, CStr(Index))
            End Get
        End Property

        ''' <summary>Inserts the signature into the mail.</summary>
        Public Sub Execute()
            Mail.Insert(File.ReadAllText(Path.Combine("Signatures", Name & ".txt")))
        End Sub
    End Class

End Namespace
