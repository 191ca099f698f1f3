' Stand-in for WMI (System.Management), which Mono does not implement. It answers the one query that the add-in
' makes, Win32_Bios, with one row whose Version is the BIOS version that Linux shows in
' /sys/class/dmi/id/bios_version, or with none where that file is absent. The setting BIOS_VERSION_FILE (an
' environment variable) points it at another file.
Imports System.IO

Namespace System.Management

    Public Class SelectQuery
        Friend ReadOnly ClassName As String

        Public Sub New(className As String)
            Me.ClassName = className
        End Sub
    End Class

    Public Class ManagementObjectSearcher
        Private ReadOnly Query As SelectQuery

        Public Sub New(query As SelectQuery)
            Me.Query = query
        End Sub

        Public Function [Get]() As List(Of ManagementObject)
            If Not String.Equals(Query.ClassName, "Win32_Bios", StringComparison.OrdinalIgnoreCase) Then
                Throw New NotSupportedException("No WMI class " & Query.ClassName & " here.")
            End If
            Dim rows As New List(Of ManagementObject)
            Dim source = If(Environment.GetEnvironmentVariable("BIOS_VERSION_FILE"), "/sys/class/dmi/id/bios_version")
            If File.Exists(source) Then rows.Add(New ManagementObject("Version", File.ReadAllText(source).Trim()))
            Return rows
        End Function
    End Class

    Public Class ManagementObject
        Private ReadOnly Properties As New Dictionary(Of String, Object)

        Friend Sub New(name As String, value As Object)
            Properties(name) = value
        End Sub

        Default Public ReadOnly Property Item(propertyName As String) As Object
            Get
                Return Properties(propertyName)
            End Get
        End Property
    End Class

End Namespace
