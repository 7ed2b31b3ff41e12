Imports System.Drawing

''' <summary>
''' DXFの読み書きでレイヤーごとに持つ情報 (SdoLayer.Tag に置く)
''' </summary>
Public Class DirectDXFLayerDatas

	' 書き出すDXFのレイヤー名
	Public DXFName As String = ""

	' 書き出す図形を持つ場合に True
	Public ShapeStatus As Boolean = False

	' 読み込んだレイヤーの色
	Public Color As Color = Color.Empty

	' 読み込んだレイヤーの線種
	Public LineStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid

End Class
