' Draws the fittings table of the refrigerant piping system diagram printout, or only measures how
' tall it would be. SetJointType splits the used tubing systems into blocks of four count columns.
' For each block it fills a unit list manager with the block's systems, then draws a two-line
' header with system numbers, an optional extra outdoor unit line, and one line per fitting
' showing symbol, icon, category, part number and per-system counts. In domestic mode a system
' flagged IsUXEquipment1600 fills two adjacent columns, so a shared index and toggle flag are
' rewound after every pass over a block and handed on to the next block. The class fields
' _currentY, _currentTableTopLine and _currentTableUnderLine carry the position between blocks and
' back to the caller.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.Drawing
Imports Lorvolin.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace PrintObjects
    Partial Public Class PrintSystemDiagram
        Inherits PrintDocumentBase

#Region "列挙値"

#End Region

#Region "フィールド"
#Region "Protected"


#End Region
#End Region
        ''' <summary>
        ''' Returns the Y of the bottom line of the last block. With getBlockSize True, nothing goes
        ''' to the page, but every Y advance still happens. The three position fields are then
        ''' restored before returning, so the result is the bottom the table would reach from the
        ''' current position. With _rowCount zero, no block is laid out and the result is the table
        ''' underline pushed down by half a line.
        ''' </summary>
        Private Function SetJointType(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
            ' True only in domestic mode when any used system is an IsUXEquipment1600 one. Only
            ' then does each block hand its end index and flag to the next block instead of
            ' stepping by four.
            Dim eq1600PipeIncluded As Boolean = False

            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each tubingsystem As KeyValuePair(Of Integer, TubingSystem) In _usedTubingSystems
                    If tubingsystem.Value.IsUXEquipment1600 Then
                        eq1600PipeIncluded = True
                        Exit For
                    End If
                Next
            End If

            ' Saved so that a measuring call can leave _currentY and both table lines as it found
            ' them.
            Dim stBaseY As Single = _currentY
            Dim stUnderLine As Single = _currentTableUnderLine
            Dim stTopLine As Single = _currentTableTopLine
            Dim drawText As String = ""

            ' When measuring, the passes below still walk every column and advance Y, but
            ' DrawString, DrawLine, DrawImage and DrawRectangle are skipped.
            With e.Graphics
                '現在のラインを基底行に
                _currentTableUnderLine += _normalFontHeight / 2
                ' Column widths are fractions of the info area: 0.125 + 0.275 + 0.3 + 4 × 0.075 =
                ' 1, so the seven columns fill it exactly, each starting at the previous one's
                ' right edge. Count columns are later reached as JointTypeColumns._1 plus 0 to 3,
                ' so _1 to _4 must stay consecutive enum values.
                Dim selCols As New SortedList(Of JointTypeColumns, ColumnInfo)
                Dim selColumn As ColumnInfo
                '------------------------------------------------
                'JointTypeColumnsの順。記号,継手類種類,品番,_1,_2,_3,_4の順。
                '------------------------------------------------
                selColumn = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.125!)
                selCols.Add(JointTypeColumns.記号, selColumn)
                selColumn = New ColumnInfo(selColumn.Left + selColumn.Width, _infoArea.Width * 0.275!)
                selCols.Add(JointTypeColumns.継手類種類, selColumn)
                selColumn = New ColumnInfo(selColumn.Left + selColumn.Width, _infoArea.Width * 0.3!)
                selCols.Add(JointTypeColumns.品番, selColumn)
                selColumn = New ColumnInfo(selColumn.Left + selColumn.Width, _infoArea.Width * 0.075!)
                selCols.Add(JointTypeColumns._1, selColumn)
                selColumn = New ColumnInfo(selColumn.Left + selColumn.Width, _infoArea.Width * 0.075!)
                selCols.Add(JointTypeColumns._2, selColumn)
                selColumn = New ColumnInfo(selColumn.Left + selColumn.Width, _infoArea.Width * 0.075!)
                selCols.Add(JointTypeColumns._3, selColumn)
                selColumn = New ColumnInfo(selColumn.Left + selColumn.Width, _infoArea.Width * 0.075!)
                selCols.Add(JointTypeColumns._4, selColumn)

                ' Position in _usedTubingSystems of the system shown in the current column. A
                ' whole block reads from here, and every pass over the block restarts at the
                ' block's first index.
                Dim jointIndex As Integer = 0
                ' Domestic only. It turns True after the first column of an IsUXEquipment1600
                ' system and False after the second. This marks the columns ① and ② and holds the
                ' index still between them.
                Dim eq1600Flag As Boolean = False

                ' One manager serves every block. It is cleared and refilled with each block's
                ' systems, and its JointList, Eq1600JointList1 and Eq1600JointList2 drive the
                ' fitting lines.
                Dim jointManager As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)

                ' Each iteration lays out one table block of up to four system columns, stacked
                ' directly under the previous block.
                For j As Integer = 1 To _rowCount
                    'リスト内の配管系統の位置
                    Dim beforeJointIndex As Integer = jointIndex
                    ' Category text of the last fitting line drawn, kept so that a repeat can be
                    ' shown as a ditto mark.
                    Dim beforeName As String = ""
                    ' Start state of the block. Restoring it after each pass makes every pass walk
                    ' the same systems with the same ①/② sequence.
                    Dim beforeEq1600Flag As Boolean = eq1600Flag
                    ' Index and flag at which the next block starts, taken after a pass has walked
                    ' this block's four columns.
                    Dim settedEq1600Flag As Integer = 0
                    Dim settedEq1600Sign As Boolean = False

                    ' Blocks share borders: each block begins on the previous block's bottom line.
                    _currentTableTopLine = _currentTableUnderLine
                    jointManager.Clear()

                    ' This collecting pass walks the block's four columns to put their systems
                    ' into the manager. An IsUXEquipment1600 system is visited once per column,
                    ' and the ContainsKey checks keep it from being added twice.
                    For i As Integer = 0 To 3
                        ' A final, partial block stops at the last system and leaves its remaining
                        ' columns empty.
                        If jointIndex > _usedTubingSystems.Count - 1 Then Exit For

                        Dim ts As TubingSystem = _usedTubingSystems.Values(jointIndex)

                        If ts.DrawingMode <> DrawingModeKeys.平面図 Then

                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    'UXEquipment1600ならこの接続系統の担当(上か下)を表示する
                                    If ts.IsUXEquipment1600 Then
                                        If (Not jointManager.TubingSystems.ContainsKey(ts.Key)) Then jointManager.TubingSystems.Add(ts.Key, ts)
                                        ' The first visit of a 1600 system sets the flag and the
                                        ' second clears it, and the index does not advance while
                                        ' the flag is set. Example: with a 1600 system at index 5
                                        ' starting the block, columns 1 and 2 both show index 5
                                        ' and column 3 shows index 6.
                                        If Not eq1600Flag Then
                                            eq1600Flag = True
                                        Else
                                            eq1600Flag = False
                                        End If
                                    Else
                                        If (Not jointManager.TubingSystems.ContainsKey(ts.Key)) Then jointManager.TubingSystems.Add(ts.Key, ts)
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    If (Not jointManager.TubingSystems.ContainsKey(ts.Key)) Then jointManager.TubingSystems.Add(ts.Key, ts)
                            End Select

                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If eq1600Flag Then
                                        'ツインシステムの２個目なら次の配管系統に行かない
                                    Else
                                        jointIndex = jointIndex + 1
                                    End If
                                Case Root.ApplicationModeKeys.海外版
                                    jointIndex = jointIndex + 1
                            End Select
                        Else
                            ' Plan-view systems are not collected but still take their column.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso ts.IsUXEquipment1600 Then eq1600Flag = Not eq1600Flag
                            ' In overseas mode the flag is never set, so this always advances the
                            ' index.
                            If Not eq1600Flag Then jointIndex = jointIndex + 1
                        End If
                    Next

                    ' Updates the manager's fitting lists from the systems just collected, before
                    ' any later pass reads JointList or the Eq1600 lists.
                    jointManager.UpdateUnitList()
                    ' jointIndex and eq1600Flag now stand just past this block's four columns. The
                    ' next block must begin there whenever 1600 systems make the column count
                    ' differ from the system count.
                    If eq1600PipeIncluded Then
                        settedEq1600Flag = jointIndex
                        settedEq1600Sign = eq1600Flag
                    End If
                    ' Rewind so that the header pass walks the same columns.
                    jointIndex = beforeJointIndex
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then eq1600Flag = beforeEq1600Flag

                    '記号,継手類種類,品番のタイトル表示
                    If Not getBlockSize Then

                        ' The captions for the symbol, category and part number columns are
                        ' centred in their column and dropped half a line, so they sit midway in
                        ' the two-line header.
                        drawText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 19)
                        _textSize = .MeasureString(drawText, _normalFont)
                        .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.記号).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop) '0.5f

                        drawText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 20)
                        _textSize = e.Graphics.MeasureString(drawText, _normalFont)
                        .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.継手類種類).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop) '0.5f

                        drawText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 21)
                        _textSize = e.Graphics.MeasureString(drawText, _normalFont)
                        .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.品番).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight / 2 + _normalFontMarginTop) '0.5f

                        'タイトルの配管系統ナンバーの変の行の表示
                        drawText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 22) ' "系統ナンバー"
                        _textSize = .MeasureString(drawText, _normalFont)
                        ' This caption spans all four count columns: the X centres the text on
                        ' four column widths measured from the first count column's left edge.
                        .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns._1).Left + (selCols(JointTypeColumns._1).Width * 4 - _textSize.Width) / 2, _currentTableTopLine + _normalFontMarginTop)

                        '系統ナンバー表示
                        For i As Integer = 0 To 3
                            If jointIndex > _usedTubingSystems.Count - 1 Then Exit For

                            Dim ts As TubingSystem = _usedTubingSystems.Values(jointIndex)
                            ' The system number is the system's 1-based position in its own
                            ' collection, padded to two digits; a system at index 2 prints [03].
                            drawText = "[" + (ts.OwnerCollection.IndexOf(ts) + 1).ToString("00") + "]"

                            ' Both columns of a 1600 system show the same number, marked from the
                            ' toggle, so [03]① is followed by [03]②.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso ts.IsUXEquipment1600 Then
                                If Not eq1600Flag Then
                                    drawText = drawText & "①"
                                    eq1600Flag = True
                                Else
                                    drawText = drawText & "②"
                                    eq1600Flag = False
                                End If
                            End If
                            _textSize = .MeasureString(drawText, _normalFont)
                            .DrawString(drawText, _normalFont, Brushes.Black, selCols(CType(JointTypeColumns._1 + i, JointTypeColumns)).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    '2個目の時には次に行かない
                                    If Not eq1600Flag Then jointIndex = jointIndex + 1
                                Case Root.ApplicationModeKeys.海外版
                                    jointIndex = jointIndex + 1
                            End Select
                        Next

                        ' This pass steps through the columns by the same rules as the collecting
                        ' pass, so it records the same next-block start again before the flag is
                        ' rewound.
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            If eq1600PipeIncluded Then
                                settedEq1600Flag = jointIndex
                                settedEq1600Sign = eq1600Flag
                            End If
                            eq1600Flag = beforeEq1600Flag
                        End If

                        jointIndex = beforeJointIndex

                        '横線を描く
                        'ラインを描く
                        .DrawLine(_linePen, selCols(JointTypeColumns._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                        ' Full-width line closing the two-line header. The shorter line above it
                        ' runs only across the count columns, under the system-number caption.
                        .DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
                    End If
                    ' The header's two lines count toward the height even when measuring.
                    _currentY = _currentTableTopLine + _normalFontHeight * 2

                    'タイトルの記号,継手類種類,品番の下の行の表示
                        '記号について

                        Dim eq1600_inuse As Boolean = False
                        'eq1600 or 追加継手が含まれているかどうか

                        For i As Integer = 0 To 3
                            If jointIndex > _usedTubingSystems.Count - 1 Then Exit For

                            Dim ts1 As TubingSystem = _usedTubingSystems.Values(jointIndex)
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    drawText = ""
                            End Select

                            ' Extra-unit line: a system that is not a 1600 one and has more than
                            ' two outdoor units shows the units beyond two in its column.
                            If Not ts1.IsUXEquipment1600 AndAlso ts1.OutdoorUnits.Count > 2 Then

                                ' The "0" symbol and the texts for this line are drawn only for
                                ' the first such system in the block. eq1600_inuse then stays set,
                                ' so later systems add only their count.
                                If Not eq1600_inuse AndAlso Not getBlockSize Then
                                    drawText = "0"
                                    _textSize = .MeasureString(drawText, _normalFont)
                                    .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                                    drawText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 53)
                                    .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.継手類種類).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                                    drawText = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 54)
                                    .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                End If
                                eq1600_inuse = True
                                ' Example: four outdoor units print 2.
                                drawText = (ts1.OutdoorUnits.Count - 2).ToString
                                _textSize = .MeasureString(drawText, _normalFont)
                                ' Right-aligned, half a character width in from the column's right
                                ' border, the same placement used for fitting counts.
                                If Not getBlockSize Then .DrawString(drawText, _normalFont, Brushes.Black, selCols(CType(JointTypeColumns._1 + i, JointTypeColumns)).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                            End If

                            ' Same stepping as the header pass, so each extra-unit count sits
                            ' under its system number.
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If ts1.IsUXEquipment1600 Then eq1600Flag = Not eq1600Flag
                                    '2個目の時には次に行かない
                                    If Not eq1600Flag Then jointIndex = jointIndex + 1
                                Case Root.ApplicationModeKeys.海外版
                                    jointIndex = jointIndex + 1
                            End Select
                        Next

                        ' The extra-unit line takes height only if at least one system in the
                        ' block needed it.
                        If eq1600_inuse Then _currentY += _normalFontHeight
                        jointIndex = beforeJointIndex
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then eq1600Flag = beforeEq1600Flag

                    ' Upper bound of the inclusive type loop: domestic walks 0 to 12 and overseas
                    ' 0 to 11. This order fixes the order of fitting lines in the table, branch
                    ' pipes first.
                    Dim ojb_array_length As Integer = 0
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            ojb_array_length = 12
                        Case Root.ApplicationModeKeys.海外版
                            ojb_array_length = 11
                    End Select
                    For i2 As Integer = 0 To ojb_array_length
                        ' The Select below sets cases 9, 10 and 12 only in domestic mode and case
                        ' 11 only overseas. A case reached in the other mode keeps None.
                        Dim objType As ObjectTypeKeys = ObjectTypeKeys.None
                        Select Case i2
                            Case 0
                                objType = ObjectTypeKeys.分岐菅
                            Case 1
                                objType = ObjectTypeKeys.ヘッダー
                            Case 2
                                objType = ObjectTypeKeys.電磁弁
                            Case 3
                                objType = ObjectTypeKeys.集合電磁弁
                            Case 4
                                objType = ObjectTypeKeys.ボールバルブ
                            Case 5
                                objType = ObjectTypeKeys.ガス管弁キット
                            Case 6
                                objType = ObjectTypeKeys.レデューサー
                            Case 7
                                objType = ObjectTypeKeys.EEEバルブ
                            Case 8
                                objType = ObjectTypeKeys.HRBox
                            Case 9
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    objType = ObjectTypeKeys.内蔵式洗浄レス配管キット
                                End If
                            Case 10
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    objType = ObjectTypeKeys.洗浄レス配管キット
                                End If
                            Case 11
                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                    objType = ObjectTypeKeys.汎用品番
                                End If
                            Case 12
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    objType = ObjectTypeKeys.安全しゃ断弁キット
                                End If
                        End Select
                        ' Reset for each type, so a ditto mark only ever repeats a category within
                        ' the same fitting type.
                        beforeName = ""
                        ' Every fitting of the block is checked once per type. Only those whose
                        ' key separates to the current type are listed on this pass, each on its
                        ' own line.
                        For Each jointInfo As KeyValuePair(Of Integer, UnitListItem) In jointManager.JointList
                            Dim jt As ObjectTypeKeys
                            Dim joi As Integer
                            ' Splits the combined key into the fitting type jt and the item id
                            ' joi.
                            jointManager.SeparateKey(jointInfo.Key, jt, joi)
                            If jt = objType Then
                                If Not getBlockSize Then
                                    Dim joint_category As String = jointInfo.Value.DivisionName
                                    Dim sjoint_modelname As String = jointInfo.Value.ModelName
                                    ' The symbol defaults to the raw id. For types whose
                                    ' fixed-data table contains the id, it becomes the item's
                                    ' IndexOf + 1, so IndexOf 4 prints 5. Overseas reducers and
                                    ' generic part numbers get an empty symbol.
                                    drawText = joi.ToString
                                    ' Any exception from the lookups is dropped, and the symbol
                                    ' keeps whatever text had been set before it.
                                    Try
                                        Select Case objType
                                            Case ObjectTypeKeys.分岐菅
                                                If FixedDatas.Branches.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.Branches(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.ヘッダー
                                                If FixedDatas.HeaderJoints.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.HeaderJoints(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.電磁弁
                                                If FixedDatas.SolenoidValves.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.SolenoidValves(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.集合電磁弁
                                                If FixedDatas.CompoundSolenoidValves.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.CompoundSolenoidValves(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            ' HR boxes use the table only when
                                            ' _root.HRBoxSupported; otherwise the raw id stays as
                                            ' the symbol.
                                            Case ObjectTypeKeys.HRBox
                                                If _root.HRBoxSupported AndAlso FixedDatas.HRBoxes.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.HRBoxes(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.ボールバルブ
                                                If FixedDatas.BallValves.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.BallValves(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.ガス管弁キット
                                                If FixedDatas.RAPValves.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.RAPValves(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.レデューサー
                                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                                    drawText = ""
                                                End If
                                            Case ObjectTypeKeys.EEEバルブ
                                                If FixedDatas.EEEValves.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.EEEValves(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.内蔵式洗浄レス配管キット, ObjectTypeKeys.洗浄レス配管キット
                                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso FixedDatas.CleanlessPipingKits.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.CleanlessPipingKits(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case ObjectTypeKeys.汎用品番
                                                drawText = ""
                                            Case ObjectTypeKeys.安全しゃ断弁キット
                                                If FixedDatas.SafetyShutoffValveKits.Contains(joi) Then
                                                    Dim itemNumber As Integer = FixedDatas.SafetyShutoffValveKits(joi).IndexOf + 1
                                                    drawText = itemNumber.ToString
                                                End If
                                            Case Else
                                        End Select
                                    Catch ex As Exception
                                    End Try

                                    _textSize = .MeasureString(drawText, _normalFont)
                                    .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.記号).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)

                                    '継手の図の幅を代入する変数
                                    Dim jointImage As Image = Nothing
                                    ' Icons are square, one line high less the top and bottom
                                    ' margins, and start one character width into the symbol
                                    ' column, on the same baseline as the symbol text.
                                    Dim jointSize As New SizeF(_normalFontHeight - _normalFontMarginTop * 2, _normalFontHeight - _normalFontMarginTop * 2)
                                    Dim jointStartPos As New PointF(selCols(JointTypeColumns.記号).Left + _normalFontWidth, _currentY + _normalFontMarginTop)
                                    Select Case objType
                                        Case ObjectTypeKeys.分岐菅
                                            ' Branch pipes use the tees icon when the linked fixed
                                            ' branch IsTees, and the side branch icon otherwise.
                                            If CType(jointInfo.Value.LinkObject, Lorvolin.FixedDataObjects.FixedBranch).IsTees Then
                                                jointImage = _root.ImageManager.GetImage("tees_top")
                                            Else
                                                jointImage = _root.ImageManager.GetImage("branch_left")
                                            End If
                                        ' Headers, compound solenoid valves and HR boxes get a
                                        ' double-width icon moved half a character left. The HR
                                        ' box is also cut to 80 % of the height.
                                        Case ObjectTypeKeys.ヘッダー
                                            jointImage = _root.ImageManager.GetImage("header_single")
                                            jointSize.Width = jointSize.Width * 2
                                            jointStartPos.X = jointStartPos.X - _normalFontWidth / 2
                                        Case ObjectTypeKeys.電磁弁
                                            jointImage = _root.ImageManager.GetImage("solenoid_valve")
                                        Case ObjectTypeKeys.集合電磁弁
                                            jointImage = _root.ImageManager.GetImage("compound_solenoid_valve")
                                            jointSize.Width = jointSize.Width * 2
                                            jointStartPos.X = jointStartPos.X - _normalFontWidth / 2
                                        Case ObjectTypeKeys.HRBox
                                            jointImage = Properties.Resources.toolbox_hrbox
                                            jointSize.Width = jointSize.Width * 2
                                            jointSize.Height = jointSize.Height * 0.8!
                                            jointStartPos.X = jointStartPos.X - _normalFontWidth / 2
                                        Case ObjectTypeKeys.ボールバルブ
                                            jointImage = _root.ImageManager.GetImage("ballvalve_h")
                                        Case ObjectTypeKeys.レデューサー
                                            jointImage = _root.ImageManager.GetImage("reducer_left")
                                        Case ObjectTypeKeys.EEEバルブ
                                            jointImage = _root.ImageManager.GetImage("eeevalve_h")
                                        Case ObjectTypeKeys.ガス管弁キット
                                            jointImage = _root.ImageManager.GetImage("rap_valve")
                                        Case ObjectTypeKeys.内蔵式洗浄レス配管キット, ObjectTypeKeys.洗浄レス配管キット
                                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                                jointImage = _root.ImageManager.GetImage("cleanless_pipingkit_left")
                                            End If
                                        Case ObjectTypeKeys.汎用品番
                                        Case ObjectTypeKeys.安全しゃ断弁キット
                                            jointImage = _root.ImageManager.GetImage("safety_shutoff_valve_kit")

                                    End Select
                                    ' The generic part number case sets no image, so its line has
                                    ' no icon.
                                    If Not jointImage Is Nothing Then
                                        .DrawImage(jointImage, jointStartPos.X, jointStartPos.Y, jointSize.Width, jointSize.Height)
                                    End If

                                    ' Category text starts half a character into its column.
                                    Dim xx As Single = selCols(JointTypeColumns.継手類種類).Left + _normalFontWidth / 2
                                    ' A new category prints its name. A repeat in domestic mode
                                    ' prints the ditto text centred under the centre of the
                                    ' previous name, while overseas prints the name again.
                                    ' Example: a name 60 wide and a ditto 10 wide move xx right by
                                    ' 30 − 5 = 25.
                                    If joint_category <> beforeName Then
                                        beforeName = joint_category
                                        drawText = joint_category
                                    Else
                                        Select Case _root.ApplicationMode
                                            Case Root.ApplicationModeKeys.国内
                                                _textSize = .MeasureString(beforeName, _normalFont)
                                                xx = xx + _textSize.Width / 2
                                                drawText = _root.TextManager.GetText(TextResourceKeys.Ditto)
                                                _textSize = .MeasureString(drawText, _normalFont)
                                                xx = xx - _textSize.Width / 2
                                            Case Root.ApplicationModeKeys.海外版
                                                beforeName = joint_category
                                                drawText = joint_category
                                        End Select
                                    End If
                                    .DrawString(drawText, _normalFont, Brushes.Black, xx, _currentY + _normalFontMarginTop)

                                    drawText = sjoint_modelname
                                    _textSize = e.Graphics.MeasureString(drawText, _normalFont)
                                    .DrawString(drawText, _normalFont, Brushes.Black, selCols(JointTypeColumns.品番).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                                    ' Count cells for this fitting are walked with the same index
                                    ' and toggle rules as the header, so each count lands under
                                    ' its system number.
                                    For i As Integer = 0 To 3
                                        If jointIndex > _usedTubingSystems.Count - 1 Then Exit For

                                        Dim ts1 As TubingSystem = _usedTubingSystems.Values(jointIndex)
                                        Dim jointCount As Integer = 0

                                        Select Case _root.ApplicationMode
                                            Case Root.ApplicationModeKeys.国内
                                                'UXEquipment1600ならこの接続系統の担当(上か下)を表示する
                                                If ts1.IsUXEquipment1600 Then
                                                    ' A 1600 system's first column reads
                                                    ' Eq1600JointList1 and its second column reads
                                                    ' Eq1600JointList2, each keyed by fitting key and
                                                    ' then system key. A fitting missing from that list
                                                    ' counts 0.
                                                    If Not eq1600Flag Then
                                                        If jointManager.Eq1600JointList1.ContainsKey(jointInfo.Key) Then jointCount = jointManager.Eq1600JointList1(jointInfo.Key)(ts1.Key)
                                                        eq1600Flag = True
                                                    Else
                                                        If jointManager.Eq1600JointList2.ContainsKey(jointInfo.Key) Then jointCount = jointManager.Eq1600JointList2(jointInfo.Key)(ts1.Key)
                                                        eq1600Flag = False
                                                    End If
                                                Else
                                                    ' Other systems read the count from the fitting's
                                                    ' item, by the system's key.
                                                    jointCount = jointInfo.Value(ts1.Key)
                                                End If
                                            Case Root.ApplicationModeKeys.海外版
                                                jointCount = jointInfo.Value(ts1.Key)
                                        End Select

                                        ' Overseas reducers never show a count.
                                        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso objType = ObjectTypeKeys.レデューサー Then
                                            jointCount = 0
                                        End If

                                        ' A zero count leaves the cell blank.
                                        If jointCount > 0 Then
                                            drawText = jointCount.ToString
                                        Else
                                            drawText = ""
                                        End If
                                        _textSize = .MeasureString(drawText, _normalFont)
                                        .DrawString(drawText, _normalFont, Brushes.Black, selCols(CType(JointTypeColumns._1 + i, JointTypeColumns)).Right - _textSize.Width - _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                                        Select Case _root.ApplicationMode
                                            Case Root.ApplicationModeKeys.国内
                                                '2個目の時には次に行かない
                                                If Not eq1600Flag Then jointIndex = jointIndex + 1
                                            Case Root.ApplicationModeKeys.海外版
                                                jointIndex = jointIndex + 1
                                        End Select
                                    Next

                                    ' Rewind so that the next fitting line starts again at the
                                    ' block's first column.
                                    jointIndex = beforeJointIndex
                                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then eq1600Flag = beforeEq1600Flag
                                End If
                                ' This advances even when only measuring. The measured height
                                ' therefore counts the two header lines, any extra-unit line, plus
                                ' one line per listed fitting.
                                _currentY += _normalFontHeight
                            End If
                        Next
                    Next

                    ' The block's bottom is wherever its last line ended.
                    _currentTableUnderLine = _currentY

                    '縦線を描く
                    If Not getBlockSize Then
                        ' Vertical borders: the category, part number and first count column lines
                        ' run the full height. The lines between count columns start one line
                        ' down, so the system-number caption spans all four.
                        .DrawLine(_linePen, selCols(JointTypeColumns.継手類種類).Left, _currentTableTopLine, selCols(JointTypeColumns.継手類種類).Left, _currentTableUnderLine)
                        .DrawLine(_linePen, selCols(JointTypeColumns.品番).Left, _currentTableTopLine, selCols(JointTypeColumns.品番).Left, _currentTableUnderLine)
                        .DrawLine(_linePen, selCols(JointTypeColumns._1).Left, _currentTableTopLine, selCols(JointTypeColumns._1).Left, _currentTableUnderLine)

                        For i As Integer = 0 To 2
                            .DrawLine(_linePen, selCols(CType(JointTypeColumns._2 + i, JointTypeColumns)).Left, _currentTableTopLine + _normalFontHeight, selCols(CType(JointTypeColumns._2 + i, JointTypeColumns)).Left, _currentTableUnderLine)
                        Next

                        ' Outer frame of the block, from its top line to its bottom line across
                        ' the info area.
                        .DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                        'レイアウト後の欄の下線にあたる部分
                    End If
                    ' The next block, or the caller, continues from this block's bottom.
                    _currentY = _currentTableUnderLine

                    ' jointIndex was rewound to the block's first index, so this moves on four
                    ' systems, one per column.
                    jointIndex = jointIndex + 4

                    ' With a 1600 system present, columns and systems no longer match one to one,
                    ' so the index and flag recorded while walking the block replace the +4. A
                    ' 1600 system whose ① column fell in column 4 thus starts the next block with
                    ' its ② column.
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        If eq1600PipeIncluded Then
                            jointIndex = settedEq1600Flag
                            eq1600Flag = settedEq1600Sign
                        End If
                    End If
                Next
            End With
            Dim retValue As Single = _currentTableUnderLine

            ' For a measuring call, put back the positions saved at the start, while still
            ' returning the bottom that was reached.
            If getBlockSize Then
                _currentY = stBaseY
                _currentTableTopLine = stTopLine
                _currentTableUnderLine = stUnderLine
            End If
            Return retValue
        End Function
    End Class
End Namespace
