' Holds the cooling and heating results of one tubing calculation as two-element arrays indexed by
' CoolHeatKeys, along with the elevation, the length coefficient and the indoor and outdoor
' temperatures. Equivalent length is derived: setting Length recomputes that mode and setting
' LengthCoef recomputes both. Each recomputation is length × coefficient, rounded to one decimal
' away from zero. The capacity values are plain storage with no conversion between kW and kcal.
' The class is abstract, so only subclasses are instantiated.
Namespace DocumentObjects

    ''' <summary>
    ''' 計算結果
    ''' </summary>
    Public MustInherit Class CalcResult

        ' 高低差(cm)
        Protected _elevation As Decimal = Nothing

        ' 配管長さ(m)
        Protected _length(1) As Decimal

        ' 実長補正率
        Protected _lengthCoef As Decimal = 1.2D
        ' 相当長サ（配管長ｘ実長補正率）
        Protected _equivLength(1) As Decimal

        ' 室内外温度(℃)
        Protected _temperature As Temperature = Nothing

        ''' <summary>
        ''' These arrays, like _length and _equivLength, have indexes 0 and 1 only. A key whose
        ''' integer value is outside that range throws IndexOutOfRangeException.
        ''' </summary>
        Protected _ratedCapacity(1) As Decimal
        Protected _capaEstimationByInOut(1) As Decimal
        Protected _capaEstimationByTemp(1) As Decimal
        Protected _capaEstimationByTubingLength(1) As Decimal
        Protected _estimationCapa_kw(1) As Decimal  ' 能力概算値(kW)
        Protected _estimationCapa_kcal(1) As Decimal  ' 能力概算値(kcal)
        Protected _actualCapacity_kw(1) As Decimal  ' 実能力値　実能力K計算後(kW)
        Protected _actualCapacity_kcal(1) As Decimal  ' 実能力値　実能力K計算後(kcal)

        ''' <summary>
        ''' The _SH arrays are separate stores; nothing in this class copies values between them and
        ''' the plain arrays.
        ''' </summary>
        Protected _ratedCapacity_SH(1) As Decimal ' 定格能力(kW)
        Protected _actualCapacity_kw_SH(1) As Decimal  ' 臨界流速案内用(kW)
        Protected _actualCapacity_kcal_SH(1) As Decimal  ' 臨界流速案内用(kal)

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        Public Sub New()

            ' 室内外温度のインスタンス化
            Me._temperature = New Temperature()

        End Sub

#Region "プロパティ"

        ''' <summary>
        ''' 室内外温度
        ''' </summary>
        Public Property Temperature() As Temperature
            Get
                Return Me._temperature
            End Get
            Set(value As Temperature)
                ' The setter accepts Nothing, which replaces the instance created in the
                ' constructor.
                Me._temperature = value
            End Set
        End Property

        ''' <summary>
        ''' 高低差(cm)
        ''' </summary>
        Public Property Elevation() As Decimal
            Get
                ' Starts at 0, because Nothing assigned to a Decimal field gives its default
                ' value.
                Return Me._elevation
            End Get
            Set(value As Decimal)
                Me._elevation = value
            End Set
        End Property

        ''' <summary>
        ''' 実長補正率
        ''' </summary>
        Public Property LengthCoef() As Decimal
            Get
                Return Me._lengthCoef
            End Get
            Set(value As Decimal)

                ' The coefficient is stored first so both lines below use the new value. With the
                ' default 1.2, a length of 10.5 gives 12.6.
                Me._lengthCoef = value

                ' AwayFromZero rounds a midpoint upward in size: 1.375 × 1.2 = 1.65 becomes 1.7,
                ' where banker's rounding would give 1.6.
                Me._equivLength(CoolHeatKeys.冷房) = Math.Round(Me._length(CoolHeatKeys.冷房) * Me._lengthCoef, 1, MidpointRounding.AwayFromZero)
                Me._equivLength(CoolHeatKeys.暖房) = Math.Round(Me._length(CoolHeatKeys.暖房) * Me._lengthCoef, 1, MidpointRounding.AwayFromZero)

            End Set
        End Property

        ''' <summary>
        ''' 相当配管長さ(m)
        ''' </summary>
        ''' <param name="reiDan"></param>
        Default Public ReadOnly Property EquivLength(reiDan As CoolHeatKeys) As Decimal
            Get
                ' This is the default property, so result(CoolHeatKeys.冷房) reads it. It has no
                ' setter; the value changes only through the Length and LengthCoef setters.
                Return Me._equivLength(reiDan)
            End Get
        End Property

        ''' <summary>
        ''' 配管長さ
        ''' </summary>
        Public Property Length(Optional ByVal reiDan As CoolHeatKeys = CoolHeatKeys.冷房) As Decimal
            Get
                ' With no argument, the cooling (冷房) slot is used.
                Return Me._length(reiDan)
            End Get
            Set(value As Decimal)

                Me._length(reiDan) = value
                ' Only the mode being set is recomputed, using the current coefficient; a later
                ' LengthCoef change recomputes both modes.
                Me._equivLength(reiDan) = Math.Round(Me._length(reiDan) * Me._lengthCoef, 1, MidpointRounding.AwayFromZero)

            End Set
        End Property

        ''' <summary>
        ''' 能力概算(熱量)
        ''' </summary>
        Public Property CapaEstimationByInOut(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._capaEstimationByInOut(reiDan)
            End Get
            Set(value As Decimal)
                Me._capaEstimationByInOut(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 能力概算(室内外温度)
        ''' </summary>
        Public Property CapaEstimationByTemp(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._capaEstimationByTemp(reiDan)
            End Get
            Set(value As Decimal)
                Me._capaEstimationByTemp(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 能力概算(配管相当長さ)
        ''' </summary>
        Public Property CapaEstimationByLength(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._capaEstimationByTubingLength(reiDan)
            End Get
            Set(value As Decimal)
                Me._capaEstimationByTubingLength(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 定格能力
        ''' </summary>
        Public Property RatedCapacity(reiDan As CoolHeatKeys) As Decimal
            Get
                ' Values are stored as given, and no other member of this class reads or derives
                ' from them.
                Return _ratedCapacity(reiDan)
            End Get
            Set(value As Decimal)
                _ratedCapacity(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 定格能力
        ''' </summary>
        Public Property RatedCapacity_SH(reiDan As CoolHeatKeys) As Decimal
            Get
                Return _ratedCapacity_SH(reiDan)
            End Get
            Set(value As Decimal)
                _ratedCapacity_SH(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 能力概算値(kW)
        ''' </summary>
        Public Property EstimationCapa_kw(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._estimationCapa_kw(reiDan)
            End Get
            Set(value As Decimal)
                Me._estimationCapa_kw(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 能力概算値(kcal)
        ''' </summary>
        Public Property EstimationCapa_kcal(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._estimationCapa_kcal(reiDan)
            End Get
            Set(value As Decimal)
                Me._estimationCapa_kcal(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 実能力値　実能力K計算後(kW)
        ''' </summary>
        Public Property ActualCapacity_kw(reiDan As CoolHeatKeys) As Decimal
            Get
                ' The kW and kcal arrays are set independently, so callers must keep each pair
                ' consistent themselves.
                Return Me._actualCapacity_kw(reiDan)
            End Get
            Set(value As Decimal)
                Me._actualCapacity_kw(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 実能力値　実能力K計算後(kW)[サブクールあり]
        ''' </summary>
        Public Property ActualCapacity_kw_SH(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._actualCapacity_kw_SH(reiDan)
            End Get
            Set(value As Decimal)
                Me._actualCapacity_kw_SH(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 実能力値　実能力K計算後(kcal)
        ''' </summary>
        Public Property ActualCapacity_kcal(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._actualCapacity_kcal(reiDan)
            End Get
            Set(value As Decimal)
                Me._actualCapacity_kcal(reiDan) = value
            End Set
        End Property

        ''' <summary>
        ''' 実能力値　実能力K計算後(kcal)[サブクールあり]
        ''' </summary>
        Public Property ActualCapacity_kcal_SH(reiDan As CoolHeatKeys) As Decimal
            Get
                Return Me._actualCapacity_kcal_SH(reiDan)
            End Get
            Set(value As Decimal)
                Me._actualCapacity_kcal_SH(reiDan) = value
            End Set
        End Property

#End Region

    End Class

End Namespace
