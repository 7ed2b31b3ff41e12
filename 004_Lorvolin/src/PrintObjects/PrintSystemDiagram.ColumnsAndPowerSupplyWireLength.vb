' Lays out and draws, on the system diagram page, a table of power-supply wire thicknesses and
' their maximum run lengths, and declares the column and block keys used by the diagram's print
' blocks. SetPowerSupplyWireLength handles only systems in the PAC_E形エスパシオ group and builds up to
' two rows per system: row a for the outdoor side and row ｂ for the indoor side, taken from unit
' master data or FixedDatas.PowerSupplyTable. It then draws the rows by advancing the shared
' cursor fields _currentY, _currentTableTopLine and _currentTableUnderLine. Called with
' getBlockSize True, it does the same layout without drawing and restores those fields, so a
' caller can learn where the block would end before drawing it.
Option Strict On

Imports C1.C1Excel
Imports Microsoft.VisualBasic.FileIO
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Talvato.CalculationObjects

Namespace PrintObjects
Partial Public Class PrintSystemDiagram
    Inherits PrintDocumentBase

    ''' <summary>
    ''' None is the first member and so has the value 0, the default for an unset key.
    ''' </summary>
    Private Enum PrintBlockKeys

        None

        タイトル

        限界濃度

        備考

        配管サイズ

        Renewal_配管サイズ

        Renewal_配管サイズ判定結果

        Renewal_冷凍機油追加チャージ量


        配管長チェック

        継手リスト
        機器リスト


        操作配線線種
        コントローラ一覧


        配線部材等の名称

        電源配線線種

        電源線太さ
        電源線こう長

    End Enum


    Private Enum NameColumns

        物件名称_タイトル

        物件名称

        周波数_タイトル

        周波数

        ''' <summary>
        ''' max aliases the last member instead of adding a value, so 0 to max covers exactly the
        ''' real columns, here 0 to 3.
        ''' </summary>
        max = 周波数

    End Enum


    Public Enum TubingSizeColumnsHeader
        記号

        配管サイズ

        ''' <summary>
        ''' _1 to _4 are four consecutive slots whose comments mark offsets N to N+3, so max = _4 =
        ''' 5 gives six columns.
        ''' </summary>
        _1 ' N
        _2 ' N+1
        _3 ' N+2
        _4 ' N+3

        max = _4

    End Enum


    Public Enum LimitDensityColumns
        記号

        冷媒量_室容量

        max = 冷媒量_室容量

    End Enum


    Private Enum RenewalTubeColumnsHeader

        液管サイズ

        追加冷媒量


        ''' <summary>
        ''' Liquid slots 1 to 4 take values 2 to 5, after the two fixed columns.
        ''' </summary>
        _1 ' 液1
        _2 ' 液2
        _3 ' 液3
        _4 ' 液4


        max = _4

    End Enum


    Private Enum UnitListColumns

        タイプ

        品番

        _1 ' 区分N
        _2 ' 区分N+1
        _3 ' 区分N+2
        _4 ' 区分N+3

        max = _4

    End Enum


    Private Enum JointTypeColumns

        記号

        継手類種類
        品番

        ''' <summary>
        ''' The three fixed columns push the four slots to values 3 to 6, so max is 6 and there are
        ''' seven columns.
        ''' </summary>
        _1 ' 区分N
        _2 ' 区分N+1
        _3 ' 区分N+2
        _4 ' 区分N+3

        max = _4

    End Enum


    Public Enum TubingLengthColumns

        許容範囲

        _1 ' N
        _2 ' N+1
        _3 ' N+2
        _4 ' N+3

        max = _4

    End Enum


    Private Enum ControlWireColumns

        図面線種
        操作線の名称

        max = 操作線の名称

    End Enum


    Private Enum ControllerColumns

        記号
        コントローラ等の名称

        品番

        max = 品番

    End Enum


    Private Enum PowerWireColumns

        線種
        名称

        max = 名称

    End Enum


    Private Enum PowerMarkColumns

        記号
        名称

        max = 名称

    End Enum


    ''' <summary>
    ''' 系統 = 0, 記号 = 1 and 最小太さ = 2, then 太さ1 to 太さ6 = 3 to 8. Because the six thickness keys are
    ''' consecutive, code reaches them as 太さ1 + K for K from 0 to 5, matching the indices of
    ''' PowerSupplyWiringItem.Width.
    ''' </summary>
    Private Enum PowerWireWidthColumns

        系統
        記号
        最小太さ
        太さ1 ' 3P 1Ø　50Hz
        太さ2 ' 3P 1Ø 60Hz
        太さ3 ' 3P 3Ø 50Hz
        太さ4 ' 3P 3Ø 60Hz
        太さ5 ' 3N 1Ø 50Hz
        太さ6 ' 3N 1Ø 60Hz
        max = 太さ6

    End Enum


    ''' <summary>
    ''' One table row: the mark shown in the 記号 column, the minimum thickness, and six
    ''' thickness/run-length cells.
    ''' </summary>
    Private Class PowerSupplyWiringItem

        Public Code As String = ""
        ''' <summary>
        ''' The dash default prints when no source value is copied in, and it is not empty, so a row
        ''' keeps it and still passes the String.Empty checks below.
        ''' </summary>
        Public MinWidth As String = "－"
        ''' <summary>
        ''' New String(5) allocates six elements, indices 0 to 5, one per 太さ column.
        ''' </summary>
        Public Width As String() = New String(5) {}

        Public Sub New(ByVal codeValue As String)

            Code = codeValue

            For I = 0 To 5
                Width(I) = "－"
            Next I

        End Sub


    End Class


    ''' <summary>
    ''' The constructor sets only LiquidSize and AddGaz; Length and TotalAddGaz start at 0.
    ''' </summary>
    Private Structure _RenTube

        Public Sub New(ByVal liquidVal As Double, addGazVal As Double)

            LiquidSize = liquidVal
            AddGaz = addGazVal

        End Sub


        Public LiquidSize As Double
        Public AddGaz As Double

        Public Length As Double
        Public TotalAddGaz As Double

    End Structure


    ''' <summary>
    ''' Returns the bottom Y of the block. In the drawing pass, the cursor fields are left at that
    ''' position; in the measuring pass, they are restored. In the measuring pass, no e.Graphics
    ''' call is reached.
    ''' </summary>
    Private Function SetPowerSupplyWireLength(ByVal e As System.Drawing.Printing.PrintPageEventArgs, Optional ByVal getBlockSize As Boolean = False) As Single

        ' In 海外版 mode the block is skipped, and the unchanged underline is returned.
        If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            Return _currentTableUnderLine
        End If


        ' Saved so that a measuring pass can put the cursor fields back before returning.
        Dim editTopY = _currentY
        Dim editTableUnderLine = _currentTableUnderLine
        Dim editTableTopLine = _currentTableTopLine

        Dim readWord As String = ""
        Dim warningRequired As Boolean = False


        Dim columns As New SortedList(Of PowerWireWidthColumns, ColumnInfo)
        Dim ci As ColumnInfo

        ' Widths are fractions of the info area. With a width of 600: 系統 60, 記号 60, 最小太さ 96, and
        ' the six thickness columns share the remaining 64%, 64 each, for a total of 600.
        ci = New ColumnInfo(_infoArea.Left, _infoArea.Width * 0.1F)
        columns.Add(PowerWireWidthColumns.系統, ci)

        ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.1F)
        columns.Add(PowerWireWidthColumns.記号, ci)

        ci = New ColumnInfo(ci.Left + ci.Width, _infoArea.Width * 0.16F)
        columns.Add(PowerWireWidthColumns.最小太さ, ci)

        Dim width As Single
        For I = 0 To 5

            width = (_infoArea.Width - _infoArea.Width * 0.36F) / 6.0F
            ci = New ColumnInfo(ci.Left + ci.Width, width)
            columns.Add(CType(PowerWireWidthColumns.太さ1 + I, PowerWireWidthColumns), ci)

        Next


        ' Outer key is the printed system number; inner key is the row order from 1, so row a gets
        ' 1 when present and ｂ follows.
        Dim powerSupplyWireData As New Generic.Dictionary(Of Integer, Dictionary(Of Integer, PowerSupplyWiringItem))

        For I = 0 To _usedTubingSystems.Count - 1

            Dim sys = _usedTubingSystems(_usedTubingSystems.Keys(I))

            ' Systems without an outdoor division contribute no rows.
            If sys.OutdoorUnitDivision Is Nothing Then Continue For

            Dim singleCassetteData As New Generic.Dictionary(Of Integer, PowerSupplyWiringItem)

            ' マルチＥ形のエスパシオのとき
            If sys.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_E形エスパシオ AndAlso
            Not sys.OutdoorUnits.Typical.Master.PowerSourceMinWidth_mm2 = "" Then

                Select Case sys.PowerSupplyWiringType

                    ' In two-wire wiring, the units are found by walking each power switch to its
                    ' first wire and then to that wire's first load. A later switch overwrites a
                    ' unit found by an earlier one.
                    Case PowerSupplyWiringTypeKeys.電源配線2線式

                        Dim Outdoor As OutdoorUnit = Nothing
                        Dim Indoor As IndoorUnit = Nothing

                        For Each sw As PowerSwitch In sys.PowerSwitches

                            ' 一次側室外機設定
                            If sw.PWOutItems.Count > 0 AndAlso
                                TypeOf (sw.PWOutItems(0)) Is PowerWire Then

                                Dim wire = CType(sw.PWOutItems(0), PowerWire)

                                If wire.PWOutItems.Count > 0 AndAlso
                                    TypeOf (wire.PWOutItems(0)) Is OutdoorUnit Then

                                    Outdoor = CType(wire.PWOutItems(0), OutdoorUnit)

                                End If

                            End If

                            ' 一次側室内機設定
                            If sw.PWOutItems.Count > 0 AndAlso
                                TypeOf (sw.PWOutItems(0)) Is PowerWire Then

                                Dim wire = CType(sw.PWOutItems(0), PowerWire)

                                If wire.PWOutItems.Count > 0 AndAlso
                                    TypeOf (wire.PWOutItems(0)) Is IndoorUnit Then

                                    Indoor = CType(wire.PWOutItems(0), IndoorUnit)

                                End If

                            End If

                        Next


                        ' If no outdoor unit was found, row a keeps its dash defaults and is still
                        ' added.
                        Dim pws As New PowerSupplyWiringItem("a") ' カッコ"a"表示
                        If Not Outdoor Is Nothing Then

                            ' Widths are copied as display strings, and any ※ inside them later
                            ' triggers the footnote.
                            pws.MinWidth = Outdoor.Master.PowerSourceMinWidth_mm2
                            For K = 0 To 5
                                readWord = Outdoor.Master.PowerSourceWidth_mm2(K)
                                pws.Width(K) = readWord
                            Next

                        End If

                        ' Keys are assigned sequentially, so Count + 1 is the next free row
                        ' number; rows with an empty minimum width are dropped.
                        If Not singleCassetteData.ContainsKey(singleCassetteData.Count + 1) AndAlso
                            Not pws.MinWidth = String.Empty Then
                            singleCassetteData.Add(singleCassetteData.Count + 1, pws)
                        End If

                        pws = New PowerSupplyWiringItem("ｂ") ' カッコ"ｂ"表示
                        ' Row ｂ is filled only for 1 to 4 indoor units, because the master's
                        ' PowerSupplyWiringItem is indexed by count − 1. For example, 3 units read
                        ' entry 2.
                        If sys.IndoorUnits.Count >= 1 And sys.IndoorUnits.Count <= 4 AndAlso
                            Not Indoor Is Nothing Then

                            pws.MinWidth = Indoor.Master.PowerSupplyWiringItem(sys.IndoorUnits.Count - 1).MinWidth_mm2
                            For K = 0 To 5
                                pws.Width(K) = Indoor.Master.PowerSupplyWiringItem(sys.IndoorUnits.Count - 1).Width_mm2(K)
                            Next

                        End If

                        If Not singleCassetteData.ContainsKey(singleCassetteData.Count + 1) AndAlso
                            Not pws.MinWidth = String.Empty Then
                            singleCassetteData.Add(singleCassetteData.Count + 1, pws)
                        End If


                    Case Else

                        ' Continue For leaves both the Select and this system, so the system adds
                        ' no rows.
                        Dim eMasterIndoor = sys.GetEtypeMainIndoorUnit()
                        If eMasterIndoor Is Nothing Then Continue For

                        Dim apt As PowerSupplyWiringTypeKeys

                        ' A wiring type ID of 0 on the unit master falls back to the division
                        ' master's ID.
                        apt = CType(eMasterIndoor.Master.PowerSupplyWiringTypeID, PowerSupplyWiringTypeKeys)
                        If apt = 0 Then
                            apt = CType(eMasterIndoor.MasterDivision.PowerSupplyWiringTypeID, PowerSupplyWiringTypeKeys)
                        End If

                        ' The table key combines the wiring type, the outdoor model name and the
                        ' indoor unit count. A missing key exits the Select with no rows, so the
                        ' system is left out.
                        Dim key = MakePowerSupplyTableKey(apt, sys.OutdoorUnits.Typical.Master.ModelName, sys.IndoorUnits.Count)
                        If Not FixedDatas.PowerSupplyTable.ContainsKey(key) Then Exit Select

                        Dim powerSupplyItem = FixedDatas.PowerSupplyTable(key)

                        Dim pws As New PowerSupplyWiringItem("a") ' カッコ"a"表示
                        pws.MinWidth = powerSupplyItem.OutMinWidth_mm2
                        For K = 0 To 5
                            pws.Width(K) = powerSupplyItem.OutWidth(K)
                        Next

                        If Not singleCassetteData.ContainsKey(singleCassetteData.Count + 1) AndAlso
                        Not pws.MinWidth = String.Empty Then
                            singleCassetteData.Add(singleCassetteData.Count + 1, pws)
                        End If

                        pws = New PowerSupplyWiringItem("ｂ") ' カッコ"ｂ"表示
                        pws.MinWidth = powerSupplyItem.InMinWidth_mm2
                        For K = 0 To 5
                            pws.Width(K) = powerSupplyItem.InWidth(K)
                        Next

                        If Not singleCassetteData.ContainsKey(singleCassetteData.Count + 1) AndAlso
                            Not pws.MinWidth = String.Empty Then
                            singleCassetteData.Add(singleCassetteData.Count + 1, pws)
                        End If

                End Select
                ' Systems that produced no rows are left out of the table entirely.
                If singleCassetteData.Count > 0 Then
                    powerSupplyWireData.Add(sys.IndexOf + 1, singleCassetteData)
                End If

            End If

        Next


        ' With no rows at all, nothing is drawn or measured and the cursor stays where it was.
        If powerSupplyWireData.Count = 0 Then Return _currentTableUnderLine


        ' The block starts half a line below the previous table. Title and header take one line
        ' each, so with two systems of two rows and line height h, the underline ends at the old
        ' underline + 6.5h.
        _currentTableTopLine = _currentTableUnderLine + _normalFontHeight / 2.0F
        _currentY = _currentTableTopLine + _normalFontHeight

        If Not getBlockSize Then

            ' 電源線太さ・最大こう長
            readWord = "電源線太さによる最大こう長"
            _textSize = e.Graphics.MeasureString(readWord, _normalFont)
            ' The title is centred across the whole info area.
            e.Graphics.DrawString(readWord, _normalFont, Brushes.Black, _infoArea.Left + _infoArea.Width / 2.0F - _textSize.Width / 2.0F, _currentTableTopLine + _normalFontMarginTop)
            e.Graphics.DrawLine(_linePen, _infoArea.Left, _currentTableTopLine + _normalFontHeight, _infoArea.Right, _currentTableTopLine + _normalFontHeight)

            _currentY = _currentTableTopLine + _normalFontHeight

            ' 系統
            readWord = "系統"
            _textSize = e.Graphics.MeasureString(readWord, _normalFont)
            ' Each header label is centred in its column by subtracting half its measured width
            ' from the column centre.
            e.Graphics.DrawString(readWord, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.系統).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
            e.Graphics.DrawLine(_linePen, columns(PowerWireWidthColumns.系統).Left, _currentY, columns(PowerWireWidthColumns.系統).Left, _currentY + _normalFontHeight)

            ' 記号
            readWord = "記号"
            _textSize = e.Graphics.MeasureString(readWord, _normalFont)
            e.Graphics.DrawString(readWord, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.記号).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
            e.Graphics.DrawLine(_linePen, columns(PowerWireWidthColumns.記号).Left, _currentY, columns(PowerWireWidthColumns.記号).Left, _currentY + _normalFontHeight)

            ' 最小太さ
            readWord = "最小太さ"
            _textSize = e.Graphics.MeasureString(readWord, _normalFont)
            e.Graphics.DrawString(readWord, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.最小太さ).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
            e.Graphics.DrawLine(_linePen, columns(PowerWireWidthColumns.最小太さ).Left, _currentY, columns(PowerWireWidthColumns.最小太さ).Left, _currentY + _normalFontHeight)
            e.Graphics.DrawLine(_linePen, columns(PowerWireWidthColumns.最小太さ).Right, _currentY, columns(PowerWireWidthColumns.最小太さ).Right, _currentY + _normalFontHeight)

            ' 太さ１～６（最大こう長）
            readWord = "電源線太さ mm2（最大こう長 m）"
            _textSize = e.Graphics.MeasureString(readWord, _normalFont)
            ' The caption for all six thickness columns is centred on the third one, so it sits
            ' roughly over the group.
            e.Graphics.DrawString(readWord, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.太さ3).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
            ' Below the header, only the 系統 column gets a rule; the other columns get theirs from
            ' the first data row's top line.
            e.Graphics.DrawLine(_linePen, columns(PowerWireWidthColumns.系統).Left, _currentY + _normalFontHeight, columns(PowerWireWidthColumns.記号).Left, _currentY + _normalFontHeight)

        End If

        ' Moves the cursor from the header row to the first data row; this also happens in the
        ' measuring pass.
        _currentY += _normalFontHeight

        For Each kvp In powerSupplyWireData

            Dim singleSysWireData = kvp.Value

            Dim isFirst As Boolean = True
            For Each pws In singleSysWireData.Values

                If Not getBlockSize Then

                    ' 系統
                    If isFirst Then
                        ' The system number is printed once per system, zero-padded; key 3 gives
                        ' [03].
                        readWord = "[" & kvp.Key.ToString("00") & "]"
                        _textSize = e.Graphics.MeasureString(readWord, _normalFont)
                        e.Graphics.DrawString(readWord, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.系統).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
                        isFirst = False
                    End If

                    ' 記号
                    _textSize = e.Graphics.MeasureString(pws.Code, _normalFont)
                    e.Graphics.DrawString(pws.Code, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.記号).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)

                    ' 最小太さ
                    _textSize = e.Graphics.MeasureString(pws.MinWidth, _normalFont)
                    e.Graphics.DrawString(pws.MinWidth, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.最小太さ).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
                    ' A ※ in any cell means the footnote under the table is needed.
                    If 0 <= pws.MinWidth.IndexOf("※") Then warningRequired = True

                    ' 太さ１～６（最大こう長）
                    For K = 0 To 5

                        _textSize = e.Graphics.MeasureString(pws.Width(K), _normalFont)
                        e.Graphics.DrawString(pws.Width(K), _normalFont, Brushes.Black, columns(CType(PowerWireWidthColumns.太さ1 + K, PowerWireWidthColumns)).Center - _textSize.Width / 2.0F, _currentY + _normalFontMarginTop)
                        If 0 <= pws.Width(K).IndexOf("※") Then warningRequired = True

                    Next

                    ' The row's top rule starts at 記号, so 系統 reads as one merged cell across a
                    ' system's rows.
                    e.Graphics.DrawLine(_linePen, columns(PowerWireWidthColumns.記号).Left, _currentY, _infoArea.Right, _currentY)

                End If

                ' Repeated outside the drawing branch so that the measuring pass also knows
                ' whether the footnote line adds height.
                If 0 <= pws.MinWidth.IndexOf("※") Then warningRequired = True
                For K = 0 To 5
                    If 0 <= pws.Width(K).IndexOf("※") Then warningRequired = True
                Next

                _currentY += _normalFontHeight

                If Not getBlockSize Then
                    Dim cellKey As PowerWireWidthColumns
                    For I = 1 To PowerWireWidthColumns.max
                        ' 線種 is 0, so the keys run from 記号 through 太さ6 and each column's left edge
                        ' is drawn. The 系統 left edge comes from the frame.
                        cellKey = CType(PowerWireColumns.線種 + I, PowerWireWidthColumns)
                        e.Graphics.DrawLine(_linePen, columns(cellKey).Left, _currentY - _normalFontHeight, columns(cellKey).Left, _currentY)
                    Next
                End If

            Next

            If Not getBlockSize Then
                ' Closes the merged 系統 cell under each system's last row.
                e.Graphics.DrawLine(_linePen, columns(PowerWireWidthColumns.系統).Left, _currentY, columns(PowerWireWidthColumns.記号).Left, _currentY)
            End If

        Next


        ' The frame spans the title, the header and all rows, but not the footnote.
        _currentTableUnderLine = _currentY

        If Not getBlockSize Then

            ' 枠
            e.Graphics.DrawRectangle(_linePen, _infoArea.Left, _currentTableTopLine, _infoArea.Width, _currentTableUnderLine - _currentTableTopLine)

        End If

            ' ※表記追加
            readWord = "※電源端子板の最大太さを超える接続になるため、ユニット近傍にプルボックス（現地調達）を使用してください。"
            If warningRequired Then

                ' The note line is counted in the measuring pass too, but drawn only in the
                ' drawing pass.
                If Not getBlockSize Then e.Graphics.DrawString(readWord, _normalFont, Brushes.Black, columns(PowerWireWidthColumns.系統).Left, _currentY + _normalFontMarginTop)

                ' The footnote sits below the frame and adds one line to the block height.
                _currentY += _normalFontHeight
                _currentTableUnderLine = _currentY

            End If

        ' Captured before any restore, so the measuring pass still returns the computed bottom.
        Dim retUnderLine = _currentTableUnderLine

        ' A measuring pass must leave the cursor fields untouched so that the real drawing pass
        ' can start from the same place.
        If getBlockSize Then
            _currentY = editTopY
            _currentTableTopLine = editTableTopLine
            _currentTableUnderLine = editTableUnderLine
        End If


        Return retUnderLine

    End Function



End Class
End Namespace
