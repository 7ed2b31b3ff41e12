' Calculation result for one indoor unit. The constructor snapshots the unit's rated and _SH
' capacities for cooling and heating, plus its elevation and temperature, into the inherited
' CalcResult fields. Per-mode values are then held in two-element arrays indexed by CoolHeatKeys.
Namespace DocumentObjects
Partial Public Class IndoorUnitCalcResult
    Inherits CalcResult

    Protected _iu As IndoorUnit = Nothing
    Protected _electricHeater As Decimal = 0D
    ''' <summary>
    ''' Two slots each, indexed by CoolHeatKeys as in Qi and RevisionCapacity.
    ''' </summary>
    Protected _qi(1) As Decimal
    Protected _revisionCapacity(1) As Decimal

    Public CalcNouryoku(1) As Decimal
    Public TempNouryoku(1) As Decimal
    Public TempNouryoku2(1) As Decimal
    Public TempNouryoku3(1) As Decimal
    Public Haibunritu(1) As Decimal

    Public Sub New(iu As IndoorUnit)
        _iu = iu
        _ratedCapacity(PpgGlobalModule.CoolHeatKeys.冷房) = _iu.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)
        _ratedCapacity(PpgGlobalModule.CoolHeatKeys.暖房) = _iu.GetCapacity(PpgGlobalModule.CoolHeatKeys.暖房)
        _ratedCapacity_SH(PpgGlobalModule.CoolHeatKeys.冷房) = _iu.GetCapacity_SH(PpgGlobalModule.CoolHeatKeys.冷房)
        _ratedCapacity_SH(PpgGlobalModule.CoolHeatKeys.暖房) = _iu.GetCapacity_SH(PpgGlobalModule.CoolHeatKeys.暖房)

        ' A zero elevation leaves the inherited value untouched instead of copying 0.
        If _iu.Elevation <> 0.0 Then
            _elevation = CDec(_iu.Elevation)
        End If
        ' Temperature is taken through Import on the inherited temperature object, not by
        ' assigning the unit's instance.
        _temperature.Import(_iu.Temperature)
    End Sub

    Public ReadOnly Property IndoorUnit() As IndoorUnit
        Get
            Return _iu
        End Get
    End Property


	Public Property ElectricHeater() As Decimal
		Get
			Return _electricHeater
		End Get
		Set(value As Decimal)
			_electricHeater = value
		End Set
	End Property


	''' <summary>
	''' Not the default: result(key) reads the base class's default, EquivLength.
	''' </summary>
	Public Property Qi(reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
		Get
			Return _qi(reiDan)
		End Get
		Set(value As Decimal)
			_qi(reiDan) = value
		End Set
	End Property


	' 補正能力
	Public Property RevisionCapacity(reiDan As PpgGlobalModule.CoolHeatKeys) As Decimal
		Get
			Return _revisionCapacity(reiDan)
		End Get
		Set(value As Decimal)
			_revisionCapacity(reiDan) = value
		End Set
	End Property

End Class
End Namespace
