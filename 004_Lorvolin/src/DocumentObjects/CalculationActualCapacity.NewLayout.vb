Option Explicit On

Namespace DocumentObjects
    Partial Public Class CalculationActualCapacity

        ''' <summary>
        ''' 新レイアウトの実能力計算 (PAC, 能力計算DLL の系統, ハイブリッドの PAC 側)
        ''' </summary>
        ''' <remarks>
        ''' Each indoor unit gets its share of the outdoor capacity corrected by its air condition
        ''' and equivalent length, as in the old layout. The new layout also shows the capacity
        ''' corrected by the air condition alone (RevisionCapacity), and for the whole outdoor side
        ''' the rated total with the capacity-weighted air-condition and length factors. In the
        ''' hybrid mode only the PAC outdoor units entered the rated totals (see Calculation).
        ''' </remarks>
        Private Function CalcPAC_NewLayout(ByVal mode As CalculatingExceptionMode, ByVal type As EnergyTypes) As Boolean

            If Not CalcPAC_OldLayout() Then Return False

            For Each ch As CoolHeatKeys In New CoolHeatKeys() {CoolHeatKeys.冷房, CoolHeatKeys.暖房}
                Dim shareTotal As Decimal = 0D
                Dim byTemp As Decimal = 0D
                Dim byLength As Decimal = 0D
                For Each calcResult As IndoorUnitCalcResult In _indoorResults.Values
                    calcResult.RevisionCapacity(ch) = Math.Round(calcResult.RatedCapacity(ch) * calcResult.CapaEstimationByTemp(ch) / 100D, 2)
                    shareTotal += calcResult.EstimationCapa_kw(ch)
                    byTemp += calcResult.EstimationCapa_kw(ch) * calcResult.CapaEstimationByTemp(ch)
                    byLength += calcResult.EstimationCapa_kw(ch) * calcResult.CapaEstimationByLength(ch)
                Next

                _outdoorResultTotal.RatedCapacity(ch) = _systemResult(ch)
                If shareTotal > 0D Then
                    _outdoorResultTotal.CapaEstimationByTemp(ch) = Math.Round(byTemp / shareTotal, 2)
                    _outdoorResultTotal.CapaEstimationByLength(ch) = Math.Round(byLength / shareTotal, 2)
                End If
                _outdoorResultTotal.CapaEstimationByFrostDefrost(ch) = 100D
            Next

            Return True

        End Function

    End Class
End Namespace
