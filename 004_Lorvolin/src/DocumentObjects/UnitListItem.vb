' Holds one row of a unit list: a division name and a model name, plus a count, a length and an
' additional charge per tubing system key, each kept in its own dictionary. Every keyed getter and
' setter first inserts the key with zero, so even a read adds an entry; the totals sum across all
' keys. AddChargeTotalText reduces the charges to a single value or a plural marker, with wording
' chosen by the application mode of the Root passed to the constructor. Index is read from the
' linked object by reflection.
Namespace DocumentObjects
Public Class UnitListItem
    Private _divisionName As String = ""

    Sub New(ByVal division As String, ByVal model As String, ByVal root As Root)
        DivisionName = division
        ModelName = model
        ' The three dictionaries are created only here; the field initialisers leave them Nothing,
        ' so every keyed member depends on this constructor having run.
        _countArray = New Dictionary(Of Integer, Integer)
        _lengthArray = New Dictionary(Of Integer, Double)
        _addChargeArray = New Dictionary(Of Integer, Double)
        _root = root
    End Sub

    Public ReadOnly Property Index As Integer
        Get
            ' Reads a property named "IndexOf" from LinkObject through reflection; it fails if
            ' LinkObject is Nothing or has no such property, and CInt must be able to convert the
            ' result.
            Return CInt(_obj.GetType.InvokeMember("IndexOf", Reflection.BindingFlags.GetProperty, Nothing, _obj, Nothing))
        End Get
    End Property

    Private _obj As Object = Nothing
    Public Property LinkObject As Object
        Get
            Return _obj
        End Get
        Set(ByVal Value As Object)
            _obj = Value
        End Set
    End Property

    Public Property DivisionName As String
        Get
            Return _divisionName
        End Get
        Set(ByVal Value As String)
            _divisionName = Value
        End Set
    End Property

    Private _modelName As String = ""
    Public Property ModelName As String
        Get
            Return _modelName
        End Get
        Set(ByVal Value As String)
            _modelName = Value
        End Set
    End Property

    Private _index As Integer
    Private _countArray As Dictionary(Of Integer, Integer) = Nothing
    ''' <summary>
    ''' Default member, so item(key) returns the count for that system key; reading an unknown key
    ''' stores a 0 entry first, which leaves CountTotal unchanged.
    ''' </summary>
    Default Public Property Count(ByVal tubingSystemKey As Integer) As Integer
        Get
            If Not _countArray.ContainsKey(tubingSystemKey) Then
                _countArray.Add(tubingSystemKey, 0)
            End If
            Return _countArray(tubingSystemKey)
        End Get
        Set(ByVal value As Integer)
            If Not _countArray.ContainsKey(tubingSystemKey) Then
                _countArray.Add(tubingSystemKey, 0)
            End If
            _countArray(tubingSystemKey) = value
        End Set
    End Property


    Private _lengthArray As Dictionary(Of Integer, Double) = Nothing
    ''' <summary>
    ''' Works like Count, but holds a Double length per system key.
    ''' </summary>
    Public Property Length(ByVal tubingSystemKey As Integer) As Double
        Get
            If Not _lengthArray.ContainsKey(tubingSystemKey) Then
                _lengthArray.Add(tubingSystemKey, 0)
            End If
            Return _lengthArray(tubingSystemKey)
        End Get
        Set(ByVal value As Double)
            If Not _lengthArray.ContainsKey(tubingSystemKey) Then
                _lengthArray.Add(tubingSystemKey, 0)
            End If
            _lengthArray(tubingSystemKey) = value
        End Set
    End Property

    Private _addChargeArray As Dictionary(Of Integer, Double) = Nothing
    Public Property AddCharge(ByVal tubingSystemKey As Integer) As Double
        Get
            If Not _addChargeArray.ContainsKey(tubingSystemKey) Then
                _addChargeArray.Add(tubingSystemKey, 0)
            End If
            Return _addChargeArray(tubingSystemKey)
        End Get
        Set(ByVal value As Double)
            If Not _addChargeArray.ContainsKey(tubingSystemKey) Then
                _addChargeArray.Add(tubingSystemKey, 0)
            End If
            _addChargeArray(tubingSystemKey) = value
        End Set
    End Property

    Private _root As Root = Nothing
    Public ReadOnly Property CountTotal As Integer
        Get
            Dim ret As Integer = 0
            ' Adds up the counts of every key seen so far; with no entries the total is 0.
            For Each item In _countArray
                ret = ret + item.Value
            Next
            Return ret
        End Get
    End Property

    Public ReadOnly Property LengthTotal As Double
        Get
            Dim ret As Double = 0
            For Each item In _lengthArray
                ret = ret + item.Value
            Next
            Return ret
        End Get
    End Property

    Public ReadOnly Property AddChargeTotalText As String
        Get
            ' -1 means no nonzero charge has been seen and -2 means two different nonzero charges
            ' were found; zero charges are skipped. For {1:0, 2:1.5, 3:1.5} the text is "1.500",
            ' for {1:1.5, 2:2.0} it is the plural marker, and with no entries or only zeros it is
            ' "0.000".
            Dim v As Double = -1
            For Each item In _addChargeArray
                If item.Value <> 0 Then
                    If v = -1 Then
                        v = item.Value
                    ElseIf item.Value <> v Then
                        v = -2
                        Exit For
                    End If
                End If
            Next
            If v = -1 Then v = 0
            ' 国内 mode returns the Japanese plural marker, and every other mode returns "Plural"; a
            ' single value uses three decimals in both cases.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                Return If(v = -2, "複数種類", v.ToString("0.000"))
            Else
                Return If(v = -2, "Plural", v.ToString("0.000"))
            End If
        End Get
    End Property


    Public Sub Increment(ByVal tubingSystemKey As Integer)
        ' A key seen for the first time starts at 0, so its first Increment leaves the count at 1.
        If Not _countArray.ContainsKey(tubingSystemKey) Then
            _countArray.Add(tubingSystemKey, 0)
        End If
        _countArray(tubingSystemKey) += 1
    End Sub
End Class
End Namespace
