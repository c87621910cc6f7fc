' Stand-in for the running SOLIDWORKS process: it stays up until it is ended, so that a process named
' SLDWORKS is counted. Mono names another process after the file of its runtime (mono-sgen), so a start
' with `mono SLDWORKS.exe` goes on, under the same process id, in a copy of that runtime named SLDWORKS.
' The session itself is the SldWorks class.
Imports System.IO

Module Program

    Private Declare Function execv Lib "libc" (ByVal path As String, ByVal argv As String()) As Integer
    Private Declare Function chmod Lib "libc" (ByVal path As String, ByVal mode As Integer) As Integer

    Sub Main()
        If File.ReadAllText("/proc/self/comm").Trim() <> "SLDWORKS" Then
            Dim runtime As String = Path.Combine(Path.GetTempPath(), "SLDWORKS-runtime", "SLDWORKS")
            If Not File.Exists(runtime) Then
                Directory.CreateDirectory(Path.GetDirectoryName(runtime))
                Dim copy As String = runtime & "." & System.Diagnostics.Process.GetCurrentProcess().Id
                File.Copy("/proc/self/exe", copy)
                chmod(copy, &O755)
                Try
                    File.Move(copy, runtime)
                Catch ex As IOException
                    File.Delete(copy)
                End Try
            End If
            execv(runtime, New String() {"SLDWORKS", System.Reflection.Assembly.GetExecutingAssembly().Location, Nothing})
        End If
        System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite)
    End Sub

End Module
