Public Module Process

    ''' <summary>
    ''' The number of running processes named ProcessName. It stops none.
    ''' </summary>
    Public Function ProcessStop(ByVal ProcessName As String) As Integer
        Return System.Diagnostics.Process.GetProcessesByName(ProcessName).Length
    End Function

End Module
