' Lets the user assign library materials to the part components of the active SOLIDWORKS assembly
' through a grid. On load it checks that exactly one SOLIDWORKS process is running. It then reads
' layout values and the last used material database from Setup.ini, lists the available .sldmat
' databases in ComboBox1, and walks the component tree to add one grid row per part file. Choosing
' a database parses its material names into ComboBox2, and choosing a material writes that name
' and the database path into every checked row. Button2 saves the layout back to the ini, asks the
' user to confirm the rows whose material changed, applies each change through the component's
' model document and rebuilds the assembly.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolidWorks.Interop.swpublished
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports CybeTra.Ckit
Imports CybeTra.Process

Public Class Form5

    ''' <summary>
    ''' Set to False when Load finds duplicate database names; Load then returns without closing,
    ''' and Form5_Shown reads this flag to close the form.
    ''' </summary>
    Dim CheckResult As Boolean

    ''' <summary>
    ''' Name and path of the default database chosen at load; ComboBox1_SelectedIndexChanged uses
    ''' MyDBPath when no combo item is selected.
    ''' </summary>
    Friend MyDBName As String = Nothing
    Friend MyDBPath As String = Nothing
    Friend DBName As String = Nothing
    Friend iniFile As String = Nothing
    Friend AppPath As String = Nothing

    Friend swApp As SldWorks
    ''' <summary>
    ''' Holds the database paths returned by GetMaterialDatabases; the first entry is the fallback
    ''' default and the loop in Load walks the array through vMatDB.
    ''' </summary>
    Friend vMatDBarr = Nothing
    Friend vMatDB = Nothing
    Friend swModel As ModelDoc2 = Nothing
    Friend oModelDocExt As ModelDocExtension = Nothing
    Friend OptionFileLoc As String = Nothing
    Friend OptionSplit() As String = Nothing
    Friend OptionCount As Integer = Nothing

    Friend ColumnHead0 As Integer
    Friend ColumnHead1 As Integer
    Friend ColumnHead2 As Integer
    Friend ColumnHead3 As Integer
    Friend Loc_X As Integer
    Friend Loc_Y As Integer
    Friend Loc_Width As Integer
    Friend Loc_Height As Integer
    Friend swFeatMgr As FeatureManager
    Friend swFeats
    Friend FeatLength As Integer
    Friend i As Integer
    Friend retSubF As Integer
    Friend swFeat As Feature
    Friend FeatName As String
    Friend TypeName As String
    Friend SubTypeName As String
    Friend swSubFeat As Feature
    Friend CheckBox As Boolean = Nothing
    Friend PartName As String = Nothing
    Friend ConfigName As String = Nothing
    Friend MaterialName As String = Nothing
    Friend BeforeChangeMat As New ArrayList
    ''' <summary>
    ''' Counter written into the hidden "No" column so that each part row records the order in which
    ''' the traversal found it; it grows by one per added row and is not reset here.
    ''' </summary>
    Friend RowOrder As Long = 0
    ''' <summary>
    ''' Combo entry that pairs a database's display name with its full .sldmat path; ToString
    ''' returns the name, so the combo shows the name while the handlers read Path.
    ''' </summary>
    Private Class ComboBoxItem

        Private _Name As String
        Private _Path As String

        Public Sub New(ByVal Name As String, ByVal Path As String)
            _Name = Name
            _Path = Path
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return _Path
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

    Public Shared Function GetPrivateProfileString(ByVal lpAppName As String, _
                                                  ByVal lpKeyName As String, _
                                                  ByVal lpDefault As String, _
                                                  ByVal lpReturnedString As StringBuilder, _
                                                  ByVal nSize As Int32, _
                                                  ByVal lpFileName As String) _
                                                  As Int32
        ' Passes every argument unchanged to Kernel32.GetPrivateProfileString and returns its
        ' result.
        Return Kernel32.GetPrivateProfileString(lpAppName, lpKeyName, lpDefault, lpReturnedString, nSize, lpFileName)
    End Function

    Public Shared Function WritePrivateProfileString _
        (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Return Kernel32.WritePrivateProfileString(lpAppName, lpKeyName, lpString, lpFileName)
    End Function

    Public Shared Function GetPrivateProfileInt(ByVal lpAppName As String, _
                                                ByVal lpKeyName As String, _
                                                ByVal nDefault As Int32, _
                                                ByVal lpFileName As String) _
                                                As Int32
        ' Per Win32, GetPrivateProfileInt returns nDefault when the key is absent, which is how
        ' Load gets its fallback sizes.
        Return Kernel32.GetPrivateProfileInt(lpAppName, lpKeyName, nDefault, lpFileName)
    End Function

    <DllImport("KERNEL32.DLL", EntryPoint:="GetPrivateProfileSection", CharSet:=CharSet.Auto)> _
    Public Shared Function GetPrivateProfileSection(ByVal appName As String, _
                        ByVal returnedString As String, ByVal bufferSize As Integer, _
                        ByVal fileName As String) As Integer

    End Function

    ''' <summary>
    ''' Order matters here: the ini values are read before the form is positioned, the grid columns
    ''' exist before TraverseComponent adds rows, and ComboBox1 is filled before its first entry is
    ''' selected, because that selection loads the material list.
    ''' </summary>
    Private Sub Form5_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckResult = True
        Dim SWCnt As Integer = 1

        ' Anything other than exactly one SLDWORKS process stops the tool.
        SWCnt = ProcessCount("SLDWORKS")
        ''複数起動また起動していないときはエラー
        If SWCnt > 1 Or SWCnt <= 0 Then
            MessageBox.Show("このﾏｼﾝで複数 SolidWorksｾｸｼｮﾝが起動されています。" & vbCrLf & _
             "SolidWorksｾｸｼｮﾝを確認してください。", "SolidWorksｾｸｼｮﾝ", MessageBoxButtons.OK, _
             MessageBoxIcon.Error)
            ' Close followed by Exit Sub keeps Load from making any SOLIDWORKS API call when the
            ' process count is not exactly one.
            Me.Close()
            Exit Sub
        End If

        ' A missing Setup.ini closes the form. An exception while reading the ini only shows a
        ' warning, and any field not yet read keeps its value of 0, which then sizes the form
        ' below.
        Try
            ''app.exeのパスの取得
            AppPath = System.IO.Path.GetDirectoryName( _
                System.Reflection.Assembly.GetExecutingAssembly.Location)
            ''iniファイル指定
            iniFile = AppPath & "\Setup.ini"
            ''iniファイルが存在しているのか、いないのかの検査
            If System.IO.File.Exists(iniFile) = False Then
                MessageBox.Show("iniファイルが見つかりません。ツールを再インストールして下さい", _
                                "アセンブリ材料編集", MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                'キャンセル
                Me.Close()
                Exit Sub
            End If

            ' Defaults used when a key is missing: the check column is 20 wide, the three visible
            ' text columns are 150 each, and the form sits at (50,50) with a size of 498 by 438
            ' pixels.
            ColumnHead0 = GetPrivateProfileInt("MaterialDialog", "Width0", 20, _
            Me.iniFile)
            ColumnHead1 = GetPrivateProfileInt("MaterialDialog", "Width1", 150, _
            Me.iniFile)
            ColumnHead2 = GetPrivateProfileInt("MaterialDialog", "Width2", 150, _
            Me.iniFile)
            ColumnHead3 = GetPrivateProfileInt("MaterialDialog", "Width3", 150, _
            Me.iniFile)
            '位置の取得
            '左上x
            Loc_X = GetPrivateProfileInt("MaterialDialog", "Left", 50, _
            Me.iniFile)
            '左上y
            Loc_Y = GetPrivateProfileInt("MaterialDialog", "Top", 50, _
            Me.iniFile)
            '幅
            Loc_Width = GetPrivateProfileInt("MaterialDialog", "frmWidth", 498, _
            Me.iniFile)
            '高さ
            Loc_Height = GetPrivateProfileInt("MaterialDialog", "frmHeight", 438, _
            Me.iniFile)

        Catch ex As Exception
            MessageBox.Show("iniファイル内の[MaterialDialog]記述内容を確認して下さい。", _
                            "エラー", MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End Try

        ''最大化ボタン除去
        Me.MaximizeBox = False
        ''最小化ボタン除去
        Me.MinimizeBox = False
        '上座標
        Me.Top = Loc_Y
        '左座標
        Me.Left = Loc_X
        '幅
        Me.Width = Loc_Width
        '高さ
        Me.Height = Loc_Height

        Try

            ' Column indices come from this Add order and are used by number everywhere else: 0
            ' check, 1 file name, 2 configuration, 3 material to apply, 4 selection ID, 5 material
            ' at load, 6 database path, 7 discovery order.
            With DataGridView1
                ''列の設定
                Dim checkBoxColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn
                checkBoxColumn.ThreeState = True
                checkBoxColumn.HeaderText = ""
                checkBoxColumn.Name = "Checkbox"
                ''すべての列を削除
                .Columns.Clear()
                ''3StateのCheckbox
                .Columns.Add(checkBoxColumn)
                .Columns.Add("Name", "部品名")
                .Columns.Add("Config", "ｺﾝﾌｨｷﾞｭﾚｰｼｮﾝ名")
                .Columns.Add("Material", "材料名")
                .Columns.Add("GetSelectByIDString", "GetSelectByIDString")
                .Columns.Add("BeforeChangeMaterial", "変更前の材料名")
                .Columns.Add("SldMaterial", "材料ライブラリ名")
                .Columns.Add("No", "取得順")
                '読み取り専用(編集不可)の列を設定

                .Columns.Item(1).ReadOnly = True
                .Columns.Item(2).ReadOnly = True
                .Columns.Item(3).ReadOnly = True
                .Columns.Item(4).ReadOnly = True
                .Columns.Item(5).ReadOnly = True
                .Columns.Item(6).ReadOnly = True

                ' Columns 4 to 7 are hidden, but CellClick and Button2 still read their values
                ' back for each row.
                .Columns.Item(4).Visible = False
                .Columns.Item(5).Visible = False
                .Columns.Item(6).Visible = False
                .Columns.Item(7).Visible = False

                '行ヘッダを非表示にする(初期値はTrue)
                .RowHeadersVisible = False
                '列ヘッダの高さを25.
                .ColumnHeadersHeight = 25
                .Columns.Item(0).Width = ColumnHead0
                .Columns.Item(1).Width = ColumnHead1
                .Columns.Item(2).Width = ColumnHead2
                .Columns.Item(3).Width = ColumnHead3
                .AllowUserToResizeRows = False
                .AllowUserToDeleteRows = False
                .AllowUserToAddRows = False
            End With
        Catch ex As Exception
        End Try


        ''swApp等の初期設定

        swApp = Ckit.swApplication
        ''材料DBが見つかりません。SolidWorksを再インストールして下さい！
        vMatDBarr = swApp.GetMaterialDatabases
        ' Without any material database there is nothing to offer in ComboBox1, so the form closes
        ' here.
        If vMatDBarr Is Nothing Then
            MessageBox.Show("SolidWorks 材料ライブラリのデータベースがありません。" & vbCrLf & _
            "SolidWorksインストールパス...\lang\japanese\sldmaterials\" & vbCrLf & _
            "マテリアル*.sldmatファイル存在するか確認して下さい。", "アセンブリ材料編集", MessageBoxButtons.OK, _
                             MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End If

        'sldmaterのデフォルトを表示する

        Try
            ''app.exeのパスの取得
            AppPath = System.IO.Path.GetDirectoryName( _
                System.Reflection.Assembly.GetExecutingAssembly.Location)
            ''iniファイル指定
            iniFile = AppPath & "\Setup.ini"

            Dim SavedDBPath As New System.Text.StringBuilder(1024)

            ' An empty DataBasePath, or one whose file no longer exists, falls back to the first
            ' database SOLIDWORKS reports. The buffer holds up to 1024 characters.
            GetPrivateProfileString("MaterialDialog", "DataBasePath", "", SavedDBPath, SavedDBPath.Capacity, iniFile)
            If SavedDBPath.ToString = "" OrElse Not System.IO.File.Exists(SavedDBPath.ToString) Then
                MyDBName = System.IO.Path.GetFileNameWithoutExtension(vMatDBarr(0))
                MyDBPath = vMatDBarr(0)
            Else
                ''iniファイルに格納されたsldmaterのパスを取得
                MyDBName = System.IO.Path.GetFileNameWithoutExtension(SavedDBPath.ToString)
                MyDBPath = SavedDBPath.ToString
            End If
        Catch ex As Exception
        End Try

        If MyDBPath <> "" Or MyDBPath IsNot Nothing Then
            ''デフォルトのComboBox1への追記
            Dim defaultMatDB As New ComboBoxItem(MyDBName, MyDBPath)
            ' The default database is added first, so it sits at index 0 and becomes the initial
            ' selection.
            ComboBox1.Items.Add(defaultMatDB)
        End If

        ''----------------------------------------------------------
        ''オプションレジストの項目に"追記"分を格納
        OptionFileLoc = swApp.GetUserPreferenceStringValue( _
        swUserPreferenceStringValue_e.swFileLocationsMaterialDatabases)

        OptionSplit = Split(OptionFileLoc, ";")

        OptionCount = UBound(OptionSplit)
        If OptionCount = 1 And OptionSplit(0) = "" Then
            OptionCount = 0
        End If


        ''材料DBと、オプションレジストの追記分を表示する
        For Each vMatDB In vMatDBarr
            ' The paths are compared case-insensitively so the default database is not listed
            ' twice; for example, C:\Mat\A.sldmat from the ini and c:\mat\a.sldmat from SOLIDWORKS
            ' count as the same entry.
            If UCase(MyDBPath) <> UCase(vMatDB) Then
                ComboBox1.Items.Add(New ComboBoxItem(System.IO.Path.GetFileNameWithoutExtension(vMatDB), vMatDB))
            End If

        Next

        ''ComboBox1の重複チェック
        Dim DBNames As New HashSet(Of String)()

        ' Entries are compared by display name only, and HashSet uses its default case-sensitive
        ' comparison. Two different paths with the same file name, such as C:\X\A.sldmat and
        ' D:\Y\A.sldmat, both give "A" and stop the tool.
        For j As Integer = 0 To ComboBox1.Items.Count - 1
            ' After this check, setting ComboBox1.Text to the first entry's name selects index 0,
            ' which runs ComboBox1_SelectedIndexChanged and fills ComboBox2 from that database.
            If Not DBNames.Add(DirectCast(ComboBox1.Items(j), ComboBoxItem).Name) Then
                MessageBox.Show("同名の材料データベースが複数検出されたため起動を中止します", "アセンブリ属性編集", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                CheckResult = False
                Return
            End If
        Next j

        ''コンボボックスの初期値はデフォルトにする。
        ComboBox1.Text = ComboBox1.Items(0).ToString

        ''選択項目の部品を表示
        '' -----------------------アセンブリ判定-------------------
        ''FM-Configuration

        swModel = swApp.ActiveDoc
        swFeatMgr = swModel.FeatureManager
        swFeats = swFeatMgr.GetFeatures(False)
        FeatLength = swFeats.length

        Dim CompSpp As Boolean = False
        Dim CompSppArray As New ArrayList
        Dim swConfMgr As ConfigurationManager
        Dim swConf As Configuration
        Dim swRootComp As Component2
        swConfMgr = swModel.ConfigurationManager
        swConf = swConfMgr.ActiveConfiguration
        ' The root component of the active configuration is where TraverseComponent starts its
        ' recursive walk.
        swRootComp = swConf.GetRootComponent3(True)
        Dim Mat As String = Nothing

        Try

            Dim swAsm As AssemblyDoc

            ' The cast to AssemblyDoc throws for any other document type, and the Catch then
            ' reports the error and closes the form.
            swAsm = swModel
            Dim vComp As Object = swAsm.GetComponents(True)


            Dim i As Long
            Dim swChildComp As Component2

            If Not (vComp Is Nothing) Then

                ' GetComponents(True) returns only top-level components. The names collected here
                ' only decide whether the warning below appears.
                For i = 0 To UBound(vComp)
                    swChildComp = vComp(i)
                    CompSpp = swConf.GetComponentSuppressionState(swChildComp.Name)
                    If CompSpp = True Then
                        CompSppArray.Add(swChildComp.Name)
                    Else
                    End If
                    CompSpp = False
                Next i
            Else
                MessageBox.Show("実行が出来ません。" & vbCrLf & _
                            "このアセンブリ構成は子部品がありません。", _
                            "アセンブリ材料編集", MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
                Me.Close()

                Exit Sub
            End If

            ' Both the lightweight warning and the suppression warning are informational;
            ' processing continues after either one.
            If swAsm.GetLightWeightComponentCount() >= 1 Then
                MessageBox.Show("ライトウェイト状態の構成部品が存在します。" & vbCrLf & _
                             "ライトウェイト状態の構成部品は処理しません。", _
                              "アセンブリ材料編集", MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                              MessageBoxDefaultButton.Button1, _
                               MessageBoxOptions.DefaultDesktopOnly)
            Else
            End If

            If CompSppArray.Count >= 1 Then
                MessageBox.Show("抑制状態の構成部品が存在します。" & vbCrLf & _
                "抑制状態の構成部品は処理しません。", "アセンブリ材料編集", MessageBoxButtons.OK, MessageBoxIcon.Warning, _
                                MessageBoxDefaultButton.Button1, _
                               MessageBoxOptions.DefaultDesktopOnly)
            Else

            End If

            ' Mat is shared by reference through the whole walk. The value found here for the
            ' top-level model is replaced before any row is written, because each child's own
            ' features are scanned first.
            TraverseModelFeatures(swModel, 1, Mat, swConf)

            If swModel.GetType = swDocumentTypes_e.swDocASSEMBLY Then
                TraverseComponent(swRootComp, 1, Mat, swConf)
            Else
            End If

        Catch ex As Exception
            MessageBox.Show("実行が出来ません。" & vbCrLf & ex.Message, _
                            "アセンブリ材料編集", MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
            Me.Close()
        End Try

    End Sub


    Private Sub Form5_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        If Not CheckResult Then
            '閉じる必要がある場合、このイベント内でクローズ
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Scans the feature list from swFeat forward and stops at the first feature whose type name is
    ''' MaterialFolder, leaving that feature's name in Mat. Mat is cleared first, so a list without
    ''' such a feature yields an empty string.
    ''' </summary>
    Private Sub TraverseFeatures(ByVal swFeat As Feature, _
                            ByVal nLevel As Long, _
                            ByRef Mat As String, _
                            ByRef swConf As Configuration)
        Mat = ""
        Do While Not swFeat Is Nothing
            If swFeat.GetTypeName2 = "MaterialFolder" Then
                Mat = swFeat.Name
                Exit Do
            End If
            swFeat = swFeat.GetNextFeature
        Loop
    End Sub

    Private Sub TraverseComponentFeatures(ByVal swComp As Component2, _
                            ByVal nLevel As Long, _
                            ByRef Mat As String, _
                            ByRef swConf As Configuration)


        Dim swFeat As Feature
        ' Resolves Mat for one component by scanning its feature list from its first feature.
        swFeat = swComp.FirstFeature()
        TraverseFeatures(
            swFeat, nLevel, Mat, swConf)
    End Sub

    ''' <summary>
    ''' Depth-first walk. For each child the material is read first, then the child's own children
    ''' are walked with nLevel one higher, and only afterwards is a row added if the child is a part
    ''' file. Because Mat is ByRef, the row receives whatever the last TraverseFeatures call in that
    ''' sequence left in it. A child whose GetModelDoc2 returns Nothing gets no row.
    ''' </summary>
    Private Sub TraverseComponent(ByVal swComp As Component2, _
                    ByVal nLevel As Long, _
                    ByRef Mat As String, _
                    ByRef swConf As Configuration)

        Dim swChildComp As Component2
        Dim swChildModel As Object = Nothing
        Dim vChildComp As Object
        Dim ModelType As String = Nothing

        vChildComp = swComp.GetChildren
        Dim i As Long
        For i = 0 To UBound(vChildComp)
            swChildComp = vChildComp(i)

            TraverseComponentFeatures(
                swChildComp, nLevel, Mat, swConf)


            TraverseComponent(
                swChildComp, nLevel + 1, Mat, swConf)
            swChildModel = swChildComp.GetModelDoc2

            If Not (swChildModel Is Nothing) Then
                ' Parts are detected by file extension compared in upper case, so .sldprt and
                ' .SLDPRT both match; other model types only have their children walked.
                ModelType = UCase(Path.GetExtension(swChildModel.GetPathName))

                If ModelType = ".SLDPRT" Then

                    With DataGridView1
                        ' Mat fills both the editable material column and the hidden load-time
                        ' column, so Button2 sees no change until ComboBox2 overwrites column 3.
                        ' Column 6 starts empty and the check cell starts with "0".
                        .Rows.Add(New String() {0, Path.GetFileName(swChildComp.GetPathName), _
                        swChildComp.ReferencedConfiguration, Mat, swChildComp.GetSelectByIDString, Mat, _
                        Nothing, RowOrder})
                    End With
                    RowOrder = RowOrder + 1
                End If
            Else
            End If
        Next i
    End Sub


    Private Sub TraverseModelFeatures(ByVal swModel As ModelDoc2, _
                                     ByVal nLevel As Long, _
                                     ByRef Mat As String, _
                                     ByRef swConf As Configuration)


        Dim swFeat As Feature
        swFeat = swModel.FirstFeature()


        TraverseFeatures(swFeat, nLevel, Mat, swConf)

        'ここでマテリアルっぽいフィーチャーは弾けない。
        ''traverseでフィーチャーを引きうけてそこから絞る。

    End Sub
    ''' <summary>
    ''' A click anywhere in a row selects that row's component in SOLIDWORKS using the hidden ID
    ''' string in column 4. Because Append is False, this replaces the current selection. A click in
    ''' the check column also flips the check between True and False, and clicks on headers
    ''' (RowIndex -1) are ignored.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Try
            'cell以外が選択された時の処理
            If e.RowIndex < 0 Then
                Exit Sub
            End If
            '列ヘッダの高さを25.
            DataGridView1.ColumnHeadersHeight = 25
            '列がチェックボックスの列であるか判定
            Dim grid As DataGridView = sender
            If grid.Columns(e.ColumnIndex).Name = "Checkbox" Then

                'セルのチェックボックス判定
                If DataGridView1(e.ColumnIndex, e.RowIndex).Value = True Then
                    DataGridView1(e.ColumnIndex, e.RowIndex).Value = False
                Else
                    DataGridView1(e.ColumnIndex, e.RowIndex).Value = True
                End If

            End If


            ' SWへの選択動作
            Dim fired As Boolean = swModel.Extension.SelectByID2(DataGridView1.Item(4, e.RowIndex).Value, "COMPONENT", 0, 0, 0, False, 0, Nothing, 0)


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Commits the check cell as soon as it becomes dirty, so its new value is stored at once
    ''' instead of when the cell loses focus; other columns keep the normal edit behaviour.
    ''' </summary>
    Private Sub DataGridView1_CurrentCellDirtyStateChanged(sender As System.Object, e As System.EventArgs) Handles DataGridView1.CurrentCellDirtyStateChanged
        Try

            'セルの編集確定・先頭列がチェックボックスならチェックボックスを即編集
            If DataGridView1.CurrentCellAddress.X = 0 AndAlso DataGridView1.IsCurrentCellDirty Then
                DataGridView1.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If

        Catch ex As Exception

        End Try

    End Sub
    Private Sub DataGridView1_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only text-box columns are handled here: finishing an edit with a non-empty value checks the
    ''' row, and clearing the value unchecks it.
    ''' </summary>
    Private Sub DataGridView1_CellEndEdit(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        Try
            With DataGridView1
                'textboxcolumn判定
                If .Columns(e.ColumnIndex).GetType() Is GetType(DataGridViewTextBoxColumn) Then
                    'チェックセル上段に
                    Dim myCheck As DataGridViewCell = .Item(0, e.RowIndex)
                    ' チェックボックスを書き込む
                    If Convert.ToString(.Item(e.ColumnIndex, e.RowIndex).Value) <> "" Then
                        '先頭にチェックを入れる-
                        myCheck.Value = True

                    Else
                        myCheck.Value = False

                    End If
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The layout and the chosen database path are saved before anything else, so they persist even
    ''' when the user later answers No or nothing has changed. The integer values are converted to
    ''' text implicitly for the ini.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        '列幅・位置・サイズをiniファイルに格納する
        ''-----------------------------------------------------------------------------
        WritePrivateProfileString(
            "MaterialDialog", "Width0", DataGridView1.Columns(0).Width, _
            Me.iniFile)
        WritePrivateProfileString(
            "MaterialDialog", "Width1", DataGridView1.Columns(1).Width, _
            Me.iniFile)
        WritePrivateProfileString(
            "MaterialDialog", "Width2", DataGridView1.Columns(2).Width, _
            Me.iniFile)
        WritePrivateProfileString(
            "MaterialDialog", "Width3", DataGridView1.Columns(3).Width, _
            Me.iniFile)

        '位置
        WritePrivateProfileString(
            "MaterialDialog", "Left", Me.Left, _
            Me.iniFile)
        WritePrivateProfileString(
            "MaterialDialog", "Top", Me.Top, _
            Me.iniFile)
        '幅
        WritePrivateProfileString(
            "MaterialDialog", "frmWidth", Me.Width, _
            Me.iniFile)
        '高さ
        WritePrivateProfileString(
            "MaterialDialog", "frmHeight", Me.Height, _
            Me.iniFile)

        'データベースPathを格納する
        WritePrivateProfileString(
            "MaterialDialog", "DataBasePath", DirectCast(ComboBox1.SelectedItem, ComboBoxItem).Path, _
            Me.iniFile)

        ''------------------------------------------------------------------------------

        ''選択された部品を適用した部品に適用する。
        ''swModelのチェックボックス欄に選択行のマテリアルの情報を適用する
        ''ユーザーに一連の処理を行う旨のMsg(OK)をだす。
        Dim CheckField As Boolean = False
        Dim VarMat As String = Nothing
        Dim AfVarMat As New ArrayList
        Dim VarName As String = Nothing
        Dim occName As String = Nothing
        Dim occConfig As String = Nothing
        Dim matDatabase As String = Nothing
        Dim VarNames As New ArrayList
        Dim VarConfigs As New ArrayList
        Dim SelectByIDStr As New ArrayList
        Dim matDatabases As New Generic.List(Of String)
        Dim My_msg As Integer
        Dim msgListString As String = Nothing
        Try


            ' A row is collected only if it is checked and its material in column 3 differs from
            ' the load-time value in column 5. The five lists are filled in step, so index i
            ' refers to the same row in each of them.
            For i As Integer = 0 To DataGridView1.RowCount - 1
                If DataGridView1.Rows(i).Cells(0).Value = True Then

                    VarMat = DataGridView1.Rows(i).Cells(3).Value
                    If VarMat <> DataGridView1.Rows(i).Cells(5).Value Then ''変更後と変更前に差分があった場合
                        occName = DataGridView1.Rows(i).Cells(1).Value
                        occConfig = DataGridView1.Rows(i).Cells(2).Value
                        VarMat = DataGridView1.Rows(i).Cells(3).Value
                        matDatabase = DataGridView1.Rows(i).Cells(6).Value
                        VarNames.Add(occName)
                        VarConfigs.Add(occConfig)
                        AfVarMat.Add(VarMat)
                        matDatabases.Add(matDatabase)
                        SelectByIDStr.Add(DataGridView1.Rows(i).Cells(4).Value)

                        ' Each collected row adds a line such as "Bracket.SLDPRT = SUS304" to the
                        ' confirmation text; msgListString stays Nothing when no row qualifies.
                        msgListString = msgListString + occName + " = " + VarMat + vbCrLf
                        ''メインプログラムからgetselectobject6で取れる。
                        ''Sldworksのモデルからこれは取ることは出来ない。
                        occName = Nothing
                        occConfig = Nothing
                        VarMat = Nothing
                        matDatabase = Nothing
                    End If
                End If
            Next
        Catch ex As Exception
        End Try


        If msgListString IsNot Nothing Then
            My_msg = MessageBox.Show(msgListString + _
            "上記の部品の材料を変更しますか？" + vbCrLf + _
                                     "「はいY」材料を変更します。" + vbCrLf + _
                                     "「いいえN」材料を変更しません。前の画面に戻ります。", _
                                     "アセンブリ材料編集", MessageBoxButtons.YesNo, _
                                     MessageBoxIcon.Information, _
                                     MessageBoxDefaultButton.Button2)

        Else
            MessageBox.Show("材料の変更がありません。", _
                    "アセンブリ材料編集", MessageBoxButtons.OK, _
                    MessageBoxIcon.None)
        End If
        '材料名を変更するには?
        'https://forum.solidworks.com/thread/87439
        'How to change particular configuration material of an assembly in Solidworks API
        Dim boolstatus As Boolean = Nothing
        Try

            ' My_msg keeps its default of 0 when no confirmation was shown, so it never equals Yes
            ' (6) in that case and nothing is applied; a No answer (7) skips the changes the same
            ' way.
            If My_msg = MsgBoxResult.Yes Then
                For i As Integer = 0 To VarNames.Count - 1
                    swModel.ClearSelection()

                    ' Each component is found again by its selection ID string. Its model document
                    ' then receives the new material for the configuration recorded in the row,
                    ' using the database path that ComboBox2 stored in column 6.
                    boolstatus = swModel.Extension.SelectByID2(SelectByIDStr(i), _
                    "COMPONENT", 0.0, 0.0, 0.0, False, 0, Nothing, 0)


                    Dim swSelMgr As SelectionMgr = swModel.SelectionManager
                    ' GetSelectedObject6(1, -1) returns the first selected object regardless of
                    ' its mark, which is the component selected just above.
                    Dim SelObject As Object = swSelMgr.GetSelectedObject6(1, -1)
                    Dim CModel As Object = SelObject.GetModelDoc

                    ''bool = object.SetMaterialPropertyName2(config,database,name)

                    CModel.SetMaterialPropertyName2(VarConfigs(i), matDatabases(i), AfVarMat(i))
                    swModel.ClearSelection()
                Next
                ''Close、Modelを閉じGUI消去。
                Me.Close()
                ' The rebuild runs on the assembly held in swModel after the form is closed; a
                ' False result is reported as a rebuild failure.
                Dim blnEditRebuild As Boolean = Nothing
                ''rebuildはOK
                blnEditRebuild = swModel.EditRebuild3

                If Not blnEditRebuild Then

                    MessageBox.Show("アセンブリモデルの再構築に失敗しました。", "再構築", MessageBoxButtons.OK, _
                           MessageBoxIcon.Error)

                    Exit Sub

                End If
            Else


            End If
        Catch ex As Exception
            MessageBox.Show("材料の変更に失敗しました。" & vbCrLf & ex.Message, "アセンブリ材料編集", MessageBoxButtons.OK, _
                   MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ''閉じる
        ''Modelを閉じGUI消去。確認メッセージは出さない。
        Me.Close()
    End Sub

    ''' <summary>
    ''' Reads the selected .sldmat file as UTF-16 text, fills ComboBox2 with the material names
    ''' found, one per matching line, and then selects the first name. When no combo item is
    ''' selected, it uses the default path found at load.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim lines As String
        Dim line_to_find As Integer
        Dim iMatName As Integer
        Dim iLen As Integer
        Dim List As New ArrayList

        Dim DBPath As String = Nothing
        Dim SelTypeComboBox1 = ComboBox1.SelectedItem
        ''1.インスタンスComboBoxItemで選択した際
        If SelTypeComboBox1 IsNot Nothing Then
            DBPath = DirectCast(ComboBox1.SelectedItem, ComboBoxItem).Path
        Else
            ''2.デフォルトのComboBox1の場合
            DBPath = MyDBPath
        End If

        ''コンボボックス1で選んだmaterDBのパスを取得
        Using reader As StreamReader = New StreamReader(DBPath, System.Text.Encoding.GetEncoding("UNICODE"))
            ' 一行ずつ読み取り
            Do
                ' The loop stores every line plus the final Nothing returned at end of file; the
                ' parse below skips that entry.
                lines = reader.ReadLine()
                List.Add(lines)
                ' 1行をConsole.WriteLineで書き出す
                Console.WriteLine(lines)
            Loop While (lines IsNot Nothing)
            reader.Close()
        End Using
        lines = Nothing

        ''材料よりも行数が多いmaterDBの材料を取得

        Dim Mat_Marker As String = "material name="""

        ComboBox2.Items.Clear()

        For Each line As Object In List
            ' Blank entries and the end-of-file Nothing are skipped before the marker search.
            If (line = vbNullChar) Or (line = Nothing) Then
            Else
                ''インスタンス・Comboboxでの選択回数分めぐる処理を行うとコンボボックスの開始が負の数を表示する
                ''もう一度正しいComboboxを選択すると正しいComboboxの項目が追加される。
                ''上記の挙動防止のためのIF文
                line_to_find = line.IndexOf(Mat_Marker)
                ' Worked example: for the line  <material name="SUS304" local="0">, IndexOf gives
                ' 3. Mid is 1-based, so it starts at position 4 and finds the opening quote at 15.
                ' The name then starts at 4+15=19, the closing quote is 7 characters on, so iLen
                ' is 6 and Mid returns SUS304. Only the first marker in a line is read, and a
                ' marker at index 0 is not taken.
                If line_to_find > 0 Then
                    iMatName = InStr(Mid(line, line_to_find + 1), """")
                    iLen = InStr(Mid(line, line_to_find + 1 + iMatName), """") - 1
                    ''下記文章で複数の材料名が挟まっていることが判明
                    ''<MaterialVersion type="string">Version 1.2</MaterialVersion><material name="SUS304-2B" local="0" updated="0" ID="">

                    ComboBox2.Items.Add(Mid(line, line_to_find + 1 + iMatName, iLen))
                End If
            End If
        Next line
        iMatName = Nothing
        iLen = Nothing
        ' Setting the text to the first material selects that item, which runs
        ' ComboBox2_SelectedIndexChanged and writes the material into any checked rows.
        ComboBox2.Text = ComboBox2.Items.Item(0)

    End Sub


    ''' <summary>
    ''' Copies the material shown in ComboBox2 into column 3 of every checked row and records the
    ''' selected database path in hidden column 6. This pairs each name with its database for
    ''' SetMaterialPropertyName2 in Button2, while unchecked rows keep their earlier choice.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        ''上段combo2の値を下段材料の値に追記
        ''材料名とそのデータベースパスを一緒に格納
        MaterialName = Nothing
        Dim DBPath As String
        Try
            For i As Integer = 0 To DataGridView1.RowCount - 1
                If DataGridView1(0, i).Value = True Then
                    DataGridView1(3, i).Value = ComboBox2.Text

                    DBPath = DirectCast(ComboBox1.SelectedItem, ComboBoxItem).Path
                    DataGridView1(6, i).Value = DBPath

                End If
            Next
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Sets the check of every row to True; Button4 below clears every check in the same way.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        '選択するTrue

        Dim i As Integer
        Try
            For i = 0 To DataGridView1.RowCount - 1
                DataGridView1(0, i).Value = True
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        'すべて選択を解除
        Dim i As Integer
        Try
            For i = 0 To DataGridView1.RowCount - 1
                DataGridView1(0, i).Value = False
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Checks each row that owns at least one selected cell; a row with several selected cells is
    ''' simply set more than once.
    ''' </summary>
    Private Sub Button_CheckSelectedRows_Click(sender As System.Object, e As System.EventArgs) Handles Button_CheckSelectedRows.Click

        Dim oneCell As DataGridViewCell '型の定義
        For Each oneCell In DataGridView1.SelectedCells
            'oneCellにselectioncellsのollectoin内で選択されたセル分処理
            oneCell.OwningRow.Cells(0).Value = True
        Next
    End Sub

    ''' <summary>
    ''' Same walk as the handler above, but it clears the check on each row that owns a selected
    ''' cell.
    ''' </summary>
    Private Sub Button_UncheckSelectedRows_Click(sender As System.Object, e As System.EventArgs) Handles Button_UncheckSelectedRows.Click
        Dim oneCell As DataGridViewCell '型の定義
        For Each oneCell In DataGridView1.SelectedCells
            'oneCellにselectioncellsのollectoin内で選択されたセル分処理
            oneCell.OwningRow.Cells(0).Value = False
        Next
    End Sub
End Class
