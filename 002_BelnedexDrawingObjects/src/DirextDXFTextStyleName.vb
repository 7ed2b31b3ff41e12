''' <summary>
''' 書き出すDXFに追加した横書き用と縦書き用の文字スタイル名
''' </summary>
Public Class DirextDXFTextStyleName

	''' <summary>
	''' Both names start empty until the text styles are added.
	''' </summary>
	Public HorizontalName As String = ""

	Public VerticalName As String = ""

End Class
