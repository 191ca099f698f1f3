' Stand-in for COM's Marshal.ReleaseComObject. Under Mono the real one throws for any object that is not COM, and
' the objects that the add-in releases here are the stand-ins of Outlook and Office. This class stands in the
' add-in's root namespace, so the add-in's calls reach it before System.Runtime.InteropServices.Marshal.
Namespace _7_zip_Outlook

    Public NotInheritable Class Marshal
        ''' <summary>A stand-in holds no COM reference: after the release none is left.</summary>
        Public Shared Function ReleaseComObject(o As Object) As Integer
            Return 0
        End Function
    End Class

End Namespace
