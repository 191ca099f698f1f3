' Turns the BIOS version string, read through WMI, into a number and compares a supplied key with
' a formula applied to that number. CheckKey calls GetSerial again on every use.
Imports System
Imports System.Management

Class SecurityManager
    Public Function GetSerial() As Long
        Dim searchers As [String] = [String].Empty
        Dim selectQuery As New System.Management.SelectQuery("Win32_Bios")
        'execute the query   
        Dim search As New System.Management.ManagementObjectSearcher(selectQuery)

        For Each ob As System.Management.ManagementObject In search.Get()

            ' When WMI returns several BIOS objects, the last Version read wins; if none is
            ' returned, the string stays empty and GetSerial returns 0.
            searchers = ob("Version").ToString()

        Next


        Dim Cont As Integer = 1
        Dim Sum As Long = 0

        For Each _c As Char In searchers
            If Char.IsDigit(_c) Then
                ' Each counted character doubles Sum and adds its value times twice its 1-based
                ' position, so "A1" gives 10*2 = 20, then 20+20+1*4 = 44; letters past F and other
                ' characters add nothing but still advance Cont.
                Sum += Sum + Integer.Parse(_c) * (Cont * 2)
            ElseIf Char.IsLetter(_c) Then
                Select Case _c.ToString().ToUpper()
                    Case "A"
                        Sum += Sum + 10 * (Cont * 2)
                    Case "B"
                        Sum += Sum + 11 * (Cont * 2)
                    Case "C"
                        Sum += Sum + 12 * (Cont * 2)
                    Case "D"
                        Sum += Sum + 13 * (Cont * 2)
                    Case "E"
                        Sum += Sum + 14 * (Cont * 2)
                    Case "F"
                        Sum += Sum + 15 * (Cont * 2)
                End Select
            End If

            Cont += 1
        Next

        Return Sum
    End Function

    Public Function CheckKey(ByVal key As Long) As Boolean
        Dim serial As Long = GetSerial()

        ' The divisions produce a Double, which is rounded to Long on assignment; serial 4 gives
        ' 16 + 9.75 + 188 = 213.75, stored as 214.
        Dim ServerKey As Long = serial * serial + 39 / serial + 188 * (serial / 4)

        Return ServerKey = key
    End Function
End Class
