Imports System.Windows.Forms
''' <summary>
''' SdoPage のウィンドウの土台。スクロールバー、角のパネル、WindowPictureBox を載せる。
''' </summary>
Public Class WindowPanel
	Inherits Panel
End Class
