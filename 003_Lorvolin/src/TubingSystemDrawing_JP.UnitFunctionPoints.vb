' Rebuilds the connection points on every outdoor and indoor unit shape of the current tubing
' system, then redraws each shape. The layout depends on the input mode. Copy, Add and PasteEnd
' share one set of placement rules, and Rotate uses another. Each shape's point list is cleared
' before new points are added, so repeated calls replace the points rather than accumulate them.
Option Explicit On 
Option Strict On

Imports System.Linq
Imports Lorvolin.BaseCollections
Imports Lorvolin.Calculates
Imports Lorvolin.DocumentObjects
Imports Lorvolin.NoCodeCollections
Imports Lorvolin.LorvolinDocument
Imports Lorvolin.PipingSymbolCollection
Imports Lorvolin.SalaryFactorCollections
Imports Lorvolin.SecondRefrigerantPipingSizeCollection
Imports Lorvolin.UninationalPipingSizeCollection

Imports Belnedex.DrawingObjects

Partial Public Class TubingSystemDrawing_JP
    Inherits TubingSystemDrawing

#Region " Sub Drawing Procedures "


    ''' <summary>
    ''' 描画位置の調整を行う
    ''' </summary>
    Public Overrides Sub RefreshUnitFunctionPoints(ByVal mode As PpgGlobalModule.InputModeTypes)
        ' Modes not named in either Case do nothing here, so every shape keeps whatever function
        ' points it already had.
        Select Case mode
            Case PpgGlobalModule.InputModeTypes.Copy, PpgGlobalModule.InputModeTypes.Add, PpgGlobalModule.InputModeTypes.PasteEnd
                '室外機
                For Each outdoorUnit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                    With outdoorUnit.Shape
                        ' Clearing first means each call leaves exactly the points added below;
                        ' without it, every refresh would append another point at the pin.
                        .FunctionPoints.Clear()
                        .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X, .Pin.Y)
                        '描画
                        .Refresh()
                    End With
                Next
                '室内機
                For Each indoorUnit As IndoorUnit In Me._tubingSystem.IndoorUnits
                    With indoorUnit.Shape
                        .FunctionPoints.Clear()
                        ' In a twin system the unit gets two points placed symmetrically about the
                        ' pin instead of one point at the pin.
                        If indoorUnit.MasterDivision IsNot Nothing AndAlso indoorUnit.MasterDivision.TwinOutdoorUnit Then
                            'ツインで全系統
                            Dim xPos As Double = 10
                            'ツインのモードが別れの場合、室内機の矢印と配管だけを表示する
                            If Me._tubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
                                ' The half-spacing is 10 normally and 300 in 平面図 mode. For
                                ' example, a pin at X=1000 yields points at 700 and 1300 instead
                                ' of 990 and 1010.
                                xPos = 300
                            End If
                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X - xPos, .Pin.Y)
                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X + xPos, .Pin.Y)
                        Else
                            '室内機が下に出た場合の派生機種で機種によりサイズが異なる場合
                            If (Me._tubingSystem.GroupKey = 600 OrElse Me._tubingSystem.GroupKey = 610) _
                               AndAlso Me._tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                '78から63に型名した場合にサイズが異なる場合の対応
                                Select Case Me._tubingSystem.SetOutdoorUnit.UnitSize
                                    ' For group keys 600 and 610 with a set outdoor unit, sizes
                                    ' 850, 1120 and 1400 get a split of ±20. Points are added only
                                    ' when the unit has no InItems, and any other size adds none,
                                    ' so such an indoor unit can end up with an empty point list.
                                    Case 850, 1120, 1400
                                        If indoorUnit.InItems.Count = 0 Then
                                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X - 20, .Pin.Y)
                                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X + 20, .Pin.Y)
                                        End If
                                    ' Size 1600 uses a narrower split of ±10; for example, a pin
                                    ' at X=500 gives points at 490 and 510.
                                    Case 1600
                                        If indoorUnit.InItems.Count = 0 Then
                                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X - 10, .Pin.Y)
                                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X + 10, .Pin.Y)
                                        End If
                                End Select
                            Else
                                ' Default case: a single point exactly at the pin.
                                .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X, .Pin.Y)
                            End If
                        End If
                        '描画
                        .Refresh()
                    End With
                Next
            ' Rotate mode: each outdoor unit always keeps its centre point. An X48 outdoor
            ' division adds two more points at ±10, giving three points in total.
            Case PpgGlobalModule.InputModeTypes.Rotate
                '室外機
                For Each outdoorUnit As OutdoorUnit In Me._tubingSystem.OutdoorUnits
                    With outdoorUnit.Shape
                        .FunctionPoints.Clear()
                        .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X, .Pin.Y)
                        'ツインの場合
                        If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing _
                           AndAlso Me._tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.X48 Then
                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X - 10, .Pin.Y)
                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X + 10, .Pin.Y)
                        End If
                        '描画
                        .Refresh()
                    End With
                Next
                '室内機
                For Each indoorUnit As IndoorUnit In Me._tubingSystem.IndoorUnits
                    With indoorUnit.Shape
                        .FunctionPoints.Clear()
                        ' In Rotate mode the indoor layout depends only on the master's power
                        ' supply key. SingleDouble gives two points at ±10, and any other key
                        ' gives one point at the pin.
                        If indoorUnit.Master.PowerSupplyKey = PowerWireTypeKeys.SingleDouble Then
                            '単複の場合
                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X - 10, .Pin.Y)
                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X + 10, .Pin.Y)
                        Else
                            .FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, .Pin.X, .Pin.Y)
                        End If

                        '描画
                        .Refresh()
                    End With
                Next
        End Select
    End Sub

#End Region

End Class
