Option Explicit On
Option Strict On
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.UnitDataObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.ApplicationConst
Imports System.Enum
Imports System.Linq
Imports System

Namespace DocumentObjects

    Partial Public Class CalculationActualCapacity

        ''' <summary>Frost heater revision structure</summary>
        Protected Structure FrostHeaterRevision
            ''' <summary>
            ''' Being a Structure, each record read from a list or array is a copy, so setting its
            ''' fields leaves the stored record unchanged.
            ''' </summary>
            Dim CategoryID As Int32
            Dim TypeID As Int32
            Dim Temp As Int32
            Dim Coefficient As Double
            Dim Order As Int32
            Dim TempDB As Int32
        End Structure

        ''' <summary>For lookup data from Single_pac_Actual_Capacity table</summary>
        Private Structure Single_pac_Actual_Capacity
            ''' <summary>
            ''' A default instance has every field zero, including both temperature bounds and all
            ''' six coefficients, so it cannot be told apart from a row whose values really are
            ''' zero.
            ''' </summary>
            Dim TableKey As Int32
            Dim Order As Int32
            Dim CoolHotType As Int32                        'Cooling or Heating
            Dim MinOutdoorTemp As Int32                     'Minimum outdoor temperature
            Dim MinOutdoorTempCondition As Int32            'Minimum outdoor temperature condition
            Dim MaxOutdoorTemp As Int32                     'Maximum outdoor temperature
            Dim MaxOutdoorTempCondition As Int32            'Maximum outdoor temperature condition
            Dim Value1 As Double                            'Coefficient
            Dim Value2 As Double                            'Coefficient
            Dim Value3 As Double                            'Coefficient
            Dim Value4 As Double                            'Coefficient
            Dim Value5 As Double                            'Coefficient
            Dim Value6 As Double                            'Coefficient
        End Structure

    End Class

End Namespace
