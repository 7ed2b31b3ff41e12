' Sizes up the connector feeding each indoor unit when it is longer than 30 m. This applies to a
' fixed set of outdoor unit group keys that differs between the 国内 application mode and other
' modes. IsTarget chooses the systems, and SizeUp tags every qualifying indoor-unit connector and
' sets a localized notice when any was tagged.
Imports Lorvolin.DocumentObjects

Public Class SizeUp_IndoorUnitConnectedTubeLengthOver30m
    Inherits SizeUpItemBase

    ''' <summary>
    ''' Compared with strict greater-than: 30.5 m qualifies, 30 m does not.
    ''' </summary>
    Private Const _limitLength As Decimal = 30

    Public Sub New(asu As AutoSizeUp, sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    ''' <summary>
    ''' Depends only on the application mode and the outdoor unit group key, not on HR boxes.
    ''' </summary>
    Public Overrides Function IsTarget(ts As TubingSystem) As Boolean

        Dim ret As Boolean = False
        If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

            Dim groupKey = ts.OutdoorUnitDivision.GroupKey
            ' The two range tests rely on the numeric order of OutdoorUnitGroupKeys: every key
            ' from the lower named key to the upper one, inclusive, is accepted.
            If groupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY OrElse
                    (groupKey >= PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5HP_LE2 AndAlso groupKey <= PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5HP_LE2_WH) _
            OrElse (groupKey >= PpgGlobalModule.OutdoorUnitGroupKeys.PAC_Single_PE3_3WAY AndAlso groupKey <= PpgGlobalModule.OutdoorUnitGroupKeys.PAC_Single_PE7_3WAY_WH) Then

                ret = True
            End If

        Else

            Dim groupKey = ts.OutdoorUnitDivision.GroupKey
            If groupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_Single_PE2_3WAY OrElse groupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_Single_PE3_3WAY OrElse
                    groupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LE2 OrElse groupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5HP_LE2_R32 OrElse
                    groupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32 OrElse groupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5_6_7HP_LZ5_R32 Then

                ret = True
            End If
        End If
        Return ret

    End Function

    Public Overrides Function SizeUp(ts As TubingSystem) As Boolean

        Dim ret = False

        ' Iterates all indoor-unit objects in _asu.Datas; ts only supplies the group key and the
        ' 3-way flag.
        For Each ab In _asu.Datas.Values.Where(Function(a) a.ObjectType = PpgGlobalModule.ObjectTypeKeys.室内機)

            Dim indoorUnit = CType(ab, AbstructionObject)

            If indoorUnit.InConnectors.Count > 0 Then

                Dim indoorUnitInCnct As AbstructionConnector = indoorUnit.InConnectors(0)
                ' The main connector is excluded even when it is long. Reasons are appended
                ' without clearing earlier ones, unlike the HR box capacity rule.
                If indoorUnitInCnct.Length > _limitLength AndAlso indoorUnitInCnct.IsMainConnector = False Then
                    '1台だったらすべてサイズアップ、2台連結でひとつのパス設定の場合は上から2本目のみサイズアップするが
                    '現状の内容が2本目のL1から連結の場合L1をサイズアップするのは仕方ない
                    If ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32 AndAlso
                            TypeOf indoorUnitInCnct.RelatedObject Is Tube AndAlso
                            CType(indoorUnitInCnct.RelatedObject, Tube).Master IsNot Nothing AndAlso
                            CDbl(CType(indoorUnitInCnct.RelatedObject, Tube).Master.LiquidPipeSize) = 6.35 Then
                        ' For the LZ2_R32 group, a connector whose tube master has a 6.35 liquid
                        ' pipe size keeps its liquid pipe, and only gas (plus discharge on 3-way)
                        ' is sized up. Every other long connector gets both gas and liquid.
                        indoorUnitInCnct.SizeUpReasons.Add(_sizeUpType)
                        Dim pipeSetInfo As New SizeUpInfoPipeSet
                        pipeSetInfo.Gas = True
                        pipeSetInfo.Liquid = False
                        If ts.OutdoorUnitDivision.Is3way Then
                            pipeSetInfo.Discharge = True
                        End If
                        pipeSetInfo.Length = indoorUnitInCnct.Length
                        indoorUnitInCnct.Add(pipeSetInfo)
                    Else
                        indoorUnitInCnct.SizeUpReasons.Add(_sizeUpType)
                        Dim pipeSetInfo As New SizeUpInfoPipeSet
                        pipeSetInfo.Gas = True
                        pipeSetInfo.Liquid = True
                        If ts.OutdoorUnitDivision.Is3way Then
                            pipeSetInfo.Discharge = True
                        End If
                        pipeSetInfo.Length = indoorUnitInCnct.Length
                        indoorUnitInCnct.Add(pipeSetInfo)
                    End If
                    ret = True
                End If

            End If
        Next

        If ret Then
            ' The notice is Japanese in 国内 mode and English otherwise.
            If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                _sizeUpMessage = "室内機接続配管が30mを超えています。" & vbCrLf & "室内機接続配管をサイズアップします。"
            Else
                _sizeUpMessage = "The indoor unit connection pipe exceeds 30m." & vbCrLf & "Increase the size of the indoor unit connection pipe."
            End If
        End If
        Return ret

    End Function

End Class
