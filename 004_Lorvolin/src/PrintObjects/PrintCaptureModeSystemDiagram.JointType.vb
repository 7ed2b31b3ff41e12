' Draws the fittings table of the refrigerant piping system diagram, or only measures its height.
' The table is split into _rowCount stacked blocks, and each block shows fitting counts for up to
' four used tubing systems in four count columns. Each block is built in a fixed order. First a
' UnitListManager is filled with that block's systems and rebuilt. Then the code draws a two-row
' header, an optional row of outdoor connection counts, and one row per fitting, grouped by object
' type. The running index into _usedTubingSystems and the 1600 column flag are saved before each
' pass and restored after it, so every pass walks the same columns. The shared page position
' fields (_currentY, _currentTableTopLine, _currentTableUnderLine) carry the layout from block to
' block.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Properties
Imports Aspose.Pdf.Operators
Imports System.Drawing.Drawing2D


Namespace PrintObjects

    ''' <summary>
    ''' 冷媒配管系統図を印刷するためのオブジェクト
    ''' </summary>
    ''' <remarks></remarks>
    Partial Public Class PrintCaptureModeSystemDiagram
        Inherits PrintDocumentBase

        ''' <summary>
        ''' Returns the Y of the bottom border of the last block. With getBlockSize True nothing is
        ''' drawn, but _currentY and the table lines advance exactly as in a drawing pass. The
        ''' position fields are then put back, so a caller can measure the height first and draw at
        ''' the same starting point afterwards. With getBlockSize False the fields stay at the new
        ''' bottom of the table.
        ''' </summary>
        Private Function SetJointType(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
            ' True only in domestic mode when any used system is a 1600 unit. Only then is the
            ' next block's start taken from the unit-list pass instead of a plain step of four.
            Dim useCleanlessPipingKit As Boolean = False
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each ut As KeyValuePair(Of Integer, TubingSystem) In _usedTubingSystems
                    If ut.Value.IsUXEquipment1600 = True Then
                        useCleanlessPipingKit = True
                        Exit For
                    End If
                Next
            End If

            ' These three saved values are restored only at the end of a measuring pass. A drawing
            ' pass leaves the fields moved on, so the following content starts below the table.
            Dim StoredCurrentY As Single = _currentY
            Dim SToredCurrentTableUnderLine As Single = _currentTableUnderLine
            Dim StoredCurrentTableTopLine As Single = _currentTableTopLine

            Dim text As String = ""

            With e.Graphics
                ' The half-line gap is added once, before the first block only. Later blocks start
                ' exactly on the previous block's bottom line and share that border.
                _currentTableUnderLine += _normalFontHeight / 2

                ' 継手タイプ一覧をどのようなカラムに出力するのか定義する
                ' インデックスはJointTypeColumnsと対応する
                Dim outputColumns As New SortedList(Of JointTypeColumns, ColumnInfo)
                Dim columnInfo As ColumnInfo = Nothing
                ' The widths are fixed fractions of the print area and add up to 100 percent. Each
                ' column starts where the previous one ends. Example: with _infoArea.Width 800 the
                ' columns are 100, 220 and 240 wide, followed by four count columns of 60 each.
                columnInfo = New ColumnInfo(_infoArea.Left, _infoArea.Width * (12.5 / 100))
                outputColumns.Add(JointTypeColumns.記号, columnInfo)
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * (27.5 / 100))
                outputColumns.Add(JointTypeColumns.継手類種類, columnInfo)
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * (30 / 100))
                outputColumns.Add(JointTypeColumns.品番, columnInfo)
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * (7.5 / 100))
                outputColumns.Add(JointTypeColumns._1, columnInfo)
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * (7.5 / 100))
                outputColumns.Add(JointTypeColumns._2, columnInfo)
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * (7.5 / 100))
                outputColumns.Add(JointTypeColumns._3, columnInfo)
                columnInfo = New ColumnInfo(columnInfo.Left + columnInfo.Width, _infoArea.Width * (7.5 / 100))
                outputColumns.Add(JointTypeColumns._4, columnInfo)

                ' tsIndex is the position of the system shown in the current count column.
                ' lastCleanlessPipingKit1600 is True while the half-way point of a 1600 system has
                ' been reached, that is, after its ① column has been used and before its ② column.
                Dim tsIndex As Integer = 0
                Dim lastCleanlessPipingKit1600 As Boolean = False
                ' A single manager is reused for every block and cleared at the start of each one,
                ' so its lists only ever describe the systems of the current block.
                Dim unitListManager As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)
                ' Each pass of this loop builds one block, holding up to four system columns. The
                ' loop runs _rowCount times whether or not systems remain. A block reached after
                ' the systems run out gets a header with no column labels and only the fitting
                ' rows its emptied unit list yields.
                For row As Integer = 1 To Me._rowCount
                    ' These values record where the block starts. Every later pass over the count
                    ' columns rewinds to them, so the system labels, the outdoor row and each
                    ' fitting row line up with the same columns.
                    Dim sameAsTsIndex As Integer = tsIndex
                    Dim sameLineString As String = ""
                    Dim sameLineUseCleanlessPipingKit1600 As Boolean = lastCleanlessPipingKit1600
                    Dim sameAs1600Before As Integer = 0
                    Dim sameAs1600IsFirstUnit As Boolean = False

                    ' 一旦ユニットリストマネージャーをクリアして
                    ' ユニットを追加してユニットリストを作成し直す
                    _currentTableTopLine = _currentTableUnderLine

                    unitListManager.Clear()

                    ' This is the unit-list pass, which walks the block's four columns. In
                    ' domestic mode a 1600 system fills two columns because tsIndex only advances
                    ' on its second visit. The ContainsKey guard keeps that system from being
                    ' added twice. Example: for 1600 system A, then B and C, the columns are A①,
                    ' A②, B and C, and tsIndex ends at 3.
                    For count As Integer = 1 To 4
                        ' When the systems run out the block simply has fewer columns. Those
                        ' columns keep their grid lines but get no label and no counts.
                        If tsIndex > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If
                        Dim key As Integer = tsIndex
                        Dim ts As TubingSystem = _usedTubingSystems.Values(key)

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                If ts.IsUXEquipment1600 = True Then
                                    If unitListManager.TubingSystems.ContainsKey(ts.Key) = False Then
                                        unitListManager.TubingSystems.Add(ts.Key, ts)
                                    End If
                                    ' This toggle tracks which half of a 1600 system the current
                                    ' column holds: False to True for ①, and True back to False
                                    ' for ②. The drawing passes below toggle in the same way, so
                                    ' they assign the halves identically.
                                    If lastCleanlessPipingKit1600 = False Then
                                        lastCleanlessPipingKit1600 = True
                                    Else
                                        lastCleanlessPipingKit1600 = False
                                    End If
                                Else
                                    If unitListManager.TubingSystems.ContainsKey(ts.Key) = False Then
                                        unitListManager.TubingSystems.Add(ts.Key, ts)
                                    End If
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                If unitListManager.TubingSystems.ContainsKey(ts.Key) = False Then
                                    unitListManager.TubingSystems.Add(ts.Key, ts)
                                End If

                        End Select

                        Select Case _root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                ' In domestic mode the index stays on a 1600 system after its ①
                                ' column, so the next column revisits it as ②. In the 海外版 mode
                                ' every system takes exactly one column.
                                If lastCleanlessPipingKit1600 = False Then
                                    tsIndex += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                tsIndex += 1
                        End Select
                    Next

                    ' 取り込み後にユニットリストを作成しなおす
                    unitListManager.UpdateUnitList()

                    ' After the unit-list pass, as after the header pass that measuring skips,
                    ' tsIndex points at the first system of the next block, and the flag is True if
                    ' the block ended right after a ① column. Both are kept so the next block starts
                    ' on that same system with its ② column. Example: systems A, B, C and 1600
                    ' system D fill columns A, B, C and D①, so the next block begins with D②.
                    If useCleanlessPipingKit = True Then
                        sameAs1600Before = tsIndex
                        sameAs1600IsFirstUnit = lastCleanlessPipingKit1600
                    End If
                    ' The unit-list pass moved tsIndex and the flag forward. Both are rewound so
                    ' the header pass starts on the block's first column again.
                    tsIndex = sameAsTsIndex

                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        lastCleanlessPipingKit1600 = sameLineUseCleanlessPipingKit1600
                    End If

                    ' Measuring skips the whole header drawing. The header height is still
                    ' counted, because _currentY is set two rows below the top line in both modes.
                    If getBlockSize = False Then
                        ' 固定表示の部分を描画する
                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 19) '"記号"
                        _textSize = .MeasureString(text, _normalFont)
                        ' The first three headings are centred in their columns, half a line down.
                        ' This puts them across both header rows, beside the two-row count
                        ' heading.
                        .DrawString(text, _normalFont, Brushes.Black, _
                                    outputColumns(JointTypeColumns.記号).Center - _textSize.Width / 2, _
                                    _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 20) '"継手類 種類"
                        _textSize = .MeasureString(text, _normalFont)
                        .DrawString(text, _normalFont, Brushes.Black, _
                                    outputColumns(JointTypeColumns.継手類種類).Center - _textSize.Width / 2, _
                                    _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 21) '"品番"
                        _textSize = .MeasureString(text, _normalFont)
                        .DrawString(text, _normalFont, Brushes.Black, _
                                    outputColumns(JointTypeColumns.品番).Center - _textSize.Width / 2, _
                                    _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop)

                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 22) '"使用個数"
                        _textSize = .MeasureString(text, _normalFont)
                        ' The count heading is centred across all four count columns together,
                        ' which span four times the width of the first one. It sits in the top
                        ' header row, above the per-system labels.
                        .DrawString(text, _normalFont, Brushes.Black, _
                                    outputColumns(JointTypeColumns._1).Left + _
                                    (outputColumns(JointTypeColumns._1).Width * 4 - _textSize.Width) / 2, _
                                    _currentTableTopLine + _normalFontMarginTop)

                        For repeat As Integer = 0 To 3
                            If tsIndex > _usedTubingSystems.Count - 1 Then Exit For
                            Dim ts As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(tsIndex)
                            ' The label is the system's one-based position in its owner
                            ' collection, padded to two digits. Example: a system at index 2 is
                            ' labelled "[03]".
                            text = "[" & (ts.OwnerCollection.IndexOf(ts) + 1) _
                                                   .ToString("00") & "]"

                            ' Only domestic mode splits a 1600 system into ① and ② labels. In the
                            ' 海外版 mode such a system gets a single plain label and one column.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso
                                    ts.IsUXEquipment1600 = True Then
                                If lastCleanlessPipingKit1600 = False Then
                                    text &= "①"
                                    lastCleanlessPipingKit1600 = True
                                Else
                                    text &= "②"
                                    lastCleanlessPipingKit1600 = False
                                End If
                            End If

                            _textSize = .MeasureString(text, _normalFont)
                            ' The column for each label is chosen by offsetting the enum from _1
                            ' by the loop counter. This relies on _1 to _4 being consecutive
                            ' values of JointTypeColumns.
                            .DrawString(text, _normalFont, Brushes.Black, _
                                        outputColumns(CType(JointTypeColumns._1 + repeat, JointTypeColumns)).Center - _textSize.Width / 2, _
                                        _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If lastCleanlessPipingKit1600 = False Then
                                        tsIndex += 1
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    tsIndex += 1
                            End Select
                        Next
                        ' Rewinding again lets the outdoor row and the fitting rows repeat the
                        ' same column walk the labels just used.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            lastCleanlessPipingKit1600 = sameLineUseCleanlessPipingKit1600
                        End If
                        tsIndex = sameAsTsIndex

                        ' The first rule only spans the count columns, splitting the count heading
                        ' from the system labels below it. The second rule spans the full width
                        ' and closes the two-row header.
                        .DrawLine(_linePen, outputColumns(JointTypeColumns._1).Left, _currentTableTopLine + _normalFontHeight, _
                                  _infoArea.Right, _currentTableTopLine + _normalFontHeight)

                        .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _
                                  _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
                    End If

                    ' Fitting rows start directly under the two header rows. This holds in both
                    ' modes, so measured and drawn heights agree up to this point.
                    _currentY = _currentTableTopLine + _normalFontHeight * 2

                    If getBlockSize = False Then
                        ' doOutdoorMark makes the row heading ("0" in the symbol column plus the
                        ' two text labels) appear at most once per block. It is drawn at the first
                        ' system that has more than two outdoor units.
                        Dim doOutdoorMark As Boolean = False
                        For repeat As Integer = 0 To 3
                            If tsIndex > _usedTubingSystems.Count - 1 Then Exit For
                            Dim ts As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(tsIndex)

                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                text = ""
                            End If

                            ' Only non-1600 systems with three or more outdoor units contribute a
                            ' value. All other systems leave their count cell empty.
                            If ts.IsUXEquipment1600 = False Then
                                If ts.OutdoorUnits.Count > 2 Then
                                    If doOutdoorMark = False Then
                                        '"連続接続台数のマーク"を記入する
                                        text = "0"
                                        _textSize = .MeasureString(text, _normalFont)
                                        .DrawString(text, _normalFont, Brushes.Black, _
                                                    outputColumns(JointTypeColumns.記号).Center - _textSize.Width / 2, _
                                                    _currentY + _normalFontMarginTop)

                                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 53) '"連続接続台数"
                                        .DrawString(text, _normalFont, Brushes.Black, _
                                                    outputColumns(JointTypeColumns.継手類種類).Left + _normalFontWidth / 2, _
                                                    _currentY + _normalFontMarginTop)

                                        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 54) '"室外機台数"
                                        .DrawString(text, _normalFont, Brushes.Black, _
                                                    outputColumns(JointTypeColumns.品番).Left + _normalFontWidth / 2, _
                                                    _currentY + _normalFontMarginTop)

                                        doOutdoorMark = True
                                    End If

                                    ' The printed figure is the outdoor unit count minus two.
                                    ' Example: a system with 5 outdoor units shows 3.
                                    text = (ts.OutdoorUnits.Count - 2).ToString
                                    _textSize = .MeasureString(text, _normalFont)
                                    ' Count cells are right-aligned, with half a character width
                                    ' of padding from the column's right edge. The fitting counts
                                    ' below use the same rule.
                                    .DrawString(text, _normalFont, Brushes.Black, _
                                                outputColumns(CType(JointTypeColumns._1 + repeat, JointTypeColumns)).Right - _textSize.Width - _normalFontWidth / 2, _
                                                _currentY + _normalFontMarginTop)
                                    ' _currentY moves down one line after each qualifying system.
                                    ' Values from later qualifying systems in the same block are
                                    ' therefore drawn on the lines that follow.
                                    _currentY += _normalFontHeight

                                End If
                            End If

                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If lastCleanlessPipingKit1600 = False Then
                                        tsIndex += 1
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    tsIndex += 1
                            End Select
                        Next
                        tsIndex = sameAsTsIndex

                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            lastCleanlessPipingKit1600 = sameLineUseCleanlessPipingKit1600
                        End If
                    Else
                        ' Measuring reserves the same connection-count row.
                        For Each uts As TubingSystem In unitListManager.TubingSystems.Values
                            ' The measuring pass checks the block's systems from the unit list and
                            ' adds one line as soon as any non-1600 system has more than two
                            ' outdoor units.
                            If uts.IsUXEquipment1600 = False AndAlso uts.OutdoorUnits.Count > 2 Then
                                _currentY += _normalFontHeight
                                Exit For
                            End If
                        Next
                    End If

                    ' startType is the last object-type case to visit, inclusive. Domestic mode
                    ' runs cases 0 to 12 and the 海外版 mode runs 0 to 11. This fixed case order is
                    ' the order in which fitting groups appear as rows.
                    Dim startType As Integer = 0
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            startType = 12
                        Case Root.ApplicationModeKeys.海外版
                            startType = 11
                    End Select

                    For t As Integer = 0 To startType
                        Dim targetObjectType As ObjectTypeKeys = ObjectTypeKeys.None

                        ' A case that does not apply to the current mode leaves targetObjectType
                        ' as None. In that pass the filter below only matches items whose
                        ' separated type is None.
                        Select Case t
                            Case 0
                                targetObjectType = ObjectTypeKeys.分岐菅
                            Case 1
                                targetObjectType = ObjectTypeKeys.ヘッダー
                            Case 2
                                targetObjectType = ObjectTypeKeys.電磁弁
                            Case 3
                                targetObjectType = ObjectTypeKeys.集合電磁弁
                            Case 4
                                targetObjectType = ObjectTypeKeys.ボールバルブ
                            Case 5
                                targetObjectType = ObjectTypeKeys.ガス管弁キット
                            Case 6
                                targetObjectType = ObjectTypeKeys.レデューサー
                            Case 7
                                targetObjectType = ObjectTypeKeys.EEEバルブ
                            Case 8
                                targetObjectType = ObjectTypeKeys.HRBox
                            Case 9
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    targetObjectType = ObjectTypeKeys.内蔵式洗浄レス配管キット
                                End If
                            Case 10
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    targetObjectType = ObjectTypeKeys.洗浄レス配管キット
                                End If
                            Case 11
                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                    targetObjectType = ObjectTypeKeys.汎用品番
                                End If
                            Case 12
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    targetObjectType = ObjectTypeKeys.安全しゃ断弁キット
                                End If
                        End Select

                        ' The ditto tracker restarts for each object type. So the first row of
                        ' every type group always prints its full division name.
                        Dim dittoDivisionName As String = ""

                        For Each item As KeyValuePair(Of Integer, UnitListItem) In _
                                unitListManager.JointList

                            Dim unitListKey As Integer
                            Dim objectType As ObjectTypeKeys

                            ' The composite JointList key is split into the object type, used as
                            ' the filter, and the unit-list key, used to look up the symbol
                            ' number.
                            unitListManager.SeparateKey(item.Key, objectType, unitListKey)

                            If objectType = targetObjectType Then
                                If getBlockSize = False Then
                                    Dim divisionName As String = item.Value.DivisionName
                                    Dim modelName As String = item.Value.ModelName

                                    ' The symbol text defaults to the raw unit-list key. It is
                                    ' replaced by the one-based position in the matching
                                    ' FixedDatas table when that table contains the key. Reducers
                                    ' keep the raw key in domestic mode. Reducers in the 海外版 mode
                                    ' and 汎用品番 items get a blank symbol.
                                    text = unitListKey.ToString
                                    Try
                                        Select Case targetObjectType
                                            Case ObjectTypeKeys.分岐菅
                                                If FixedDatas.Branches.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.Branches(unitListKey).IndexOf + 1).ToString
                                                End If
                                            Case ObjectTypeKeys.ヘッダー
                                                If FixedDatas.HeaderJoints.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.HeaderJoints(unitListKey).IndexOf + 1).ToString
                                                End If
                                            Case ObjectTypeKeys.電磁弁
                                                If FixedDatas.SolenoidValves.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.SolenoidValves(unitListKey).IndexOf + 1).ToString
                                                End If
                                            Case ObjectTypeKeys.集合電磁弁
                                                If FixedDatas.CompoundSolenoidValves.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.CompoundSolenoidValves(unitListKey).IndexOf + 1).ToString
                                                End If
                                            Case ObjectTypeKeys.HRBox
                                                ' An HR box only gets its table position when HR
                                                ' boxes are supported. Otherwise its symbol stays
                                                ' the raw key.
                                                If _root.HRBoxSupported = True Then
                                                    If FixedDatas.HRBoxes.Contains(unitListKey) = True Then
                                                        text = (FixedDatas.HRBoxes(unitListKey).IndexOf + 1).ToString
                                                    End If
                                                End If
                                            Case ObjectTypeKeys.ボールバルブ
                                                If FixedDatas.BallValves.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.BallValves(unitListKey).IndexOf + 1) _
                                                            .ToString
                                                End If
                                            Case ObjectTypeKeys.ガス管弁キット
                                                If FixedDatas.RAPValves.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.RAPValves(unitListKey).IndexOf + 1).ToString
                                                End If
                                            Case ObjectTypeKeys.レデューサー
                                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                                    text = ""
                                                End If
                                            Case ObjectTypeKeys.EEEバルブ
                                                If FixedDatas.EEEValves.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.EEEValves(unitListKey).IndexOf + 1).ToString
                                                End If
                                            Case ObjectTypeKeys.内蔵式洗浄レス配管キット,
                                                ObjectTypeKeys.洗浄レス配管キット
                                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                                    If FixedDatas.CleanlessPipingKits.Contains(unitListKey) = True Then
                                                        text = (FixedDatas.CleanlessPipingKits(unitListKey).IndexOf + 1).ToString
                                                    End If
                                                End If
                                            Case ObjectTypeKeys.汎用品番
                                                text = ""
                                            Case ObjectTypeKeys.安全しゃ断弁キット
                                                If FixedDatas.SafetyShutoffValveKits.Contains(unitListKey) = True Then
                                                    text = (FixedDatas.SafetyShutoffValveKits(unitListKey).IndexOf + 1) _
                                                    .ToString
                                                End If
                                        End Select
                                    Catch ex As Exception
                                    End Try

                                    _textSize = .MeasureString(text, _normalFont)
                                    .DrawString(text, _normalFont, Brushes.Black, _
                                                outputColumns(JointTypeColumns.記号).Center - _textSize.Width / 2, _
                                                _currentY + _normalFontMarginTop)

                                    ' 継手類の記号
                                    Dim jointImage As Image = Nothing
                                    ' The icon is a square whose side is one line height minus the
                                    ' top and bottom margins. It sits one character width in from
                                    ' the symbol column's left edge. Example: line height 20 and
                                    ' margin 2 give a 16 by 16 icon.
                                    Dim jointImageSize As New SizeF(_normalFontHeight - (_normalFontMarginTop * 2), _
                                                                            _normalFontHeight - (_normalFontMarginTop * 2))
                                    Dim jointImagePoint As New PointF(outputColumns(JointTypeColumns.記号).Left + _
                                                                              _normalFontWidth, _
                                                                              _currentY + _normalFontMarginTop)

                                    Select Case targetObjectType
                                        Case ObjectTypeKeys.分岐菅
                                            ' Branch items carry a FixedBranch in LinkObject, and
                                            ' its IsTees value chooses between the tee icon and
                                            ' the branch icon.
                                            If CType(item.Value.LinkObject, FixedBranch).IsTees = True Then
                                                jointImage = _root.ImageManager.GetImage("tees_top")
                                            Else
                                                jointImage = _root.ImageManager.GetImage("branch_left")
                                            End If
                                        Case ObjectTypeKeys.ヘッダー
                                            jointImage = _root.ImageManager.GetImage("header_single")
                                            ' Header, compound solenoid valve and HR box icons are
                                            ' twice as wide and shifted half a character left.
                                            ' With the 16-point example they become 32 wide, and
                                            ' the HR box is also reduced to 80 percent height,
                                            ' about 12.8.
                                            jointImageSize.Width = jointImageSize.Width * 2
                                            jointImagePoint.X = jointImagePoint.X - _normalFontWidth / 2
                                        Case ObjectTypeKeys.電磁弁
                                            jointImage = _root.ImageManager.GetImage("solenoid_valve")
                                        Case ObjectTypeKeys.集合電磁弁
                                            jointImage = _root.ImageManager.GetImage("compound_solenoid_valve")
                                            jointImageSize.Width = jointImageSize.Width * 2
                                            jointImagePoint.X = jointImagePoint.X - _normalFontWidth / 2
                                        Case ObjectTypeKeys.HRBox
                                            jointImage = Resources.toolbox_hrbox
                                            jointImageSize.Width = jointImageSize.Width * 2
                                            jointImageSize.Height = jointImageSize.Height * 0.8
                                            jointImagePoint.X = jointImagePoint.X - _normalFontWidth / 2
                                        Case ObjectTypeKeys.ボールバルブ
                                            jointImage = _root.ImageManager.GetImage("ballvalve_h")
                                        Case ObjectTypeKeys.ガス管弁キット
                                            jointImage = _root.ImageManager.GetImage("rap_valve")
                                        Case ObjectTypeKeys.レデューサー
                                            jointImage = _root.ImageManager.GetImage("reducer_left")
                                        Case ObjectTypeKeys.EEEバルブ
                                            jointImage = _root.ImageManager.GetImage("eeevalve_h")

                                        ' These types get no icon, and neither do the cleanless
                                        ' kits outside domestic mode. jointImage stays Nothing for
                                        ' them, and the check below skips drawing.
                                        Case ObjectTypeKeys.トリプル
                                        Case ObjectTypeKeys.電動弁
                                        Case ObjectTypeKeys.配管
                                        Case ObjectTypeKeys.内蔵式洗浄レス配管キット,
                                            ObjectTypeKeys.洗浄レス配管キット
                                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                                jointImage = _root.ImageManager.GetImage("cleanless_pipingkit_left")
                                            End If
                                        Case ObjectTypeKeys.安全しゃ断弁キット
                                            jointImage = _root.ImageManager.GetImage("safety_shutoff_valve_kit")
                                    End Select

                                    If jointImage Is Nothing = False Then
                                        .DrawImage(jointImage, _
                                                   jointImagePoint.X, jointImagePoint.Y, _
                                                   jointImageSize.Width, jointImageSize.Height)
                                    End If

                                    ' Division names are left-aligned, half a character width
                                    ' inside the type column.
                                    Dim departPosition As Single = outputColumns(JointTypeColumns.継手類種類).Left + _normalFontWidth / 2
                                    ' 継手類の種類
                                    If divisionName = dittoDivisionName Then
                                        Select Case _root.ApplicationMode
                                            Case Root.ApplicationModeKeys.国内
                                                _textSize = .MeasureString(dittoDivisionName, _normalFont)
                                                departPosition += _textSize.Width / 2

                                                text = _root.TextManager.GetText(TextResourceKeys.Ditto)
                                                _textSize = .MeasureString(text, _normalFont)
                                                departPosition -= _textSize.Width / 2
                                            Case Root.ApplicationModeKeys.海外版
                                                dittoDivisionName = divisionName

                                                text = divisionName
                                        End Select
                                    Else
                                        dittoDivisionName = divisionName

                                        text = divisionName
                                    End If
                                    .DrawString(text, _normalFont, Brushes.Black, _
                                                       departPosition, _
                                                       _currentY + _normalFontMarginTop)

                                    ' 品番
                                    text = modelName
                                    ' This measured size is not used by the draw below, because
                                    ' the model name is left-aligned in its column.
                                    _textSize = .MeasureString(text, _normalFont)

                                    .DrawString(text, _normalFont, Brushes.Black, _
                                                outputColumns(JointTypeColumns.品番).Left + _normalFontWidth / 2, _
                                                _currentY + _normalFontMarginTop)

                                    ' The count cells repeat the block's column walk. In domestic
                                    ' mode a 1600 system reads its ① count from Eq1600JointList1
                                    ' and its ② count from Eq1600JointList2, keyed by the item
                                    ' key. Every other system reads the item's own per-system
                                    ' count.
                                    For repeat As Integer = 0 To 3
                                        If tsIndex > _usedTubingSystems.Count - 1 Then Exit For
                                        Dim ts As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(tsIndex)

                                        ' セット数
                                        Dim setCount As Integer = 0
                                        Select Case _root.ApplicationMode
                                            Case Root.ApplicationModeKeys.国内
                                                If ts.IsUXEquipment1600 = True Then
                                                    If lastCleanlessPipingKit1600 = False Then
                                                        ' When the half-specific list has no entry for this
                                                        ' fitting, setCount stays 0. The flag still toggles,
                                                        ' so the next column gets the other half.
                                                        If unitListManager.Eq1600JointList1.ContainsKey(item.Key) Then
                                                            setCount = unitListManager.Eq1600JointList1.Item(item.Key).Count(ts.Key)
                                                        End If
                                                        lastCleanlessPipingKit1600 = True
                                                    Else
                                                        If unitListManager.Eq1600JointList2.ContainsKey(item.Key) Then
                                                            setCount = unitListManager.Eq1600JointList2.Item(item.Key).Count(ts.Key)
                                                        End If
                                                        lastCleanlessPipingKit1600 = False
                                                    End If
                                                Else
                                                    setCount = item.Value(ts.Key)
                                                End If
                                            Case Root.ApplicationModeKeys.海外版
                                                setCount = item.Value(ts.Key)
                                        End Select

                                        ' One Unitでは、一つ下のライン（Reducerが作成したライン）は扱わない
                                        ' Two Unitで作成されたReducerのライン上のセット数を該当ラインに表示しないようにする
                                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                            If targetObjectType = ObjectTypeKeys.レデューサー Then
                                                setCount = 0
                                            End If
                                        End If

                                        ' A count of zero or less prints as an empty cell, so the
                                        ' table only shows fittings that are actually used.
                                        If setCount > 0 Then
                                            text = setCount.ToString
                                        Else
                                            text = ""
                                        End If

                                        _textSize = .MeasureString(text, _normalFont)
                                        .DrawString(text, _normalFont, Brushes.Black, _
                                                    outputColumns(CType(JointTypeColumns._1 + repeat, JointTypeColumns)).Right - _textSize.Width - _normalFontWidth / 2, _
                                                    _currentY + _normalFontMarginTop)

                                        Select Case _root.ApplicationMode
                                            Case Root.ApplicationModeKeys.国内
                                                If lastCleanlessPipingKit1600 = False Then
                                                    tsIndex += 1
                                                End If
                                            Case Root.ApplicationModeKeys.海外版
                                                tsIndex += 1
                                        End Select
                                    Next

                                    ' Rewinding after each fitting row makes the next row start
                                    ' again on the block's first column and half.
                                    tsIndex = sameAsTsIndex

                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                        lastCleanlessPipingKit1600 = sameLineUseCleanlessPipingKit1600
                                    End If
                                End If

                                ' The row advance happens for every matching item whether or not
                                ' anything is drawn. This keeps the measured block height equal to
                                ' the drawn one.
                                _currentY += _normalFontHeight

                            End If
                        Next
                    Next
                    ' The block's bottom line follows the last fitting row. It becomes the top
                    ' line of the next block, and after the last block it is the return value.
                    _currentTableUnderLine = _currentY

                    If getBlockSize = False Then
                        ' The dividers left of the type, model and first count columns run the
                        ' full block height. The dividers between count columns two to four start
                        ' one line down, so the count heading spans all four columns.
                        .DrawLine(_linePen, outputColumns(JointTypeColumns.継手類種類).Left, _currentTableTopLine, _
                                            outputColumns(JointTypeColumns.継手類種類).Left, _currentTableUnderLine)

                        .DrawLine(_linePen, outputColumns(JointTypeColumns.品番).Left, _currentTableTopLine, _
                                            outputColumns(JointTypeColumns.品番).Left, _currentTableUnderLine)

                        .DrawLine(_linePen, outputColumns(JointTypeColumns._1).Left, _currentTableTopLine, _
                                            outputColumns(JointTypeColumns._1).Left, _currentTableUnderLine)

                        For repeat As Integer = 0 To 2
                            .DrawLine(_linePen, outputColumns(CType(JointTypeColumns._2 + repeat, JointTypeColumns)).Left, _currentTableTopLine + _normalFontHeight, _
                                                outputColumns(CType(JointTypeColumns._2 + repeat, JointTypeColumns)).Left, _currentTableUnderLine)
                        Next

                        ' The outer frame encloses the block from its top line to its new bottom
                        ' line, across the full print area width.
                        .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _
                                        _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                    End If
                    '継手類の個数が4つ進んでいる場合があるのでそれの調整を行う

                    _currentY = _currentTableUnderLine

                    ' The plain step is four systems per block. In domestic mode with any 1600
                    ' system, the position and flag saved by the unit-list pass replace it, because
                    ' a block can then hold fewer than four systems.
                    tsIndex = tsIndex + 4
                    ' Only domestic mode with a 1600 system uses the saved values. There tsIndex
                    ' resumes at the position left by the unit-list pass, and a block that ended
                    ' after a ① column resumes on its ②. In every other case the plain step of
                    ' four applies.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If useCleanlessPipingKit = True Then
                            tsIndex = sameAs1600Before
                            lastCleanlessPipingKit1600 = sameAs1600IsFirstUnit
                        End If
                    End If
                Next

            End With

            ' The bottom line is read before the fields are restored, so a measuring pass still
            ' reports the full height it computed.
            Dim returnValue As Single = _currentTableUnderLine

            ' Only a measuring pass puts the position fields back. A drawing pass leaves them at
            ' the table's bottom for the content that follows.
            If getBlockSize = True Then
                _currentY = StoredCurrentY
                _currentTableTopLine = StoredCurrentTableTopLine
                _currentTableUnderLine = SToredCurrentTableUnderLine
            End If

            Return returnValue
        End Function

    End Class

End Namespace
