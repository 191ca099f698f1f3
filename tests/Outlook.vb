Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports Xunit

' The tests share the user's registry with the add-in: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The add-in as Outlook runs it: a run folder laid out by stubs/runfolder.sh, and the Outlook stand-in
''' started there with the add-in, fed commands on standard input. The add-in starts unregistered, with no settings
''' but those that the test gives.</summary>
Public Class Outlook
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", ".."))
    Private Shared ReadOnly Runs As String = Path.Combine(Path.GetTempPath(), "7zip-outlook-tests")
    Public ReadOnly Folder As String = Path.Combine(Runs, Guid.NewGuid().ToString("N"))
    ''' <summary>The BIOS version that the WMI stand-in gives the add-in: none until a test writes this file.</summary>
    Public ReadOnly Bios As String = Path.Combine(Folder, "bios_version")

    ''' <summary>The run folders of the last test run are kept until the next one starts.</summary>
    Shared Sub New()
        If Directory.Exists(Runs) Then Directory.Delete(Runs, True)
    End Sub

    ''' <summary>Settings under HKCU\SOFTWARE\7-Zip: a key ("Outlook", "Options\Full"), or a value ("Options\Size=1").</summary>
    Public Sub New(ParamArray settings() As String)
        ' Mono keeps the registry keys that an AppDomain has used in memory, and misses what the host changed on
        ' disk since: the settings are written from a new AppDomain each time.
        Dim domain = AppDomain.CreateDomain("Settings", Nothing, AppDomain.CurrentDomain.SetupInformation)
        domain.SetData("settings", settings)
        domain.DoCallBack(AddressOf SettingsWriter.Write)
        AppDomain.Unload(domain)
        Start("bash", """" & Root & "/stubs/runfolder.sh"" """ & Folder & """").WaitForExit()
    End Sub

    Private NotInheritable Class SettingsWriter
        Public Shared Sub Write()
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\7-Zip", False)
            For Each setting As String In AppDomain.CurrentDomain.GetData("settings")
                Dim pair = setting.Split({"="c}, 2)
                Dim name = "SOFTWARE\7-Zip\" & pair(0)
                If pair.Length = 1 Then
                    Registry.CurrentUser.CreateSubKey(name).Flush()
                Else
                    Dim cut = name.LastIndexOf("\"c)
                    Dim key = Registry.CurrentUser.CreateSubKey(name.Substring(0, cut))
                    key.SetValue(name.Substring(cut + 1), pair(1))
                    key.Flush()
                End If
            Next
        End Sub
    End Class

    Private Function Start(program As String, arguments As String) As Process
        Dim info As New ProcessStartInfo(program, arguments) With {.WorkingDirectory = If(Directory.Exists(Folder), Folder, Root),
            .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True, .StandardOutputEncoding = Encoding.UTF8}
        info.EnvironmentVariables("BIOS_VERSION_FILE") = Bios
        Return Process.Start(info)
    End Function

    ''' <summary>Writes a file of that size into the run folder, for attach.</summary>
    Public Sub MakeFile(name As String, size As Integer)
        File.WriteAllBytes(Path.Combine(Folder, name), Enumerable.Range(0, size).Select(Function(i) CByte(i * 7919 Mod 251)).ToArray())
    End Sub

    ''' <summary>Starts the add-in, carries out the commands, quits, and answers with what the host printed.</summary>
    Public Function Run(ParamArray commands() As String) As String
        Dim host = Start("mono", "OutlookHost.exe 7zipOutlook.dll")
        Dim input = Encoding.UTF8.GetBytes(String.Join(vbLf, commands) & vbLf & "quit" & vbLf)
        host.StandardInput.BaseStream.Write(input, 0, input.Length)
        host.StandardInput.Close()
        Dim output = host.StandardOutput.ReadToEndAsync()
        If Not host.WaitForExit(120000) Then host.Kill()
        Return output.Result
    End Function

    ''' <summary>The lines that list printed for the items of the open folder.</summary>
    Public Shared Function Items(output As String) As String()
        Return output.Split({vbLf}, StringSplitOptions.None).Where(Function(line) line.StartsWith("- ")).ToArray()
    End Function

    ''' <summary>The addresses that the browser stand-in was asked to open. It runs by itself: wait for it a little.</summary>
    Public Function Browsed() As String
        Dim log = Path.Combine(Folder, "browser.log")
        For attempt = 1 To 100
            If File.Exists(log) Then Return File.ReadAllText(log).Trim()
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    ''' <summary>What 7z answers for an archive that save wrote into the run folder.</summary>
    Public Function SevenZip(arguments As String) As String
        Dim tool = Start("7z", arguments)
        tool.StandardInput.Close()
        Dim output = tool.StandardOutput.ReadToEnd()
        tool.WaitForExit()
        Return output & "exit " & tool.ExitCode
    End Function
End Class
