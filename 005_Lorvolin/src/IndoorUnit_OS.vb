' Works out the tubing run between an indoor unit and its system's typical outdoor unit.
' GetConnectInfo asks the tubing system's connection for the tubes connected from this unit toward
' that outdoor unit. It keeps adding them until a stop rule fires, then totals their lengths. The
' stop rules depend on whether the outdoor unit division is 3-way and, for 3-way, whether its
' group is OC.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Utilitys

<Serializable()> _
Public Class IndoorUnit_OS
    Inherits DocumentObjects.IndoorUnit

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal ownerCollection As DocumentObjects.IndoorUnits, ByVal key As Integer)
        MyBase.New(ownerCollection, key)
    End Sub

    Public Overrides Function GetConnectInfo() As DocumentObjects.IndoorUnit.ConnectTubes
        ' With no in-items the result is an empty list, zero length and not over 30. A missing
        ' owner, tubing system or outdoor unit also leaves the list empty, because the walk is
        ' skipped.
        Dim result As ConnectTubes

        result.TubeList = New List(Of DocumentObjects.Tube)

        If _inItems.Count = 0 Then
            result.ConnectLength = 0
            result.Over30m = False
        Else
            Dim is3way As Boolean = False

            If Me._ownerCollection IsNot Nothing AndAlso Me._ownerCollection.TubingSystem IsNot Nothing Then
                With Me._ownerCollection.TubingSystem

                    If Me._ownerCollection.TubingSystem.OutdoorUnitDivision IsNot Nothing Then
                        is3way = Me._ownerCollection.TubingSystem.OutdoorUnitDivision.Is3way
                    End If

                    If .OutdoorUnits.Count > 0 Then
                        ' The walk ends at a tube whose first in-item is of this type: 配管
                        ' normally, Tube3way for a 3-way division.
                        Dim realTubeType As ObjectTypeKeys = ObjectTypeKeys.配管

                        If is3way = True Then
                            realTubeType = ObjectTypeKeys.Tube3way
                        End If

                        For Each tubeitem As Tube In .Connection.GetTopConnectedTubes(Me, .OutdoorUnits.Typical)

                            ' Each tube is added before the stop checks, so the tube where the
                            ' walk stops is still counted.
                            result.TubeList.Add(tubeitem)

                            If is3way Then
                                ' In a 3-way system a TubeDouble ahead ends the walk at once,
                                ' skipping the main-tube handling below.
                                If tubeitem.InItems.Count > 0 AndAlso GetObjectType(tubeitem.InItems.Item(0)) = ObjectTypeKeys.TubeDouble Then
                                    '3Way 室内機がDOUBLEで繋がっている場合
                                    Exit For
                                ' For the OC group, a tube fed by a レデューサー that leads into a
                                ' Tube3way ends the walk, and a Tube3way ahead goes on to the
                                ' common checks. Anything else ends the walk.
                                ElseIf .OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.OC Then
                                    '3Way OUGROUP=217のベストウェイブの場合
                                    '20200903
                                    If tubeitem.OutItems.Count > 0 AndAlso GetObjectType(tubeitem.OutItems.Item(0)) = ObjectTypeKeys.Tube3way AndAlso tubeitem.InItems.Count > 0 AndAlso GetObjectType(tubeitem.InItems.Item(0)) = ObjectTypeKeys.レデューサー Then
                                        Dim rd As Reducer = tubeitem.InItems.Item(0)
                                        ' The reducer's socket is counted as part of the run, so
                                        ' its length joins the total.
                                        If rd.InItems.Count > 0 AndAlso GetObjectType(rd.InItems.Item(0)) = ObjectTypeKeys.Socket Then
                                            '20200903
                                            result.TubeList.Add(rd.InItems.Item(0))
                                            Exit For
                                        Else
                                            Exit For
                                        End If
                                    ElseIf tubeitem.InItems.Count > 0 AndAlso GetObjectType(tubeitem.InItems.Item(0)) = ObjectTypeKeys.Tube3way Then
                                        '他製品の場合
                                    Else
                                        Exit For
                                    End If
                                End If
                            Else
                                If tubeitem.InItems.Count > 0 Then
                                    Dim itemType As ObjectTypeKeys = GetObjectType(tubeitem.InItems.Item(0))
                                    ' Outside 3-way, any first in-item other than a Tube3way ends
                                    ' the walk.
                                    If itemType = ObjectTypeKeys.レデューサー OrElse itemType = ObjectTypeKeys.NotTypical OrElse itemType <> ObjectTypeKeys.Tube3way Then
                                        Exit For
                                    End If
                                End If
                            End If


                            If tubeitem.InItems.Count > 0 AndAlso GetObjectType(tubeitem.InItems.Item(0)) = realTubeType Then
                                Exit For
                            ElseIf Not tubeitem.IsMainTube Then
                            Else
                                ' A main tube trims the list back to its first tube and the walk
                                ' continues. The main tube itself is dropped too, unless it is
                                ' first.
                                For index As Integer = result.TubeList.Count - 1 To 1 Step -1
                                    result.TubeList.RemoveAt(index)
                                Next
                            End If
                        Next

                        For Each tube As Tube In result.TubeList
                            result.ConnectLength += tube.Length
                        Next

                        ' Strictly greater: tubes of 12.5 and 17.5 total 30 and give False, while
                        ' a total of 31 gives True.
                        result.Over30m = result.ConnectLength > 30
                    End If
                End With
            End If
        End If

        Return result
    End Function
End Class
