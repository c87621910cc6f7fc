Imports System.IO
Imports SolidWorks.Interop.sldworks
Imports Xunit

''' <summary>
''' The jobs of the material dialog, one test each, then the error paths that Form5 checks for.
''' Each runs Form5 as the program does, on the stand-in SOLIDWORKS session of Session.
''' </summary>
Public Class Form5Tests

    ''' <summary>
    ''' One string per grid row, made from cells 1 to 3 joined by "|", for example
    ''' "Shaft.SLDPRT|Long|"; an empty material leaves the last field blank.
    ''' </summary>
    Private Shared Function Rows(ByVal form As Form5) As List(Of String)
        Return form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(
            Function(r) String.Join("|", r.Cells(1).Value, r.Cells(2).Value, r.Cells(3).Value)).ToList()
    End Function

    ''' <summary>
    ''' Cell 0 of each row, the check box value as Form5 sets it, so unchecked rows show False
    ''' rather than Nothing once a button has set them.
    ''' </summary>
    Private Shared Function Checks(ByVal form As Form5) As List(Of Object)
        Return form.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value).ToList()
    End Function

    ''' <summary>A click of the user on a cell of the grid.</summary>
    Private Shared Sub ClickCell(ByVal form As Form5, ByVal column As Integer, ByVal row As Integer)
        ' Calls the protected OnCellClick through reflection, so that the grid raises CellClick
        ' and Form5's handler runs as it would for a real click; setting the cell value directly
        ' would not raise that event.
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(form.DataGridView1, {New DataGridViewCellEventArgs(column, row)})
    End Sub

    <Fact>
    Public Sub J1_Open_TakesBoundsAndColumnWidthsFromSetupIni()
        Using session As New Session()
            ' "top" is lower case because profile keys match without regard to case; Height,
            ' Width1 and Width3 are left out, so their expected values, 438 and 150, are the ones
            ' Form5 uses when a key is missing.
            File.WriteAllLines(Session.IniFile, {"[MaterialDialog]", "Left=120", "top=80", "frmWidth=600", "Width0=30", "Width2=90"})
            Dim form As Form5 = session.Open()
            Assert.Equal({120, 80, 600, 438}, {form.Left, form.Top, form.Width, form.Height})
            Assert.Equal({30, 150, 90, 150}, Enumerable.Range(0, 4).Select(Function(c) form.DataGridView1.Columns(c).Width))
        End Using
    End Sub

    <Fact>
    Public Sub J2_Libraries_SavedLibraryFirstThenTheOthers()
        Using session As New Session()
            ' Session has already written both Metals and Plastics into the materials folder, so
            ' this saved path names a library that exists, and it is expected to be listed first
            ' even though Metals sorts before it.
            File.WriteAllLines(Session.IniFile, {"[MaterialDialog]", "DataBasePath=" & session.LibraryPath("materials", "Plastics")})
            Dim form As Form5 = session.Open()
            Assert.Equal({"Plastics", "Metals"}, form.ComboBox1.Items.Cast(Of Object).Select(Function(item) item.ToString()))
            Assert.Equal("Plastics", form.ComboBox1.Text)
        End Using
        ' A saved library that no longer exists gives way to the first one that SOLIDWORKS reports.
        Using session As New Session()
            ' The moved folder is never created, so the saved path names no file, and the list
            ' keeps the order SOLIDWORKS reports: Metals before Plastics, by ordinal sort of the
            ' .sldmat file names.
            File.WriteAllLines(Session.IniFile, {"[MaterialDialog]", "DataBasePath=" & session.LibraryPath("moved", "Old")})
            Dim form As Form5 = session.Open()
            Assert.Equal({"Metals", "Plastics"}, form.ComboBox1.Items.Cast(Of Object).Select(Function(item) item.ToString()))
            Assert.Equal({"AISI 1020", "SUS304"}, form.ComboBox2.Items.Cast(Of String))
        End Using
    End Sub

    <Fact>
    Public Sub J3_Materials_ChoosingALibraryListsItsMaterials()
        Using session As New Session()
            Dim form As Form5 = session.Open()
            Assert.Equal({"AISI 1020", "SUS304"}, form.ComboBox2.Items.Cast(Of String))
            ' Setting Text goes through the combo box's change event, as choosing from the list
            ' does, so the material list is refilled and its first entry is chosen.
            form.ComboBox1.Text = "Plastics"
            Assert.Equal({"ABS", "PA6"}, form.ComboBox2.Items.Cast(Of String))
            Assert.Equal("ABS", form.ComboBox2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub J4_Parts_ListsEveryResolvedPartAtAnyDepth()
        Using session As New Session()
            Dim form As Form5 = session.Open()
            ' Of the components that Session writes, the suppressed Cover-1 and the lightweight
            ' top-level Bolt-1 are left out, and so is Frame-1 because it is an assembly; the
            ' Bolt-1 inside Frame is resolved and so appears. Shaft's referenced configuration
            ' Long has an empty material.
            Assert.Equal({"Bracket.SLDPRT|Default|AISI 1020", "Shaft.SLDPRT|Long|", "Bolt.SLDPRT|Default|SUS304"}, Rows(form))
            ' Opening raises two messages, first the one for the lightweight component and then
            ' the one for the suppressed component.
            Assert.Equal(2, session.Messages.Count)
            Assert.StartsWith("ライトウェイト状態の構成部品が存在します。", session.Messages(0))
            Assert.StartsWith("抑制状態の構成部品が存在します。", session.Messages(1))
        End Using
    End Sub

    <Fact>
    Public Sub J5_CheckRows_ClickAllNoneAndSelectedRows()
        Using session As New Session()
            Dim form As Form5 = session.Open()
            Dim grid As DataGridView = form.DataGridView1
            ClickCell(form, 0, 1)
            Assert.Equal(True, grid(0, 1).Value)
            ' The selection is read through form.swModel, because each ActiveDoc read makes a new
            ' document with an empty selection. Row 1 is Shaft-1 in Frame-1, whose select-by-ID
            ' string is built as "Frame-1@Assem1/Shaft-1@Frame".
            Dim selected As Component2 = form.swModel.SelectionManager.GetSelectedObject6(1, -1)
            Assert.Equal(grid(4, 1).Value, selected.GetSelectByIDString())
            ClickCell(form, 0, 1)
            Assert.Equal(False, grid(0, 1).Value)

            ' Button1 checks every row and Button4 unchecks every row; the selected-row buttons
            ' act only on grid rows 0 and 2, the rows selected below.
            form.Button1.PerformClick()
            Assert.Equal(New Object() {True, True, True}, Checks(form))
            form.Button4.PerformClick()
            Assert.Equal(New Object() {False, False, False}, Checks(form))
            grid.ClearSelection()
            grid.Rows(0).Selected = True
            grid.Rows(2).Selected = True
            form.Button_CheckSelectedRows.PerformClick()
            Assert.Equal(New Object() {True, False, True}, Checks(form))
            form.Button_UncheckSelectedRows.PerformClick()
            Assert.Equal(New Object() {False, False, False}, Checks(form))
        End Using
    End Sub

    <Fact>
    Public Sub J6_Assign_ChosenMaterialLandsInCheckedRowsOnly()
        Using session As New Session()
            Dim form As Form5 = session.Open()
            ClickCell(form, 0, 1)
            form.ComboBox1.Text = "Plastics"
            form.ComboBox2.Text = "PA6"
            ' Only the checked row, Shaft's Long configuration, takes the chosen material; Bracket
            ' and Bolt keep theirs, and the new library path goes into column 6 of the same row.
            Assert.Equal({"Bracket.SLDPRT|Default|AISI 1020", "Shaft.SLDPRT|Long|PA6", "Bolt.SLDPRT|Default|SUS304"}, Rows(form))
            Assert.Equal(session.LibraryPath("materials", "Plastics"), form.DataGridView1(6, 1).Value)
        End Using
    End Sub

    <Fact>
    Public Sub J7_Apply_Yes_SetsTheMaterialsAndSavesTheSettings()
        Using session As New Session()
            Dim form As Form5 = session.Open()
            ClickCell(form, 0, 1)
            form.ComboBox2.Text = "SUS304"
            form.Left = 70
            form.DataGridView1.Columns(1).Width = 120
            form.Button2.PerformClick()
            ' The confirmation box is answered by the session's timer, so the messages must be
            ' pumped again before the rest of the apply runs and the files are written.
            Session.Pump()

            Assert.StartsWith("Shaft.SLDPRT = SUS304" & vbCrLf, session.Messages.Last())
            ' Only Long changes. The library is Metals because ComboBox1 kept its first entry,
            ' while Short keeps its empty library field.
            Assert.Equal({"Short|SUS304|", "Long|SUS304|" & session.LibraryPath("materials", "Metals")},
                         File.ReadAllLines(Path.Combine(session.Folder, "Shaft.SLDPRT")))
            ' The session leaves the ini holding only the section line, and each new key is added
            ' after the section's last key, so this order is the order in which Form5 writes the
            ' keys. Top and the form size are unchanged from their defaults.
            Assert.Equal({"[MaterialDialog]", "Width0=20", "Width1=120", "Width2=150", "Width3=150", "Left=70", "Top=50",
                          "frmWidth=498", "frmHeight=438", "DataBasePath=" & session.LibraryPath("materials", "Metals")},
                         File.ReadAllLines(Session.IniFile))
            Assert.True(form.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub J8_Close_ClosesAndWritesNothing()
        Using session As New Session()
            Dim form As Form5 = session.Open()
            ClickCell(form, 0, 1)
            form.ComboBox2.Text = "SUS304"
            form.Button3.PerformClick()
            Assert.True(form.IsDisposed)
            ' Closing with Button3 must leave the section-only ini and Shaft's file exactly as
            ' Session wrote them, even with a checked, changed row.
            Assert.Equal({"[MaterialDialog]"}, File.ReadAllLines(Session.IniFile))
            Assert.Equal({"Short|SUS304|", "Long||"}, File.ReadAllLines(Path.Combine(session.Folder, "Shaft.SLDPRT")))
        End Using
    End Sub

    <Fact>
    Public Sub Apply_OnlyCheckedChangedRows_AndNoneOnNo()
        Using session As New Session()
            Dim form As Form5 = session.Open()
            ClickCell(form, 0, 0)
            ' Only Bracket is checked, and its material is unchanged, so Apply reports that there
            ' is nothing to change and asks nothing.
            form.Button2.PerformClick()
            Assert.Equal("材料の変更がありません。", session.Messages.Last())

            ClickCell(form, 0, 1)
            form.ComboBox2.Text = "SUS304"
            ' This second click unchecks Bracket, so the confirmation lists Shaft alone; answering
            ' No must leave both part files untouched and the form open.
            ClickCell(form, 0, 0)
            session.Answer = DialogResult.No
            form.Button2.PerformClick()
            Assert.StartsWith("Shaft.SLDPRT = SUS304" & vbCrLf & "上記の部品の材料を変更しますか？", session.Messages.Last())
            Assert.Equal({"Default|AISI 1020|"}, File.ReadAllLines(Path.Combine(session.Folder, "Bracket.SLDPRT")))
            Assert.Equal({"Short|SUS304|", "Long||"}, File.ReadAllLines(Path.Combine(session.Folder, "Shaft.SLDPRT")))
            Assert.False(form.IsDisposed)
        End Using
    End Sub

    ''' <summary>Opens the dialog on a session that it refuses: it shows the message and closes.</summary>
    Private Shared Sub AssertRefused(ByVal session As Session, ByVal message As String)
        ' Open pumps the messages, so the refusal box has already been answered by the timer and
        ' the form closed before these asserts run.
        Dim form As Form5 = session.Open()
        Assert.StartsWith(message, session.Messages.Last())
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub Open_WithoutSetupIni_Refuses()
        Using session As New Session()
            ' Dispose restores Setup.ini from the text read in the constructor, so deleting it
            ' here does not affect later tests.
            File.Delete(Session.IniFile)
            AssertRefused(session, "iniファイルが見つかりません。")
        End Using
    End Sub

    <Theory>
    <InlineData(0)>
    <InlineData(2)>
    Public Sub Open_UnlessExactlyOneSolidWorksRuns_Refuses(ByVal count As Integer)
        Using session As New Session(count)
            AssertRefused(session, "このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。")
        End Using
    End Sub

    <Fact>
    Public Sub Open_WithoutMaterialLibrary_Refuses()
        Using session As New Session()
            ' The environment is read again when the dialog opens, so setting it after the
            ' constructor takes effect. With this folder missing, GetMaterialDatabases finds no
            ' .sldmat file and returns Nothing.
            Environment.SetEnvironmentVariable("SLDWORKS_MATERIALDBS", Path.Combine(session.Folder, "none"))
            AssertRefused(session, "SolidWorks 材料ライブラリのデータベースがありません。")
        End Using
    End Sub

    <Fact>
    Public Sub Open_WithTwoLibrariesOfOneName_Refuses()
        Using session As New Session()
            ' Metals.sldmat now exists in both folders, so two libraries share one name.
            session.WriteLibrary("more", "Metals", "SS400")
            Environment.SetEnvironmentVariable("SLDWORKS_MATERIALDBS", Path.Combine(session.Folder, "materials") & ";" & Path.Combine(session.Folder, "more"))
            AssertRefused(session, "同名の材料データベースが複数検出されたため起動を中止します")
        End Using
    End Sub

    <Fact>
    Public Sub Open_AssemblyWithoutComponents_Refuses()
        Using session As New Session()
            ' WriteFile with no lines empties the assembly file, so GetComponents finds no
            ' component and returns Nothing.
            session.WriteFile("Assem1.SLDASM")
            AssertRefused(session, "実行が出来ません。")
        End Using
    End Sub

End Class
