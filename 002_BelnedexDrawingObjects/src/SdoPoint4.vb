''' <summary>
''' ベジェ曲線の1区間: 始点 (X1,Y1)、制御点 (X2,Y2)・(X3,Y3)、終点 (X4,Y4)
''' </summary>
<Serializable()>
Public Structure SdoPoint4
	Public X1 As Double
	Public Y1 As Double
	Public X2 As Double
	Public Y2 As Double
	Public X3 As Double
	Public Y3 As Double
	Public X4 As Double
	Public Y4 As Double
End Structure
