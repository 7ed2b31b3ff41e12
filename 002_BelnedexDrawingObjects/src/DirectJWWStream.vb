''' <summary>
''' JWWファイルのデータ (DirectJWWforPage.Load に渡す)。Items は初期化済みの空のデータで始まる。
''' </summary>
Public Class DirectJWWStream

	Public Items As DirectJWWConstants.JwwDataFile

	Public Sub New()
		Items.Initialize()
	End Sub

End Class
