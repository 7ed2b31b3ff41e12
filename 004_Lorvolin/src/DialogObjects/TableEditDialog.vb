' Edits, in three linked grids, the piping systems of the active document that are in 系統図 drawing
' mode, together with the outdoor and indoor units of the selected system. The constructor copies
' those systems into a working collection, and Load builds every header with SetHeader, fills the
' system grid and loads the unit grids for the first system. When the user moves to another system
' row, the unit grids are written back into the copy of the previous system and then reloaded for
' the new one. Nothing reaches the document until OK writes the current units and all system rows
' back and Reflection imports each copy. Temperature edits are range-checked and the matching WB
' or RH is recomputed, and in domestic mode some text cells are cut to a Shift_JIS byte limit.
Imports System.Text
Imports Lorvolin.Utilitys

Namespace DialogObjects
Partial Class tableEditDialog

#Region " ダイアログ 内部定数 "

    ''' <summary>
    ''' SystemCols values are used directly as column indices of systemC1FlexGrid in domestic mode,
    ''' where all 21 columns (0 to 20) exist. In overseas mode the three bottom-floor columns are
    ''' absent, so 水量 is shifted down by 3 to column 17.
    ''' </summary>
    Enum SystemCols As Integer
        No
        系統名称
        室内外機容量比
        夏季DB
        夏季WB
        夏季RH
        冬季DB
        冬季WB
        冬季RH
        夏季水温
        冬季水温
        室内外機高低差
        相当長の係数
        不凍液濃度
        最小室寸法_縦
        最小室寸法_横
        最小室寸法_高さ
        最小室寸法_最下層_縦
        最小室寸法_最下層_横
        最小室寸法_最下層_高さ
        水量
        ''' <summary>
        ''' max aliases the last member, so the loops "0 To max" visit each column once. Adding a
        ''' column after 水量 means moving max and the Cols.Count values in SetHeader.
        ''' </summary>
        max = 水量
    End Enum

    ''' <summary>
    ''' OutdoorUnitCols values are the column indices of outdoorUnitC1FlexGrid. ReadOutdoorUnit and
    ''' OutPutOutdoorUnit also use the matching literal numbers 1 to 6, so reordering members means
    ''' updating those literals too.
    ''' </summary>
    Enum OutdoorUnitCols As Integer
        No
        図番
        ユニットNo
        品番
        馬力
        ボールバルブ
        水量
        ''' <summary>
        ''' max is 6, matching the seven columns SetHeader creates for the outdoor grid.
        ''' </summary>
        max = 水量
    End Enum

    ''' <summary>
    ''' IndoorUnitCols values are the column indices of indoorUnitC1FlexGrid. ReadIndoorUnit and
    ''' OutPutIndoorUnit address the same columns by literal numbers 1 to 17, which must stay in
    ''' step with this order.
    ''' </summary>
    Enum IndoorUnitCols As Integer
        No
        室内機No
        室名称
        図番
        品番
        パネル
        メインリモコン品番
        メインリモコン_ワイヤレス品番
        サブリモコン品番
        サブリモコン_ワイヤレス品番
        リレー中継基板
        夏季DB
        夏季WB
        夏季RH
        冬季DB
        冬季WB
        冬季RH
        室内外機高低差
        ''' <summary>
        ''' max is 17, matching the 18 columns SetHeader gives the indoor grid.
        ''' </summary>
        max = 室内外機高低差
    End Enum

#End Region

#Region " ダイアログ内部変数 "

    'オブジェクト
    Protected _root As Root = Nothing
    ''' <summary>
    ''' Document whose ActiveSystem supplies the temperature limits in OnTemperatureValidating. It
    ''' is set in the constructor and replaced by InitializeOfDialog.
    ''' </summary>
    Protected _document As DocumentObjects.Document = Nothing
    ''' <summary>
    ''' Size of the form as designed, captured in InitializeForm before any saved size is applied.
    ''' this_Load uses it as the minimum size.
    ''' </summary>
    Private _saveSize As Size = Nothing

    '作業用
    Private _tubingSystems As DocumentObjects.TubingSystems = Nothing

    'インデックス
    Private _systemIndex As Integer = -1
    Private _outdoorIndex As Integer = -1
    Private _indoorIndex As Integer = -1
    ''' <summary>
    ''' Write-row cursor for ReadTubingSystem, which fills whichever row this holds. Load sets it to
    ''' the first data row and advances it once per system, so it must be set before each
    ''' ReadTubingSystem call.
    ''' </summary>
    Private _systemWR As Integer
    ''' <summary>
    ''' Write-row cursor for ReadOutdoorUnit, reset to the first data row each time that method
    ''' runs.
    ''' </summary>
    Private _outdoorWR As Integer
    ''' <summary>
    ''' Write-row cursor for ReadIndoorUnit, reset to the first data row each time that method runs.
    ''' </summary>
    Private _indoorWR As Integer

    ''' <summary>
    ''' Stays False until SetHeader has laid out all three grids, so
    ''' systemC1FlexGrid_AfterRowColChange ignores selection events raised while the grids are being
    ''' built.
    ''' </summary>
    Private _headerInitialized As Boolean = False

    ''' <summary>
    ''' Scratch cell range reused by each header loop in SetHeader for the header cells of the
    ''' current column.
    ''' </summary>
    Private _item As C1.Win.C1FlexGrid.CellRange
    ''' <summary>
    ''' Text-resource offset of the current column's header title, set in each Case of SetHeader and
    ''' passed to TextManager.GetText.
    ''' </summary>
    Private _cellData As Integer
    Private _remoConCount As String

    ''' <summary>
    ''' Value of the current cell, recorded when a temperature or coefficient cell is entered. The
    ''' AfterEdit handlers write it back when OnTemperatureValidating rejects the new value.
    ''' </summary>
    Private _preValue As Double = 0.0

#End Region

#Region "New/Dispose"

    ''' <summary>
    ''' Sets the main window's wait cursor, which this_Load resets, and wires the load and close
    ''' handlers before building controls and sizing the form. It then copies each 系統図 system of the
    ''' active document into _tubingSystems. The grids edit only this copy, and the document is
    ''' changed only when Reflection runs from the OK button.
    ''' </summary>
    Public Sub New(root As Root)
        MyBase.New()

        root.MainWindow.Cursor = Cursors.WaitCursor

        _root = root

        _document = root.ActiveDocument

        'フォーム読込・終了時の処理
        AddHandler Me.Load, AddressOf Me.this_Load
        AddHandler Me.FormClosed, AddressOf Me.this_FormClosed

        'コントロールの初期化
        Me.InitializeComponent()

        'ダイアログ の 初期化 処理
        Me.InitializeForm()

        'テキスト管理
        root.TextManager.InitializeWindow(Me)

        '系統のデータをコピーする。
        _tubingSystems = New DocumentObjects.TubingSystems(root.ActiveDocument)
        ' Only systems in 系統図 drawing mode are copied, and Reflection filters the document the
        ' same way. Each key it looks up was therefore added here when the dialog opened.
        For Each ts As DocumentObjects.TubingSystem In root.ActiveDocument.TubingSystems
            If ts.DrawingMode = DrawingModeKeys.系統図 Then
                ' Add creates the working entry under the same key and text. SdoPage is copied
                ' separately, and Import fills the rest of the data from the original system.
                Dim nts As DocumentObjects.TubingSystem = _tubingSystems.Add(ts.Key, ts.Text)
                nts.SdoPage = ts.SdoPage
                nts.Import(ts, False, False, False, False)
            End If
        Next

        ' Overseas mode drops the three bottom-floor room-dimension columns. Removing index 17
        ' three times works because each removal shifts the later columns left: first 縦 at 17
        ' goes, then 横 (formerly 18), then 高さ (formerly 19).
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            Me.systemC1FlexGrid.Cols.Remove(SystemCols.最小室寸法_最下層_縦)
            Me.systemC1FlexGrid.Cols.Remove(SystemCols.最小室寸法_最下層_縦)
            Me.systemC1FlexGrid.Cols.Remove(SystemCols.最小室寸法_最下層_縦)
        End If

        'ヘルプトピックの設定
        root.SetHelpTopic(Me, HelpPageKeys.一覧編集)
    End Sub

#End Region

#Region "接続口表の終了処理"

    ''' <summary>
    ''' Stores the form's position and size in the application configuration on close, whatever the
    ''' border style.
    ''' </summary>
    Private Sub tableEditDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        _root.AppConfig.SetFormBounds(Me)
    End Sub

#End Region

#Region " フォーム読込 終了 時 の 処理 "

    ''' <summary>
    ''' フォーム読込 時 の 処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub tableEditDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        '設定データの（フォーム）復元
        Me.Size = _root.AppConfig.GetFormSize(Me)
        Me.Location = _root.AppConfig.GetFormLocation(Me)

        'フォーム表示開始位置
        _root.AppConfig.SetFormPosInScreen(Me)

        '接続図面(C1FlexGrid)データの読み込み

        Me.systemC1FlexGrid.Redraw = False

        'ヘッダー出力
        SetHeader()

        Dim ts As DocumentObjects.TubingSystem = Nothing
        Dim ou As DocumentObjects.OutdoorUnit = Nothing

        '行数設定
        Me.systemC1FlexGrid.Rows.Count = Me.systemC1FlexGrid.Rows.Fixed + _tubingSystems.Count

        ' Rows are sized to the fixed header rows plus one per copied system; for example, 3
        ' systems with 5 fixed rows give 8 rows. _systemWR then walks rows 5 to 7 in the order of
        ' _tubingSystems. Later code depends on that order when it maps a row back to a system
        ' with row - Rows.Fixed.
        _systemWR = Me.systemC1FlexGrid.Rows.Fixed
        For mainIndex As Integer = 0 To _tubingSystems.Count - 1
            ts = _tubingSystems.ItemAt(mainIndex)
            ' Only the first outdoor unit is passed on, or Nothing when the system has none.
            ' ReadTubingSystem accepts it but fills every column from the system itself.
            If ts.OutdoorUnits.Count > 0 Then
                ou = ts.OutdoorUnits.ItemAt(0)
            Else
                ou = Nothing
            End If

            '項目
            Me.systemC1FlexGrid.Item(_systemWR, 0) = (mainIndex + 1).ToString

            ReadTubingSystem(ts, ou)

            '読み込み専用 の 場合
            If ts.IsReadOnly() Then
                ' A read-only system gets a non-editable row. Its unit grids are locked separately
                ' by ReadOutdoorUnit and ReadIndoorUnit.
                Me.systemC1FlexGrid.Rows(_systemWR).AllowEditing = False
            End If

            _systemWR += 1
        Next

        Me.systemC1FlexGrid.Redraw = True

        ' When there is at least one system, the first becomes the selected one and its units are
        ' loaded, so the unit grids match the system grid from the start. With no systems,
        ' _systemIndex stays -1 and the unit grids keep only their header rows.
        If _tubingSystems.Count > 0 Then

            _systemIndex = 0

            ts = _tubingSystems.ItemAt(_systemIndex)

            ReadOutdoorUnit(ts)
            ReadIndoorUnit(ts)
        End If

        ' Right alignment for the capacity ratio and summer DB/WB columns.
        ' systemC1FlexGrid_SelChange applies the same settings again whenever the selection
        ' changes.
        With Me.systemC1FlexGrid
            '容量比
            .Cols(SystemCols.室内外機容量比).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            '夏季DB
            .Cols(SystemCols.夏季DB).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            '夏季WB
            .Cols(SystemCols.夏季WB).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
        End With

        ' The unit-number combo and renumbering in ReadOutdoorUnit, OutPutOutdoorUnit and
        ' outdoorUnitC1FlexGrid_AfterEdit are likewise limited to overseas mode.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            '国内では室外機No.は表示しない
            Me.outdoorUnitC1FlexGrid.Cols(OutdoorUnitCols.ユニットNo).Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Builds a "|"-separated list of remote controller names from FixedDatas.OldRemoteControllers,
    ''' in their stored order, choosing each entry by its key. None and the two standard keys are
    ''' always kept, and the system key never is. Wireless is kept only when the unit's
    ''' MasterDivision allows it, and the dedicated key only in domestic mode when it is the unit's
    ''' default. For example, None, standard and an allowed wireless entry give their three names
    ''' joined by "|". An empty string means no key qualified.
    ''' </summary>
    Private Function GetRemoteControllerComboList(ByVal iu As DocumentObjects.IndoorUnit) As String

        Dim list As String = ""

        For index As Integer = 0 To FixedDataObjects.FixedDatas.OldRemoteControllers.Count - 1

            Dim add As Boolean = False

            Select Case CType(FixedDataObjects.FixedDatas.OldRemoteControllers.Keys(index), PpgGlobalModule.RemoteControllerKeys)
                Case PpgGlobalModule.RemoteControllerKeys.None, _
                     PpgGlobalModule.RemoteControllerKeys.標準リモコン, _
                     PpgGlobalModule.RemoteControllerKeys.標準リモコン_子機
                    add = True
                Case PpgGlobalModule.RemoteControllerKeys.システムリモコン
                    add = False
                Case PpgGlobalModule.RemoteControllerKeys.ワイヤレスリモコン
                    ' Without a MasterDivision the wireless key is left out.
                    If iu.MasterDivision IsNot Nothing Then
                        add = iu.MasterDivision.AllowWirelessRemocon
                    End If

                Case PpgGlobalModule.RemoteControllerKeys.専用リモコン
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If iu.MasterDivision IsNot Nothing AndAlso iu.MasterDivision.DefaultRemoteControllerKey = PpgGlobalModule.RemoteControllerKeys.専用リモコン Then
                            add = True
                        End If
                    End If

                ' This key has no branch body, so add stays False and the key never appears in the
                ' list.
                Case PpgGlobalModule.RemoteControllerKeys.専用ワイヤレスリモコン
            End Select

            If add Then
                Dim item As New PpgGlobalModule.RemoteControllerItem(CType(FixedDataObjects.FixedDatas.OldRemoteControllers.Keys(index), PpgGlobalModule.RemoteControllerKeys), FixedDataObjects.FixedDatas.OldRemoteControllers(index))
                ' The separator goes only between names, so the list never starts or ends with
                ' "|".
                If list.Length > 0 Then
                    list += "|"
                End If
                list += FixedDataObjects.FixedDatas.OldRemoteControllers(index)
            End If
        Next

        Return list

    End Function

#End Region

#Region "ヘッダー出力関数"

    ''' <summary>
    ''' Lays out the three grids: column counts, fixed header rows, widths and header text. Each
    ''' title comes from TextManager at the offset in _cellData, with "|" in the resource turned
    ''' into a line break. This must run before any data is read, because the read methods index
    ''' columns that exist only after it. _headerInitialized is set last.
    ''' </summary>
    Private Sub SetHeader()

        With Me.systemC1FlexGrid
            .Styles.Normal.WordWrap = True
            ' Domestic mode gets 21 columns (indices 0 to 20). Overseas mode gets 18, because the
            ' bottom-floor columns are left out and 水量 moves to index 17.
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    .Cols.Count = 21
                Case Root.ApplicationModeKeys.海外版
                    .Cols.Count = 18
            End Select
            ' Five fixed rows leave room for a two-level header. Group titles sit in row 0 with
            ' column titles merged over rows 1 to 4, while ungrouped titles are merged over rows 0
            ' to 4.
            .Rows.Fixed = 5

            ' With Custom merging, the header spans come from the ranges added to MergedRanges in
            ' the loop below.
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
            .Cols(0).AllowMerging = True

            For index As SystemCols = 0 To SystemCols.max
                Dim mergeRow As Integer = 0
                ' idx is the real column index. It equals the enum value except for 水量 in overseas
                ' mode, where it is lowered by 3.
                Dim idx As Integer = index
                '追加する項目があるか
                Dim isAdd As Boolean = True
                Select Case index
                    Case SystemCols.No
                        _cellData = 0
                        .Cols(idx).Width = 25
                    Case SystemCols.系統名称
                        _cellData = 2
                        .Cols(idx).Width = 120
                    Case SystemCols.室内外機容量比
                        _cellData = 3
                        .Cols(idx).Width = 60
                    Case SystemCols.夏季DB
                        _cellData = 4
                        .Cols(idx).Width = 53
                    Case SystemCols.夏季WB
                        _cellData = 5
                        .Cols(idx).Width = 53
                    Case SystemCols.夏季RH
                        _cellData = 6
                        .Cols(idx).Width = 53
                    Case SystemCols.冬季DB
                        _cellData = 7
                        .Cols(idx).Width = 43
                    Case SystemCols.冬季WB
                        _cellData = 8
                        .Cols(idx).Width = 43
                    Case SystemCols.冬季RH
                        _cellData = 9
                        .Cols(idx).Width = 43
                    Case SystemCols.夏季水温
                        _cellData = 10
                        .Cols(idx).Width = 53
                    Case SystemCols.冬季水温
                        _cellData = 11
                        .Cols(idx).Width = 43
                    Case SystemCols.室内外機高低差
                        _cellData = 12
                        .Cols(idx).Width = 63
                    Case SystemCols.相当長の係数
                        _cellData = 13
                        .Cols(idx).Width = 63
                    Case SystemCols.不凍液濃度
                        _cellData = 14
                        .Cols(idx).Width = 80
                    ' In domestic mode the three min-room-dimension columns (14 to 16) share a
                    ' group title merged across row 0, so their own titles start at row 1.
                    Case SystemCols.最小室寸法_縦
                        _cellData = 15
                        .Cols(idx).Width = 69
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            mergeRow = 1
                            Dim item As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 14, 0, 16)
                            item.Data = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 49)
                            .MergedRanges.Add(item)
                        End If
                    Case SystemCols.最小室寸法_横
                        _cellData = 16
                        .Cols(idx).Width = 69
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            mergeRow = 1
                        End If
                    Case SystemCols.最小室寸法_高さ
                        _cellData = 17
                        .Cols(idx).Width = 69
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            mergeRow = 1
                        End If
                    ' The bottom-floor columns (17 to 19) reuse the 縦, 横 and 高さ titles (offsets 15
                    ' to 17) under a second group title across row 0. In overseas mode these
                    ' columns are not created.
                    Case SystemCols.最小室寸法_最下層_縦
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            _cellData = 15
                            .Cols(idx).Width = 69
                            mergeRow = 1
                            Dim item As C1.Win.C1FlexGrid.CellRange = .GetCellRange(0, 17, 0, 19)
                            item.Data = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50)
                            .MergedRanges.Add(item)
                        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            isAdd = False
                        End If
                    Case SystemCols.最小室寸法_最下層_横
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            _cellData = 16
                            .Cols(idx).Width = 69
                            mergeRow = 1
                        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            isAdd = False
                        End If
                    Case SystemCols.最小室寸法_最下層_高さ
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            _cellData = 17
                            .Cols(idx).Width = 69
                            mergeRow = 1
                        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            isAdd = False
                        End If
                    ' Overseas example: 20 - 3 = 17, the last of the 18 columns.
                    Case SystemCols.水量
                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            idx -= 3
                        End If
                        _cellData = 20
                        .Cols(idx).Width = 55

                End Select

                If isAdd Then
                    ' Each title spans rows mergeRow to 4 of its column. For example, 系統名称 covers
                    ' rows 0 to 4 of column 1, while 最小室寸法_横 covers rows 1 to 4 of column 15 under
                    ' its group title.
                    _item = .GetCellRange(mergeRow, idx, 4, idx)
                    _item.Data = _root.TextManager.GetText(TextResourceKeys.画面_一覧編集, TestResourceOffsetKeys.Spread, _cellData).Replace("|", ControlChars.CrLf)
                    .MergedRanges.Add(_item)
                End If
            Next
        End With

        With Me.outdoorUnitC1FlexGrid
            .Styles.Normal.WordWrap = True
            .Cols.Count = 7
            .Rows.Fixed = 2

            ' With FixedOnly merging, no MergedRanges entries are added. Assigning Data to the
            ' two-row range writes the title into both header cells of the column, and the equal
            ' adjacent fixed cells are shown as one.
            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
            .Cols(0).AllowMerging = True
            For index As OutdoorUnitCols = 0 To OutdoorUnitCols.max
                _item = .GetCellRange(0, index, 1, index)
                Select Case index
                    Case OutdoorUnitCols.No
                        _cellData = 30
                        .Cols(index).Width = 25
                    Case OutdoorUnitCols.図番
                        _cellData = 32
                        .Cols(index).DataType = GetType(String)
                        .Cols(index).Width = 69
                    ' In domestic mode _cellData is not changed here, so this header reuses the
                    ' previous column's text. Load hides the column in that mode.
                    Case OutdoorUnitCols.ユニットNo
                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            _cellData = 37
                            .Cols(index).Width = 40
                        End If
                    Case OutdoorUnitCols.品番
                        _cellData = 33
                        .Cols(index).Width = 145
                    Case OutdoorUnitCols.馬力
                        _cellData = 34
                        .Cols(index).Width = 41
                    Case OutdoorUnitCols.ボールバルブ
                        _cellData = 35
                        .Cols(index).Width = 40
                    Case OutdoorUnitCols.水量
                        _cellData = 36
                        .Cols(index).Width = 55
                End Select
                _item.Data = _root.TextManager.GetText(TextResourceKeys.画面_一覧編集, TestResourceOffsetKeys.Spread, _cellData).Replace("|", ControlChars.CrLf)
            Next

        End With

        ' The indoor grid has 18 columns and 5 fixed rows. Each column title fills rows 0 to 4 of
        ' its column and is merged by FixedOnly merging, like the outdoor grid.
        With Me.indoorUnitC1FlexGrid
            .Styles.Normal.WordWrap = True
            .Cols.Count = 18
            .Rows.Fixed = 5

            .AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.FixedOnly
            .Cols(0).AllowMerging = True

            For index As IndoorUnitCols = 0 To IndoorUnitCols.max
                _item = .GetCellRange(0, index, 4, index)
                Select Case index
                    Case IndoorUnitCols.No
                        _cellData = 40
                        .Cols(index).Width = 25
                    Case IndoorUnitCols.室内機No
                        _cellData = 42
                        .Cols(index).Width = 50
                    Case IndoorUnitCols.室名称
                        _cellData = 43
                        .Cols(index).Width = 100
                    Case IndoorUnitCols.図番
                        _cellData = 44
                        .Cols(index).Width = 69
                    Case IndoorUnitCols.品番
                        _cellData = 45
                        .Cols(index).Width = 130
                    Case IndoorUnitCols.パネル
                        _cellData = 62
                        .Cols(index).Width = 100
                        ''新マルチは RootMenuItem.Key と　Root.RuleDivision.Key が 逆転するので暫定的に非表示
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            .Cols(index).Visible = False
                        End If

                    Case IndoorUnitCols.メインリモコン品番
                        _cellData = 57
                        .Cols(index).Width = 100
                    Case IndoorUnitCols.メインリモコン_ワイヤレス品番
                        _cellData = 58
                        .Cols(index).Width = 100
                    Case IndoorUnitCols.サブリモコン品番
                        _cellData = 59
                        .Cols(index).Width = 100
                    Case IndoorUnitCols.サブリモコン_ワイヤレス品番
                        _cellData = 60
                        .Cols(index).Width = 100
                    Case IndoorUnitCols.リレー中継基板
                        _cellData = 49
                        .Cols(index).Width = 40
                    Case IndoorUnitCols.夏季DB
                        _cellData = 50
                        .Cols(index).Width = 53
                    Case IndoorUnitCols.夏季WB
                        _cellData = 51
                        .Cols(index).Width = 53
                    Case IndoorUnitCols.夏季RH
                        _cellData = 52
                        .Cols(index).Width = 53
                    Case IndoorUnitCols.冬季DB
                        _cellData = 53
                        .Cols(index).Width = 43
                    Case IndoorUnitCols.冬季WB
                        _cellData = 54
                        .Cols(index).Width = 43
                    Case IndoorUnitCols.冬季RH
                        _cellData = 55
                        .Cols(index).Width = 43
                    Case IndoorUnitCols.室内外機高低差
                        _cellData = 56
                        .Cols(index).Width = 63
                End Select
                _item.Data = _root.TextManager.GetText(TextResourceKeys.画面_一覧編集, TestResourceOffsetKeys.Spread, _cellData).Replace("|", ControlChars.CrLf)
            Next
        End With

        ' Set only after all three grids have their columns, which enables the system grid's
        ' row-change handler.
        _headerInitialized = True

    End Sub

#End Region

#Region "ReadTubingSystem"

    ''' <summary>
    ''' Fills row _systemWR of the system grid from one system, column by column, and sets each
    ''' numeric column's EditMask along the way. Masks belong to the column, so they are simply set
    ''' again for every row. Bottom-floor columns are written only in domestic mode, and 水量 goes to
    ''' column 17 in overseas mode, matching SetHeader. The ou parameter is not read.
    ''' </summary>
    Private Sub ReadTubingSystem(ByVal ts As DocumentObjects.TubingSystem, ByVal ou As DocumentObjects.OutdoorUnit)

        For index As SystemCols = 0 To SystemCols.max
            Select Case index
                Case SystemCols.No
                    ' Row number counted from the first data row. With 5 fixed rows, row 5 shows 1
                    ' and row 7 shows 3, the same value Load has already written.
                    Me.systemC1FlexGrid.Item(_systemWR, index) = _systemWR - Me.systemC1FlexGrid.Rows.Fixed + 1
                Case SystemCols.系統名称
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Text
                Case SystemCols.室内外機容量比
                    ' The capacity ratio is shown for the cooling case. OutPutTubingSystem does
                    ' not read this column back.
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.CapacityRatio(PpgGlobalModule.CoolHeatKeys.冷房)
                Case SystemCols.夏季DB
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Temperature.DB.Summer
                    ' In C1FlexGrid mask syntax each "&" is one character position. DB and WB
                    ' therefore accept five characters, and RH accepts three.
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&&"
                Case SystemCols.夏季WB
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Temperature.WB.Summer
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&&"
                Case SystemCols.夏季RH
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Temperature.RH.Summer
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&"

                Case SystemCols.冬季DB
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Temperature.DB.Winter
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&&"
                Case SystemCols.冬季WB
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Temperature.WB.Winter
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&&"
                Case SystemCols.冬季RH
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Temperature.RH.Winter
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&"

                Case SystemCols.夏季水温
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.WaterTemp.Summer
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                Case SystemCols.冬季水温
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.WaterTemp.Winter
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                Case SystemCols.室内外機高低差
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.Elevation
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&&&"
                Case SystemCols.相当長の係数
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.MeasureCoefficient
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&"
                Case SystemCols.不凍液濃度
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.AntiFreezeSolution
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                Case SystemCols.最小室寸法_縦
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.MinRoomDimensionLength
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                Case SystemCols.最小室寸法_横
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.MinRoomDimensionWidth
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                Case SystemCols.最小室寸法_高さ
                    Me.systemC1FlexGrid.Item(_systemWR, index) = ts.MinRoomDimensionHeight
                    Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                Case SystemCols.最小室寸法_最下層_縦
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        Me.systemC1FlexGrid.Item(_systemWR, index) = ts.MinBottomFloorRoomDimensionLength
                        Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                    End If
                Case SystemCols.最小室寸法_最下層_横
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        Me.systemC1FlexGrid.Item(_systemWR, index) = ts.MinBottomFloorRoomDimensionWidth
                        Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                    End If
                Case SystemCols.最小室寸法_最下層_高さ
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        Me.systemC1FlexGrid.Item(_systemWR, index) = ts.MinBottomFloorRoomDimensionHeight
                        Me.systemC1FlexGrid.Cols(index).EditMask = "&&&&"
                    End If
                ' Overseas example: 20 - 3 = 17, the same shift that SetHeader and
                ' OutPutTubingSystem use.
                Case SystemCols.水量
                    Dim addIndex As Integer = index
                    If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        addIndex -= 3
                    End If
                    Me.systemC1FlexGrid.Item(_systemWR, addIndex) = ts.WaterFlow
                    Me.systemC1FlexGrid.Cols(addIndex).EditMask = "&&&&"

            End Select
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the outdoor grid for one system, one row per unit in collection order.
    ''' OutPutOutdoorUnit relies on that order when it writes rows back to the same units by
    ''' position. Redraw is off during the rebuild, and editing is turned off for a read-only
    ''' system.
    ''' </summary>
    Private Sub ReadOutdoorUnit(ByVal ts As DocumentObjects.TubingSystem)

        Me.outdoorUnitC1FlexGrid.Redraw = False

        With Me.outdoorUnitC1FlexGrid
            .Rows.Count = .Rows.Fixed + ts.OutdoorUnits.Count
        End With

        _outdoorWR = Me.outdoorUnitC1FlexGrid.Rows.Fixed

        For Each ou As DocumentObjects.OutdoorUnit In ts.OutdoorUnits
            '項目
            Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, 0) = _outdoorWR - Me.outdoorUnitC1FlexGrid.Rows.Fixed + 1
            '図番
            Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, 1) = ou.DrawingNumber
            ' Overseas only: the unit-number column gets a combo of 1 up to the unit count, capped
            ' at 3. For example, 2 units give "1|2" and 5 units give "1|2|3". The same list is
            ' rebuilt for every row, since ComboList belongs to the column.
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                Dim unitNumberList As String = ""
                For index As Integer = 1 To ts.OutdoorUnits.Count
                    If unitNumberList.Length = 0 Then
                        unitNumberList = CStr(index)
                    Else
                        unitNumberList += "|" & CStr(index)
                    End If
                    If index >= 3 Then Exit For
                Next
                Me.outdoorUnitC1FlexGrid.Cols(CInt(OutdoorUnitCols.ユニットNo)).ComboList = unitNumberList
                ' A UnitNumber of 0 is not written to the cell.
                If ou.UnitNumber <> 0 Then
                    Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, CInt(OutdoorUnitCols.ユニットNo)) = ou.UnitNumber
                End If
            End If
            '品番
            Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, 3) = ou.Master.Text
            Me.outdoorUnitC1FlexGrid.Cols(CInt(OutdoorUnitCols.品番)).DataType = GetType(String)

            '馬力
            Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, 4) = ou.Master.HorsePower.ToString("0.0")

            'ボールバルブ
            If ou.Ballvalve Then
                Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, 5) = True
            Else
                Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, 5) = False
            End If

            '水量
            Me.outdoorUnitC1FlexGrid.Item(_outdoorWR, 6) = ou.WaterFlow.ToString("#0.0")
            Me.outdoorUnitC1FlexGrid.Cols(OutdoorUnitCols.水量).EditMask = "&&&&"

            _outdoorWR += 1

        Next

        ' Editing is allowed only when the system is not read-only.
        Me.outdoorUnitC1FlexGrid.AllowEditing = Not ts.IsReadOnly
        Me.outdoorUnitC1FlexGrid.Redraw = True

    End Sub

    ''' <summary>
    ''' Rebuilds the indoor grid for one system, one row per unit in collection order, so
    ''' OutPutIndoorUnit can write rows back by position. Temperatures and elevation are stored as
    ''' text and parsed back with CDbl. Panel, remote controllers and their options are written only
    ''' when present.
    ''' </summary>
    Private Sub ReadIndoorUnit(ByVal ts As DocumentObjects.TubingSystem)

        Me.indoorUnitC1FlexGrid.Redraw = False

        With Me.indoorUnitC1FlexGrid
            .Rows.Count = .Rows.Fixed + ts.IndoorUnits.Count
        End With

        _indoorWR = Me.indoorUnitC1FlexGrid.Rows.Fixed

        For Each iu As DocumentObjects.IndoorUnit In ts.IndoorUnits
            '項目
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 0) = _indoorWR - Me.indoorUnitC1FlexGrid.Rows.Fixed + 1

            '室内機No
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 1) = iu.Order.ToString
            ' The mask allows two characters for the unit number. After an edit,
            ' RefreshIndoorUnitNumber keeps the value between 1 and the number of data rows.
            Me.indoorUnitC1FlexGrid.Cols(1).EditMask = "&&"

            '室名称
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 2) = iu.RoomName
            Me.indoorUnitC1FlexGrid.Cols(2).DataType = GetType(String)

            '図番
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 3) = iu.DrawingNumber
            Me.indoorUnitC1FlexGrid.Cols(3).DataType = GetType(String)

            '品番
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 4) = iu.Master.Text()
            Me.indoorUnitC1FlexGrid.Cols(4).DataType = GetType(String)

            'パネル
            If iu.Panel IsNot Nothing Then
                Me.indoorUnitC1FlexGrid.Item(_indoorWR, 5) = iu.Panel.ModelNumber
            End If

            'メインリモコン品番
            If iu.MainRemoteController IsNot Nothing Then
                Me.indoorUnitC1FlexGrid.Item(_indoorWR, 6) = iu.MainRemoteController.ModelNumber
            End If
            If iu.MainRmOption IsNot Nothing Then
                Me.indoorUnitC1FlexGrid.Item(_indoorWR, 7) = iu.MainRmOption
            End If

            'サブリモコン品番
            If iu.SubRemoteController IsNot Nothing Then
                ' Unlike the main remote controller, the object itself is stored here rather than
                ' a ModelNumber.
                Me.indoorUnitC1FlexGrid.Item(_indoorWR, 8) = iu.SubRemoteController
            End If
            If iu.SubRmOption IsNot Nothing Then
                Me.indoorUnitC1FlexGrid.Item(_indoorWR, 9) = iu.SubRmOption
            End If

            'リレー中継基板
            If iu.RelayBoard Then
                ' A Boolean is stored for the relay board, which OutPutIndoorUnit reads back with
                ' CBool.
                Me.indoorUnitC1FlexGrid.Item(_indoorWR, 10) = True
            Else
                Me.indoorUnitC1FlexGrid.Item(_indoorWR, 10) = False
            End If

            '夏季DB
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 11) = iu.Temperature.DB.Summer.ToString
            Me.indoorUnitC1FlexGrid.Cols(11).EditMask = "&&&&&"

            '夏季WB
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 12) = iu.Temperature.WB.Summer.ToString
            Me.indoorUnitC1FlexGrid.Cols(12).EditMask = "&&&&&"

            '夏季RH
            Me.indoorUnitC1FlexGrid.Cols(13).EditMask = "&&&"
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 13) = iu.Temperature.RH.Summer.ToString

            '冬季DB
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 14) = iu.Temperature.DB.Winter.ToString
            Me.indoorUnitC1FlexGrid.Cols(14).EditMask = "&&&&&"

            '冬季WB
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 15) = iu.Temperature.WB.Winter.ToString
            Me.indoorUnitC1FlexGrid.Cols(15).EditMask = "&&&&&"

            '冬季RH
            Me.indoorUnitC1FlexGrid.Cols(16).EditMask = "&&&"
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 16) = iu.Temperature.RH.Winter.ToString


            '室内外機高低差
            Me.indoorUnitC1FlexGrid.Item(_indoorWR, 17) = iu.Elevation.ToString
            Me.indoorUnitC1FlexGrid.Cols(17).EditMask = "&&&&&&"


            _indoorWR += 1

        Next

        '読み込み専用 の 場合
        If ts.IsReadOnly() Then
            '排他中
            Me.indoorUnitC1FlexGrid.AllowEditing = False
            ' For a read-only system the whole indoor grid is locked, and the info label tells the
            ' user in the mode's language how to unlock it. Otherwise the label is cleared, so a
            ' message left by a previously shown system does not remain.
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    Me._infoLabel.Text = "特注室外機が設置されています。編集するには「ヘルプ」－「管理者用」から機能解除してください。"
                Case Root.ApplicationModeKeys.海外版
                    Me._infoLabel.Text = "Custom-order outdoor unit installed. When editing, unlock function from ''Help'' - ''Administrator''."
            End Select
        Else
            Me.indoorUnitC1FlexGrid.AllowEditing = True
            Me._infoLabel.Text = ""
        End If

        Me.indoorUnitC1FlexGrid.Redraw = True

    End Sub

#End Region

#Region "OutPutTubingSystem"

    ''' <summary>
    ''' Copies every data row of the system grid back into the working systems, pairing row
    ''' Rows.Fixed + n with the nth system, the same order Load used. Columns are read by literal
    ''' indices that match SystemCols, and the capacity ratio in column 2 is skipped. Each numeric
    ''' value passes through CDbl. The ou parameter is not used.
    ''' </summary>
    Private Sub OutPutTubingSystem(ByVal ou As DocumentObjects.OutdoorUnit)

        Dim sysIndex As Integer = Me.systemC1FlexGrid.Rows.Fixed

        For Each ts As DocumentObjects.TubingSystem In _tubingSystems

            ts.Text = Me.systemC1FlexGrid.Item(sysIndex, 1).ToString

            ts.Temperature.DB.Summer = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 3))
            ts.Temperature.WB.Summer = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 4))
            ts.Temperature.RH.Summer = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 5))

            ts.Temperature.DB.Winter = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 6))
            ts.Temperature.WB.Winter = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 7))
            ts.Temperature.RH.Winter = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 8))


            ts.WaterTemp.Summer = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 9))
            ts.WaterTemp.Winter = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 10))
            ts.Elevation = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 11))
            ts.MeasureCoefficient = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 12))

            ts.AntiFreezeSolution = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 13))

            ts.MinRoomDimensionLength = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 14))
            ts.MinRoomDimensionWidth = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 15))
            ts.MinRoomDimensionHeight = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 16))


            ' Bottom-floor dimensions exist only in domestic mode, in columns 17 to 19. In
            ' overseas mode those properties keep their copied values.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                ts.MinBottomFloorRoomDimensionLength = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 17))
                ts.MinBottomFloorRoomDimensionWidth = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 18))
                ts.MinBottomFloorRoomDimensionHeight = CDbl(Me.systemC1FlexGrid.Item(sysIndex, 19))
            End If

            ' Same shift as in SetHeader: column 20 in domestic mode, column 17 in overseas mode.
            Dim waterFlowIndex As Integer = SystemCols.水量
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                waterFlowIndex -= 3
            End If
            ts.WaterFlow = CDbl(Me.systemC1FlexGrid.Item(sysIndex, waterFlowIndex))

            sysIndex += 1

        Next

        ' Main-window tab captions are renamed only when the tab count equals the number of copied
        ' systems, pairing tabs and systems by position. Otherwise the tabs are left alone here.
        If _tubingSystems.Count = _root.MainWindow.systemC1DockingTab.TabPages.Count Then
            For index As Integer = 0 To _root.MainWindow.systemC1DockingTab.TabPages.Count - 1
                If _root.MainWindow.systemC1DockingTab.TabPages(index).Text <> _tubingSystems.ItemAt(index).Text Then
                    _root.MainWindow.systemC1DockingTab.TabPages(index).Text = _tubingSystems.ItemAt(index).Text
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes the outdoor grid back into one system's units by row position, so it must receive the
    ''' same system last passed to ReadOutdoorUnit. The drawing number is kept when its cell is
    ''' empty. Model number and horsepower are display-only and are not read back.
    ''' </summary>
    Private Sub OutPutOutdoorUnit(ByVal ts As DocumentObjects.TubingSystem)

        Dim ouIndex As Integer = Me.outdoorUnitC1FlexGrid.Rows.Fixed

        For Each ou As DocumentObjects.OutdoorUnit In ts.OutdoorUnits
            If Me.outdoorUnitC1FlexGrid.Item(ouIndex, 1) IsNot Nothing Then
                ou.DrawingNumber = Me.outdoorUnitC1FlexGrid.Item(ouIndex, 1).ToString
            End If
            ''海外用表示であればユニットNoの保存をする
            If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso Me.outdoorUnitC1FlexGrid.Item(ouIndex, 2) IsNot Nothing Then
                ou.UnitNumber = DirectCast(Me.outdoorUnitC1FlexGrid.Item(ouIndex, 2), Integer)
            End If
            ' CBool and CDbl turn the check box and the "#0.0" text back into values, for example
            ' "2.5" into 2.5.
            ou.Ballvalve = CBool(Me.outdoorUnitC1FlexGrid.Item(ouIndex, 5))
            ou.WaterFlow = CDbl(Me.outdoorUnitC1FlexGrid.Item(ouIndex, 6))
            ouIndex += 1
        Next

    End Sub

    ''' <summary>
    ''' Writes the indoor grid back into one system's units by row position, paired with the last
    ''' ReadIndoorUnit call for that system. Unit number, names, relay board, temperatures and
    ''' elevation are read back.
    ''' </summary>
    Private Sub OutPutIndoorUnit(ByVal ts As DocumentObjects.TubingSystem)

        Dim iuIndex As Integer = Me.indoorUnitC1FlexGrid.Rows.Fixed

        For Each iu As DocumentObjects.IndoorUnit In ts.IndoorUnits
            iu.Order = CInt(Me.indoorUnitC1FlexGrid.Item(iuIndex, 1))
            iu.RoomName = Me.indoorUnitC1FlexGrid.Item(iuIndex, 2).ToString
            iu.DrawingNumber = CStr(Me.indoorUnitC1FlexGrid.Item(iuIndex, 3))
            ' Each unit's RemoteControllerKey is reset to None. The panel and remote controller
            ' columns are not read back here.
            iu.RemoteControllerKey = PpgGlobalModule.RemoteControllerKeys.None
            iu.RelayBoard = CBool(Me.indoorUnitC1FlexGrid.Item(iuIndex, 10))

            iu.Temperature.DB.Summer = CDbl(Me.indoorUnitC1FlexGrid.Item(iuIndex, 11))
            iu.Temperature.WB.Summer = CDbl(Me.indoorUnitC1FlexGrid.Item(iuIndex, 12))
            iu.Temperature.RH.Summer = CDbl(Me.indoorUnitC1FlexGrid.Item(iuIndex, 13))

            iu.Temperature.DB.Winter = CDbl(Me.indoorUnitC1FlexGrid.Item(iuIndex, 14))
            iu.Temperature.WB.Winter = CDbl(Me.indoorUnitC1FlexGrid.Item(iuIndex, 15))
            iu.Temperature.RH.Winter = CDbl(Me.indoorUnitC1FlexGrid.Item(iuIndex, 16))

            iu.Elevation = CDbl(Me.indoorUnitC1FlexGrid.Item(iuIndex, 17))

            iuIndex += 1
        Next

    End Sub

    ''' <summary>
    ''' Pushes the edited copies into the active document. Each 系統図 system imports the copy stored
    ''' under its key and then refreshes its connections after the import. Only the OK button calls
    ''' this, after all grids have been written into the copies.
    ''' </summary>
    Private Sub Reflection()

        For Each ts As DocumentObjects.TubingSystem In _root.ActiveDocument.TubingSystems
            If ts.DrawingMode = DrawingModeKeys.系統図 Then
                ts.Import(_tubingSystems.Item(ts.Key), True, False, True, False)
                ts.Connection.RefreshConnections()
            End If
        Next

    End Sub

#End Region

#Region "イベント・デリゲート "

    ''' <summary>
    ''' The unit grids hold data only for the selected system, so they are written back first. All
    ''' system rows follow, and only then does Reflection update the document before the form
    ''' closes.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click

        '室外機/室内機
        If (0 <= _systemIndex) And (_systemIndex <= _tubingSystems.Count - 1) Then

            OutPutOutdoorUnit(_tubingSystems.ItemAt(_systemIndex))
            OutPutIndoorUnit(_tubingSystems.ItemAt(_systemIndex))

        End If

        '接続図面
        OutPutTubingSystem(Nothing)

        Reflection()

        Me.Close()

    End Sub

    ''' <summary>
    ''' Closes without writing any grid back or calling Reflection, so the document keeps its
    ''' previous data.
    ''' </summary>
    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' After an edit in the system grid, temperature and coefficient cells are checked by
    ''' OnTemperatureValidating. On rejection the cell gets back _preValue, recorded when the cell
    ''' was entered, and the edit is cancelled. For other columns the check returns at once with
    ''' cancel False.
    ''' </summary>
    Private Sub systemC1FlexGrid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles systemC1FlexGrid.AfterEdit
        Dim cancel As Boolean = False

        Me.OnTemperatureValidating(Me.systemC1FlexGrid, cancel)

        If cancel Then
            Me.systemC1FlexGrid.SetData(Me.systemC1FlexGrid.Row, Me.systemC1FlexGrid.Col, _preValue, False)
            e.Cancel = True
        End If

    End Sub

    Private Sub systemC1FlexGrid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles systemC1FlexGrid.BeforeEdit
    End Sub

    ''' <summary>
    ''' Runs after the current cell moves. When the row changes to another system, the previous
    ''' system's units are saved into its copy before the new system's units are loaded. For
    ''' example, with 5 fixed rows, moving from row 5 to row 7 saves system 0's units and loads
    ''' system 2's. _preValue is then refreshed for the current column.
    ''' </summary>
    Private Sub systemC1FlexGrid_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles systemC1FlexGrid.AfterRowColChange

        If _headerInitialized Then

            Dim ts As DocumentObjects.TubingSystem = Nothing

            ' Moving within the same row skips the save and reload. Unit-grid edits are written
            ' back only when the system row changes or OK is pressed.
            If _systemIndex <> e.NewRange.r1 - Me.systemC1FlexGrid.Rows.Fixed Then

                If _systemIndex >= 0 Then

                    ts = _tubingSystems.ItemAt(_systemIndex)

                    OutPutOutdoorUnit(ts)
                    OutPutIndoorUnit(ts)

                End If

                'カレントの行が有効範囲内なら、データの読込処理を実行する。
                If e.NewRange.r1 - Me.systemC1FlexGrid.Rows.Fixed <= _tubingSystems.Count - 1 Then

                    Me.Cursor = Cursors.WaitCursor

                    _systemIndex = e.NewRange.r1 - Me.systemC1FlexGrid.Rows.Fixed

                    ts = _tubingSystems.ItemAt(_systemIndex)

                    ReadOutdoorUnit(ts)
                    ReadIndoorUnit(ts)

                    Me.Cursor = Cursors.Default

                End If
            End If


            ' Only the columns OnTemperatureValidating checks record a prior value. Elsewhere
            ' _preValue is reset to 0.0, which is never restored because those columns are never
            ' rejected.
            Select Case CType(Me.systemC1FlexGrid.Col, SystemCols)
                Case SystemCols.夏季DB, SystemCols.夏季WB, SystemCols.夏季RH, SystemCols.冬季DB, SystemCols.冬季WB, SystemCols.冬季RH _
                , SystemCols.相当長の係数
                    _preValue = Lorvolin.Utilitys.ConvertValue.ToDouble(Me.systemC1FlexGrid.GetData(Me.systemC1FlexGrid.Row, CInt(Me.systemC1FlexGrid.Col)).ToString)
                Case Else
                    _preValue = 0.0
            End Select
        End If
    End Sub

    ''' <summary>
    ''' An edit to the unit-number column renumbers the other rows. Every other column goes through
    ''' OnTemperatureValidating, which returns early for non-temperature columns. A rejected value
    ''' is replaced by _preValue.
    ''' </summary>
    Private Sub indoorUnitC1FlexGrid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles indoorUnitC1FlexGrid.AfterEdit
        Select Case CType(e.Col, IndoorUnitCols)
            Case IndoorUnitCols.室内機No
                RefreshIndoorUnitNumber(e.Row)
            Case Else
                Dim cancel As Boolean = False

                Me.OnTemperatureValidating(Me.indoorUnitC1FlexGrid, cancel)

                If cancel Then
                    Me.indoorUnitC1FlexGrid.SetData(Me.indoorUnitC1FlexGrid.Row, Me.indoorUnitC1FlexGrid.Col, _preValue, False)
                    e.Cancel = True
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Records the current temperature cell's value as _preValue when the selection moves in the
    ''' indoor grid, so a rejected edit can be undone.
    ''' </summary>
    Private Sub indoorUnitC1FlexGrid_AfterRowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RangeEventArgs) Handles indoorUnitC1FlexGrid.AfterRowColChange
        With Me.indoorUnitC1FlexGrid
            Select Case CType(.Col, IndoorUnitCols)
                Case IndoorUnitCols.夏季DB, IndoorUnitCols.夏季WB, IndoorUnitCols.夏季RH, IndoorUnitCols.冬季DB, IndoorUnitCols.冬季WB, IndoorUnitCols.冬季RH
                    _preValue = Lorvolin.Utilitys.ConvertValue.ToDouble(.GetData(.Row, .Col).ToString)

                Case Else
                    _preValue = 0.0
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Clears the grid-wide ComboList before a data cell is edited. Header rows are left alone.
    ''' </summary>
    Private Sub indoorUnitC1FlexGrid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles indoorUnitC1FlexGrid.BeforeEdit
        If e.Row >= Me.indoorUnitC1FlexGrid.Rows.Fixed Then
            Me.indoorUnitC1FlexGrid.ComboList = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' In overseas mode, a unit-number edit renumbers the other units. A water-flow edit is
    ''' reformatted with "#0.0", so a typed "3" becomes "3.0".
    ''' </summary>
    Private Sub outdoorUnitC1FlexGrid_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles outdoorUnitC1FlexGrid.AfterEdit
        Select Case CType(e.Col, OutdoorUnitCols)
            Case OutdoorUnitCols.ユニットNo
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                    RefreshOutdoorUnitNumber(e.Row)
                End If
            Case OutdoorUnitCols.水量
                Me.outdoorUnitC1FlexGrid.Item(e.Row, e.Col) = CType(Me.outdoorUnitC1FlexGrid.Item(e.Row, e.Col), Double).ToString("#0.0")
        End Select
    End Sub

    ''' <summary>
    ''' Gives the edited row the chosen number and renumbers the other rows 1, 2, 3 and so on in
    ''' order of their current numbers, skipping the chosen one. For example, rows 2, 3 and 4
    ''' holding 1, 2 and 3, with row 4 set to 1, end as row 4 = 1, row 2 = 2 and row 3 = 3.
    ''' </summary>
    Private Sub RefreshOutdoorUnitNumber(ByVal changedRow As Integer)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Me.outdoorUnitC1FlexGrid
        grid.Redraw = False

        ' The edited cell holds the text chosen from the combo, so it is read with CInt and stored
        ' back as an Integer. For the other rows, DirectCast accepts only a boxed Integer in the
        ' cell, or Nothing, which reads as 0.
        ' Numbers here come from the 1-3 combo list built in ReadOutdoorUnit and are not clamped.
        Dim newNumber As Integer = CInt(grid.Item(changedRow, 2))
        grid.Item(changedRow, 2) = newNumber

        ' The list is keyed by row, so each row appears once, and the values are the numbers to
        ' rank.
        Dim newList As New SortedList(Of Integer, Integer)

        For row As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            If row <> changedRow Then
                Dim number As Integer = DirectCast(grid.Item(row, 2), Integer)
                newList.Add(row, number)
            End If
        Next

        Dim setNumber As Integer = 0
        ' Each pass gives the next free number to the row with the smallest current number. The
        ' strict comparison lets the lowest row win a tie, because SortedList keeps its keys
        ' ascending.
        While newList.Count > 0
            setNumber += 1
            If setNumber = newNumber Then
                setNumber += 1
            End If
            Dim minIndex As Integer = 0
            For index As Integer = 0 To newList.Count - 1
                If newList.Values(index) < newList.Values(minIndex) Then
                    minIndex = index
                End If
            Next
            grid.Item(newList.Keys(minIndex), 2) = setNumber
            newList.RemoveAt(minIndex)
        End While


        grid.Redraw = True
    End Sub

    ''' <summary>
    ''' Uses the same ranking as for outdoor units, but the chosen number is first clamped to the
    ''' range 1 to the number of data rows; with 4 units, entering 9 gives 4 and entering 0 gives 1.
    ''' Example: rows numbered 1, 2, 3, 4 with the third set to 1 end with that row at 1 and the
    ''' others at 2, 3, 4 in their previous order.
    ''' </summary>
    Private Sub RefreshIndoorUnitNumber(ByVal changedRow As Integer)
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = Me.indoorUnitC1FlexGrid
        grid.Redraw = False

        ' CType converts the typed text, for example "3" to 3, before the range check.
        Dim newNumber As Integer = CType(grid.Item(changedRow, 1), Integer)

        If newNumber > grid.Rows.Count - grid.Rows.Fixed Or newNumber <= 0 Then

            newNumber = If(newNumber <= 0, 1, grid.Rows.Count - grid.Rows.Fixed)
            grid.Item(changedRow, 1) = newNumber

        End If

        Dim newList As New SortedList(Of Integer, Integer)

        For row As Integer = grid.Rows.Fixed To grid.Rows.Count - 1
            If row <> changedRow Then
                Dim number As Integer = CType(grid.Item(row, 1), Integer)
                newList.Add(row, number)
            End If
        Next

        Dim setNumber As Integer = 0
        While newList.Count > 0
            setNumber += 1
            ' Skipping newNumber keeps it unique. If the edited row took 2, the other rows become
            ' 1, 3, 4 and so on.
            If setNumber = newNumber Then
                setNumber += 1
            End If
            Dim minIndex As Integer = 0
            For index As Integer = 0 To newList.Count - 1
                If newList.Values(index) < newList.Values(minIndex) Then
                    minIndex = index
                End If
            Next
            grid.Item(newList.Keys(minIndex), 1) = setNumber
            newList.RemoveAt(minIndex)
        End While

        grid.Redraw = True
    End Sub

    ''' <summary>
    ''' Reapplies, on every selection change, the right alignment that Load set for these three
    ''' columns.
    ''' </summary>
    Private Sub systemC1FlexGrid_SelChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles systemC1FlexGrid.SelChange
        With Me.systemC1FlexGrid
            '容量比
            .Cols(SystemCols.室内外機容量比).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            '夏季DB
            .Cols(SystemCols.夏季DB).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
            '夏季WB
            .Cols(SystemCols.夏季WB).TextAlign = C1.Win.C1FlexGrid.TextAlignEnum.RightCenter
        End With
    End Sub

    ''' <summary>
    ''' Checks the current cell of the system or indoor grid against limits and, when it is in
    ''' range, recalculates the matching psychrometric value in the same row. Limits come from the
    ''' document's ActiveSystem: GetMax/MinTemperature for the system grid and the
    ''' inside-temperature variants for the indoor grid. The equivalent-length coefficient uses
    ''' fixed limit values. Unlisted columns return at once with cancel False, and callers restore
    ''' _preValue when cancel comes back True.
    ''' </summary>
    Private Sub OnTemperatureValidating(ByVal sender As Object, ByRef cancel As Boolean)

        Dim mtp As Temperature = Nothing
        Dim ltp As Temperature = Nothing

        Dim min As Double = 0.0
        Dim max As Double = 0.0
        Dim value As Double = 0.0

        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        Dim copyDB As Double = 0.0
        Dim copyWB As Double = 0.0
        Dim copyRH As Double = 0.0

        Dim isSummer As Boolean = False
        Dim isRH As Boolean = False
        Dim isMeasure As Boolean = False

        cancel = False
        ' Any grid other than systemC1FlexGrid is handled as the indoor grid, with the column
        ' layout described by IndoorUnitCols.
        If grid Is Me.systemC1FlexGrid Then
            mtp = Me._document.ActiveSystem.GetMaxTemperature()
            ltp = Me._document.ActiveSystem.GetMinTemperature()

            Select Case CType(grid.Col, SystemCols)
                Case SystemCols.夏季DB
                    min = ltp.DB.Summer
                    max = mtp.DB.Summer
                    isSummer = True
                Case SystemCols.冬季DB
                    min = ltp.DB.Winter
                    max = mtp.DB.Winter
                Case SystemCols.夏季WB
                    min = ltp.WB.Summer
                    max = mtp.WB.Summer
                    isSummer = True
                Case SystemCols.冬季WB
                    min = ltp.WB.Winter
                    max = mtp.WB.Winter
                Case SystemCols.夏季RH
                    min = ltp.RH.Summer
                    max = mtp.RH.Summer
                    isSummer = True
                    isRH = True
                Case SystemCols.冬季RH
                    min = ltp.RH.Winter
                    max = mtp.RH.Winter
                    isRH = True
                Case SystemCols.相当長の係数
                    min = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues.Item(PpgGlobalModule.LimitValueKeys.相当長計算のための係数の下限))
                    max = ConvertValue.ToDouble(FixedDataObjects.FixedDatas.LimitValues.Item(PpgGlobalModule.LimitValueKeys.相当長計算のための係数の上限))
                    isMeasure = True
                Case Else
                    Return
            End Select

            ' DB, WB and RH of the same season are read from this row, including the cell just
            ' edited. DB and WB pass through Localize.GetTemperature, while RH is used as stored.
            copyDB = Localize.GetTemperature(ConvertValue.ToDouble(grid.GetData(grid.Row, If(isSummer, CInt(SystemCols.夏季DB), CInt(SystemCols.冬季DB))).ToString))
            copyWB = Localize.GetTemperature(ConvertValue.ToDouble(grid.GetData(grid.Row, If(isSummer, CInt(SystemCols.夏季WB), CInt(SystemCols.冬季WB))).ToString))
            copyRH = ConvertValue.ToDouble(grid.GetData(grid.Row, If(isSummer, CInt(SystemCols.夏季RH), CInt(SystemCols.冬季RH))).ToString)

        Else
            mtp = Me._document.ActiveSystem.GetMaxInsideTemperature()
            ltp = Me._document.ActiveSystem.GetMinInsideTemperature()

            Select Case CType(grid.Col, IndoorUnitCols)
                Case IndoorUnitCols.夏季DB
                    min = ltp.DB.Summer
                    max = mtp.DB.Summer
                    isSummer = True
                Case IndoorUnitCols.冬季DB
                    min = ltp.DB.Winter
                    max = mtp.DB.Winter
                Case IndoorUnitCols.夏季WB
                    min = ltp.WB.Summer
                    max = mtp.WB.Summer
                    isSummer = True
                Case IndoorUnitCols.冬季WB
                    min = ltp.WB.Winter
                    max = mtp.WB.Winter
                Case IndoorUnitCols.夏季RH
                    min = ltp.RH.Summer
                    max = mtp.RH.Summer
                    isSummer = True
                    isRH = True
                Case IndoorUnitCols.冬季RH
                    min = ltp.RH.Winter
                    max = mtp.RH.Winter
                    isRH = True
                Case Else
                    Return
            End Select

            copyDB = Localize.GetTemperature(ConvertValue.ToDouble(grid.GetData(grid.Row, If(isSummer, CInt(IndoorUnitCols.夏季DB), CInt(IndoorUnitCols.冬季DB))).ToString))
            copyWB = Localize.GetTemperature(ConvertValue.ToDouble(grid.GetData(grid.Row, If(isSummer, CInt(IndoorUnitCols.夏季WB), CInt(IndoorUnitCols.冬季WB))).ToString))
            copyRH = ConvertValue.ToDouble(grid.GetData(grid.Row, If(isSummer, CInt(IndoorUnitCols.夏季RH), CInt(IndoorUnitCols.冬季RH))).ToString)

        End If

        ' The raw cell value is compared with min and max. With a range of 10 to 40, entering 45
        ' shows the warning with "10" and "40" and sets cancel.
        value = ConvertValue.ToDouble(grid.GetData(grid.Row, grid.Col).ToString)

        '範囲外の場合
        If (value < min) Or (value > max) Then
            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.設定値エラー) & ControlChars.CrLf & _root.TextManager.GetFormattedText(TextResourceKeys.設定値範囲, min.ToString, max.ToString), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)

            cancel = True

        Else
            '乾球温度・湿球温度・相対湿度の再計算
            If Not isMeasure Then
                Dim dbMnger As New DocumentObjects.CalcTemperature()

                Dim isRecalcWB As Boolean = False
                Dim wbProcessIndex As Integer = 0

                ' Editing RH recomputes WB from the row's DB, WB and RH and writes it to the WB
                ' column with format "0.0". Editing DB or WB recomputes RH from DB and WB and
                ' writes it to the RH column with format "0". The cell written here is not
                ' validated again.
                If isRH Then
                    isRecalcWB = True
                    ' The recomputed WB passes through Localize.ConvTemperatureF before it is
                    ' formatted for the grid.
                    copyWB = Localize.ConvTemperatureF(dbMnger.GetWB(copyDB, copyWB, copyRH))
                    If grid Is Me.systemC1FlexGrid Then
                        wbProcessIndex = If(isSummer, CInt(SystemCols.夏季WB), CInt(SystemCols.冬季WB))
                    Else
                        wbProcessIndex = If(isSummer, CInt(IndoorUnitCols.夏季WB), CInt(IndoorUnitCols.冬季WB))
                    End If
                Else
                    copyRH = dbMnger.GetRH(copyDB, copyWB)
                    If grid Is Me.systemC1FlexGrid Then
                        wbProcessIndex = If(isSummer, CInt(SystemCols.夏季RH), CInt(SystemCols.冬季RH))
                    Else
                        wbProcessIndex = If(isSummer, CInt(IndoorUnitCols.夏季RH), CInt(IndoorUnitCols.冬季RH))
                    End If
                End If

                ' Both seasons write the same way, and wbProcessIndex alone picks the target
                ' column. SetData with False stores the text without converting it to the column's
                ' data type.
                If isSummer Then
                    grid.SetData(grid.Row, wbProcessIndex, If(isRecalcWB, copyWB.ToString(ConvertFormat("0.0")), copyRH.ToString(ConvertFormat("0"))), False)
                Else
                    grid.SetData(grid.Row, wbProcessIndex, If(isRecalcWB, copyWB.ToString(ConvertFormat("0.0")), copyRH.ToString(ConvertFormat("0"))), False)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' When the grid is validated on losing focus, it switches to whole-row highlighting so the
    ''' selected system stays visible. GotFocus switches back to single-cell selection with no
    ''' highlight for editing.
    ''' </summary>
    Private Sub systemC1FlexGrid_Validated(sender As Object, e As EventArgs) Handles systemC1FlexGrid.Validated
        Me.systemC1FlexGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.systemC1FlexGrid.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Always
    End Sub

    Private Sub systemC1FlexGrid_GotFocus(sender As Object, e As EventArgs) Handles systemC1FlexGrid.GotFocus
        Me.systemC1FlexGrid.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Cell
        Me.systemC1FlexGrid.HighLight = C1.Win.C1FlexGrid.HighLightEnum.Never
    End Sub

    'セル編集後のフォーマットチェック
    Private Sub c1FlexGrid_Edit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles systemC1FlexGrid.AfterEdit, indoorUnitC1FlexGrid.AfterEdit _
                                                                                                            , outdoorUnitC1FlexGrid.AfterEdit
        ' Domestic only: limits some text cells to a Shift_JIS byte count. System and room names
        ' get 32 bytes and drawing numbers 16 bytes. Any other column leaves strLen at 0 and is
        ' not touched.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

            Dim strUnicode As String = ""
            Dim strLen As Integer = 0

            Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

            strUnicode = grid.Item(e.Row, e.Col).ToString

            ' The grid is identified by its Name, and the column by index within that grid.
            Select Case grid.Name
                Case Me.systemC1FlexGrid.Name
                    Select Case e.Col
                        Case CInt(SystemCols.系統名称)
                            strLen = 32
                    End Select
                Case Me.outdoorUnitC1FlexGrid.Name
                    Select Case e.Col
                        Case CInt(OutdoorUnitCols.図番)
                            strLen = 16
                    End Select
                Case Me.indoorUnitC1FlexGrid.Name
                    Select Case e.Col
                        Case CInt(IndoorUnitCols.室名称)
                            strLen = 32
                        Case CInt(IndoorUnitCols.図番)
                            strLen = 16
                    End Select
            End Select

            ' Example: 20 full-width characters take 40 Shift_JIS bytes. The loop drops characters
            ' from the end until 16 characters (32 bytes) fit, and that prefix is stored. With
            ' mixed widths the cut happens at the first length that fits, so the result can end up
            ' one byte under the limit.
            If strLen > 0 And strUnicode.Length > 0 Then
                If Encoding.GetEncoding("Shift_JIS").GetByteCount(strUnicode) > strLen Then

                    For ii As Integer = strUnicode.Length To 1 Step -1
                        Dim strSJIS As String = strUnicode.Substring(0, ii)
                        If Encoding.GetEncoding("Shift_JIS").GetByteCount(strSJIS) <= strLen Then
                            ' SetData with True lets the grid convert the value to the column's
                            ' data type.
                            grid.SetData(e.Row, e.Col, strSJIS, True)
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

    End Sub
#End Region

#Region "ダイアログ 初期化 処理"

    ''' <summary>
    ''' ダイアログ の 初期化 処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializeForm()

        ' Called from the constructor after InitializeComponent. It records the designed size for
        ' this_Load's minimum size and, for resizable borders, restores the saved size from
        ' configuration.
        If Not Me.DesignMode Then
            _saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)

            If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
                '設定ファイルから　フォームの位置＆サイズの　復元
                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Stops the form from shrinking below its designed size and resets the main window cursor that
    ''' the constructor set to wait.
    ''' </summary>
    Private Sub this_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not Me.DesignMode Then
            '可変の場合
            Me.MinimumSize = _saveSize

            _root.MainWindow.Cursor = Cursors.Default
        End If

    End Sub

    ''' <summary>
    ''' Saves the bounds only for resizable borders. tableEditDialog_FormClosed saves them as well,
    ''' whatever the border style.
    ''' </summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
            '設定ファイルへ　フォームの位置＆サイズの　記録
            _root.AppConfig.SetFormBounds(Me)
        End If

    End Sub

#End Region

#Region "ダイアログ の 初期化 処理 (メイン メニュー オープン モード)"

    ''' <summary>
    ''' ダイアログ の 初期化 処理
    ''' </summary>
    ''' <returns>[Boolean] True(初期化成功), False(初期化失敗)</returns>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog() As Boolean

        ' Returns False in design mode. Otherwise it passes Nothing to the overload, which then
        ' uses the active document.
        Dim ret As Boolean

        If Me.DesignMode Then
            ret = False
        Else
            ret = Me.InitializeOfDialog(Nothing)
        End If

        Return ret

    End Function

    ''' <summary>
    ''' ダイアログ の 初期化 処理
    ''' </summary>
    ''' <param name="document"></param>
    ''' <returns>[Boolean] True(初期化成功), False(初期化失敗)</returns>
    ''' <remarks></remarks>
    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean

        ' Returns True only outside design mode and when the main window exists. In that case it
        ' starts the root's wait cursor, sets _document (taking the active document when Nothing
        ' is passed) and makes the current size the minimum size.
        Dim ret As Boolean

        If Me.DesignMode Then
            ret = False
        Else
            ret = False

            If _root.MainWindow IsNot Nothing Then
                '<<< 処理中 >>>
                _root.BeginWaitCursor()

                _document = document
                If _document Is Nothing Then
                    _document = _root.ActiveDocument
                End If

                Me.MinimumSize = Me.Size

                ret = True
            End If
        End If

        Return ret

    End Function

#End Region

End Class
End Namespace
