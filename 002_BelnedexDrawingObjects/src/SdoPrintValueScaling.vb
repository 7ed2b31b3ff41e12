' Maps a drawing scale to a print size in millimetres from scale and print-value pairs.
' GetPrintValue interpolates linearly between the neighbouring pairs, holds the end values outside
' their range and rounds to two decimals. Value multiplies that result by the current scale and
' caches it until Refresh supplies a new scale. Text renders the pairs and also drives Equals.
Imports Belnedex.DrawingObjects.Utilities

<Serializable()>
Public Class SdoPrintValueScaling
	Implements IDisposable
	Public Const MinPrintValue As Double = 0.01
	Public Const MaxPrintValue As Double = 999.99
	Private _items As New SdoScalePrintValuePairCollection
	Private _scale As Double = 1.0
	''' <summary>
	''' Cached GetValue(_scale); only Refresh resets _valueCalced, so Value does not see edits to
	''' Items until Refresh is called.
	''' </summary>
	Private _value As Single = 0.0!
	Private _valueCalced As Boolean = False
	Public Sub New()
	End Sub
	Public Sub New(ByVal source As SdoPrintValueScaling)
		Me.Import(source)
	End Sub
	Public Sub New(ByVal parent As Xml.XmlElement,
				   ByVal args As SdoReadXmlIOArgs)
		Me.LoadXml(parent, args)
	End Sub
	Public Sub New(ByVal bytes() As Byte,
				   ByRef startIndex As Integer)
		Me.FromBytes(bytes, startIndex)
	End Sub

	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		If Not _isDisposed Then
			If disposing Then
			End If
			' After disposal Items returns Nothing.
			_items = Nothing
			_isDisposed = True
		End If
	End Sub
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		'Dispose()されたときに呼ばれる
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	Private _isDisposed As Boolean = False
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Equals = False
		Dim source As SdoPrintValueScaling
		source = TryCast(obj, SdoPrintValueScaling)
		If source IsNot Nothing Then
			' Equality goes by displayed text, so the same pairs in another stored order are
			' unequal, and _scale is ignored.
			If Me.Text = source.Text Then
				Equals = True
			End If
		Else
			Equals = MyBase.Equals(obj)
		End If
	End Function
	Public ReadOnly Property Items() As SdoScalePrintValuePairCollection
		Get
			Return _items
		End Get
	End Property
	Public Function IsValue() As Boolean
		' Count is read as a Boolean, so any non-zero count gives True.
		If Me.Items.Count Then
			Return Not 0
		Else
			Return 0
		End If
	End Function
	Public ReadOnly Property Text() As String
		Get
			Dim t As String
			t = ""
			If Me.Items.Count = 0 Then
				t = "(設定値なし)"
			ElseIf Me.Items.Count = 1 Then
				t = Me.Items(0).PrintValue.ToString & "mm"
			Else
				' Each pair adds a leading separator and Substring(2) strips the first: pairs
				' (100, 2) and (200, 3) give 1/100=2mm, 1/200=3mm.
				For Each item As SdoScalePrintValuePair In Me.Items
					t &= ", 1/" & item.Scale.ToString & "=" & item.PrintValue.ToString & "mm"
				Next
				t = t.Substring(2)
			End If
			Return t
		End Get
	End Property
	Public Overrides Function ToString() As String
		Return "印刷時: " & Me.Text
	End Function
	Public ReadOnly Property Value() As Single
		Get
			If Not _valueCalced Then
				_valueCalced = True
				_value = Me.GetValue(_scale)
			End If
			Return _value
		End Get
	End Property
	Public ReadOnly Property PrintValue() As Double
		Get
			Return Me.GetPrintValue(_scale)
		End Get
	End Property
	Public Function GetPrintValue(ByVal scale As Double) As Double
		GetPrintValue = SdoPrintValueScaling.MinPrintValue
		Dim tempItems As SdoScalePrintValuePairCollection
		' Sorts a copy, so the stored order that Text and Equals depend on is left alone.
		tempItems = New SdoScalePrintValuePairCollection(Me.Items)
		If tempItems.Count = 0 Then
			Exit Function
		End If
		tempItems.Sort()
		' Outside the first and last Scale the end print value is used; between them, pairs (100,
		' 2) and (500, 4) at scale 300 give (4 - 2) * (300 - 100) / (500 - 100) + 2 = 3.
		If scale <= tempItems(0).Scale Then
			GetPrintValue = tempItems(0).PrintValue
		ElseIf scale >= tempItems(tempItems.Count - 1).Scale Then
			GetPrintValue = tempItems(tempItems.Count - 1).PrintValue
		Else
			Dim si As Integer
			For si = 0 To tempItems.Count - 2
				Dim s1 As SdoScalePrintValuePair
				Dim s2 As SdoScalePrintValuePair
				s1 = tempItems(si)
				s2 = tempItems(si + 1)
				If scale = s1.Scale Then
					GetPrintValue = s1.PrintValue
					Exit For
				ElseIf scale = s2.Scale Then
					GetPrintValue = s2.PrintValue
					Exit For
				ElseIf scale > s1.Scale AndAlso scale < s2.Scale Then
					GetPrintValue = (s2.PrintValue - s1.PrintValue) * (scale - s1.Scale) / (s2.Scale - s1.Scale) + s1.PrintValue
					Exit For
				End If
			Next
		End If
		GetPrintValue = Math.Round(GetPrintValue, 2, MidpointRounding.AwayFromZero)
	End Function
	Public Function GetValue(ByVal scale As Double) As Single
		Return PrintValueToValue(scale, GetPrintValue(scale))
	End Function
	Public Shared Function PrintValueToValue(ByVal scale As Double,
											 ByVal printValue As Double) As Single
		' Rounds to one decimal: a print value of 3 at scale 300 gives 900.
		Return CSng(Math.Round(printValue * scale, 1, MidpointRounding.AwayFromZero))
	End Function
	Public Shared Function ValueToPrintValue(ByVal scale As Double,
											 ByVal value As Single) As Double
		' A zero scale gives an infinite or NaN result rather than an exception, since this is
		' floating-point division.
		Return Math.Round(value / scale, 2, MidpointRounding.AwayFromZero)
	End Function
	Public Sub Refresh(ByVal scale As Double)
		_scale = scale
		_valueCalced = False
	End Sub
	Public Overridable Sub Import(ByVal source As SdoPrintValueScaling)
		Me.Items.Import(source.Items)
		_scale = source._scale
		_value = source._value
		_valueCalced = source._valueCalced
	End Sub
	''' <summary>
	''' Writes the items, the scale, the cached value and the cache flag; FromBytes reads them back
	''' in that order.
	''' </summary>
	Public Function ToBytes() As Byte()
		Dim bytes As New List(Of Byte)
		bytes.AddRange(Me.Items.ToBytes)
		bytes.AddRange(SerializeTools.ToBytes(_scale))
		bytes.AddRange(SerializeTools.ToBytes(_value))
		bytes.AddRange(SerializeTools.ToBytes(_valueCalced))
		Return bytes.ToArray
	End Function
	Public Sub FromBytes(ByVal bytes() As Byte,
						 ByRef startIndex As Integer)
		Me.Items.FromBytes(bytes, startIndex)
		_scale = SerializeTools.ToDouble(bytes, startIndex)
		_value = SerializeTools.ToSingle(bytes, startIndex)
		_valueCalced = SerializeTools.ToBoolean(bytes, startIndex)
	End Sub
	Public Overridable Sub LoadXml(ByVal parent As Xml.XmlElement,
								   ByVal args As SdoReadXmlIOArgs)
		' Only the pairs come from XML; the scale and the cache keep their values, so Value can
		' still hold a result from the old pairs until Refresh.
		Me.Items.Clear()
		If XmlTools.ContainsChildElement(parent, "Items") Then
			Me.Items.LoadXml(parent("Items"))
		End If
	End Sub
	Public Overridable Sub WriteXml(ByVal writer As Xml.XmlWriter,
									ByVal args As SdoWriteXmlIOArgs)
		If Me.Items.Count = 0 Then
			Exit Sub
		End If
		writer.WriteStartElement("Items")
		Me.Items.WriteXml(writer, args)
		writer.WriteEndElement()
	End Sub
End Class
