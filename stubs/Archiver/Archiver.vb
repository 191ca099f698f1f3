' Stand-in for 7-Zip's 7zG.exe and for WinRAR.exe, which are not on this machine. It takes either program's command
' line as the add-in writes it: a ARCHIVE FILE..., where FILE may end in a wildcard, with -pPASSWORD (7-Zip),
' -hpPASSWORD (WinRAR: the names are encrypted too) and -df (WinRAR: delete the packed files); the other switches
' (-ssw, -mx9, -s, -ep1, -m5) only tune the packing. The work goes to Debian's 7z. Debian has no program that writes
' RAR, so a .rar archive made here is a 7z archive under that name. A Windows path such as C:\7-zip mail\a.txt names
' the file a.txt in the folder that Mono knows as "C:\7-zip mail\".
Imports System.IO

Module Archiver
    Function Main(args As String()) As Integer
        Dim names = args.Where(Function(a) Not a.StartsWith("-")).Select(AddressOf Resolve).ToList()
        Dim archive = Path.GetFullPath(names(1))
        Dim files = names.Skip(2).SelectMany(Function(name) Directory.GetFiles(Path.GetDirectoryName(name), Path.GetFileName(name))).
            Select(AddressOf Path.GetFullPath).Where(Function(f) f <> archive).ToList()
        Dim switches = ""
        For Each switch In args.Where(Function(a) a.StartsWith("-p") OrElse a.StartsWith("-hp"))
            switches &= " " & Quote("-p" & switch.Substring(switch.IndexOf("p"c) + 1)) & If(switch.StartsWith("-hp"), " -mhe=on", "")
        Next
        Dim sevenZip As New ProcessStartInfo("7z", "a -t7z -y" & switches & " " & Quote(archive) & " -- " & String.Join(" ", files.Select(AddressOf Quote))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim packing = Process.Start(sevenZip)
        Console.Write(packing.StandardOutput.ReadToEnd())
        packing.WaitForExit()
        If packing.ExitCode = 0 AndAlso args.Contains("-df") Then files.ForEach(AddressOf File.Delete)
        Return packing.ExitCode
    End Function

    Private Function Resolve(windowsPath As String) As String
        Dim cut = windowsPath.LastIndexOf("\"c) + 1
        Return If(cut = 0, windowsPath, windowsPath.Substring(0, cut) & "/" & windowsPath.Substring(cut))
    End Function

    ' Mono splits a command line by the rules of a POSIX shell.
    Private Function Quote(argument As String) As String
        Return """" & argument.Replace("\", "\\").Replace("""", "\""") & """"
    End Function
End Module
