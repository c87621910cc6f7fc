' Stand-in for the running SOLIDWORKS process: it only stays up, so that a process named SLDWORKS
' is counted, until it is ended. The session itself is the SldWorks class.
Module Program
    Sub Main()
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub
End Module
