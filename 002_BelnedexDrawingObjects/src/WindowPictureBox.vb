Imports System.Windows.Forms
''' <summary>
''' SdoPage の描画面。Paint で SdoPage が画面全体を自分のバッファから写し、キーボード入力を受ける。
''' </summary>
Public Class WindowPictureBox
	Inherits PictureBox

	Public Sub New()
		MyBase.New()
		' Opaque skips background erasing, because the page copies its buffer over the whole clip
		' area. Selectable lets Select and Focus give the box the keyboard focus.
		MyBase.SetStyle(ControlStyles.Opaque Or ControlStyles.Selectable, True)
	End Sub
End Class
