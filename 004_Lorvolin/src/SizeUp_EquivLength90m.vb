' Size-up rule for systems whose maximum equivalent tubing length exceeds 90. IsTarget picks
' systems by application mode. SizeUp reads the 最大配管相当長 entry of ts.LengthCheckItems to decide
' whether to act. It enlarges the main connector in _asu, then, depending on the energy type,
' either the branch in-connectors or the pipes sharing the main connector's master tube.
' _sizeUpType is recorded on each enlarged connector and _sizeUpMessage is set.
Imports Lorvolin.DocumentObjects

Public Class SizeUp_EquivLength90m
    Inherits SizeUpItemBase

    Public Sub New(ByVal asu As AutoSizeUp, ByVal sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    ''' <summary>
    ''' Compared with a strict greater-than against the equivalent-length check value, so 92
    ''' triggers and exactly 90 does not.
    ''' </summary>
    Public Const LimitLength As Decimal = 90    ' サイズアップ閾値 - 90ｍ

    ' 該当するシステムであるかを返す。 - 戻り値... 該当する -> True, 該当しない -> False
    Public Overrides Function IsTarget(ByVal ts As TubingSystem) As Boolean
        Dim isTargetSystem As Boolean = False

        If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' In the 国内 mode the division's own ShowTubingLengthOver90mMessage flag decides, with
            ' no GroupKey check.
            isTargetSystem = ts.OutdoorUnitDivision.ShowTubingLengthOver90mMessage

        Else
            ' Outside the 国内 mode a fixed GroupKey list applies, including the underlying values
            ' 58 to 59 inclusive.
            Select Case ts.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1,
                     CType(58, PpgGlobalModule.OutdoorUnitGroupKeys) To CType(59, PpgGlobalModule.OutdoorUnitGroupKeys),
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1_GE,
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1_Wマルチ_GE,
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_M1_3WAYマルチ_GF,
                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_ハイブリッド,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_3WAY_MF3, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_Split_8HP, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_8_10HP
                    isTargetSystem = True
            End Select
        End If

        Return isTargetSystem
    End Function

    ' サイズアップ処理
    Public Overrides Function SizeUp(ByVal ts As TubingSystem) As Boolean
        Dim isSizeUp As Boolean = False
        Dim info As SizeUpInfoPipeSet

        ' A system without a 最大配管相当長 entry is never enlarged by this rule. A main connector with
        ' NeedReducer set is also left alone, and the method then returns False.
        If ts.LengthCheckItems.ContainsKey(TubingLengthCheckItemKeys.最大配管相当長) _
                AndAlso ts.LengthCheckItems(TubingLengthCheckItemKeys.最大配管相当長).Value > LimitLength Then
            ' 相当長が90ｍを超える場合

            If Not _asu.MainConnector.NeedReducer Then
                ' リデューサーはサイズアップ対象外

                ' メイン配管サイズアップ
                ' UpdateView() でサイズアップフラグを設定するためにサイズアップ情報を纏めておく
                _asu.MainConnector.SizeUpReasons.Add(_sizeUpType)

                ' Unlike the capacity-ratio rule, the discharge line of the main pipe is marked
                ' along with gas and liquid, over the full length.
                info = New SizeUpInfoPipeSet
                info.Gas = True
                info.Liquid = True
                info.Discharge = True
                info.Length = _asu.MainConnector.Length
                _asu.MainConnector.Add(info)

                ' GHP systems enlarge branch in-connectors the same way the capacity-ratio rule
                ' does, without the discharge line.
                If ts.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
                    ' 室内機側枝管サイズアップ
                    For Each ab In _asu.Datas.Values.Where(Function(a) a.ObjectType = PpgGlobalModule.ObjectTypeKeys.分岐菅)
                        If TypeOf ab Is AbstructionObject Then
                            With CType(ab, AbstructionObject)
                                For Each ac In .InConnectors
                                    If ac.InObject IsNot Nothing _
                                            AndAlso ac.InObject.ObjectType <> PpgGlobalModule.ObjectTypeKeys.室外機 _
                                            AndAlso Not ac.NeedSizeUp Then

                                        ' UpdateView() でサイズアップフラグを設定するためにサイズアップ情報を纏めておく
                                        ac.SizeUpReasons.Add(_sizeUpType)

                                        'サイズアップ
                                        info = New SizeUpInfoPipeSet
                                        info.Gas = True
                                        info.Liquid = True
                                        info.Length = ac.Length
                                        ac.Add(info)
                                    End If
                                Next
                            End With
                        End If
                    Next

                Else
                    ' Other systems instead enlarge every ordinary pipe whose Master is the same
                    ' FixedTube object as the main connector's. If the main connector has no
                    ' Master, only the main pipe is enlarged.
                    Dim before As FixedDataObjects.FixedTube = _asu.MainConnector.Master
                    If before IsNot Nothing Then
                        For Each ao In _asu.Datas.Values
                            If ao.ObjectType = PpgGlobalModule.ObjectTypeKeys.配管 Then
                                With CType(ao, AbstructionConnector)
                                    Dim t As Tube = CType(.RelatedObject, Tube)
                                    ' Pipes connected to the outdoor unit and the main tube itself
                                    ' are excluded from this pass.
                                    If Not t.IsConnectOutdoorUnit AndAlso Not t.IsMainTube Then
                                        Dim a As FixedDataObjects.FixedTube = .Master
                                        ' Matching uses reference identity, and a pipe with no
                                        ' Master never matches.
                                        If a IsNot Nothing AndAlso before Is a Then
                                            If Not .NeedSizeUp Then ' "枝管が指定された配管径より大きい場合"と衝突しないかをチェック
                                                ' UpdateView() でサイズアップフラグを設定するためにサイズアップ情報を纏めておく
                                                .SizeUpReasons.Add(_sizeUpType)

                                                info = New SizeUpInfoPipeSet
                                                info.Gas = True
                                                info.Liquid = True
                                                ' The discharge line is marked only for 3-way
                                                ' divisions.
                                                If ts.OutdoorUnitDivision.Is3way Then
                                                    info.Discharge = True
                                                End If
                                                info.Length = .Length
                                                .Add(info)
                                            End If
                                        End If
                                    End If
                                End With
                            End If
                        Next
                    End If
                End If

                ' Set whenever the main connector was enlarged, regardless of how many other pipes
                ' matched.
                isSizeUp = True
            End If
        End If

        ' The message is set only on a size-up and is in Japanese or English according to the
        ' application mode.
        If isSizeUp Then
            If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                _sizeUpMessage = "相当長が90ｍを超えています。" & vbCrLf _
                               & "メイン配管をサイズアップします。"
            Else
                _sizeUpMessage = "The eqiv. tubing length is over 90m." & vbCrLf _
                               & "Size up the main pipe."
            End If
        End If

        Return isSizeUp
    End Function
End Class
