' Marks the gas side of the main piping for enlargement once the main run is longer than 50 m, and
' also the discharge side on 3-way systems. IsTarget picks the eligible outdoor unit groups: one
' list applies in 国内 mode, and in other modes a second list applies together with horsepower bands
' for PAC_2WAY_MS3. SizeUp works on the shared AutoSizeUp graph in _asu. When the main connector
' ends at a 分岐菅, it walks the tube chain of the main connector and of each connector that shares
' its Master, enlarging tubes up to the 50 m point. Otherwise it enlarges the first 50 m of the
' single main connector. A localized message is stored only when at least one entry was added.
Imports Lorvolin.DocumentObjects

''' <summary>
''' メイン配管長が50mを超えていた場合にサイズアップする考慮
''' </summary>
''' <remarks>
''' i板「配管長による注意メッセージ」を参照
''' </remarks>
Public Class SizeUp_MainTube50m
    Inherits SizeUpItemBase

    ''' <summary>
    ''' 制限長さです。
    ''' </summary>
    Const _limitLength As Decimal = 50D

    Public Sub New(asu As AutoSizeUp, sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    ''' <summary>
    ''' 対象となる空気調和機かどうかを判定します。
    ''' </summary>
    ''' <param name="ts">対象</param>
    ''' <returns>Trueなら対象</returns>
    Public Overloads Overrides Function IsTarget(ts As TubingSystem) As Boolean
        Dim result As Boolean = False
        If _asu.Root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN1形W3WAY,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN形スーパーWマルチ,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BS形スーパーWマルチ高効率,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    result = True
            End Select
        Else
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3
                    ' Only these horsepower bands qualify, bounds included. For example, 8 HP and
                    ' 10 HP qualify, but 12 HP and 40 HP do not.
                    If ts.TotalHorsePower >= 8 AndAlso ts.TotalHorsePower <= 10 Then
                        result = True
                    ElseIf ts.TotalHorsePower >= 16 AndAlso ts.TotalHorsePower <= 24 Then
                        result = True
                    ElseIf ts.TotalHorsePower >= 62 AndAlso ts.TotalHorsePower <= 70 Then
                        result = True
                    End If
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_8_10HP,
                    PpgGlobalModule.OutdoorUnitGroupKeys.PAC_3WAY_MF3
                    result = True
            End Select
        End If
        Return result
    End Function

    ''' <summary>
    ''' サイズアップ処理をします。
    ''' </summary>
    ''' <remarks>処理の終了後、配管系統図上に再配置をお願いします。</remarks>
    Public Overloads Overrides Function SizeUp(ts As TubingSystem) As Boolean
        Dim result As Boolean = False


        ' A main connector whose NeedSizeUp is already True is left alone by this rule.
        If _asu.MainConnector IsNot Nothing AndAlso _asu.MainConnector.OutObject IsNot Nothing _
            AndAlso _asu.MainConnector.NeedSizeUp = False Then
            '-----ここから'
            If _asu.MainConnector.OutObject.ObjectType = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                ' The main connector is added first, and the Contains check keeps the list free of
                ' duplicates, so each connector's chain is walked once.
                Dim mainConnectors As New List(Of AbstructionConnector)
                mainConnectors.Add(_asu.MainConnector)
                If _asu.MainConnector.Master IsNot Nothing Then
                    For Each row As AbstructionBase In _asu.Datas.Values
                        If row IsNot _asu.MainConnector AndAlso TypeOf row Is AbstructionConnector Then
                            Dim conn As AbstructionConnector = row
                            If conn.Master IsNot Nothing Then
                                If _asu.MainConnector.Master.Equals(conn.Master) Then
                                    If mainConnectors.Contains(conn) = False Then
                                        mainConnectors.Add(conn)
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If


                For Each _mainConnector As AbstructionConnector In mainConnectors
                    Dim tubeList As New List(Of AbstructionConnector)
                    Dim total As Double = 0
                    Dim over As AbstructionConnector = Nothing


                    ' GetTopConnectedTubeList fills a fresh list for this connector, which is then
                    ' reversed. Lengths accumulate in that reversed order, so the entries start
                    ' from the end that was added last.
                    _asu.GetTopConnectedTubeList(_mainConnector, _asu.MainConnector, tubeList, True)
                    tubeList.Reverse()
                    '管の合計が50を超えるコネクタを調べる。
                    For Each _tube As AbstructionConnector In tubeList
                        ' Worked example: tubes of 20, 25 and 15 m give running totals of 20 and
                        ' 45. At the third tube, 45 + 15 = 60 exceeds 50, so that tube gets an
                        ' entry of 50 - 45 = 5 m and the walk stops. A chain whose total stays at
                        ' or below 50 m gets nothing.
                        If total + _tube.Length > _limitLength Then
                            ' The reason is recorded on the connector whose chain is being walked,
                            ' not on the tube that crosses the limit.
                            _mainConnector.SizeUpReasons.Add(_sizeUpType)
                            Dim info As New SizeUpInfoPipeSet()
                            info.Gas = True
                            info.Liquid = False
                            If ts.OutdoorUnitDivision.Is3way = True Then
                                info.Discharge = True
                            End If
                            If total + _tube.Length = _limitLength Then
                                info.Length = _tube.Length
                            Else
                                info.Length = _limitLength - total
                            End If
                            _tube.Add(info)
                            over = _tube
                            result = True
                            ' Leaving the loop here keeps the tubes after the crossing point
                            ' unchanged.
                            Exit For
                        End If
                        total += _tube.Length
                    Next
                    ' Every tube before the crossing one gets an entry for its full length. In the
                    ' example above, the 20 m and 25 m tubes are enlarged completely.
                    If over IsNot Nothing Then
                        For Each con As AbstructionConnector In tubeList
                            If con Is over Then
                                Exit For
                            Else
                                Dim info As New SizeUpInfoPipeSet()
                                info.Gas = True
                                info.Liquid = False
                                If ts.OutdoorUnitDivision.Is3way = True Then
                                    info.Discharge = True
                                End If
                                info.Length = con.Length
                                con.Add(info)
                            End If
                        Next
                    End If
                Next


            Else
                ' When the main connector does not end at a branch pipe, it is treated as a single
                ' run, and only lengths strictly over 50 m count.
                If _asu.MainConnector.Length > _limitLength Then
                    _asu.MainConnector.SizeUpReasons.Add(_sizeUpType)
                    Dim info As New SizeUpInfoPipeSet()
                    info.Gas = True
                    info.Liquid = False
                    If ts.OutdoorUnitDivision.Is3way = True Then
                        info.Discharge = True
                    End If
                    ' Only the first 50 m is enlarged: a 72 m main connector receives a 50 m
                    ' entry, not a 72 m one.
                    info.Length = _limitLength
                    _asu.MainConnector.Add(info)
                    result = True
                End If
            End If
        End If
        '-----ここまで'

        If result = True Then
            ' The message language follows the application mode, and every mode other than 国内 gets
            ' the English text.
            If _asu.Root.ApplicationMode = Lorvolin.Root.ApplicationModeKeys.国内 Then
                _sizeUpMessage = "メイン配管長が50mを超えています。" & vbCrLf _
                    & "配管をサイズアップします。"
            Else
                _sizeUpMessage = "Main Tubing Length exceeds 50m." & vbCrLf _
                    & "The size of piping is enlarged."
            End If
        End If
        Return result
    End Function

End Class
