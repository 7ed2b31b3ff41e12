' Writes the tubing summary table of a text export: a two-row header, one row per tube in the unit
' list, then rows of additional refrigerant charge totals summed over every tubing system. It
' overrides ExportTubingList from the base class and works through inherited state: _root supplies
' texts and the active document, _ulm supplies tubes and tubing systems, and _row is the current
' output row. _row is set to 4 on entry and advanced as rows are written, so later export steps
' start below this table.
Namespace TextExportObjects
Friend Class TextExportTotalTable_JP
    Inherits Global.Lorvolin.TextExportObjects.TextExportTotalTable

    Public Sub New(ByVal root As Root, ByVal fileName As String)
        MyBase.New(root, fileName)
    End Sub

    Protected Overrides Sub ExportTubingList()
        'スペース文字列作成
        Dim value As String = Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 26)
        Dim cellDataBuff As String = ""
        '開始行番号設定
        Me._row = 4
        '配管情報出力変数用キーセット
        Dim key As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表
        Dim offsetkey As TestResourceOffsetKeys = TestResourceOffsetKeys.Base
        'テーブルヘッダデータ設定
        Me.SetData(Me._row, TubingListColumnKeys.記号, Me._root.TextManager.GetText(key, offsetkey, 18))
        Me.SetData(Me._row, TubingListColumnKeys.配管サイズ, Me._root.TextManager.GetText(key, offsetkey, 19))
        Me.SetData(Me._row + 1, TubingListColumnKeys.配管サイズ, Me._root.TextManager.GetText(key, offsetkey, 20))
        ' Quantity header is formatted from the resource at key + 17 with "01" and the tubing
        ' system count padded to two digits, e.g. 3 systems gives "03".
        Me.SetData(Me._row, TubingListColumnKeys.数量, Me._root.TextManager.GetFormattedText(CInt(key) + 17, (New String() {"01", Me._root.ActiveDocument.TubingSystems.Count.ToString("00")})))
        Me.SetData(Me._row + 1, TubingListColumnKeys.数量, Me._root.TextManager.GetText(key, offsetkey, 9))
        Me.SetData(Me._row + 1, TubingListColumnKeys.チャージ量, Me._root.TextManager.GetText(key, offsetkey, 10))
        ' The header spans rows 4 and 5, so tube rows start at row 6.
        Me._row += 2

        '配管データ設定
        For Each kvp As KeyValuePair(Of Integer, Global.Lorvolin.DocumentObjects.UnitListItem) In Me._ulm.TubeList
            ' Each TubeList item's LinkObject must be a FixedTube, otherwise CType throws
            ' InvalidCastException.
            Dim tube As Global.Lorvolin.FixedDataObjects.FixedTube = CType(kvp.Value.LinkObject, Global.Lorvolin.FixedDataObjects.FixedTube)
            Me.SetData(Me._row, TubingListColumnKeys.記号, tube.Text)
            '配管サイズ設定
            cellDataBuff = (tube.GasPipeSize.ToString("0.00") & value)
            cellDataBuff &= tube.LiquidPipeSize.ToString("0.00")
            If tube.TubeType = PpgGlobalModule.TubeTypes._3Way Then
                '暖房管の場合、第3管を追加する。
                cellDataBuff = (cellDataBuff & value & tube.DischargePipeSize.ToString("0.00"))
            End If
            Me.SetData(Me._row, TubingListColumnKeys.配管サイズ, cellDataBuff)
            ' Total tube length is written with one decimal place.
            Me.SetData(Me._row, TubingListColumnKeys.数量, kvp.Value.LengthTotal.ToString("0.0"))
            Me.SetData(Me._row, TubingListColumnKeys.チャージ量, kvp.Value.AddChargeTotalText)
            Me._row += 1
        Next

        'ACS内配管封入量
        Dim UXLastEquipmentFlag As Boolean = False
        Dim totalAddCharge As Decimal = 0
        Dim totalTubeAddCharge As Decimal = 0   '配管追加封入量
        Dim totalOutdoorAddCharge As Decimal = 0    '屋外機追加封入量
        Dim totalIndoorAddCharge As Decimal = 0     '室内機追加封入量
        Dim totalStorageAddCharge As Decimal = 0    '蓄熱槽追加封入量
        Dim currentACSystemAddCharge As Global.Lorvolin.DocumentObjects.TubingSystem.AddChargeResult

        For Each currentTubingSystem As Global.Lorvolin.DocumentObjects.TubingSystem In Me._ulm.TubingSystems.Values
            'まず第1システム要素として計算。
            currentACSystemAddCharge = currentTubingSystem.CalcAddChargeResults(0)
            ' For a UX 1600 system the element 0 result is discarded: the first such system met
            ' uses element 1, the next uses 2, then 1 again. Non-UX systems in between don't reset
            ' the flag, so UX, normal, UX, UX gives 1, 0, 2, 1, and the pairing follows the
            ' iteration order of TubingSystems.Values.
            If currentTubingSystem.IsUXEquipment1600 = True Then
                '第2、第3システム要素パターンの場合、１台ずつ計算。
                If UXLastEquipmentFlag = True Then
                    currentACSystemAddCharge = currentTubingSystem.CalcAddChargeResults(2)
                    UXLastEquipmentFlag = False
                Else
                    currentACSystemAddCharge = currentTubingSystem.CalcAddChargeResults(1)
                    UXLastEquipmentFlag = True
                End If
            End If
            ' Every system adds to all four part totals; the grand total is summed from
            ' TotalAddCharge, not from these parts.
            totalTubeAddCharge += currentACSystemAddCharge.TubeAddCharge
            totalOutdoorAddCharge += currentACSystemAddCharge.OutdoorUnitsAddCharge
            totalIndoorAddCharge += currentACSystemAddCharge.IndoorUnitsAddCharge
            totalStorageAddCharge += currentACSystemAddCharge.StorageUnitsAddCharge
            totalAddCharge += currentACSystemAddCharge.TotalAddCharge
        Next

        ' Totals are written with three decimals, e.g. 1.5 becomes "1.500".
        Me.SetData(Me._row, TubingListColumnKeys.配管サイズ, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 41))
        Me.SetData(Me._row, TubingListColumnKeys.チャージ量, totalTubeAddCharge.ToString("#0.000"))
        Me._row += 1
        Me.SetData(Me._row, TubingListColumnKeys.配管サイズ, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 50))
        Me.SetData(Me._row, TubingListColumnKeys.チャージ量, totalOutdoorAddCharge.ToString("#0.000"))
        Me._row += 1
        Me.SetData(Me._row, TubingListColumnKeys.配管サイズ, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 51))
        Me.SetData(Me._row, TubingListColumnKeys.チャージ量, totalIndoorAddCharge.ToString("#0.000"))
        Me._row += 1
        Me.SetData(Me._row, TubingListColumnKeys.配管サイズ, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 52))
        Me.SetData(Me._row, TubingListColumnKeys.チャージ量, totalStorageAddCharge.ToString("#0.000"))
        Me._row += 1
        Me.SetData(Me._row, TubingListColumnKeys.配管サイズ, Me._root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 44))
        Me.SetData(Me._row, TubingListColumnKeys.チャージ量, totalAddCharge.ToString("#0.000"))
        ' The note goes on the row below the grand total without moving _row.
        Me.SetData(Me._row + 1, TubingListColumnKeys.配管サイズ, "（工場出荷時封入量は含まず）")

        ' Skips the grand total row, the note row and one blank row.
        Me._row += 3
    End Sub


End Class
End Namespace
