Imports System.IO
Imports System.Threading

''' <summary>
''' What a test runs the material dialog in: a SOLIDWORKS session written into a temporary folder,
''' the stand-in SLDWORKS processes, and an answer to every message box that Form5 shows, whose texts
''' are kept in Messages. Dispose ends the processes and puts Setup.ini back as it was.
''' </summary>
Public NotInheritable Class Session
    Implements IDisposable

    Public Shared ReadOnly StandIn As String = Path.Combine(Path.GetDirectoryName(GetType(Form5).Assembly.Location), "SLDWORKS.exe")
    Public Shared ReadOnly IniFile As String = Path.Combine(Path.GetDirectoryName(GetType(Form5).Assembly.Location), "Setup.ini")

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "cybetra-test-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>The button that every Yes/No message box is answered with.</summary>
    Public Answer As DialogResult = DialogResult.Yes
    Private ReadOnly _savedIni As String
    Private ReadOnly _standInIds As New List(Of Integer)
    Private ReadOnly _shells As New List(Of Diagnostics.Process)
    Private ReadOnly _timer As New Windows.Forms.Timer With {.Interval = 50}

    Public Sub New(Optional ByVal solidWorksCount As Integer = 1)
        _savedIni = File.ReadAllText(IniFile)
        File.WriteAllText(IniFile, "[MaterialDialog]" & vbCrLf)
        WriteFile("Assem1.SLDASM", "Bracket-1|Bracket.SLDPRT|Default|resolved", "Cover-1|Cover.SLDPRT|Default|suppressed",
                  "Bolt-1|Bolt.SLDPRT|Default|lightweight", "Frame-1|Frame.SLDASM|Default|resolved")
        WriteFile("Frame.SLDASM", "Shaft-1|Shaft.SLDPRT|Long|resolved", "Bolt-1|Bolt.SLDPRT|Default|resolved")
        WriteFile("Bracket.SLDPRT", "Default|AISI 1020|")
        WriteFile("Cover.SLDPRT", "Default|ABS|")
        WriteFile("Bolt.SLDPRT", "Default|SUS304|")
        WriteFile("Shaft.SLDPRT", "Short|SUS304|", "Long||")
        WriteLibrary("materials", "Metals", "AISI 1020", "SUS304")
        WriteLibrary("materials", "Plastics", "ABS", "PA6")
        Environment.SetEnvironmentVariable("SLDWORKS_ACTIVEDOC", Path.Combine(Folder, "Assem1.SLDASM"))
        Environment.SetEnvironmentVariable("SLDWORKS_MATERIALDBS", Path.Combine(Folder, "materials"))
        ' Each stand-in runs under a shell that waits for it: Mono names its own child processes by
        ' their path, and a stand-in that nothing waits for stays counted once ended.
        For n As Integer = 1 To solidWorksCount
            Dim shell As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo(
                "sh", "-c 'mono ""$0"" & echo $!; wait' """ & StandIn & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            _standInIds.Add(CInt(shell.StandardOutput.ReadLine()))
            _shells.Add(shell)
        Next
        ' The stand-in takes on its name SLDWORKS a moment after it starts.
        Dim deadline As Date = Now.AddSeconds(20)
        Do While Diagnostics.Process.GetProcessesByName("SLDWORKS").Length <> solidWorksCount AndAlso Now < deadline
            Thread.Sleep(50)
        Loop
        AddHandler _timer.Tick, AddressOf AnswerMessageBoxes
        _timer.Start()
    End Sub

    Public Sub WriteFile(ByVal name As String, ByVal ParamArray lines As String())
        Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Folder, name)))
        File.WriteAllLines(Path.Combine(Folder, name), lines)
    End Sub

    Public Function LibraryPath(ByVal folderName As String, ByVal name As String) As String
        Return Path.Combine(Folder, folderName, name & ".sldmat")
    End Function

    ''' <summary>A material library as the dialog reads it: UTF-16, a material element a line.</summary>
    Public Sub WriteLibrary(ByVal folderName As String, ByVal name As String, ByVal ParamArray materials As String())
        Dim lines As New List(Of String) From {"<?xml version=""1.0"" encoding=""UTF-16""?>", "<materials>"}
        For Each material As String In materials
            lines.Add("  <material name=""" & material & """>")
            lines.Add("  </material>")
        Next
        lines.Add("</materials>")
        Directory.CreateDirectory(Path.Combine(Folder, folderName))
        File.WriteAllLines(LibraryPath(folderName, name), lines, Text.Encoding.Unicode)
    End Sub

    ''' <summary>Opens the dialog as the program does, and lets it handle what it was sent.</summary>
    Public Function Open() As Form5
        Dim form As New Form5
        form.Show()
        Pump()
        Return form
    End Function

    Public Shared Sub Pump()
        For n As Integer = 1 To 10
            Application.DoEvents()
            Thread.Sleep(10)
        Next
    End Sub

    Private Sub AnswerMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
            If box.GetType().Name <> "MessageBoxForm" Then Continue For
            Messages.Add(CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)))
            Dim buttons As List(Of Button) = box.Controls.OfType(Of Button).ToList()
            Dim chosen As Button = buttons.Find(Function(b) b.Text = Answer.ToString())
            If chosen Is Nothing Then chosen = buttons(0)
            chosen.PerformClick()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _timer.Dispose()
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            form.Dispose()
        Next
        For Each id As Integer In _standInIds
            Diagnostics.Process.GetProcessById(id).Kill()
        Next
        For Each shell As Diagnostics.Process In _shells
            shell.WaitForExit()
        Next
        File.WriteAllText(IniFile, _savedIni)
        Directory.Delete(Folder, True)
    End Sub

End Class
