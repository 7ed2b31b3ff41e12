' Prints the refrigerant tubing length check sheet as one or more stacked tables, each showing up
' to four tubing-system columns beside a label column. The same function also works as a measuring
' pass: when getBlockSize is True it walks the same layout without drawing, then restores the
' shared cursor fields so the caller can learn the block height first. Each table makes three
' passes over the same slice of _usedTubingSystems: header, collecting item types, and one pass
' per item type. A system with IsUXEquipment1600 takes two adjacent columns, which changes how far
' the system index moves per table.
Option Strict Off
Imports PpgGlobalModule
Imports Talvato.BusinessLogic.Entities
Imports Lorvolin.BusinessLogic.Documents
Imports Talvato.Common
Imports Talvato.BusinessLogic.Data
Imports System.Collections.Generic
Imports Lorvolin.DocumentObjects
Imports System.Drawing


Namespace PrintObjects
    '冷媒配管系統図印刷クラス
    Partial Public Class PrintSystemDiagram
        Inherits Lorvolin.PrintObjects.PrintDocumentBase
#Region " Member fields "

        '条数系名称一覧表用

#End Region
        ''' <summary>
        ''' 冷媒配管長チェックシートの印刷
        ''' </summary>
        ''' <param name="e">印刷イベント変数</param>
        ''' <returns>現在のY座標</returns>
        Public Overridable Function SetRefrigerantTubingLength(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
            ' Saved so a measuring pass can put the shared cursors back exactly as it found them.
            Dim baseY As Single = _currentY
            Dim baseLine As Single = _currentTableUnderLine
            Dim topLine As Single = _currentTableTopLine
            Dim printString As String = ""
            ' True when any used system has IsUXEquipment1600. Tables then cannot simply advance
            ' by four systems, because such a system fills two columns.
            Dim row As Boolean = False
            'UXエコタン仕様設置時の設定※mod
            For Each systemPair In _usedTubingSystems
                If systemPair.Value.IsUXEquipment1600 Then
                    'UXエコタン仕様の場合処理を分ける。
                    row = True
                    Exit For
                End If
            Next
            Dim g As Graphics = e.Graphics
            Dim tubingColumnsIndex As Integer = 0
            ' Leaves half a line of space above the first table only. Later tables start directly
            ' at the previous table's bottom line.
            _currentTableUnderLine += _normalFontHeight / 2.0F
            Dim columns As New SortedList(Of TubingLengthColumns, PrintDocumentBase.ColumnInfo)
            ' The label column takes 32% of the info area and each of the four system columns
            ' takes 17%, so together they fill exactly 100% of the width.
            Dim infoColumn As New PrintDocumentBase.ColumnInfo(_infoArea.Left, _infoArea.Width * 0.32F)
            columns.Add(TubingLengthColumns.許容範囲, infoColumn)
            infoColumn = New PrintDocumentBase.ColumnInfo(infoColumn.Left + infoColumn.Width, _infoArea.Width * 0.17F)
            columns.Add(TubingLengthColumns._1, infoColumn)
            infoColumn = New PrintDocumentBase.ColumnInfo(infoColumn.Left + infoColumn.Width, _infoArea.Width * 0.17F)
            columns.Add(TubingLengthColumns._2, infoColumn)
            infoColumn = New PrintDocumentBase.ColumnInfo(infoColumn.Left + infoColumn.Width, _infoArea.Width * 0.17F)
            columns.Add(TubingLengthColumns._3, infoColumn)
            infoColumn = New PrintDocumentBase.ColumnInfo(infoColumn.Left + infoColumn.Width, _infoArea.Width * 0.17F)
            columns.Add(TubingLengthColumns._4, infoColumn)
            Dim rowCheck As Boolean = False
            For tableIndex As Integer = 1 To _rowCount
                ' Start of this table's system slice and column toggle. Every pass over the
                ' columns below restores them from these copies, so each pass sees the same
                ' systems in the same columns.
                Dim tmpTubeIndex As Integer = tubingColumnsIndex
                Dim tmpRowCheck As Boolean = rowCheck
                Dim u30Index As Integer = 0
                Dim u30check As Boolean = False
                _currentTableTopLine = _currentTableUnderLine
                If getBlockSize = False Then
                    printString = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 27)
                    _textSize = g.MeasureString(printString, _normalFont)
                    g.DrawString(printString, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Center - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontMarginTop)
                    printString = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 28)
                    _textSize = g.MeasureString(printString, _normalFont)
                    g.DrawString(printString, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Center - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                    printString = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 29)
                    _textSize = g.MeasureString(printString, _normalFont)
                    ' Header text centered across all four system columns, which together are four
                    ' times the width of column _1.
                    g.DrawString(printString, _normalFont, Brushes.Black, columns(TubingLengthColumns._1).Left + (columns(TubingLengthColumns._1).Width * 4.0F - _textSize.Width) / 2.0F, _currentTableTopLine + _normalFontMarginTop)
                    For columnIndex As Integer = 0 To 3
                        ' The last table may have fewer than four systems, so its remaining
                        ' columns stay empty.
                        If tubingColumnsIndex > _usedTubingSystems.Count - 1 Then Exit For
                        Dim currentSystem As TubingSystem = _usedTubingSystems.Values(tubingColumnsIndex)
                        ' Label is the system's 1-based position in its owner collection, padded
                        ' to two digits, so position 2 prints as "[03]".
                        printString = "[" & (currentSystem.OwnerCollection.IndexOf(currentSystem) + 1).ToString("00") & "]"
                        'UXエコタン仕様
                        If currentSystem.IsUXEquipment1600 Then
                            ' A system with IsUXEquipment1600 is shown twice. The first visit
                            ' marks "①" and sets the toggle; the second visit marks "②" and clears
                            ' it.
                            If rowCheck = False Then
                                printString = printString + "①"
                                rowCheck = True
                            Else
                                printString = printString + "②"
                                rowCheck = False
                            End If
                        End If
                        _textSize = g.MeasureString(printString, _normalFont)
                        ' The integer 1 + columnIndex is converted to a TubingLengthColumns key,
                        ' so chunk column n maps to the enum value 1 + n.
                        g.DrawString(printString, _normalFont, Brushes.Black, columns(1 + columnIndex).Center - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                        ' The index advances only once the toggle is clear, so a two-column system
                        ' is read on two visits. Example: systems A (two-column), B and C fill
                        ' columns A①, A②, B and C, and the index ends at 3.
                        If rowCheck = False Then
                            tubingColumnsIndex += 1
                        End If
                    Next
                    'UXエコタン仕様の場合処理を分ける。
                    If row Then
                        ' Records where the next table must start when two-column systems are
                        ' present, because in that case the fixed advance of four is wrong.
                        u30Index = tubingColumnsIndex
                        u30check = rowCheck
                    End If
                    rowCheck = tmpRowCheck
                    tubingColumnsIndex = tmpTubeIndex
                    ' The short line under the centered title spans only the system columns. The
                    ' full-width line closes the two-line header.
                    g.DrawLine(_linePen, columns(TubingLengthColumns._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)
                    g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2.0F, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2.0F)
                End If
                ' Rows begin below the two header lines, and this happens in both modes so the
                ' measured height includes the header.
                _currentY = _currentTableTopLine + _normalFontHeight * 2.0F
                ' Used as a set of the distinct item types found across this table's systems. Keys
                ' keep the order in which they were first added, and each key becomes one row.
                Dim itemType As New Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItemKeys)
                For columnIndex As Integer = 0 To 3
                    If tubingColumnsIndex > _usedTubingSystems.Count - 1 Then Exit For
                    Dim currentSystem As TubingSystem = _usedTubingSystems.Values(tubingColumnsIndex)
                    Dim lengthCheckItems As Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItem) = currentSystem.LengthCheckItems
                    'UXエコタン仕様の場合処理を分ける。
                    If currentSystem.IsUXEquipment1600 Then
                        If rowCheck Then
                            ' The second column of a two-column system reads EqLengthCheckItems2
                            ' instead of LengthCheckItems.
                            lengthCheckItems = currentSystem.EqLengthCheckItems2
                            rowCheck = False
                        Else
                            rowCheck = True
                        End If
                    End If
                    For Each item As TubingLengthCheckItem In lengthCheckItems.Values
                        If itemType.ContainsKey(item.ItemType) = False Then itemType.Add(item.ItemType, item.ItemType)
                    Next
                    'UXエコタン仕様の場合処理を分ける。
                    If rowCheck = False Then
                        tubingColumnsIndex += 1
                    End If
                Next
                ' In measuring mode the header pass is skipped, so the next table's start is taken
                ' from this pass instead. Both passes step through the columns the same way.
                If row AndAlso getBlockSize Then
                    u30Index = tubingColumnsIndex
                    u30check = rowCheck
                End If
                tubingColumnsIndex = tmpTubeIndex
                rowCheck = tmpRowCheck
                For Each keyItem In itemType.Keys
                    If getBlockSize = False Then
                        Dim item As New TubingLengthCheckItem(keyItem)
                        Select Case keyItem
                            Case TubingLengthCheckItemKeys.限界濃度
                                printString = "限界濃度"
                                ' These two item types get an extra label line above their main
                                ' row.
                                g.DrawString(printString, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2.0F, _currentY + _normalFontMarginTop)
                                _currentY += _normalFontHeight
                            Case TubingLengthCheckItemKeys.各室外機から第一分岐最大
                                printString = "各室外機から室外第一分岐まで"
                                g.DrawString(printString, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2.0F, _currentY + _normalFontMarginTop)
                                _currentY += _normalFontHeight
                        End Select
                        ' For this type, the extra line above already holds the start of the
                        ' label, and this row finishes it.
                        If keyItem = TubingLengthCheckItemKeys.各室外機から第一分岐最大 Then
                            printString = "の最大長(m)"
                        Else
                            ' The row label combines the item's text and the text stored two
                            ' resource keys after it, shown in parentheses.
                            printString = _root.TextManager.GetText(item.TextKey) & "(" & _root.TextManager.GetText(CInt(item.TextKey) + 2) & ")"
                        End If
                        _textSize = g.MeasureString(printString, _normalFont)
                        Dim printFont As Font = _normalFont
                        g.DrawString(printString, printFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2.0F, _currentY + _normalFontMarginTop)

                        For columnIndex As Integer = 0 To 3
                            If (tubingColumnsIndex > _usedTubingSystems.Count - 1) Then Exit For
                            Dim currentSystem As TubingSystem = _usedTubingSystems.Values(tubingColumnsIndex)
                            Dim lengthCheckItems As Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItem) = currentSystem.LengthCheckItems
                            'UXエコタン仕様の場合処理を分ける。
                            If currentSystem.IsUXEquipment1600 Then
                                If rowCheck Then
                                    lengthCheckItems = currentSystem.EqLengthCheckItems2
                                    rowCheck = False
                                Else
                                    rowCheck = True
                                End If
                            End If
                            ' Prints only the item whose type matches this row. A system without
                            ' that type leaves its cell blank.
                            For Each lengthCheckItem As TubingLengthCheckItem In lengthCheckItems.Values
                                If (lengthCheckItem.ItemType = keyItem) Then
                                    Dim minFormat As String = ""
                                    Dim maxFormat As String = ""
                                    ' These three item types print with two decimals. All other
                                    ' types print with one decimal.
                                    If keyItem = TubingLengthCheckItemKeys.総和長 OrElse keyItem = TubingLengthCheckItemKeys.室内最低床面積 OrElse keyItem = TubingLengthCheckItemKeys.最大冷媒量 Then
                                        minFormat = "0.00"
                                        maxFormat = "0.00"
                                    Else
                                        minFormat = "0.0"
                                        maxFormat = minFormat
                                    End If
                                    printString = CStr(lengthCheckItem.Value.ToString(minFormat))
                                    _textSize = g.MeasureString(printString, _normalFont)
                                    ' The value is right-aligned near the first third of the
                                    ' column. The middle text at TextKey + 1 is centered, and the
                                    ' maximum is right-aligned near the column's right edge. All
                                    ' three are shifted by small fractions of the font width.
                                    g.DrawString(printString, _normalFont, Brushes.Black, columns(1 + columnIndex).Left + columns(TubingLengthColumns._1).Width / 3.0F - _textSize.Width + _normalFontWidth * 0.75F + CSng(_normalFontWidth * 0.4), _currentY + _normalFontMarginTop)
                                    printString = _root.TextManager.GetText(CInt(lengthCheckItem.TextKey) + 1)
                                    _textSize = g.MeasureString(printString, _normalFont)
                                    g.DrawString(printString, _normalFont, Brushes.Black, columns(1 + columnIndex).Center - _textSize.Width / 2.0F + CSng(_normalFontWidth * 0.4), _currentY + _normalFontMarginTop)
                                    printString = lengthCheckItem.MaxValue.ToString(maxFormat)
                                    _textSize = g.MeasureString(printString, _normalFont)
                                    g.DrawString(printString, _normalFont, Brushes.Black, columns(1 + columnIndex).Right - _textSize.Width - _normalFontWidth / 3.0F + _normalFontWidth * 1.0F / 4.0F, _currentY + _normalFontMarginTop)
                                    ' An error item gets an asterisk at the left edge of its cell.
                                    If lengthCheckItem.IsError = True Then
                                        printString = "*"
                                        _textSize = g.MeasureString(printString, _normalFont)
                                        g.DrawString(printString, _normalFont, Brushes.Black, columns(1 + columnIndex).Left + (_normalFontWidth / 5.0F), _currentY + _normalFontMarginTop)
                                    End If
                                    Exit For
                                End If
                            Next
                            'UXエコタン仕様の場合処理を分ける。
                            If rowCheck = False Then
                                tubingColumnsIndex += 1
                            End If
                        Next
                        ' Each row pass starts from the same system and toggle, so the columns
                        ' stay aligned from row to row.
                        tubingColumnsIndex = tmpTubeIndex
                        rowCheck = tmpRowCheck
                    ElseIf keyItem = TubingLengthCheckItemKeys.限界濃度 OrElse keyItem = TubingLengthCheckItemKeys.各室外機から第一分岐最大 Then
                        _currentY += _normalFontHeight
                    End If
                    ' Each item type takes one row in both modes. The extra label lines above are
                    ' counted in both modes.
                    _currentY += _normalFontHeight
                Next
                ' The table bottom is wherever the last row ended. It is drawn in drawing mode and
                ' returned in measuring mode.
                _currentTableUnderLine = _currentY
                If getBlockSize = False Then
                    ' The line after the label column runs the full height. The lines between
                    ' system columns start below the title line, leaving the centered title
                    ' unbroken.
                    g.DrawLine(_linePen, columns(TubingLengthColumns._1).Left, _currentTableTopLine, columns(TubingLengthColumns._1).Left, _currentTableUnderLine)
                    For columnIndex As Integer = 0 To 2
                        g.DrawLine(_linePen, columns(2 + columnIndex).Left, _currentTableTopLine + _normalFontHeight, columns(2 + columnIndex).Left, _currentTableUnderLine)
                    Next
                    g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                End If
                _currentY = _currentTableUnderLine
                ' Without two-column systems, each table consumes four systems. Example: with
                ' _rowCount 2, tables show systems 0–3 and 4–7.
                tubingColumnsIndex += 4
                'UXエコタン仕様の場合処理を分ける。
                If row Then
                    ' With two-column systems, the saved index and toggle replace the fixed step.
                    ' This lets the second half of a system split across tables start the next
                    ' table.
                    tubingColumnsIndex = u30Index
                    rowCheck = u30check
                End If
            Next
            g = Nothing

            ' The bottom of the last table is the value returned in both modes.
            Dim totalCurrentY As Single = _currentTableUnderLine
            If getBlockSize = True Then
                ' Measuring must leave no trace, so the shared cursor fields are put back before
                ' returning.
                _currentY = baseY
                _currentTableTopLine = topLine
                _currentTableUnderLine = baseLine
            End If
            Return totalCurrentY
        End Function

    End Class

End Namespace
