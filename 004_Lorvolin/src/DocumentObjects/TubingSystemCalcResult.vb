Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.EnergySavingGasHeatPumpSys


Namespace DocumentObjects
    Partial Public Class TubingSystemCalcResult
        Inherits CalcResult

        ''' <summary>
        ''' The constructor dereferences ts, so it must not be Nothing.
        ''' </summary>
        Private _ts As TubingSystem

        ' ************************************************************
        ' Variables
        ' ************************************************************

        ' ---- Configuration metadata
        Protected _capaEstimationByFrostDefrost As Decimal = 0
        ''' <summary>
        ''' New Decimal(1) {} gives two elements, indices 0 and 1, one for each CoolHeatKeys value.
        ''' A key outside 0 to 1 throws IndexOutOfRangeException in the properties below.
        ''' </summary>
        Protected _outdoorRatedCapacityTotal() As Decimal = New Decimal(1) {}
        ''' <summary>
        ''' The indoor rated totals are kept per key, like the outdoor array above. The _SH array on
        ''' the next line is a separate pair with no shared storage, so writing one never changes
        ''' the other.
        ''' </summary>
        Protected _indoorRatedCapacityTotal() As Decimal = New Decimal(1) {}
        Protected _indoorRatedCapacityTotal_SH() As Decimal = New Decimal(1) {}
        ''' <summary>
        ''' Estimation totals are stored apart from the rated and actual totals. Nothing in this
        ''' class derives one total from another, so each must be set by whoever fills in the
        ''' result.
        ''' </summary>
        Protected _outdoorEstimationCapacityTotal() As Decimal = New Decimal(1) {}
        Protected _indoorEstimationCapacityTotal() As Decimal = New Decimal(1) {}
        Protected _outdoorActualCapacityTotal() As Decimal = New Decimal(1) {}
        Protected _indoorActualCapacityTotal() As Decimal = New Decimal(1) {}
        ''' <summary>
        ''' The capacity ratio is stored as given, not computed from the totals here. It keeps
        ''' whatever was last written even if the totals change afterward.
        ''' </summary>
        Protected _capacityRatio() As Decimal = New Decimal(1) {}
        ''' <summary>
        ''' This is a single value, unlike the per-key CapacityRatio.
        ''' </summary>
        Protected _ghpCapacityRatio As Decimal = 0

        ' 変更点　強制適用室外機
        Public OutdoorTemporaryCapacity() As Decimal = New Decimal(1) {}

        ' ************************************************************
        ' Constructor
        ' ************************************************************
        Public Sub New(ByVal ts As TubingSystem)
            ' The system reference is kept so the result stays tied to the system it was built
            ' from.
            _ts = ts
            ' Elevation and MeasureCoefficient are read once here and not re-read from the system.
            _elevation = _ts.Elevation
            ' If the system's coefficient changes after construction, this result keeps the value
            ' read here.
            _lengthCoef = _ts.MeasureCoefficient
        End Sub

        ' ************************************************************
        ' Properties
        ' ************************************************************
        Public Property CapaEstimationByFrostDefrost As Decimal
            Set(ByVal value As Decimal)
                ' The value is stored without range checks, so any Decimal is accepted, including
                ' negatives and zero.
                _capaEstimationByFrostDefrost = value
            End Set
            Get
                ' This returns 0 until the setter is called, from the field initializer.
                Return _capaEstimationByFrostDefrost
            End Get
        End Property
        ''' <summary>
        ''' This is the default property, so result(key) reads and writes the outdoor rated total
        ''' for that key.
        ''' </summary>
        Default Public Property OutdoorUnitRatedCacityTotal(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                ' The key's enum value is used directly as the array index; for example, a key
                ' whose value is 1 reads and writes element 1.
                _outdoorRatedCapacityTotal(reiDan) = value
            End Set
            Get
                Return _outdoorRatedCapacityTotal(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' This follows the same key-indexed pattern as the default property, backed by its own
        ''' array.
        ''' </summary>
        Public Property IndoorUnitRatedCacityTotal(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                _indoorRatedCapacityTotal(reiDan) = value
            End Set
            Get
                Return _indoorRatedCapacityTotal(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' This reads and writes only the _SH array; IndoorUnitRatedCacityTotal for the same key is
        ''' unaffected.
        ''' </summary>
        Public Property IndoorUnitRatedCacityTotal_SH(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                _indoorRatedCapacityTotal_SH(reiDan) = value
            End Set
            Get
                Return _indoorRatedCapacityTotal_SH(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' Each key's actual outdoor total starts at 0 and changes only when written through this
        ''' setter.
        ''' </summary>
        Public Property OutdoorUnitActualCacityTotal(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                _outdoorActualCapacityTotal(reiDan) = value
            End Set
            Get
                Return _outdoorActualCapacityTotal(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' This is independent of the indoor rated and estimation totals for the same key; no value
        ''' here is copied or summed from them.
        ''' </summary>
        Public Property IndoorUnitActualCacityTotal(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                _indoorActualCapacityTotal(reiDan) = value
            End Set
            Get
                Return _indoorActualCapacityTotal(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' Each key's estimation total starts at 0 until written.
        ''' </summary>
        Public Property OutdoorUnitEstimationCacityTotal(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                _outdoorEstimationCapacityTotal(reiDan) = value
            End Set
            Get
                Return _outdoorEstimationCapacityTotal(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' This is the indoor counterpart of the estimation total above, indexed by the same key,
        ''' with separate storage.
        ''' </summary>
        Public Property IndoorUnitEstimationCacityTotal(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                _indoorEstimationCapacityTotal(reiDan) = value
            End Set
            Get
                Return _indoorEstimationCapacityTotal(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' This is a per-key ratio and is unrelated to GHP_CapacityRatio, which holds one value for
        ''' both keys.
        ''' </summary>
        Public Property CapacityRatio(ByVal reiDan As CoolHeatKeys) As Decimal
            Set(ByVal value As Decimal)
                _capacityRatio(reiDan) = value
            End Set
            Get
                Return _capacityRatio(reiDan)
            End Get
        End Property
        ''' <summary>
        ''' This is a plain get and set over one field, with a default of 0.
        ''' </summary>
        Public Property GHP_CapacityRatio() As Decimal
            Set(ByVal value As Decimal)
                _ghpCapacityRatio = value
            End Set
            Get
                Return _ghpCapacityRatio

            End Get
        End Property
    End Class
End Namespace
