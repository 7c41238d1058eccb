' Stand-in for DWGEXPORT.exe, the printing service the add-in starts and later kills by process
' name. It does nothing but wait until it is killed.
Module DWGEXPORT
    Sub Main()
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
