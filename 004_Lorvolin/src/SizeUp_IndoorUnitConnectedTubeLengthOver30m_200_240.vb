' Sizes up only the gas pipe of each indoor-unit connector longer than 30 m. It applies only to
' the PAC_Single_PE2_Oceania group in 海外版 mode, and only when the outdoor unit's master UnitSize
' exceeds 61.
Imports Lorvolin.DocumentObjects

Public Class SizeUp_IndoorUnitConnectedTubeLengthOver30m_200_240
    Inherits SizeUpItemBase

    Private Const _limitLength As Decimal = 30

    Public Sub New(asu As AutoSizeUp, sizeUpType As SizeUpTypes)
        MyBase.New(asu, sizeUpType)
    End Sub

    Public Overrides Function IsTarget(ts As TubingSystem) As Boolean

        Dim ret = False
        If _asu.Root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            ret = ts.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_Single_PE2_Oceania
        End If
        Return ret

    End Function

    Public Overrides Function SizeUp(ts As TubingSystem) As Boolean

        Dim ret = False
        Dim master As AbstructionObject = Nothing
        ' Takes the first 室外機 object in Datas enumeration order; later outdoor units are not
        ' examined.
        For Each ab In _asu.Datas.Values.Where(Function(a) a.ObjectType = PpgGlobalModule.ObjectTypeKeys.室外機)
            master = CType(ab, AbstructionObject)
            Exit For
        Next

        ' Example: UnitSize 71 passes and 61 does not. With no outdoor unit or no related object,
        ' nothing is sized up and ret stays False.
        If master IsNot Nothing AndAlso master.RelatedObject IsNot Nothing AndAlso CType(master.RelatedObject, OutdoorUnit).Master.UnitSize > 61 Then


            For Each ab In _asu.Datas.Values.Where(Function(a) a.ObjectType = PpgGlobalModule.ObjectTypeKeys.室内機)

                Dim indoorUnit = CType(ab, AbstructionObject)

                If indoorUnit.InConnectors.Count > 0 Then
                    Dim indoorUnitInCnct = indoorUnit.InConnectors(0)

                    ' Unlike the other length rule, the main connector is not excluded and the
                    ' discharge flag is never set.
                    If indoorUnitInCnct.Length > _limitLength Then
                        '2倍サイズはGASのみ
                        indoorUnitInCnct.SizeUpReasons.Add(_sizeUpType)
                        Dim pipeSetInfo As New SizeUpInfoPipeSet
                        pipeSetInfo.Gas = True
                        pipeSetInfo.Liquid = False
                        pipeSetInfo.Length = indoorUnitInCnct.Length
                        indoorUnitInCnct.Add(pipeSetInfo)
                        ret = True
                    End If
                End If
            Next
        End If

        If ret Then
            ' The notice is English only, matching the 海外版-only target.
            _sizeUpMessage = "The indoor unit connection pipe exceeds 30m." & vbCrLf & "Increase the size of the indoor unit connection pipe."
        End If
        Return ret

    End Function

End Class
