' Fills the tubing-list sheet of the text export through SetData and advances the shared _row
' cursor as it writes. ExportTubingList first gathers each tubing system's add-charge figures into
' a dictionary keyed by system Key. TotalResultDisp then writes those figures as a labelled block,
' and it writes the same dictionary a second time below the tube rows, this time without the
' refrigerant amount. System i owns two columns: 3 + 2*i holds lengths and 4 + 2*i holds charges,
' and the totals use the charge column.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

''' <summary>
''' Writes the tubing list. Rows are the per-system charge totals (国内 mode only), a header, one
''' row per tube with its sizes and each system's length and charge, and then the totals again.
''' </summary>
Friend Class TextExportTotalTableDetails_JP

    Inherits TextExportObjects.TextExportTotalTableDetails

    ''' <summary>
    ''' One tubing system's add-charge figures and refrigerant amount, stored in totalResults under
    ''' the system's Key.
    ''' </summary>
    Private Structure totalResultInfo
        Public totalTubeAddCharge As Decimal
        Public totalOutdoorUnitsAddCharge As Decimal
        Public totalIndoorUnitsAddCharge As Decimal
        Public totalStorageUnitsAddCharge As Decimal
        Public totalAddCharge As Decimal
        Public grandTotalAddCharge As Decimal
        Public totalRefrigerantAmount As Double
    End Structure

    Public Sub New(ByVal root As Root, ByVal fileName As String)
        MyBase.New(root, fileName)
    End Sub

    Public Overrides Sub ExportTubingList()

        ' Separator text placed between the pipe sizes in the size column, read once from the text
        ' resources.
        Dim slash_x As String = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 26)
        Dim unitsPipingReSize1 As String = ""

        _row = 3
        'TotalResult表示
        Dim totalResults As Dictionary(Of Integer, totalResultInfo) = New Dictionary(Of Integer, totalResultInfo)
        ' Only 国内 mode fills totalResults and writes the first totals block, which includes the
        ' refrigerant amount row.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For tsCnt As Integer = 0 To _ulm.TubingSystems.Count - 1
                Dim ts As TubingSystem = _ulm.TubingSystems.Values(tsCnt)

                ' Index 0 is the default result; a system with IsUXEquipment1600 set takes index
                ' 1, because uxFlg starts False on each pass.
                Dim targetResult As TubingSystem.AddChargeResult = ts.CalcAddChargeResults(0)
                Dim uxFlg As Boolean = False
                If ts.IsUXEquipment1600 = True Then
                    If uxFlg = True Then
                        targetResult = ts.CalcAddChargeResults(2)
                        uxFlg = False
                    Else
                        targetResult = ts.CalcAddChargeResults(1)
                        uxFlg = True
                    End If
                End If
                ' 結果を保持
                Dim r As totalResultInfo = New totalResultInfo
                r.totalTubeAddCharge = targetResult.TubeAddCharge
                r.totalOutdoorUnitsAddCharge = targetResult.OutdoorUnitsAddCharge
                r.totalIndoorUnitsAddCharge = targetResult.IndoorUnitsAddCharge
                r.totalStorageUnitsAddCharge = targetResult.StorageUnitsAddCharge
                r.totalAddCharge = targetResult.TotalAddCharge
                r.grandTotalAddCharge = targetResult.GrandTotalAddCharge
                r.totalRefrigerantAmount = ts.GetRefrigerantAmount(False, 0)
                ' Keyed by the system's Key rather than its position, so TotalResultDisp can look
                ' it up the same way; a duplicate Key would make Add throw.
                totalResults.Add(_ulm.TubingSystems.Values(tsCnt).Key, r)

            Next
            Call TotalResultDisp(totalResults, True)
        End If
        ' Two header rows follow: the labels go on _row, and the second size label and the system
        ' tags go on _row + 1.
        SetData(_row, TubingListColumnKeys.記号, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 11))
        SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 12))
        SetData(_row + 1, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 13))
        SetData(_row, TubingListColumnKeys.数量, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, TestResourceOffsetKeys.Base, 3))
        For i As Integer = 0 To _ulm.TubingSystems.Count - 1
            ' Tags are numbered from 1 with two digits; for example, the third system gets [03] in
            ' column 3 + 2*2 = 7, which is its length column.
            SetData(_row + 1, 3 + 2 * i, "[" & (i + 1).ToString("00") & "]")
        Next
        _row += 2

        For Each uli As KeyValuePair(Of Integer, UnitListItem) In _ulm.TubeList
            Dim fTube As FixedTube = uli.Value.LinkObject

            SetData(_row, TubingListColumnKeys.記号, fTube.Text)

            ' The size text is gas, separator, liquid, each with two decimals, plus a discharge
            ' size for 3-way tubes; for example, 15.88 and 9.52 give 15.88, the separator, then
            ' 9.52.
            unitsPipingReSize1 = fTube.GasPipeSize.ToString("0.00") & slash_x
            unitsPipingReSize1 = unitsPipingReSize1 & fTube.LiquidPipeSize.ToString("0.00")
            If fTube.TubeType = TubeTypes._3Way Then
                unitsPipingReSize1 = unitsPipingReSize1 & slash_x & fTube.DischargePipeSize.ToString("0.00")
            End If

            SetData(_row, TubingListColumnKeys.配管サイズ, unitsPipingReSize1)

            For i As Integer = 0 To _ulm.TubingSystems.Count - 1
                Dim strKey As Integer
                strKey = _ulm.TubingSystems.Values(i).Key
                ' Cells stay blank for any system where this tube's length is 0 or less; otherwise
                ' the length and charge go into that system's two columns on this row.
                If uli.Value.Length(strKey) > 0 Then
                    SetData(_row, 3 + 2 * i, uli.Value.Length(strKey).ToString(PpgGlobalModule.ConvertFormat("0.0")))
                    SetData(_row, 4 + 2 * i, uli.Value.AddCharge(strKey).ToString(PpgGlobalModule.ConvertFormat("0.000")))
                End If
            Next

            _row += 1
        Next

        ' Repeats the totals under the tube rows without the refrigerant amount row, then skips
        ' three more rows.
        Call TotalResultDisp(totalResults, False)
        _row += 3

    End Sub

    ''' <summary>
    ''' Writes five resource labels and a fixed note about the factory charge down the size column,
    ''' starting at _row. Each system's values then go into its charge column on the matching rows.
    ''' </summary>
    Private Sub TotalResultDisp(ByVal totalResults As Dictionary(Of Integer, totalResultInfo), ByVal refrigerantAmountFlg As Boolean)

        ' First row of the block; each system's values restart from this row.
        Dim totalScol As Integer = _row
        SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 41))
        _row += 1
        SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 50))
        _row += 1
        SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 51))
        _row += 1
        SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 52))
        _row += 1
        SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 44))
        _row += 1
        SetData(_row, TubingListColumnKeys.配管サイズ, "（工場出荷時封入量は含まず）")
        ' With the flag set, label 55 goes one row below the note and _row ends one row past it;
        ' without the flag, _row is left on the note row.
        If refrigerantAmountFlg = True Then
            _row += 1
            SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 55))
            _row += 1
        End If
        ' The charge column of system i is 4 + 2*i, so with two systems the totals land in columns
        ' 4 and 6.
        Dim totalCol As Integer = 4
        For tsCnt As Integer = 0 To _ulm.TubingSystems.Count - 1
            Dim totalRow As Integer = totalScol
            Dim scol As Integer = _ulm.TubingSystems.Values(tsCnt).Key
            Dim subTotal As totalResultInfo

            ' Looks the entry up by system Key, so totalResults must hold an entry for every
            ' system in TubingSystems, or the lookup throws.
            subTotal = totalResults(scol)
            SetData(totalRow, totalCol, subTotal.totalTubeAddCharge.ToString("#0.000"))
            totalRow += 1
            SetData(totalRow, totalCol, subTotal.totalOutdoorUnitsAddCharge.ToString("#0.000"))
            totalRow += 1
            SetData(totalRow, totalCol, subTotal.totalIndoorUnitsAddCharge.ToString("#0.000"))
            totalRow += 1
            SetData(totalRow, totalCol, subTotal.totalStorageUnitsAddCharge.ToString("#0.000"))
            totalRow += 1

            SetData(totalRow, totalCol, subTotal.totalAddCharge.ToString("#0.000"))
            totalRow += 1

            ' Skips the note row so the amount lines up with label 55: with first row s, the five
            ' charges fill rows s to s+4 and the amount lands on s+6.
            If refrigerantAmountFlg = True Then
                totalRow += 1
                SetData(totalRow, totalCol, subTotal.totalRefrigerantAmount.ToString("#0.00"))
                totalRow += 1
            End If
            totalCol += 2
        Next

    End Sub

End Class
