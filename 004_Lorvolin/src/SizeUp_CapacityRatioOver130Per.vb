' Automatic size-up rule for GHP systems whose indoor-to-outdoor capacity ratio goes above 130
' percent, built on SizeUpItemBase and working on the shared AutoSizeUp object passed to the
' constructor. IsTarget decides from the application mode and the outdoor unit division whether
' the rule applies to a TubingSystem. SizeUp then enlarges the main connector and the pipes
' feeding branches by adding SizeUpInfoPipeSet entries to connectors held in _asu. Each enlarged
' connector also gets _sizeUpType in its SizeUpReasons, and _sizeUpMessage is set in Japanese or
' English only when something was enlarged.
Imports Lorvolin.DocumentObjects

Public Class SizeUp_CapacityRatioOver130Per
    Inherits SizeUpItemBase

    Public Sub New(ByVal asu As AutoSizeUp, ByVal sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    ' 該当するシステムであるかを返す。 - 戻り値... 該当する -> True, 該当しない -> False
    Public Overrides Function IsTarget(ByVal ts As TubingSystem) As Boolean
        ' In the 国内 mode the answer depends on the division's Type, GroupKey and Renewal flag. In
        ' any other mode every GHP division is a target and every other division is not.
        If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' GHP以外は対象外
            If ts.OutdoorUnitDivision.Type <> PpgGlobalModule.EnergyTypes.GHP Then
                Return False

            Else
                ' The four hybrid group keys are excluded whether or not Renewal is set.
                Select Case ts.OutdoorUnitDivision.GroupKey
                    Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル,
                         PpgGlobalModule.OutdoorUnitGroupKeys.GHP_U1ハイブリッドシステム_リニューアル
                        Return False
                    Case Else
                        ' リニューアル系は対象外
                        If ts.OutdoorUnitDivision.Renewal Then
                            Select Case ts.OutdoorUnitDivision.GroupKey
                                Case PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2シングル_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2マルチ_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大容量_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1_3Wayマルチ_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1大容量_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1マルチ_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T1シングル_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3エクセルプラス_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_KZ,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_SRC_S0,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_新4方ケース,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_S3_HiPowerエクセル_大容量ダクト_リニューアル,
                                     PpgGlobalModule.OutdoorUnitGroupKeys.GHP_T2大空間
                                    Return False
                                Case Else
                                    ' リニューアル以外
                            End Select
                        End If
                        ' Any GHP division that reaches here is a target, including one with
                        ' Renewal True whose key is outside the inner list.
                        Return True
                End Select
            End If

        Else
            If ts.OutdoorUnitDivision.Type = PpgGlobalModule.EnergyTypes.GHP Then
                Return True
            End If

        End If

        ' Reached only outside the 国内 mode for a non-GHP division, because every path in the 国内
        ' branch returns earlier.
        Return False
    End Function

    ' サイズアップ処理
    Public Overrides Function SizeUp(ByVal ts As TubingSystem) As Boolean
        Dim isSizeUp As Boolean = False

        ' ts indexed by the cooling key is compared with 130 using a strict greater-than. A ratio
        ' of 135 triggers the size-up, while exactly 130 does not.
        If ts(CoolHeatKeys.冷房) > _limitCapacityRatio Then
            ' 対象であればTubingSystem上のConnectorをサイズアップする
            ' メイン配管サイズアップ
            Dim info As SizeUpInfoPipeSet

            ' UpdateView() でサイズアップフラグを設定するためにサイズアップ情報を纏めておく
            _asu.MainConnector.SizeUpReasons.Add(_sizeUpType)

            ' Gas and liquid are both marked and Length is the connector's full length, so the
            ' whole main pipe is enlarged.
            info = New SizeUpInfoPipeSet
            info.Gas = True
            info.Liquid = True
            info.Length = _asu.MainConnector.Length
            _asu.MainConnector.Add(info)

            ' 室内機側枝管サイズアップ
            For Each ab In _asu.Datas.Values.Where(Function(a) a.ObjectType = PpgGlobalModule.ObjectTypeKeys.分岐菅)
                If TypeOf ab Is AbstructionObject Then
                    With CType(ab, AbstructionObject)
                        For Each ac In .InConnectors
                            ' Only pipes feeding a branch from an object other than the outdoor
                            ' unit are enlarged. A connector with no InObject is skipped, and so
                            ' is one whose NeedSizeUp is already True.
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

            ' Set once the main connector has been enlarged, even if no branch pipe qualified.
            isSizeUp = True
        End If

        ' The message is written only on a size-up, so a False return leaves _sizeUpMessage
        ' unchanged.
        If isSizeUp Then
            If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                _sizeUpMessage = "室内外容量比が130%を超えています。" & vbCrLf _
                               & "メイン配管をサイズアップします。"
            Else
                _sizeUpMessage = "Indoor and outdoor unit capacity ratio exceeds 130%." & vbCrLf _
                               & " The size of the main tube should be enlarged."
            End If
        End If

        Return isSizeUp
    End Function

    ''' <summary>
    ''' Compared with the cooling value of ts in percent, matching the 130% in the message.
    ''' </summary>
    Private Const _limitCapacityRatio As Decimal = 130 ' 室内外容量比サイズアップ制限

End Class
