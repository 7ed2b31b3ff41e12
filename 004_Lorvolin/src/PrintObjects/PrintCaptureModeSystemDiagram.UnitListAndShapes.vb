' Lays out the printed system diagram's unit list and prepares the captured drawing's shapes for
' printing. SetUnitList draws the equipment table in blocks of four tubing-system columns. With
' getBlockSize it only measures those blocks, then restores the layout cursors, and in both cases
' it returns the Y of the last block's bottom line. It reads and moves the shared cursors
' _currentY, _currentTableTopLine and _currentTableUnderLine, so callers that place later content
' depend on the order of these calls. InitShapes copies shapes on selected layers into the print
' collection, shifted so the print range sits at a fixed origin. DeviceSetClip applies the same
' shift to clip the device to that range.
Option Infer On

Imports System.Drawing
Imports System.Drawing.Printing
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Belnedex.DrawingObjects


Namespace PrintObjects
    Partial Public Class PrintCaptureModeSystemDiagram
        Inherits PrintDocumentBase

#Region "サイズ、座標用フィールド変数"

#End Region

        'ユニットリストの最大行数（下部に誘導管表記がある系統により可変）

        Private Class PowerSupplyWiringItem
            ''' <summary>
            ''' A record for one code that holds a minimum width and six width slots, all as strings
            ''' rather than numbers.
            ''' </summary>
            Public Code As String = ""
            Public MinWidth As String = ""
            ''' <summary>
            ''' Width(5) declares six elements, indexes 0 to 5, which matches the constructor's loop
            ''' bounds.
            ''' </summary>
            Public Width(5) As String

            ''' <summary>
            ''' Sets every slot, including MinWidth, to the full-width dash "－", so an unfilled slot
            ''' prints as a dash and never as an empty string.
            ''' </summary>
            Public Sub New(ByVal codeValue As String)
                Me.Code = codeValue
                Me.MinWidth = "－"
                For i As Integer = 0 To 5
                    Me.Width(i) = "－"
                Next
            End Sub

        End Class

#Region "ユニットリストサイズ、位置定義"

        ''' <summary>
        ''' Builds the unit list as _rowCount stacked blocks. Each block has a two-line header, then
        ''' one line per distinct unit model used by up to four tubing-system columns, and each cell
        ''' gives the count of that model in that system. When getBlockSize is True, nothing is
        ''' drawn, but every row still advances the cursors so the height can be measured.
        ''' </summary>
        Private Function SetUnitList(ByVal e As PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
            '画面データだけ
            Dim saveUnderLine As Single = Me._currentY
            ' These snapshots are restored at the end only in measuring mode, so a measuring call
            ' leaves the layout cursors where it found them.
            Dim saveTableUnderLine As Single = Me._currentTableUnderLine
            Dim saveTableTopLine As Single = Me._currentTableTopLine

            '■部門名
            Dim categoryName As String = ""

            'ユニットリストは固定でよい
            Dim columnInfoList As SortedList(Of UnitListColumns, ColumnInfo)

            ' This flag is True only in domestic mode when any used system is a 1600 system. It
            ' later decides whether a block advances by the header's column walk instead of by a
            ' flat four.
            Dim isLabelPrint As Boolean = False
            For Each keyValue As KeyValuePair(Of Integer, TubingSystem) In Me._usedTubingSystems
                If (Me._root.ApplicationMode = Root.ApplicationModeKeys.国内) = False Then Continue For
                If keyValue.Value.IsUXEquipment1600 = True Then
                    isLabelPrint = True
                    Exit For
                End If
            Next

            Dim g As Graphics = e.Graphics

            ' indexCount is the position in _usedTubingSystems of the system shown in the current
            ' column. isEquipmentCount being True means the next column for a 1600 system is its
            ' second half ②.
            Dim indexCount As Integer = 0
            Dim isEquipmentCount As Boolean = False

            ' Leaves a half-line gap above the first block only. Later blocks start exactly at the
            ' previous block's bottom line.
            Me._currentTableUnderLine += Me._normalFontHeight / 2

            columnInfoList = New SortedList(Of UnitListColumns, PrintDocumentBase.ColumnInfo)
            Dim currentColumn As ColumnInfo
            ' The widths are 40% for type, 30% for part number and four columns of 7.5%, which
            ' together fill _infoArea exactly. For a width of 800 that gives 320, 240 and 60 each.
            currentColumn = New ColumnInfo(Me._infoArea.Left, Me._infoArea.Width * 0.4F)
            columnInfoList.Add(UnitListColumns.タイプ, currentColumn)
            currentColumn = New ColumnInfo(currentColumn.Left + currentColumn.Width, Me._infoArea.Width * 0.3F)
            columnInfoList.Add(UnitListColumns.品番, currentColumn)
            currentColumn = New ColumnInfo(currentColumn.Left + currentColumn.Width, Me._infoArea.Width * 0.075F)
            columnInfoList.Add(UnitListColumns._1, currentColumn)
            currentColumn = New ColumnInfo(currentColumn.Left + currentColumn.Width, Me._infoArea.Width * 0.075F)
            columnInfoList.Add(UnitListColumns._2, currentColumn)
            currentColumn = New ColumnInfo(currentColumn.Left + currentColumn.Width, Me._infoArea.Width * 0.075F)
            columnInfoList.Add(UnitListColumns._3, currentColumn)
            currentColumn = New ColumnInfo(currentColumn.Left + currentColumn.Width, Me._infoArea.Width * 0.075F)
            columnInfoList.Add(UnitListColumns._4, currentColumn)
            ' Each pass draws one block. The two snapshots let every walk over the four columns in
            ' this block restart from the same system and the same ①/② state.
            For j As Integer = 1 To Me._rowCount
                Dim currentIndex As Integer = indexCount
                Dim currentIsEquipment As Boolean = isEquipmentCount
                Dim tempIndex As Integer = 0
                Dim tempIs1600 As Boolean = False

                ' The block's top is the previous block's bottom, so the rectangles share edges.
                Me._currentTableTopLine = Me._currentTableUnderLine


                If getBlockSize = False Then
                    '系統列ヘッダ
                    Dim str As String = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 30) '"タイプ／番号"
                    Me._textSize = g.MeasureString(str, Me._normalFont)
                    ' The type and part-number captions are offset by half a line so they sit
                    ' centred across both header lines.
                    g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns.タイプ).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontMarginTop)
                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 31) '"品番"
                    Me._textSize = g.MeasureString(str, Me._normalFont)
                    g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns.品番).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight / 2 + Me._normalFontMarginTop)
                    str = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 32) '"系統"
                    Me._textSize = g.MeasureString(str, Me._normalFont)
                    ' The "system" caption is centred over the combined width of the four system
                    ' columns on the first header line. The numbers go on the second line below
                    ' it.
                    g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns._1).Left + (columnInfoList(UnitListColumns._1).Width * 4 - Me._textSize.Width) / 2, Me._currentTableTopLine + Me._normalFontMarginTop)

                    ' Walks the four columns. A domestic 1600 system takes two columns, ① then ②,
                    ' and the index advances only after ②. Example with systems A, 1600 system B
                    ' and C: the columns show A, B①, B②, C, and indexCount ends at 3.
                    For i As Integer = 0 To 3
                        If indexCount > Me._usedTubingSystems.Count - 1 Then Exit For
                        Dim usedTubingSystem As TubingSystem = Me._usedTubingSystems.Values(indexCount)

                        ' The label comes from the system's position in its owner collection, not
                        ' its position in _usedTubingSystems, and is padded to two digits. For
                        ' example, position 4 prints "[05]".
                        str = "[" & (usedTubingSystem.OwnerCollection.IndexOf(usedTubingSystem) + 1).ToString("00") & "]"
                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            If usedTubingSystem.IsUXEquipment1600 = True Then
                                If isEquipmentCount = False Then
                                    str = str & "①"
                                    isEquipmentCount = True
                                Else
                                    str = str & "②"
                                    isEquipmentCount = False
                                End If
                            End If
                        End If
                        Me._textSize = g.MeasureString(str, Me._normalFont)
                        '系統ヘッダを描画
                        g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns._1 + i).Center - Me._textSize.Width / 2, Me._currentTableTopLine + Me._normalFontHeight + Me._normalFontMarginTop)

                        ' In overseas mode every column advances to the next system. In domestic
                        ' mode the index holds while isEquipmentCount is True, so the second
                        ' column repeats the same 1600 system.
                        Select Case Me._root.ApplicationMode
                            Case Root.ApplicationModeKeys.国内
                                '1600拡張系統の表記は最後
                                If isEquipmentCount = False Then
                                    indexCount += 1
                                End If
                            Case Root.ApplicationModeKeys.海外版
                                indexCount += 1
                        End Select

                    Next

                    '国内の場合1600拡張分の配管処理
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' Keeps where the header walk stopped, which accounts for 1600 systems
                        ' taking two columns. The block advance at the end uses it instead of a
                        ' flat +4.
                        If isLabelPrint = True Then
                            tempIndex = indexCount
                            tempIs1600 = isEquipmentCount
                        End If
                        isEquipmentCount = currentIsEquipment
                    End If

                    ' Rewinds so that the unit collection and the row counts walk the same four
                    ' columns the header did.
                    indexCount = currentIndex

                    ' This rule separates the spanning "system" caption from the per-column
                    ' numbers. It starts at the first system column, leaving the type and
                    ' part-number cells undivided.
                    g.DrawLine(Me._linePen, columnInfoList(UnitListColumns._1).Left, Me._currentTableTopLine + Me._normalFontHeight, Me._infoArea.Right, Me._currentTableTopLine + Me._normalFontHeight)


                    ' The full-width rule under the two header lines marks where the unit rows
                    ' begin.
                    g.DrawLine(Me._linePen, Me._infoArea.Left, Me._currentTableTopLine + Me._normalFontHeight * 2, Me._infoArea.Right, Me._currentTableTopLine + Me._normalFontHeight * 2)


                End If
                ' Unit rows start two lines below the block top, whether or not the header was
                ' drawn.
                Me._currentY = Me._currentTableTopLine + Me._normalFontHeight * 2
                ' Gathers each distinct master model used by this block's systems. The integer
                ' keys set the row order: outdoor units use their Key, indoor units use
                ' CategoryKey*10000+Key, and ice storage units use 5000+Key.
                Dim usedUnits As New SortedList(Of Integer, Object)

                For i As Integer = 0 To 3
                    If indexCount > Me._usedTubingSystems.Count - 1 Then Exit For

                    Dim usedTubingSystem As TubingSystem = Me._usedTubingSystems.Values(indexCount)

                    Dim ou As OutdoorUnit
                    For Each ou In usedTubingSystem.OutdoorUnits
                        If ou.Master IsNot Nothing Then
                            ' The same master is listed once even if several systems use it. A
                            ' different master whose key is already taken is not added, which also
                            ' keeps Add from failing on a duplicate key.
                            If usedUnits.ContainsValue(ou.Master) = False AndAlso usedUnits.ContainsKey(ou.Master.Key) = False Then
                                usedUnits.Add(ou.Master.Key, ou.Master)
                            End If
                        End If
                    Next

                    Dim iu As IndoorUnit
                    For Each iu In usedTubingSystem.IndoorUnits
                        If iu.Master IsNot Nothing Then
                            ' For example, an indoor master with CategoryKey 2 and Key 15 gets key
                            ' 20015, so indoor rows are grouped by category and ordered by key
                            ' within it.
                            If usedUnits.ContainsValue(iu.Master) = False AndAlso usedUnits.ContainsKey(iu.Master.Division.CategoryKey * 10000 + iu.Master.Key) = False Then
                                usedUnits.Add(iu.Master.Division.CategoryKey * 10000 + iu.Master.Key, iu.Master)
                            End If
                        End If
                    Next

                    Dim it As IceThermalStorageUnit
                    For Each it In usedTubingSystem.IceThermalStorageUnits
                        If it.Master IsNot Nothing Then
                            ' For example, an ice storage master with Key 3 gets key 5003.
                            If usedUnits.ContainsValue(it.Master) = False AndAlso usedUnits.ContainsKey(5000 + it.Master.Key) = False Then
                                usedUnits.Add(5000 + it.Master.Key, it.Master)
                            End If
                        End If
                    Next

                    ' The ①/② toggle follows the header walk exactly, so this pass visits the same
                    ' systems column by column.
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso usedTubingSystem.IsUXEquipment1600 = True Then
                        If isEquipmentCount = False Then
                            isEquipmentCount = True
                        Else
                            isEquipmentCount = False
                        End If
                    End If

                    Select Case Me._root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            '1600拡張系統の表記は最後
                            If isEquipmentCount = False Then
                                indexCount += 1
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            indexCount += 1
                    End Select

                Next

                '国内の場合は1600拡張の室外機をのぞく
                '一旦元に整数を戻して、トップの系統から室外機を描く
                indexCount = currentIndex
                ' Puts the ①/② state back to the block's starting value so that each row's count
                ' walk lines up with the header.
                If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    isEquipmentCount = currentIsEquipment
                End If

                ' Resets per block, so the first row of every block prints its full category name.
                categoryName = ""
                For Each usedUnit As Object In usedUnits.Values
                    If getBlockSize = False Then
                        '品名と品番と系統を印字
                        If TypeOf (usedUnit) Is FixedOutdoorUnit Then
                            ' Outdoor row: draws the category name in the type column, the model
                            ' name in the part-number column, and a count per system column.
                            Dim unitDrawLeft As Single = columnInfoList(UnitListColumns.タイプ).Left + Me._normalFontWidth / 2
                            Dim str As String = Me._root.TextManager.GetText(TextResourceKeys.オブジェクト_室外機) '"室外機"
                            ' In domestic mode, a category equal to the row above is printed as
                            ' the ditto mark. In overseas mode the full name is printed again,
                            ' because reassigning categoryName to the same text changes nothing.
                            If str <> categoryName Then
                                categoryName = str
                            Else
                                Select Case Me._root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        Me._textSize = g.MeasureString(categoryName, Me._normalFont)
                                        ' Centres the ditto mark under where the category name's
                                        ' centre would be. For example, a name 60 wide and a ditto
                                        ' mark 12 wide move the start right by 30 - 6 = 24.
                                        unitDrawLeft += Me._textSize.Width / 2
                                        str = Me._root.TextManager.GetText(TextResourceKeys.Ditto) '"〃"
                                        Me._textSize = g.MeasureString(str, Me._normalFont)
                                        unitDrawLeft -= Me._textSize.Width / 2
                                    Case Root.ApplicationModeKeys.海外版
                                        categoryName = str
                                End Select
                            End If
                            g.DrawString(str, Me._normalFont, Brushes.Black, unitDrawLeft, Me._currentY + Me._normalFontMarginTop)

                            str = CType(usedUnit, FixedOutdoorUnit).ModelName
                            Me._textSize = g.MeasureString(str, Me._normalFont)
                            g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns.品番).Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)

                            ' Counts per column use reference identity between each unit's Master
                            ' and this row's model, so only that exact master object counts.
                            For i As Integer = 0 To 3
                                If indexCount > Me._usedTubingSystems.Count - 1 Then Exit For
                                Dim usedTubingSystem As TubingSystem = Me._usedTubingSystems.Values(indexCount)

                                Dim unitCount As Integer = 0
                                Dim ou As OutdoorUnit
                                For Each ou In usedTubingSystem.OutdoorUnits
                                    Select Case Me._root.ApplicationMode
                                        Case Root.ApplicationModeKeys.国内
                                            If usedTubingSystem.IsUXEquipment1600 = True Then
                                                If isEquipmentCount = False Then
                                                    ' For a domestic 1600 system, column ① counts only
                                                    ' outdoor units in Eq1600Ous1 and column ② counts
                                                    ' only the rest. Which half applies is read before
                                                    ' the toggle below flips it.
                                                    If CObj(ou.Master) Is CObj(usedUnit) AndAlso usedTubingSystem.Eq1600Ous1.Contains(ou) = True Then
                                                        unitCount += 1
                                                    End If
                                                Else
                                                    If CObj(ou.Master) Is CObj(usedUnit) AndAlso usedTubingSystem.Eq1600Ous1.Contains(ou) = False Then
                                                        unitCount += 1
                                                    End If
                                                End If
                                            Else
                                                If CObj(ou.Master) Is CObj(usedUnit) Then
                                                    unitCount += 1
                                                End If
                                            End If
                                        Case Root.ApplicationModeKeys.海外版
                                            If CObj(ou.Master) Is CObj(usedUnit) Then
                                                unitCount += 1
                                            End If
                                    End Select
                                Next

                                ' A zero count leaves the cell blank rather than printing 0.
                                If unitCount > 0 Then
                                    str = unitCount.ToString
                                    Me._textSize = g.MeasureString(str, Me._normalFont)
                                    ' Right-aligns the count with a half-character inset from the
                                    ' column's right edge.
                                    g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns._1 + i).Right - Me._textSize.Width - Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)
                                End If

                                ' The toggle comes after counting here, unlike the indoor and ice
                                ' storage branches, where it comes before the count is drawn. Both
                                ' orders test the same ①/② state.
                                If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso usedTubingSystem.IsUXEquipment1600 = True Then
                                    If isEquipmentCount = False Then
                                        isEquipmentCount = True
                                    Else
                                        isEquipmentCount = False
                                    End If
                                End If

                                Select Case Me._root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        '1600拡張系統の表記は最後
                                        If isEquipmentCount = False Then
                                            indexCount += 1
                                        End If
                                    Case Root.ApplicationModeKeys.海外版
                                        indexCount += 1
                                End Select

                            Next

                            ' Rewinds to the block's first column so the next row walks the same
                            ' systems.
                            indexCount = currentIndex
                            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                isEquipmentCount = currentIsEquipment
                            End If

                        ElseIf TypeOf (usedUnit) Is FixedIndoorUnit Then
                            Dim drawX_Unit As Single = columnInfoList(UnitListColumns.タイプ).Left + Me._normalFontWidth / 2
                            Dim fiu As FixedIndoorUnit = DirectCast(usedUnit, FixedIndoorUnit)

                            ' The category text comes from the unit's division, so indoor models
                            ' from different divisions each print their own name before any ditto
                            ' mark appears.
                            Dim str As String = fiu.Division.ShortDivisionName '"室内機"

                            If str <> categoryName Then
                                categoryName = str
                            Else
                                Select Case Me._root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        Me._textSize = g.MeasureString(categoryName, Me._normalFont)
                                        drawX_Unit += Me._textSize.Width / 2
                                        str = Me._root.TextManager.GetText(TextResourceKeys.Ditto) '"〃"
                                        Me._textSize = g.MeasureString(str, Me._normalFont)
                                        drawX_Unit -= Me._textSize.Width / 2
                                    Case Root.ApplicationModeKeys.海外版
                                        categoryName = str
                                End Select
                            End If
                            g.DrawString(str, Me._normalFont, Brushes.Black, drawX_Unit, Me._currentY + Me._normalFontMarginTop)

                            '品番を印字
                            str = fiu.ModelName
                            Me._textSize = g.MeasureString(str, Me._normalFont)
                            g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns.品番).Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)

                            For i As Integer = 0 To 3
                                If indexCount > Me._usedTubingSystems.Count - 1 Then Exit For
                                Dim usedTubingSystem As TubingSystem = Me._usedTubingSystems.Values(indexCount)

                                Dim unitCount As Integer = 0
                                Dim iu As IndoorUnit
                                For Each iu In usedTubingSystem.IndoorUnits
                                    If CObj(iu.Master) Is CObj(usedUnit) Then
                                        unitCount += 1
                                    End If
                                Next

                                ' For a domestic 1600 system, indoor units are counted only in
                                ' column ①. In column ② the count is cleared and the toggle flips
                                ' back.
                                If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso usedTubingSystem.IsUXEquipment1600 = True Then
                                    If isEquipmentCount = False Then
                                        isEquipmentCount = True
                                    Else
                                        unitCount = 0
                                        isEquipmentCount = False
                                    End If
                                End If

                                If unitCount > 0 Then
                                    str = unitCount.ToString
                                    Me._textSize = g.MeasureString(str, Me._normalFont)
                                    g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns._1 + i).Right - Me._textSize.Width - Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)
                                End If

                                Select Case Me._root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        '1600拡張系統の表記は最後
                                        If isEquipmentCount = False Then
                                            indexCount += 1
                                        End If
                                    Case Root.ApplicationModeKeys.海外版
                                        indexCount += 1
                                End Select
                            Next

                            indexCount = currentIndex
                            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                isEquipmentCount = currentIsEquipment
                            End If

                        ElseIf TypeOf (usedUnit) Is FixedIceThermalStorageUnit Then
                            ' Ice storage row: it uses the same layout and ditto logic as the
                            ' other two kinds.
                            Dim drawX_Unit As Single = columnInfoList(UnitListColumns.タイプ).Left + Me._normalFontWidth / 2

                            Dim str As String = Me._root.TextManager.GetText(TextResourceKeys.オブジェクト_蓄熱槽) '"蓄熱槽"

                            If str <> categoryName Then
                                categoryName = str
                            Else
                                Select Case Me._root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        Me._textSize = g.MeasureString(categoryName, Me._normalFont)
                                        drawX_Unit += Me._textSize.Width / 2
                                        str = Me._root.TextManager.GetText(TextResourceKeys.Ditto) '"〃"
                                        Me._textSize = g.MeasureString(str, Me._normalFont)
                                        drawX_Unit -= Me._textSize.Width / 2
                                    Case Root.ApplicationModeKeys.海外版
                                        categoryName = str
                                End Select
                            End If
                            g.DrawString(str, Me._normalFont, Brushes.Black, drawX_Unit, Me._currentY + Me._normalFontMarginTop)

                            str = CType(usedUnit, FixedIceThermalStorageUnit).ModelName
                            Me._textSize = g.MeasureString(str, Me._normalFont)
                            g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns.品番).Left + Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)

                            For i As Integer = 0 To 3
                                If indexCount > Me._usedTubingSystems.Count - 1 Then Exit For
                                Dim usedTubingSystem As TubingSystem = Me._usedTubingSystems.Values(indexCount)

                                Dim unitCount As Integer = 0
                                Dim iu As IceThermalStorageUnit
                                For Each iu In usedTubingSystem.IceThermalStorageUnits
                                    If CObj(iu.Master) Is CObj(usedUnit) Then
                                        unitCount += 1
                                    End If
                                Next

                                If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso usedTubingSystem.IsUXEquipment1600 = True Then
                                    If isEquipmentCount = False Then
                                        isEquipmentCount = True
                                    Else
                                        ' Like indoor units, counted only under ①.
                                        unitCount = 0
                                        isEquipmentCount = False
                                    End If
                                End If

                                If unitCount > 0 Then
                                    str = unitCount.ToString
                                    Me._textSize = g.MeasureString(str, Me._normalFont)
                                    g.DrawString(str, Me._normalFont, Brushes.Black, columnInfoList(UnitListColumns._1 + i).Right - Me._textSize.Width - Me._normalFontWidth / 2, Me._currentY + Me._normalFontMarginTop)
                                End If

                                Select Case Me._root.ApplicationMode
                                    Case Root.ApplicationModeKeys.国内
                                        '1600拡張系統の表記は最後
                                        If isEquipmentCount = False Then
                                            indexCount += 1
                                        End If
                                    Case Root.ApplicationModeKeys.海外版
                                        indexCount += 1
                                End Select
                            Next

                            indexCount = currentIndex
                            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                isEquipmentCount = currentIsEquipment
                            End If

                        End If
                    End If
                    ' Every unit row advances by one line even in measuring mode, so the measured
                    ' height matches the drawn one.
                    Me._currentY += Me._normalFontHeight
                Next

                Me._currentTableUnderLine = Me._currentY
                If getBlockSize = False Then
                    ' The two vertical rules at the part-number and first system column run the
                    ' full block height, through both header lines.
                    g.DrawLine(Me._linePen, columnInfoList(UnitListColumns.品番).Left, Me._currentTableTopLine, columnInfoList(UnitListColumns.品番).Left, Me._currentTableUnderLine)
                    g.DrawLine(Me._linePen, columnInfoList(UnitListColumns._1).Left, Me._currentTableTopLine, columnInfoList(UnitListColumns._1).Left, Me._currentTableUnderLine)
                    For i As Integer = 0 To 2
                        ' The rules between system columns start one line down, below the spanning
                        ' "system" caption, so that caption reads as one merged cell.
                        g.DrawLine(Me._linePen, columnInfoList(UnitListColumns._1 + 1 + i).Left, Me._currentTableTopLine + Me._normalFontHeight, columnInfoList(UnitListColumns._1 + 1 + i).Left, Me._currentTableUnderLine)
                    Next

                    ' Outlines the whole block from its top line to the last unit row.
                    g.DrawRectangle(Me._linePen, Me._infoArea.Left, Me._currentTableTopLine, Me._infoArea.Width, Me._currentTableUnderLine - Me._currentTableTopLine)

                End If
                Me._currentY = Me._currentTableUnderLine

                ' This plain four-column advance stays in effect unless the domestic 1600 case
                ' below replaces it.
                indexCount += 4

                If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    If isLabelPrint = True Then
                        ' Uses the position and ①/② state where the header walk stopped. A 1600
                        ' system split across ① and ② therefore moves the next block's start by
                        ' the columns actually used, not by four systems.
                        indexCount = tempIndex
                        isEquipmentCount = tempIs1600
                    End If
                End If

            Next

            g = Nothing

            ' This is the absolute Y of the last block's bottom line, not a height measured from
            ' the start.
            Dim printHeight As Single = Me._currentTableUnderLine

            ' Measuring mode restores all three cursors, so a later drawing call starts from the
            ' same place.
            If getBlockSize = True Then
                '仮描画
                Me._currentY = saveUnderLine
                Me._currentTableTopLine = saveTableTopLine
                Me._currentTableUnderLine = saveTableUnderLine
            End If

            Return printHeight

        End Function

#End Region

#Region "図描画画面とプレビュー描画処理"

        ''' <summary>
        ''' Clips the device to the print range after the same shift InitShapes applies, so the clip
        ''' lines up with the moved shapes. The rectangle is converted to device coordinates before
        ''' SetClip.
        ''' </summary>
        Private Sub DeviceSetClip(ByVal args As SdoShapeDrawArgs, ByVal range As SdoRectRegion, ByVal offsetY As Double)
            Dim isrr As SdoRectRegion = range
            Dim srrHome As New SdoPoint(0, 0)
            srrHome.X = -isrr.X1
            ' The shift puts the range's left edge at X 0 and its Y2 edge at _drawSize.Height -
            ' offsetY. For example, X1=100, Y2=800, height 1000 and offsetY 50 give an offset of
            ' (-100, 150).
            srrHome.Y = Me._drawSize.Height - isrr.Y2 - offsetY

            Dim rect As New RectangleF(CSng(isrr.X1), CSng(isrr.Y1), _
                                        CSng(isrr.Width), CSng(isrr.Height))
            rect.Offset(CSng(srrHome.X), CSng(srrHome.Y))
            rect = args.Device.GetDeviceRectangle(rect.Left, rect.Top, rect.Right, rect.Bottom)
            args.Device.Graph.SetClip(rect)

        End Sub

        ''' <summary>
        ''' Copies shapes from sourceShapes into shapes, keeping only the listed layers and moving
        ''' them by the range offset. Group members are flattened into independent shapes.
        ''' Information shapes are rebuilt as floor-name labels in the all-floors page mode and
        ''' dropped otherwise. Text shapes and floor labels are then sent to the back.
        ''' </summary>
        Public Sub InitShapes(ByVal shapes As SdoShapeCollection, ByVal sourceShapes As SdoShapeCollection, ByVal range As SdoRectRegion, ByVal offsetY As Double, ByVal floor As Floor)

#Region "レイヤーKey"
            '残すべきShapeのレイヤー
            Dim layers As New List(Of PpgGlobalModule.ReservedLayerKeys)
            ' A source shape is copied only if its layer is in this list. Children of a listed
            ' group are taken whatever their own layer is.
            layers.Add(PpgGlobalModule.ReservedLayerKeys.Unit)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.UnitComment)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.Information)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.FreeText)

            layers.Add(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.TubingLength)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.Accessories)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.Branch)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.RefrigerantInformation)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.TubeAccessories)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.DrawingSchematicBalanceTube)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.FreeText_RefrigerantTubing)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBalanceTube)
            layers.Add(PpgGlobalModule.ReservedLayerKeys.BranchInfomation)

            layers.Add(PpgGlobalModule.ReservedLayerKeys.PrintRange)

            ' Background picture and CAD layers are included only when background printing is on.
            If Me._printBackGroundImage Then
                layers.Add(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundPicture)
                layers.Add(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBackgroundCAD)
            End If

#End Region

            ' This is the same offset calculation as DeviceSetClip, so the shapes and the clip
            ' stay aligned.
            Dim isrr As SdoRectRegion = range
            Dim srrHome As New SdoPoint(0, 0)
            srrHome.X = -isrr.X1
            srrHome.Y = Me._drawSize.Height - isrr.Y2 - offsetY

            '文字の塗りつぶし等の設定を行うためのshapeを別途新規取得
            'ページを生成する場合はこのShapeは親になるPageオブジェクトとコレクションを指定する必要がある
            Dim metrix As New SdoShapeList
            ' The temporary page and collection hold detached copies of group children. They do
            ' not become part of the output until they are imported into shapes below.
            Dim newPage As New SdoPage(Me._root.MainWindow.SdoWrapper.Sdo)
            Dim newShapes As New SdoShapeCollection(newPage)

            'コピーのparentが存在する場合自動でaddされてしまうので、印刷対象となる親をあらかじめaddしておく必要あり
            'GroupShapeの子であれば、その場でコピーしない
            Dim importedShapes As New Dictionary(Of Integer, SdoShape)

            Dim sds As SdoShape
            For Each sds In sourceShapes
                '描画するレイヤーに属するshapeならば
                If layers.Contains(sds.LayerKey) Then
                    ' A group itself is not copied. Each of its children that exists in
                    ' sourceShapes is copied once, keyed by the child's key, even when it belongs
                    ' to more than one listed group.
                    If sds.ShapeType = SdoShapeTypes.グループ Then
                        '■グループなら子を調べる
                        Dim sdg As SdoGroupShape = CType(sds, SdoGroupShape)
                        For Each childKey As Integer In sdg.ChildShapeKeys
                            If sourceShapes.Contains(childKey) = True Then
                                '子shapeがsourceshapeに存在するなら、子shapeの実体を取得し
                                If importedShapes.ContainsKey(childKey) = False Then
                                    Dim sd As SdoShape = sourceShapes(childKey)
                                    ' The copy keeps the child's key and layer, then takes its
                                    ' content through Import.
                                    Dim newShape As SdoShape = newShapes.Add(sd.ShapeType, sd.Key, sd.LayerKey)
                                    newShape.Import(sd)
                                    ' Clearing the parent makes each child a standalone shape when
                                    ' it is imported into the print collection.
                                    newShape.ParentShape = Nothing
                                    newShape.ParentShapeKey = -1
                                    importedShapes.Add(childKey, newShape)
                                End If
                            End If
                        Next
                    Else
                        ' Only parentless shapes are taken directly. Shapes inside groups arrive
                        ' through their group's branch above.
                        If sds.ParentShape Is Nothing = True Then
                            importedShapes.Add(sds.Key, sds)
                        End If
                    End If
                End If
            Next


            'それ以下のshapeをコピーする
            For Each keyValue As SdoShape In importedShapes.Values

                ' In the all-floors page mode, each Information shape is replaced by a new text
                ' shape at its X1/Y2 corner that shows the floor's name.
                If Me._pageMode = CaptureModeDiagramPageSettings.AllFloors AndAlso keyValue.LayerKey = ReservedLayerKeys.Information Then
                    'フロアを表す情報shapeは作り変える
                    Dim sdo As SdoTextShape = shapes.AddText(keyValue.RectRegion.X1, keyValue.RectRegion.Y2, _
                                                     floor.FloorName, ReservedLayerKeys.None)
                    sdo.Pin = New SdoPoint(sdo.Pin.X, sdo.Pin.Y)
                    sdo.PinType = SdoShapePinTypes.LeftBottom '左下基準
                    sdo.TextFontName = Me._root.RootRunArgs.InformationFontName
                    ' The text height is 1% of the drawing height. For example, 2000 gives 20.
                    sdo.TextFontHeight = CShort(Me._drawSize.Height / 100) '描画文字高さ
                    sdo.TextColor = Color.Black
                    sdo.FillColor = PpgGlobalModule.SpgDrawingConfig.PaperColor
                    sdo.FillDraw = True
                    sdo.LineColor = Color.Black
                    sdo.LineDraw = True
                    sdo.LayerKey = PpgGlobalModule.ReservedLayerKeys.Information '図中の情報
                    sdo.MoveOffset(srrHome.X, srrHome.Y)
                    sdo.Refresh() '更新
                    metrix.Add(sdo)
                    Continue For
                End If


                ' Information shapes reach this point only when the page mode is not all-floors,
                ' so in that mode they are left out of the print.
                If keyValue.LayerKey <> ReservedLayerKeys.Information Then
                    ' The key and layer passed as -1 are then overwritten by Import from the
                    ' source shape.
                    Dim sdo As SdoShape = shapes.Add(keyValue.ShapeType, -1, -1)
                    sdo.Import(keyValue)

                    sdo.MoveOffset(srrHome.X, srrHome.Y)
                    sdo.Refresh() 'コピーしてからだと軌跡が描かれないとき無情報

                    '簡易メトリクス
                    If sdo.ShapeType = SdoShapeTypes.テキスト Then
                        metrix.Add(sdo)
                    End If

                End If

            Next

            '簡易メトリクスを最背面に移動して、文字を可読性のあるものに
            For Each sdo As SdoShape In metrix
                ' Each send-to-back puts a shape behind all others, including labels already sent
                ' back, so the last shape in metrix ends up rearmost.
                sdo.ZOrder(SdoShapeZOrderConstants.sdoSendToBack)
            Next


        End Sub

#End Region

    End Class
End Namespace
