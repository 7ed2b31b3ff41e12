' Holds one 2D point as two doubles, with tolerance comparison against
' SdoConstants.EqualPointPermitRange, rounding to SdoConstants.EqualPointPermitCount decimals,
' in-place and copy-returning offset, subtract and rotate, and conversion to and from Drawing
' points, WPF points, text, bytes and XML. Identical and IsZero use the tolerance, while CompareTo
' orders by exact X then Y, so two Identical points can still sort as different.
Imports System.Windows
Imports Belnedex.DrawingObjects.Utilities

<Serializable()>
Public Structure SdoPoint
	Implements IComparable(Of SdoPoint)

	Public X As Double
	Public Y As Double

	Public Sub New(ByVal x As Double,
				   ByVal y As Double)
		Me.X = x
		Me.Y = y
	End Sub
	Public Sub New(ByVal p As SdoPoint)
		Me.X = p.X
		Me.Y = p.Y
	End Sub
	Public Sub New(ByVal p As Drawing.Point)
		Me.X = p.X
		Me.Y = p.Y
	End Sub
	Public Sub New(ByVal parent As Xml.XmlElement)
		Me.LoadXml(parent)
	End Sub
	Public Sub New(ByVal text As String)
		' Empty text leaves the point at (0,0). Appending a comma makes text with no comma still
		' split into two parts, so values(1) exists.
		If text.Length = 0 Then Exit Sub
		Dim values() As String
		values = Split(text & ",", ",")
		Me.X = ConvertValue.ToDouble(values(0))
		Me.Y = ConvertValue.ToDouble(values(1))
	End Sub
	Public Sub New(ByVal bytes() As Byte,
				   ByRef startIndex As Integer)
		Me.FromBytes(bytes, startIndex)
	End Sub
	Public Sub New(ByVal p As Windows.Point)
		Me.X = p.X
		Me.Y = p.Y
	End Sub
	Public Function IsZero() As Boolean
		Return IsZero(Me)
	End Function
	Public Shared Function IsZero(ByVal p As SdoPoint) As Boolean
		Return (IdenticalPointValue(p.X, 0) AndAlso
				IdenticalPointValue(p.Y, 0))
	End Function
	Public Function Identical(ByRef p As SdoPoint) As Boolean
		Return Identical(p.X, p.Y)
	End Function
	Public Function Identical(ByVal x As Double,
							  ByVal y As Double) As Boolean
		Identical = False
		If IdenticalPointValue(Me.X, x) Then
			If IdenticalPointValue(Me.Y, y) Then
				Identical = True
			End If
		End If
	End Function
	Public Function IdenticalX(ByVal x As Double) As Boolean
		Return IdenticalPointValue(Me.X, x)
	End Function
	Public Function IdenticalY(ByVal y As Double) As Boolean
		Return IdenticalPointValue(Me.Y, y)
	End Function
	Public Shared Function IdenticalPointValue(ByVal pv1 As Double,
											   ByVal pv2 As Double) As Boolean
		Return IdenticalPointValue(pv1, pv2, SdoConstants.EqualPointPermitRange)
	End Function
	Public Shared Function IdenticalPointValue(ByVal pv1 As Double,
											   ByVal pv2 As Double,
											   ByVal errorRange As Double) As Boolean
		' A difference equal to errorRange is not identical, and the test is not transitive: A can
		' match B and B match C while A does not match C.
		Return Math.Abs(pv1 - pv2) < errorRange
	End Function
	''' <summary>
	''' Orders two corners per axis, so that Me gets the smaller and maxP the larger value: Me (5,1)
	''' with maxP (2,4) becomes Me (2,1) and maxP (5,4).
	''' </summary>
	Public Sub Optimize(ByRef maxP As SdoPoint)
		If Me.X > maxP.X Then
			Dim tempX As Double
			tempX = Me.X
			Me.X = maxP.X
			maxP.X = tempX
		End If
		If Me.Y > maxP.Y Then
			Dim tempY As Double
			tempY = Me.Y
			Me.Y = maxP.Y
			maxP.Y = tempY
		End If
	End Sub
	Public Sub RoundPoint()
		Me.X = GetRoundPointValue(Me.X)
		Me.Y = GetRoundPointValue(Me.Y)
	End Sub
	Public Function ToRoundPoint() As SdoPoint
		Dim p As New SdoPoint(
			GetRoundPointValue(Me.X),
			GetRoundPointValue(Me.Y))
		Return p
	End Function
	Public Function ToRoundX() As Double
		Return GetRoundPointValue(Me.X)
	End Function
	Public Function ToRoundY() As Double
		Return GetRoundPointValue(Me.Y)
	End Function
	Public Shared Function GetFormatString(ByVal value As String) As String
		Return GetFormatString(ConvertValue.ToDouble(value))
	End Function
	''' <summary>
	''' Rounds with the point precision first, then always prints four decimals, so 3 becomes
	''' 3.0000.
	''' </summary>
	Public Shared Function GetFormatString(ByVal value As Double) As String
		Return GetRoundPointValue(value).ToString("0." & New String("0"c, 4))
	End Function
	Public Shared Function GetRoundPoint(ByRef p As SdoPoint) As SdoPoint
		Dim rp As New SdoPoint(
			GetRoundPointValue(p.X),
			GetRoundPointValue(p.Y))
		Return rp
	End Function
	''' <summary>
	''' Midpoints round away from zero, not to the even digit that Math.Round uses by default.
	''' </summary>
	Public Shared Function GetRoundPointValue(ByVal pValue As Double) As Double
		Return Math.Round(pValue, SdoConstants.EqualPointPermitCount, MidpointRounding.AwayFromZero)
	End Function
	Public Sub Offset(ByVal dp As SdoPoint)
		Me.X += dp.X
		Me.Y += dp.Y
	End Sub
	Public Sub Offset(ByVal dx As Double,
					  ByVal dy As Double)
		Me.X += dx
		Me.Y += dy
	End Sub
	Public Function ToOffset(ByVal dp As SdoPoint) As SdoPoint
		Dim p As New SdoPoint(
			Me.X + dp.X,
			Me.Y + dp.Y)
		Return p
	End Function
	Public Function ToOffset(ByVal dx As Double,
							 ByVal dy As Double) As SdoPoint
		Dim p As New SdoPoint(
			Me.X + dx,
			Me.Y + dy)
		Return p
	End Function
	Public Sub Subtract(ByVal dp As SdoPoint)
		Me.X -= dp.X
		Me.Y -= dp.Y
	End Sub
	Public Sub Subtract(ByVal dx As Double,
						ByVal dy As Double)
		Me.X -= dx
		Me.Y -= dy
	End Sub
	Public Function ToSubtract(ByVal dp As SdoPoint) As SdoPoint
		Dim p As New SdoPoint(
			Me.X - dp.X,
			Me.Y - dp.Y)
		Return p
	End Function
	Public Function ToSubtract(ByVal dx As Double,
							   ByVal dy As Double) As SdoPoint
		Dim p As New SdoPoint(
			Me.X - dx,
			Me.Y - dy)
		Return p
	End Function
	Public Sub Rotation(ByVal centerPoint As SdoPoint,
						ByVal angle As Double)
		If angle = 0 Then Exit Sub
		Dim p As SdoPoint
		p = SdoTools.GetRotationPoint(Me, centerPoint, angle)
		Me.X = p.X
		Me.Y = p.Y
	End Sub
	Public Function ToRotation(ByVal centerPoint As SdoPoint,
							   ByVal angle As Double) As SdoPoint
		' A zero angle returns an unchanged copy without calling the rotation helper.
		If angle = 0 Then Return Me
		Return SdoTools.GetRotationPoint(Me, centerPoint, angle)
	End Function
	Public Function ToPoint() As Drawing.Point
		' CInt rounds halves to the even integer, so 2.5 gives 2 and 3.5 gives 4; a value outside
		' the Integer range raises an overflow.
		Return New Drawing.Point(CInt(Me.X), CInt(Me.Y))
	End Function
	Public Overrides Function ToString() As String
		Return Me.X.ToString & ", " & Me.Y.ToString
	End Function
	''' <summary>
	''' X then Y; FromBytes reads them back in that order through the shared startIndex.
	''' </summary>
	Public Function ToBytes() As Byte()
		Dim bytes As New List(Of Byte)
		bytes.AddRange(SerializeTools.ToBytes(Me.X))
		bytes.AddRange(SerializeTools.ToBytes(Me.Y))
		Return bytes.ToArray
	End Function
	Public Sub FromBytes(ByVal bytes() As Byte,
						 ByRef startIndex As Integer)
		Me.X = SerializeTools.ToDouble(bytes, startIndex)
		Me.Y = SerializeTools.ToDouble(bytes, startIndex)
	End Sub
	Public Sub LoadXml(ByVal parent As Xml.XmlElement)
		Me.X = XmlTools.GetAttributeValueDouble(parent, "X")
		Me.Y = XmlTools.GetAttributeValueDouble(parent, "Y")
	End Sub
	Public Sub WriteXml(ByVal writer As Xml.XmlWriter,
						ByVal args As SdoWriteXmlIOArgs)
		XmlTools.WriteAttribute(writer, "X", Me.X)
		XmlTools.WriteAttribute(writer, "Y", Me.Y)
	End Sub
	Public Function ToMediaPoint() As Windows.Point
		Return New Windows.Point(X, Y)
	End Function
	''' <summary>
	'''次の数値の大きさに従って、-1・0・1のいずれかを返す。<br/>
	'''X、Yの優先順位でソートを行う。
	''' </summary>
	''' <param name="other">比較する値。</param>
	Public Function CompareTo(ByVal other As SdoPoint) As Integer Implements IComparable(Of SdoPoint).CompareTo
		' Exact comparison with no tolerance; this is the X-then-Y order that Array.Sort applies
		' in SdoPointCollection.Sort().
		CompareTo = 0
		If Me.X < other.X Then
			CompareTo = -1
		ElseIf Me.X > other.X Then
			CompareTo = 1
		Else
			If Me.Y < other.Y Then
				CompareTo = -1
			ElseIf Me.Y > other.Y Then
				CompareTo = 1
			End If
		End If
	End Function
End Structure
