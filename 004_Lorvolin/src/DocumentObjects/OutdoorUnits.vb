' Holds the outdoor units of one tubing system and derives summary values from them. New items are
' built through Root.ObjectCreator. The aggregate properties walk the current items each time they
' are read, use each unit's Master and skip units that have none. ElevationAboveFloor is stored
' here and copied to each unit's HeightAboveFloor when it is set. ElevationAboveGround adds it to
' the level of the floor that OutdoorFloor finds.
Option Explicit On
Option Strict On
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects
    <Serializable()> _
    Public Class OutdoorUnits
        Inherits SpgDocumentCountKeyCollectionBase(Of OutdoorUnits, OutdoorUnit)
        Private _elevationAboveFloor As Double = 0

        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document, ts)
            _objectType = ObjectTypeKeys.室外機
        End Sub

        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return Root.ObjectCreator.CreateOutdoorUnit(Me, key)
        End Function

        ''' <summary>
        ''' Returns the first unit by position, or Nothing when the collection is empty.
        ''' </summary>
        Public ReadOnly Property Typical() As OutdoorUnit
            Get
                If Count > 0 Then
                    Return ItemAt(0)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' Only units with a Master are summed; masters of 10 and 8 plus one unit without a master
        ''' give 18, and an empty collection gives 0.
        ''' </summary>
        Public ReadOnly Property TotalHorsePower() As Double
            Get
                Dim sum As Double = 0.0
                For Each targetCP As OutdoorUnit In Me
                    If targetCP.Master IsNot Nothing Then
                        sum += targetCP.Master.HorsePower
                    End If
                Next
                Return sum
            End Get
        End Property

        ''' <summary>
        ''' The running maximum starts at 0, so an empty collection, units without masters, or only
        ''' non-positive capacities all give 0.
        ''' </summary>
        Public ReadOnly Property MaxCompressorCapacity() As Double
            Get
                Dim max As Double = 0.0
                For Each targetCP As OutdoorUnit In Me
                    If targetCP.Master IsNot Nothing AndAlso targetCP.Master.MaxCompressorCapa > max Then
                        max = targetCP.Master.MaxCompressorCapa
                    End If
                Next
                Return max
            End Get
        End Property

        Public Property ElevationAboveFloor() As Double
            Get
                Return _elevationAboveFloor
            End Get
            Set(ByVal value As Double)
                ' Only units present at this moment get the new height; units added later are not
                ' touched by this setter.
                _elevationAboveFloor = value
                For Each CP As OutdoorUnit In Me
                    CP.HeightAboveFloor = value
                Next
            End Set
        End Property

        Public ReadOnly Property OutdoorFloor() As Floor
            Get
                Dim targetFloor As Floor = Nothing

                ' Outside 平面図 mode, or with no units, Nothing is returned; otherwise each pass
                ' overwrites targetFloor, so the last unit's floor wins.
                If TubingSystem.DrawingMode = DrawingModeKeys.平面図 AndAlso Count > 0 Then
                    For Each outdoorUnit As OutdoorUnit In Me
                        targetFloor = outdoorUnit.Floor
                    Next
                End If

                Return targetFloor
            End Get
        End Property

        Public ReadOnly Property ElevationAboveGround() As Double
            Get
                Dim Elevation As Double = 0.0
                ' Example: a floor level of 3000 and an ElevationAboveFloor of 500 give 3500;
                ' without a floor the result is 0.
                If OutdoorFloor IsNot Nothing Then
                    Elevation = Document.Floors(OutdoorFloor.Key).GetFloorLevel() + ElevationAboveFloor
                End If
                Return Elevation
            End Get
        End Property
    End Class

End Namespace
