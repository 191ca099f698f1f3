' Stand-in for the web browser. Mono runs a web address given to Process.Start as a path, http:/host/page, in the
' current folder: the run folder holds this program under each address that the add-in opens. It records the
' address in browser.log there and prints it.
Module Browser
    Sub Main()
        Dim self = Reflection.Assembly.GetEntryAssembly().Location
        Dim address = "http://" & self.Substring(self.IndexOf("/http:/") + 7)
        IO.File.AppendAllText("browser.log", address & vbLf)
        Console.WriteLine("browser: " & address)
    End Sub
End Module
