Public Module Process

    ''' <summary>
    ''' The number of running processes named ProcessName.
    ''' </summary>
    Public Function ProcessCount(ByVal ProcessName As String) As Integer
        Return System.Diagnostics.Process.GetProcessesByName(ProcessName).Length
    End Function

End Module
