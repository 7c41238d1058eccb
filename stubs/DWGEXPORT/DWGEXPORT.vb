' Stand-in for DWGEXPORT.exe, the printing service the add-in starts and later kills by process
' name. It does nothing but wait until it is killed. Under Mono a process is named after the
' runtime binary it runs on, so the stand-in first hands itself to a copy of the runtime named
' DWGEXPORT, so that the add-in finds and kills it by that name.
Imports System.Diagnostics
Imports System.IO

Module DWGEXPORT
    Sub Main()
        Dim runtime = Process.GetCurrentProcess().MainModule.FileName
        If Path.GetFileNameWithoutExtension(runtime) <> "DWGEXPORT" Then
            Dim named = Path.Combine(Path.GetTempPath(), "DWGEXPORT")
            If Not File.Exists(named) Then File.Copy(runtime, named)
            Process.Start(named, """" & GetType(DWGEXPORT).Assembly.Location & """")
            Return
        End If
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
