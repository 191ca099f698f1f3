' Holds process-wide shared objects for the add-in. The Outlook factory and the MailSeparator
' instance are each set once by outside code. The ribbon and form-region collections are built
' lazily from them on first read, so Factory must be set before Ribbons is read and MailSeparator
' before FormRegions. The two collection classes wrap lists of form regions, and the indexed Item
' overloads ask MailSeparator for the regions of a single Explorer or Inspector window.
<System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
<System.Diagnostics.DebuggerNonUserCode()> _
Partial Friend NotInheritable Class Globals

    Private Shared _factory As Microsoft.Office.Tools.Outlook.Factory

    Private Shared _MailSeparator As MailSeparator

    Private Shared _ThisRibbonCollection As ThisRibbonCollection

    Private Shared _ThisFormRegionCollection As ThisFormRegionCollection

    Private Sub New()
        MyBase.New()
    End Sub

    Friend Shared Property MailSeparator() As MailSeparator
        Get
            Return _MailSeparator
        End Get
        Set(ByVal value As MailSeparator)
            ' Write-once: the first non-Nothing value sticks and any later set throws
            ' NotSupportedException, while assigning Nothing leaves the slot open.
            If (_MailSeparator Is Nothing) Then
                _MailSeparator = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same write-once rule as MailSeparator; Ribbons reads the backing field directly
    ''' when it builds its collection.
    ''' </summary>
    Friend Shared Property Factory() As Microsoft.Office.Tools.Outlook.Factory
        Get
            Return _factory
        End Get
        Set(ByVal value As Microsoft.Office.Tools.Outlook.Factory)
            If (_factory Is Nothing) Then
                _factory = value
            Else
                Throw New System.NotSupportedException()
            End If
        End Set
    End Property

    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            If (_ThisRibbonCollection Is Nothing) Then
                ' Created on first read and then reused; if Factory is still Nothing at that
                ' point, the call on _factory fails.
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property

    Friend Shared ReadOnly Property FormRegions() As ThisFormRegionCollection
        Get
            If (_ThisFormRegionCollection Is Nothing) Then
                ' Takes the form regions from MailSeparator once, on first access, and reuses that
                ' collection afterwards.
                _ThisFormRegionCollection = New ThisFormRegionCollection(MailSeparator.GetFormRegions())
            End If
            Return _ThisFormRegionCollection
        End Get
    End Property
End Class

<System.Diagnostics.DebuggerNonUserCode()> _
Friend NotInheritable Class ThisFormRegionCollection
    Inherits Microsoft.Office.Tools.Outlook.FormRegionCollectionBase

    Public Sub New(ByVal list As System.Collections.Generic.IList(Of Microsoft.Office.Tools.Outlook.IFormRegion))
        MyBase.New(list)
    End Sub

    ''' <summary>
    ''' Each read asks MailSeparator again for the regions of this window and casts the result to
    ''' WindowFormRegionCollection; nothing is cached.
    ''' </summary>
    Default Friend ReadOnly Property Item(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As WindowFormRegionCollection
        Get
            Return CType(Globals.MailSeparator.GetFormRegions(explorer, GetType(WindowFormRegionCollection)), WindowFormRegionCollection)
        End Get
    End Property

    Default Friend ReadOnly Property Item(ByVal inspector As Microsoft.Office.Interop.Outlook.Inspector) As WindowFormRegionCollection
        Get
            Return CType(Globals.MailSeparator.GetFormRegions(inspector, GetType(WindowFormRegionCollection)), WindowFormRegionCollection)
        End Get
    End Property
End Class

<System.Diagnostics.DebuggerNonUserCode()> _
Friend NotInheritable Class WindowFormRegionCollection
    Inherits Microsoft.Office.Tools.Outlook.FormRegionCollectionBase

    Public Sub New(ByVal list As System.Collections.Generic.IList(Of Microsoft.Office.Tools.Outlook.IFormRegion))
        MyBase.New(list)
    End Sub
End Class
