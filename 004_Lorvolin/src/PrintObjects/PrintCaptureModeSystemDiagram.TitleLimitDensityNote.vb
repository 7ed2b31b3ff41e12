' Draws three framed blocks of a printed refrigerant piping system diagram onto a
' PrintPageEventArgs graphics surface: the title and info table, a refrigerant density check per
' used tubing system, and a note box. The methods share layout state (_currentY,
' _currentTableTopLine, _currentTableUnderLine, _textSize), so each one begins where the previous
' one stopped. SetTitle leaves _currentTableUnderLine at its bottom edge, and SetLimitDensity
' starts half a font height below that. SetNote starts from _currentY and advances it past its own
' box. Each block walks _usedTubingSystems once per pass, by position, through Values(index) or
' For Each.
Option Strict On
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports Lorvolin.DocumentObjects.Outdoors

Namespace PrintObjects
Partial Public Class PrintCaptureModeSystemDiagram
    Inherits PrintDocumentBase

    '2020/06/09 追加-------------------------------------------------------------
    '----------------------------------------------------------------------------

#Region "Members"


#End Region

#Region "Methods"
    ''' <summary>
    ''' タイトルセット
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SetTitle(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        Dim header As String = ""
        Dim g As Graphics = e.Graphics

        ' Page label is resource text 50301 with the page header and page number substituted in;
        ' it is drawn right-aligned just above the info area, outside the frame.
        header = _root.TextManager.GetFormattedText(50301, New String() {_pageHeader + _pageNumber.ToString})

        _textSize = g.MeasureString(header, _normalFont)
        g.DrawString(header, _normalFont, Brushes.Black, _infoArea.Right - _textSize.Width, _infoArea.Top - _textSize.Height)

        Dim tubingSystemName As String = _ts.SystemName

        ' In single-floor mode the system name gains a bracketed floor name from _lastFloor, so
        ' each floor page is labelled separately.
        If _pageMode = CaptureModeDiagramPageSettings.SingleFloor Then
            tubingSystemName += " [" & _lastFloor.FloorName & "]"
        End If

        Dim targetFont As Font
        '-----------------------------------------------------------------------------
        Dim renewalSystemCount As Integer
        ' Counts systems whose OperationMode is リニューアル. If all of them match, "(リニューアル判定)" is
        ' appended; if some but not all match, "(リニューアル判定含む)" is appended. Example: 1 of 3 gives
        ' the second suffix, and 0 of 3 adds nothing.
        If _root.RenewalSupported Then
            'リニューアルと判定されている系統数をカウント
            renewalSystemCount = 0
            For Each entry In _usedTubingSystems
                If entry.Value.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                    renewalSystemCount += 1
                End If
            Next
            If renewalSystemCount = _usedTubingSystems.Count Then
                tubingSystemName += "(リニューアル判定)"
            ElseIf renewalSystemCount > 0 AndAlso renewalSystemCount < _usedTubingSystems.Count Then
                tubingSystemName += "(リニューアル判定含む)"
            End If
        End If
        '-----------------------------------------------------------------------------
        _textSize = g.MeasureString(tubingSystemName, _titleFont)
        targetFont = _titleFont
        ' When the title is wider than the info area, it falls back to the normal font and is
        ' measured again, so the centring below uses the width of the font actually drawn.
        ' Example: area 500 wide, title 620 wide in the title font, so the normal font is used.
        If _textSize.Width > _infoArea.Width Then
            targetFont = _normalFont
            _textSize = g.MeasureString(tubingSystemName, _normalFont)
        End If

        ' The title is drawn 0.15 of its height below the area top, and the separator goes 1.2
        ' heights below the incoming _currentY. With a height of 20, that puts the separator 24
        ' units lower.
        g.DrawString(tubingSystemName, targetFont, Brushes.Black, _infoArea.Left + _infoArea.Width / 2 - _textSize.Width / 2, _infoArea.Top + _textSize.Height * 0.15F)
        _currentY += _textSize.Height * 1.2F
        g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

        ' The project/frequency row and the system list are drawn only while the title block has
        ' not yet been printed. Pages after that get just the page label, system name and frame.
        If _lastPrintedBlockKey < PrintBlockKeys.タイトル Then
            '2020/06/23 レイアウト変更 表題行追加
            Dim ci As New SortedList(Of NameColumns, ColumnInfo)
            ' Column widths of 0.15, 0.4, 0.15 and 0.3 add up to the full area width, and each
            ' column starts at the previous Left+Width. For a width of 1000, the columns start at
            ' 0, 150, 550 and 700 from the left edge.
            Dim cio As New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.15F)
            ci.Add(NameColumns.物件名称_タイトル, cio)

            Dim ni As New ColumnInfo(cio.Left + cio.Width, _infoArea.Width * 0.4F)
            ci.Add(NameColumns.物件名称, ni)

            Dim ps As New ColumnInfo(ni.Left + ni.Width, _infoArea.Width * 0.15F)
            ci.Add(NameColumns.周波数_タイトル, ps)

            Dim hz As New ColumnInfo(ps.Left + ps.Width, _infoArea.Width * 0.3F)
            ci.Add(NameColumns.周波数, hz)


            'ユーザー情報
            For nc As NameColumns = NameColumns.物件名称_タイトル To NameColumns.周波数
                Select Case nc
                    Case NameColumns.物件名称_タイトル
                        header = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 2)
                    Case NameColumns.物件名称
                        header = _root.ActiveDocument.Properties.SubjectName
                    Case NameColumns.周波数_タイトル
                        header = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 35)
                    Case NameColumns.周波数
                        header = If(_root.ActiveDocument.Properties.Cycle = DocumentObjects.CycleKeys.Hz50, "50Hz", "60Hz")
                End Select
                _textSize = g.MeasureString(header, _normalFont)
                '文言
                If nc = NameColumns.物件名称_タイトル Or nc = NameColumns.周波数_タイトル Then
                    ' Label cells are centred in their column. Value cells are left-aligned,
                    ' indented one font width.
                    g.DrawString(header, _normalFont, Brushes.Black, ci(nc).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                Else
                    g.DrawString(header, _normalFont, Brushes.Black, ci(nc).Left + _normalFontWidth, _currentY + _normalFontMarginTop) 'カラム位置から微調整
                End If

                '縦線の描画
                If nc < NameColumns.周波数_タイトル Then
                    ' Vertical separators are drawn only at the right edges of columns numbered
                    ' below 周波数_タイトル, and they span one row height.
                    g.DrawLine(_linePen, ci(nc).Left + ci(nc).Width, _currentY, ci(nc).Left + ci(nc).Width, _currentY + _normalFontHeight)
                End If
            Next

            ' The horizontal rule closes the project row. syslineY then records the top of the
            ' system section, so its vertical lines can be drawn once all rows are known.
            _currentY += _normalFontHeight
            g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)

            '--------------------------------------------------------------------------------
            'システム情報
            '--------------------------------------------------------------------------------
            Dim syslineY As Single = _currentY
            '表題行
            header = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 4)
            _textSize = g.MeasureString(header, _normalFont)
            ' The system-section heading sits in the 周波数_タイトル column, indented half a font width,
            ' on its own row above the per-system rows.
            g.DrawString(header, _normalFont, Brushes.Black, ci(NameColumns.周波数_タイトル).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
            _currentY += _normalFontHeight

            ' Each used tubing system gets one row. The first column label is printed only on the
            ' first row, so it reads as a single heading for the list.
            Dim rcount As Integer = _usedTubingSystems.Count
            For index As Integer = 0 To rcount - 1
                Dim targetTS As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(index)
                For nc As NameColumns = NameColumns.物件名称_タイトル To NameColumns.周波数
                    header = ""

                    Select Case nc
                        Case NameColumns.物件名称_タイトル
                            If index = 0 Then
                                header = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 3)  '系統名について文言を持ってくる
                            End If
                        Case NameColumns.物件名称
                            '2023/08/28 系統連番追加 ルート判定
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    ' The name is prefixed with the system's 1-based position in
                                    ' its owner collection, padded to two digits. The third system
                                    ' becomes "[03] name". Domestic mode uses SystemName, while
                                    ' the overseas mode uses Text. Any other mode leaves the cell
                                    ' blank.
                                    header = "[" & (targetTS.OwnerCollection.IndexOf(targetTS) + 1).ToString("00") & "] " & targetTS.SystemName
                                Case Root.ApplicationModeKeys.海外版
                                    header = "[" & (targetTS.OwnerCollection.IndexOf(targetTS) + 1).ToString("00") & "] " & targetTS.Text
                            End Select
                        Case NameColumns.周波数_タイトル
                            ' The load ratio is shown only when an outdoor unit division exists.
                            ' The capacity-DLL pattern formats both cooling and heating values
                            ' into resource text, and the other patterns show cooling only, e.g.
                            ' 87.5 becomes "87.50%".
                            If Not targetTS.OutdoorUnitDivision Is Nothing Then
                                If targetTS.OutdoorUnitDivision.CalcPatternKey = PpgGlobalModule.CalcPatternKeys.能力計算DLL Then
                                    '文言
                                    header = _root.TextManager.GetFormattedText(TextResourceKeys.印刷_能力計算DLL負荷率表示, New String() {targetTS(PpgGlobalModule.CoolHeatKeys.冷房).ToString("0.00"), targetTS(PpgGlobalModule.CoolHeatKeys.暖房).ToString("0.00")})
                                Else
                                    header = targetTS(PpgGlobalModule.CoolHeatKeys.冷房).ToString("0.00") & "%"
                                End If
                            End If
                        Case NameColumns.周波数
                    End Select
                    ' Cells left empty are skipped, which covers the 周波数 column, a missing outdoor
                    ' unit division, and rows after the first in the label column.
                    If header.Length > 0 Then
                        _textSize = g.MeasureString(header, _normalFont)
                        '文言
                        If nc = NameColumns.物件名称_タイトル Then
                            g.DrawString(header, _normalFont, Brushes.Black, ci(nc).Center - _textSize.Width / 2, _currentY + _normalFontMarginTop)
                        Else
                            g.DrawString(header, _normalFont, Brushes.Black, ci(nc).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)
                        End If
                    End If
                Next

                _currentY += _normalFontHeight
            Next

            '系統情報 縦線
            g.DrawLine(_linePen, ci(NameColumns.物件名称).Left, syslineY, ci(NameColumns.物件名称).Left, _currentY)
            ' The two vertical lines run from syslineY down to the last system row, splitting the
            ' label, name and ratio areas across all rows at once.
            g.DrawLine(_linePen, ci(NameColumns.周波数_タイトル).Left, syslineY, ci(NameColumns.周波数_タイトル).Left, _currentY)
            '--------------------------------------------------------------------------------

        End If

        '一番外側の長方形を描画する
        g.DrawRectangle(_linePen, _infoArea.Left, _infoArea.Top, _infoArea.Width, _currentY - _currentTableTopLine)
        _currentTableUnderLine = _currentY
    End Sub


    ''' <summary>
    ''' 限界密度検証
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Overridable Sub SetLimitDensity(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Draws the density-check table: a centred heading, then for each system either a status
        ' line or detailed error lines, all inside one frame.
        Dim g As Graphics = e.Graphics
        Dim text As String = ""

        ' The table starts half a font height below the previous block's bottom edge, leaving a
        ' visible gap between frames.
        _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2
        _currentY = _currentTableTopLine

        text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 5)
        _textSize = g.MeasureString(text, _normalFont)
        g.DrawString(text, _normalFont, Brushes.Black, _infoArea.Left + _infoArea.Width / 2 - _textSize.Width / 2, _currentY + _normalFontMarginTop)

        _currentY += _normalFontHeight
        g.DrawLine(_linePen, _infoArea.Left, _currentY, _infoArea.Right, _currentY)


        Dim columnMap As New SortedList(Of LimitDensityColumns, ColumnInfo)
        Dim ci As ColumnInfo

        ' Two columns of 0.47 and 0.53 of the width fill the whole area. Only the left edge of the
        ' first and the right edge of the second are used for text indents and row separators.
        ci = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.47F)  '記号
        columnMap.Add(LimitDensityColumns.記号, ci)

        ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.53F)  '冷媒量(kg)/室容量(m3)
        columnMap.Add(LimitDensityColumns.冷媒量_室容量, ci)

        Dim totalCount As Integer = _usedTubingSystems.Count '系統数
        For index As Integer = 0 To totalCount - 1 '系統数分
            Dim targetTS As Lorvolin.DocumentObjects.TubingSystem = _usedTubingSystems.Values(index)

            ' Density is refrigerant amount divided by room capacity, rounded to 3 places, for
            ' both the standard room and the bottom room. Example: 10 kg / 23 m3 gives 0.435. A
            ' zero capacity leaves the density at 0, which passes the threshold tests below.
            Dim refrAmount As Double = targetTS.GetRefrigerantAmount(False, 0)
            Dim roomCap As Double = targetTS.RoomCapacity
            Dim roomDensity = 0.0R
            '標準アップは居室容量で検証
            If roomCap <> 0.0R Then
                roomDensity = Math.Round(refrAmount / roomCap, 3)
            End If
            Dim bottomRoomCap As Double = targetTS.BottomRoomCapacity
            Dim bottomRoomDensity = 0.0R
            If bottomRoomCap <> 0.0R Then
                bottomRoomDensity = Math.Round(refrAmount / targetTS.BottomRoomCapacity, 3)
            End If

            '系統間の横線
            If index > 0 Then
                ' Horizontal separators go between systems only, so the first system row sits
                ' directly under the heading rule.
                g.DrawLine(_linePen, columnMap(LimitDensityColumns.記号).Left, _currentY, columnMap(LimitDensityColumns.冷媒量_室容量).Right, _currentY)
            End If

            '系統名出力
            '2023/08/28 系統連番追加
            text = "[" & (targetTS.OwnerCollection.IndexOf(targetTS) + 1).ToString("00") & "] "
            ' Each row starts with the system's 1-based two-digit position (e.g. "[02] ") indented
            ' half a font width. The status text is indented 2.5 font widths to its right.
            _textSize = g.MeasureString(text, _normalFont)
            g.DrawString(text, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth / 2, _currentY + _normalFontMarginTop)

            ' Branches are tested in order: the division's disable flag first, then both
            ' capacities zero, then both densities within 0.42 / 0.39, and otherwise the detailed
            ' error output.
            If Not targetTS.OutdoorUnitDivision Is Nothing AndAlso targetTS.OutdoorUnitDivision.LimitDensityDisableFlag Then
                text = "各室内機の設置高さ、部屋の面積、総冷媒量により設置可否の判定が必要です。" + vbLf +
                       "詳しくは据付工事説明書を確認してください。"
                ' Wrapped text width plus its 2.5-font-width indent equals the area width, so the
                ' text ends at the frame. Example: width 600, font width 10, gives a 575-wide box
                ' starting 25 in.
                Dim sw As Single = _infoArea.Width - _normalFontWidth * 2.5F
                Dim drawSize As New SizeF(sw, _normalFontHeight * 10)
                Dim sfmt As New StringFormat
                sfmt.Trimming = StringTrimming.Word

                ' Measuring with a layout size of width sw and ten line heights, with word
                ' trimming, gives the wrapped height. That height sizes the draw rectangle and the
                ' _currentY advance.
                _textSize = g.MeasureString(text, _normalFont, drawSize, sfmt)
                Dim drawArea As New RectangleF(columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop, sw, _textSize.Height)
                g.DrawString(text, _normalFont, Brushes.Black, drawArea, sfmt)
                sfmt.Dispose()
                _currentY += drawArea.Height + _normalFontMarginTop

            ElseIf roomCap = 0 And bottomRoomCap = 0 Then
                ' Resource text 8 is printed when neither room capacity is set, so no density
                ' could be computed.
                text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 8)
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                _currentY += _normalFontHeight
            ElseIf roomDensity <= 0.42 And bottomRoomDensity <= 0.39 Then
                ' Resource text 6 is printed when the room density is at most 0.42 and the
                ' bottom-room density is at most 0.39.
                text = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, TestResourceOffsetKeys.Base, 6)
                _textSize = g.MeasureString(text, _normalFont)
                g.DrawString(text, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                _currentY += _normalFontHeight
            Else
                ' DrawOk records whether the standard-room error lines were printed. The 0.39
                ' bottom-room branch reads it to add a spacing row between the two error groups.
                Dim DrawOk As Boolean
                DrawOk = True
                ' The standard-room error prints three parts: a heading, the amount and capacity
                ' (e.g. "冷媒量(10.000kg) 最小居室容量(23.0m3)"), and a wrapped explanation indented 3.5
                ' font widths.
                If roomDensity > 0.42 Then
                    DrawOk = False

                    'エラー文言出力
                    Dim strError As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 49) + "で基準値を超えています。"
                    _textSize = g.MeasureString(strError, _normalFont)
                    g.DrawString(strError, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight

                    '冷媒量を出力する
                    text = "冷媒量(" + refrAmount.ToString("0.000") + "kg) 最小居室容量(" + roomCap.ToString("0.0") + "m3)"
                    ' Detail lines are indented one font width further than the error heading, so
                    ' they read as belonging to it.
                    g.DrawString(text, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight


                    text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 51)
                    ' The width is reduced by 3.5 font widths to match this deeper indent, so the
                    ' wrapped text still ends at the right frame edge.
                    Dim sw As Single = _infoArea.Width - _normalFontWidth * 3.5F
                    Dim drawSize As New SizeF(sw, _normalFontHeight * 10)
                    Dim sfmt As New StringFormat
                    sfmt.Trimming = StringTrimming.Word
                    _textSize = g.MeasureString(text, _normalFont, drawSize, sfmt)
                    Dim drawArea As New RectangleF(columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop, sw, _textSize.Height)
                    g.DrawString(text, _normalFont, Brushes.Black, drawArea, sfmt)
                    sfmt.Dispose()
                    _currentY += drawArea.Height + _normalFontMarginTop

                End If
                ' Above 0.42 the bottom room gets resource messages 50 and 53. Between 0.39 and
                ' 0.42 it gets messages 50 and 52, and only that branch inserts a blank row after
                ' a standard-room error.
                If bottomRoomDensity > 0.42 Then

                    'エラー文言出力
                    Dim strError As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50) + "で基準値を超えています。"
                    _textSize = g.MeasureString(strError, _normalFont)
                    g.DrawString(strError, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight

                    '冷媒量を出力する
                    text = "冷媒量(" + refrAmount.ToString("0.000") + "kg) 最小居室容量(" + bottomRoomCap.ToString("0.0") + "m3)"
                    g.DrawString(text, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight

                    text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 53)
                    Dim sw As Single = _infoArea.Width - _normalFontWidth * 3.5F
                    Dim drawSize As New SizeF(sw, _normalFontHeight * 10)
                    Dim sfmt As New StringFormat
                    sfmt.Trimming = StringTrimming.Word
                    _textSize = g.MeasureString(text, _normalFont, drawSize, sfmt)
                    Dim drawArea As New RectangleF(columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop, sw, _textSize.Height)
                    g.DrawString(text, _normalFont, Brushes.Black, drawArea, sfmt)
                    sfmt.Dispose()
                    _currentY += drawArea.Height + _normalFontMarginTop

                ElseIf bottomRoomDensity > 0.39 Then
                    If DrawOk = False Then
                        _currentY += _normalFontHeight
                    End If
                    'エラー文言出力
                    Dim strError As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 50) + "で基準値を超えています。"
                    _textSize = g.MeasureString(strError, _normalFont)
                    g.DrawString(strError, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 2.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight

                    '冷媒量を出力する
                    text = "冷媒量(" + refrAmount.ToString("0.000") + "kg) 最小居室容量(" + bottomRoomCap.ToString("0.0") + "m3)"
                    g.DrawString(text, _normalFont, Brushes.Black, columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop)
                    _currentY += _normalFontHeight

                    text = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 52)
                    Dim sw As Single = _infoArea.Width - _normalFontWidth * 3.5F
                    Dim drawSize As New SizeF(sw, _normalFontHeight * 10)
                    Dim sfmt As New StringFormat
                    sfmt.Trimming = StringTrimming.Word
                    _textSize = g.MeasureString(text, _normalFont, drawSize, sfmt)
                    Dim drawArea As New RectangleF(columnMap(LimitDensityColumns.記号).Left + _normalFontWidth * 3.5F, _currentY + _normalFontMarginTop, sw, _textSize.Height)
                    g.DrawString(text, _normalFont, Brushes.Black, drawArea, sfmt)
                    sfmt.Dispose()
                    _currentY += drawArea.Height + _normalFontMarginTop

                End If
            End If

        Next

        ' The bottom after the last system closes the frame, which spans from _currentTableTopLine
        ' through every system row.
        _currentTableUnderLine = _currentY

        '--------------------------------------------------------------------------------
        '限界密度評価 ・・・ 端部の縦線だけあればいいのでカラムの描画は不要

        _currentY = _currentTableUnderLine

        'システムのカラムをフレームの枠を基に描画する
        g.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)
    End Sub

    ''' <summary>
    ''' Builds the note text from master data and the renewal state, then draws it word-wrapped in
    ''' its own frame below the current position.
    ''' </summary>
    Private Sub SetNote(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' In domestic mode, IsBuildingMulti is called once per used system with that system's
        ' outdoor unit division.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For index As Integer = 0 To _usedTubingSystems.Count - 1
                PpgGlobalModule.IsBuildingMulti(_usedTubingSystems.Values(index).OutdoorUnitDivision)
            Next
        End If

        Dim g As Graphics = e.Graphics
        Dim text As String = ""
        ' The "Notes" master table supplies the base text. Only the Note of the first record whose
        ' Key converts to 1 is used.
        Dim mt As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Table = _root.MasterData.Tables("Notes")

        If text.Length > 0 Then
            text += vbCrLf
        End If
        For Each r As Lorvolin.FixedDataObjects.ExcelMasterDatabase.Record In mt.RecordSet
            If CInt(r.Item("Key")) = 1 Then
                text &= r.Item("Note").ToString
                Exit For
            End If
        Next

        '2020/06/11 追加 -------------------------------------------------------
        If _root.RenewalSupported Then
            Dim renewalSystemCount As Integer = 0
            Dim renewalNoteText As String = ""
            ' Renewal note lines depend on the application mode. The domestic text has one extra
            ' line about the main pipe size, and any other mode leaves the text empty.
            Select Case _root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    renewalNoteText = "・分岐後主管サイズは、主管サイズを超えないこと。" & vbCrLf &
                    "・既設の冷媒配管は第1種冷媒配管もしくはそれ以上の設計圧力であること。" & vbCrLf &
                    "・分岐管の最高使用圧力は3.3MPa以上であること。または、当社純正品であること。" & vbCrLf &
                    "  純正品を使用する場合は下記の継手種類品番を参照ください。"

                Case Root.ApplicationModeKeys.海外版
                    renewalNoteText = "・既設の冷媒配管は第1種冷媒配管もしくはそれ以上の設計圧力であること。" & vbCrLf &
                    "・分岐管の最高使用圧力は3.3MPa以上であること。または、当社純正品であること。" & vbCrLf &
                    "  純正品を使用する場合は下記の継手種類品番を参照ください。"

            End Select

            'リニューアルと判定されている系統数をカウント
            For Each entry In _usedTubingSystems
                If entry.Value.OperationMode = PpgGlobalModule.OperationModeKeys.リニューアル Then
                    renewalSystemCount += 1
                End If
            Next

            ' When every used system is in renewal mode, the renewal text replaces the master note
            ' entirely. When only some are, it is appended under a "※リニューアル判定時" heading.
            If renewalSystemCount = _usedTubingSystems.Count Then 'すべてリニューアルの時
                text = renewalNoteText
            ElseIf renewalSystemCount > 0 AndAlso renewalSystemCount < _usedTubingSystems.Count Then
                text &= vbCrLf & "※リニューアル判定時" & vbCrLf & renewalNoteText
            End If

        End If
        '-----------------------------------------------------------------------

        '前に表示された物から少し間を開ける
        _currentY += _normalFontHeight / 2
        ' The text box starts at the area's left edge, half a font height below the previous
        ' block.
        _currentX = _infoArea.Left

        '文字が出力される幅
        Dim sw2 As Single = _infoArea.Width - _normalFontWidth / 2 * 2
        '文字の大きさ分のSizeF構造体
        Dim drawSize As New SizeF(sw2, _normalFontHeight * 10)
        Dim sfmt As New StringFormat
        '文字列の長さに応じて改行する設定
        sfmt.Trimming = StringTrimming.Word
        ' Width is the area minus one font width, and the box is offset half a font width, giving
        ' equal half-width margins on both sides. Example: width 600 with font width 10 gives a
        ' 590-wide box at x+5.
        _textSize = g.MeasureString(text, _normalFont, drawSize, sfmt)
        Dim drawArea As New RectangleF(_currentX + _normalFontWidth / 2, _currentY + _normalFontMarginTop, sw2, _textSize.Height)
        g.DrawString(text, _normalFont, Brushes.Black, drawArea, sfmt)
        sfmt.Dispose()
        Dim sc As Single = _currentY
        ' The frame bottom is the wrapped text height plus a top margin on each side. Ten font
        ' heights bound the measured height, so longer notes are cut at that height.
        _currentTableUnderLine = _currentY + _textSize.Height + _normalFontMarginTop * 2

        g.DrawRectangle(_linePen, _infoArea.Left, sc, _infoArea.Width, _currentTableUnderLine - sc)

        ' _currentY is moved to the frame bottom so any following block starts below the note.
        _currentY = _currentTableUnderLine
    End Sub


#End Region

End Class
End Namespace
