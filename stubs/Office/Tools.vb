' Stand-in for Office's add-in runtime (Microsoft.Office.Tools, Microsoft.Office.Tools.Outlook,
' Microsoft.Office.Tools.Ribbon, Microsoft.VisualStudio.Tools.Applications.Runtime), which is not on this machine:
' the base classes, factories, ribbon controls and event arguments that the add-in calls. The host in stubs/Host
' runs the add-in's lifecycle and raises its events through these classes.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports Microsoft.Office.Core

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    ''' <summary>Marks the class that the host creates as the add-in.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(index As Integer)
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools

    ''' <summary>Office calls each handler of an event by itself: an exception that leaves one goes to Failed,
    ''' and the next handler still runs.</summary>
    Public NotInheritable Class Handlers
        Public Shared Failed As Action(Of Exception)

        Public Shared Sub Raise(handlers As [Delegate], ParamArray args() As Object)
            If handlers Is Nothing Then Return
            For Each handler In handlers.GetInvocationList()
                Try
                    handler.DynamicInvoke(args)
                Catch ex As TargetInvocationException
                    Failed(ex.InnerException)
                End Try
            Next
        End Sub
    End Class

    Public Class CustomTaskPaneCollection
        Implements IDisposable

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Outlook

    Public Class Factory
        Private ReadOnly RibbonFactory As New Ribbon.RibbonFactory()

        Public Function GetRibbonFactory() As Ribbon.RibbonFactory
            Return RibbonFactory
        End Function

        Public Function CreateCustomTaskPaneCollection(hostItemProvider As Object, runtimeCallback As Object, primaryCookie As String, identifier As String, owner As Object) As CustomTaskPaneCollection
            Return New CustomTaskPaneCollection()
        End Function
    End Class

    ''' <summary>The cached data of a document add-in. Outlook add-ins have none: the host hands out no such service.</summary>
    Public Interface ICachedDataHost
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(hostItem As Object)
        Sub StartCaching(hostItem As Object, memberName As String)
        Sub StopCaching(hostItem As Object, memberName As String)
        Function IsCached(hostItem As Object, memberName As String) As Boolean
        Function NeedsFill(hostItem As Object, memberName As String) As Boolean
    End Interface

    Public Interface IFormRegion
    End Interface

    Public MustInherit Class FormRegionCollectionBase
        Private ReadOnly Regions As IList(Of IFormRegion)

        Protected Sub New(list As IList(Of IFormRegion))
            Regions = list
        End Sub
    End Class

    ''' <summary>The add-in's base. The host calls Initialize, InitializeDataBindings and FinishInitialization in
    ''' that order, and OnShutdown at the end.</summary>
    Public MustInherit Class OutlookAddInBase
        Private ReadOnly Services As IServiceProvider

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            Services = serviceProvider
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Sub BeginInit()
        End Sub

        Protected Sub EndInit()
        End Sub

        ''' <summary>The host's object of that type, from the service provider.</summary>
        Protected Function GetHostItem(Of T)(type As Type, name As String) As T
            Return CType(Services.GetService(type), T)
        End Function

        Protected ReadOnly Property DataHost As ICachedDataHost
            Get
                Return CType(Services.GetService(GetType(ICachedDataHost)), ICachedDataHost)
            End Get
        End Property

        ''' <summary>The add-in's form regions: it declares none.</summary>
        Public Function GetFormRegions() As IList(Of IFormRegion)
            Return New List(Of IFormRegion)()
        End Function

        ''' <summary>The form regions of one window, as a collection of the given type.</summary>
        Public Function GetFormRegions(window As Object, collectionType As Type) As Object
            Return Activator.CreateInstance(collectionType, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic, Nothing, {GetFormRegions()}, Nothing)
        End Function
    End Class

End Namespace

Namespace Microsoft.Office.Tools.Ribbon

    Public Enum RibbonControlIdType
        Office
    End Enum

    Public Class RibbonControlId
        Public Property ControlIdType As RibbonControlIdType
    End Class

    Public Class RibbonUIEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs
    End Class

    Public Class RibbonFactory
        Friend ReadOnly Ribbons As New List(Of RibbonBase)

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonSeparator() As RibbonSeparator
            Return New RibbonSeparator()
        End Function

        Public Function CreateRibbonToggleButton() As RibbonToggleButton
            Return New RibbonToggleButton()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function
    End Class

    Public Class RibbonControl
        Public Property Name As String
        Public Property Label As String
        Public Property ScreenTip As String
        Public Property SuperTip As String
        Public Property Image As Image
        Public Property ShowImage As Boolean
        Public Property Visible As Boolean = True
        Public Property ControlSize As RibbonControlSize

        Public Event Click(sender As Object, e As RibbonControlEventArgs)

        ''' <summary>Clicks the control, as the user does.</summary>
        Public Overridable Sub PerformClick()
            Handlers.Raise(ClickEvent, Me, New RibbonControlEventArgs())
        End Sub

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonControl
    End Class

    Public Class RibbonSeparator
        Inherits RibbonControl
    End Class

    Public Class RibbonToggleButton
        Inherits RibbonControl
        Public Property Checked As Boolean

        ''' <summary>As in Office, a click flips Checked before Click is raised.</summary>
        Public Overrides Sub PerformClick()
            Checked = Not Checked
            MyBase.PerformClick()
        End Sub
    End Class

    Public Class RibbonGroup
        Inherits RibbonControl
        Public ReadOnly Property Items As New List(Of RibbonControl)
    End Class

    Public Class RibbonTab
        Inherits RibbonControl
        Public ReadOnly Property ControlId As New RibbonControlId()
        Public ReadOnly Property Groups As New List(Of RibbonGroup)
    End Class

    Public Class RibbonBase
        Inherits Component
        Public ReadOnly Property Factory As RibbonFactory
        Public ReadOnly Property Tabs As New List(Of RibbonTab)
        Public Property Name As String
        Public Property RibbonType As String

        Public Event Load(sender As Object, e As RibbonUIEventArgs)

        Protected Sub New(factory As RibbonFactory)
            Me.Factory = factory
            factory.Ribbons.Add(Me)
        End Sub

        ''' <summary>Raises Load, as Office does when it shows the ribbon.</summary>
        Public Sub PerformLoad()
            Handlers.Raise(LoadEvent, Me, New RibbonUIEventArgs())
        End Sub
    End Class

    Public Class RibbonCollectionBase
        Private ReadOnly Factory As RibbonFactory

        Protected Sub New(factory As RibbonFactory)
            Me.Factory = factory
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return Factory.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function

        ''' <summary>The ribbons of one window. Every window here shows all of the add-in's ribbons.</summary>
        Protected Function GetRibbonContextCollection(Of T)(context As Object) As T
            Return CType(CObj(Me), T)
        End Function
    End Class

End Namespace
