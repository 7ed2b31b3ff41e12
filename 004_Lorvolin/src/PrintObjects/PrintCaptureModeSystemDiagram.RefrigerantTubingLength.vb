' Draws a bordered table of tubing length checks for the used tubing systems, or only measures its
' height when getBlockSize is True. The systems go four to a block, and there are _rowCount
' blocks, each with a left label column. Every block walks the same run of systems several times:
' once to print each system's number, once to gather the item types any of them has, and once per
' item type to print a value, a text and a maximum in each column. The shared fields _currentY,
' _currentTableTopLine and _currentTableUnderLine carry the layout between these passes and to
' later drawing. A UX 1600 system fills two adjacent columns.
Imports System.Drawing
Imports Lorvolin.DocumentObjects

Namespace PrintObjects
    Partial Public Class PrintCaptureModeSystemDiagram
        Inherits PrintDocumentBase

        ''' <summary>
        ''' 許容配管長表を描きます。
        ''' </summary>
        ''' <param name="e"></param>
        ''' <param name="getBlockSize"></param>
        ''' <returns>枠の下端位置</returns>
        ''' <remarks></remarks>
        Public Overridable Function SetRefrigerantTubingLength(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single
            ' The shared cursor fields are saved here so they can be put back at the end when the
            ' call only measures.
            Dim currentY As Single = _currentY
            Dim currentTableUnderLine = _currentTableUnderLine
            Dim currentTableTopLine = _currentTableTopLine

            Dim text As String = ""
            Dim isUx1600 As Boolean = False

            ' If any system is a UX 1600 unit, the next row's start index comes from the item
            ' pass instead of a plain step of four.
            For Each st In _usedTubingSystems
                If st.Value.IsUXEquipment1600 Then
                    isUx1600 = True

                    Exit For
                End If
            Next

            Dim g As Graphics = e.Graphics

            'カウント
            Dim i As Integer = 0

            ' Leaves half a line of space above the table.
            _currentTableUnderLine += _normalFontHeight / 2
            Dim columns As New SortedList(Of TubingLengthColumns, ColumnInfo)
            ' The column widths add up to the full info area: 0.36 + 4 × 0.16 = 1.0. For a width
            ' of 1000 starting at 0, the label column is 0–360 and the system columns are 360–520,
            ' 520–680, 680–840 and 840–1000.
            Dim ci As New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.36)
            columns.Add(TubingLengthColumns.許容範囲, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16)
            columns.Add(TubingLengthColumns._1, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16)
            columns.Add(TubingLengthColumns._2, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16)
            columns.Add(TubingLengthColumns._3, ci)
            ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16)
            columns.Add(TubingLengthColumns._4, ci)

            Dim isUp1600HpddInBackEqRow As Boolean = False
            For r As Integer = 1 To _rowCount
                ' The system index and the UX 1600 flag are saved at the start of each block. The
                ' header pass, the item pass and each item line can then restart from the same
                ' system.
                Dim i_Re As Integer = i
                Dim isUp1600HpddInBackEqRow_Re As Boolean = isUp1600HpddInBackEqRow

                Dim i_Up1600 As Integer = 0
                Dim isUp1600HpddInBackEqRow_Up1600 As Boolean = False

                _currentTableTopLine = _currentTableUnderLine
                ''' (前)行ヘッダーここから

                '室外機冷媒配管最大長さの内容
                If getBlockSize = False Then
                    ' Prints a two-line label in the left column and a title centred across all
                    ' four system columns.
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 27)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontMarginTop)
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 28)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)

                    '見出し
                    text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 29)
                    _textSize = g.MeasureString(text, _normalFont)
                    g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns._1).Left + (columns(TubingLengthColumns._1).Width * 4 - _textSize.Width) / 2, _currentTableTopLine + _normalFontMarginTop)
                    For j As Integer = 0 To 3
                        If i > _usedTubingSystems.Count - 1 Then
                            Exit For
                        End If
                        Dim ts = _usedTubingSystems.Values(i)
                        ' The number is the system's position in its owning collection plus one,
                        ' padded to two digits: position 4 prints as "[05]".
                        text = "[" & (ts.OwnerCollection.IndexOf(ts) + 1).ToString("00") & "]"

                        ' A UX 1600 system is shown twice, marked ① and then ②. The index only
                        ' moves on after the second showing, so one such system takes two columns.
                        If ts.IsUXEquipment1600 Then
                            If isUp1600HpddInBackEqRow = False Then
                                text &= "①"
                                isUp1600HpddInBackEqRow = True
                            Else
                                text &= "②"
                                isUp1600HpddInBackEqRow = False
                            End If
                        End If

                        _textSize = g.MeasureString(text, _normalFont)
                        g.DrawString(text, _normalFont, Brushes.Black, columns(j + 1).Center - _textSize.Width / 2, _currentTableTopLine + _normalFontHeight + _normalFontMarginTop)
                        If isUp1600HpddInBackEqRow = False Then
                            i += 1
                        End If
                    Next

                    isUp1600HpddInBackEqRow = isUp1600HpddInBackEqRow_Re
                    i = i_Re

                    '横罫線
                    g.DrawLine(_linePen, columns(TubingLengthColumns._1).Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)

                    '横罫線
                    g.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight * 2, _infoArea.Right, _currentTableTopLine + _normalFontHeight * 2)
                End If

                ' This is set even when measuring, so the measured height includes the two header
                ' lines.
                _currentY = _currentTableTopLine + _normalFontHeight * 2

                ''' (前)行ヘッダーここまで

                ''' 項目列抽出ここから
                Dim itemKeys As New Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItemKeys)

                For j = 0 To 3
                    If i > _usedTubingSystems.Count - 1 Then
                        Exit For
                    End If

                    Dim tubingSystem = _usedTubingSystems.Values(i)

                    Dim colLengthCheckItems As Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItem) = tubingSystem.LengthCheckItems
                    ' This follows the same flag sequence as the header: the first column of a UX
                    ' 1600 system reads LengthCheckItems and the second reads EqLengthCheckItems2.
                    If tubingSystem.IsUXEquipment1600 Then
                        If isUp1600HpddInBackEqRow = True Then
                            colLengthCheckItems = tubingSystem.EqLengthCheckItems2
                            isUp1600HpddInBackEqRow = False
                        Else
                            isUp1600HpddInBackEqRow = True
                        End If
                    End If

                    For Each lci In colLengthCheckItems.Values
                        If itemKeys.ContainsKey(lci.ItemType) = False Then
                            itemKeys.Add(lci.ItemType, lci.ItemType)
                        End If
                    Next

                    If isUp1600HpddInBackEqRow = False Then
                        i += 1
                    End If
                Next
                ''' 項目列抽出ここまで

                ' Where the item pass ended, which is where the header pass ends too, is taken as
                ' the start of the next row; measuring skips the header pass.
                If isUx1600 Then
                    ' Example with systems 0 to 3 where system 1 is UX 1600. The block shows 0,
                    ' 1①, 1②, 2 and ends at index 3. The next block must therefore start at system
                    ' 3, not at index 4.
                    i_Up1600 = i
                    isUp1600HpddInBackEqRow_Up1600 = isUp1600HpddInBackEqRow
                End If
                i = i_Re
                isUp1600HpddInBackEqRow = isUp1600HpddInBackEqRow_Re

                ''' 項目列描画ここから
                For Each aKey In itemKeys.Keys
                    ' Only one item is created here, to get its text keys. The values are read
                    ' from each system's own items further down.
                    If getBlockSize = False Then
                        Dim lci As New TubingLengthCheckItem(aKey)

                        '項目名描画
                        Select Case aKey
                            ' These two item types print an extra first line before their main
                            ' label. That pushes the rest of their line down by one line height.
                            ' The measuring branch below adds the same height, so the two must be
                            ' kept in step.
                            Case TubingLengthCheckItemKeys.限界濃度
                                '項目名変更
                                text = "限界濃度"
                                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                _currentY += _normalFontHeight
                            Case TubingLengthCheckItemKeys.各室外機から第一分岐最大
                                '室外機名 変更
                                text = "各室外機から室外第一分岐まで"
                                g.DrawString(text, _normalFont, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                                _currentY += _normalFontHeight

                        End Select

                        If aKey = TubingLengthCheckItemKeys.各室外機から第一分岐最大 Then
                            text = "の最大長(m)"
                        Else
                            ' The label comes from the item's TextKey, followed by the text at
                            ' TextKey + 2 in brackets.
                            text = _root.TextManager.GetText(lci.TextKey) & "(" & _root.TextManager.GetText(lci.TextKey + 2) & ")"

                        End If
                        _textSize = g.MeasureString(text, _normalFont)

                        Dim font As Font = _normalFont
                        g.DrawString(text, font, Brushes.Black, columns(TubingLengthColumns.許容範囲).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

                        'その行の値を描画
                        For j = 0 To 3
                            If i > _usedTubingSystems.Count - 1 Then
                                Exit For
                            End If

                            Dim tubingSystem = _usedTubingSystems.Values(i)

                            Dim colLengthCheckItems As Dictionary(Of TubingLengthCheckItemKeys, TubingLengthCheckItem) = tubingSystem.LengthCheckItems
                            If tubingSystem.IsUXEquipment1600 Then
                                If isUp1600HpddInBackEqRow = True Then
                                    colLengthCheckItems = tubingSystem.EqLengthCheckItems2
                                    isUp1600HpddInBackEqRow = False
                                Else
                                    isUp1600HpddInBackEqRow = True
                                End If
                            End If

                            For Each lci In colLengthCheckItems.Values
                                If lci.ItemType = aKey Then
                                    Dim mainFormat As String = ""
                                    Dim maxFormat As String = ""
                                    ' These three item types are printed with two decimals; all
                                    ' others get one.
                                    If (aKey = TubingLengthCheckItemKeys.各室外機から第一分岐最大) OrElse
                                        (aKey = TubingLengthCheckItemKeys.室外接続配管最長最短) OrElse
                                        (aKey = TubingLengthCheckItemKeys.最大冷媒量) Then
                                        mainFormat = "0.00"
                                        maxFormat = "0.00"
                                    Else
                                        mainFormat = "0.0"
                                        maxFormat = mainFormat
                                    End If
                                    text = lci.Value.ToString(mainFormat)
                                    _textSize = g.MeasureString(text, _normalFont)
                                    ' The value is right-aligned near a third of the way into the
                                    ' column. The TextKey + 1 text is centred, and the maximum is
                                    ' right-aligned a twelfth of a character width short of the
                                    ' column's right edge (−1/3 + 1/4).
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(j + 1).Left + columns(TubingLengthColumns._1).Width / 3 - _textSize.Width + _normalFontWidth * 0.75 + _normalFontWidth * 0.4, _currentY + _normalFontMarginTop)

                                    text = _root.TextManager.GetText(lci.TextKey + 1)
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(j + 1).Center - _textSize.Width / 2 + _normalFontWidth * 0.4, _currentY + _normalFontMarginTop)

                                    text = lci.MaxValue.ToString(maxFormat)
                                    _textSize = g.MeasureString(text, _normalFont)
                                    g.DrawString(text, _normalFont, Brushes.Black, columns(j + 1).Right - _textSize.Width - _normalFontWidth / 3 + _normalFontWidth * 1 / 4, _currentY + _normalFontMarginTop)

                                    ' An item flagged as an error gets an asterisk at the left
                                    ' edge of its column.
                                    If (lci.IsError) Then
                                        text = "*"
                                        _textSize = g.MeasureString(text, _normalFont)
                                        g.DrawString(text, _normalFont, Brushes.Black, columns(j + 1).Left + _normalFontWidth / 5, _currentY + _normalFontMarginTop)
                                    End If

                                    ' Only the first item of a matching type is printed in each
                                    ' column.
                                    Exit For
                                End If

                            Next
                            If isUp1600HpddInBackEqRow = False Then
                                i += 1
                            End If
                        Next

                        ' The index and flag are reset so that the next item line walks the same
                        ' systems again.
                        i = i_Re
                        isUp1600HpddInBackEqRow = isUp1600HpddInBackEqRow_Re
                    ElseIf aKey = TubingLengthCheckItemKeys.限界濃度 OrElse aKey = TubingLengthCheckItemKeys.各室外機から第一分岐最大 Then
                        ' When measuring, this adds the extra label line that the two item types
                        ' above would have printed.
                        _currentY += _normalFontHeight
                    End If
                    _currentY += _normalFontHeight
                Next

                ' The block's bottom edge is the cursor after its last item line.
                _currentTableUnderLine = _currentY

                If getBlockSize = False Then

                    '室外機冷媒配管最大長さの内容
                    g.DrawLine(_linePen, columns(TubingLengthColumns._1).Left, _currentTableTopLine, columns(TubingLengthColumns._1).Left, _currentTableUnderLine)
                    For j = 0 To 2
                        g.DrawLine(_linePen, columns(2 + j).Left, _currentTableTopLine + _normalFontHeight, columns(2 + j).Left, _currentTableUnderLine)
                    Next

                    g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
                End If

                _currentY = _currentTableUnderLine
                ' Without a UX 1600 system, each block takes exactly four systems. Otherwise the
                ' index saved after the item pass replaces that step.
                i += 4
                If isUx1600 Then
                    i = i_Up1600
                    isUp1600HpddInBackEqRow = isUp1600HpddInBackEqRow_Up1600
                End If
            Next

            g = Nothing

            ' The bottom is read before the fields are restored. When measuring, the caller gets
            ' the table's end position while the shared cursor stays where it was.
            Dim bottom As Single = _currentTableUnderLine

            If getBlockSize = True Then
                _currentY = currentY
                _currentTableTopLine = currentTableTopLine
                _currentTableUnderLine = currentTableUnderLine
            End If

            Return bottom
        End Function

    End Class

End Namespace
