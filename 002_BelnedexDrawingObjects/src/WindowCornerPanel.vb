' A Panel that fills only the invalidated area with its back colour, with Opaque style skipping
' background erasure.
Imports System.Windows.Forms
Public Class WindowCornerPanel
	Inherits Panel

	Public Sub New()
		MyBase.New()
		' With Opaque set, the background is not painted separately, so OnPaint alone must fill
		' the area.
		MyBase.SetStyle(ControlStyles.Opaque, True)
	End Sub

	Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
		Dim graphicBackColorBrush As New SolidBrush(MyBase.BackColor)
		' Filling just ClipRectangle repaints only the invalidated part.
		e.Graphics.FillRectangle(graphicBackColorBrush, e.ClipRectangle)
		graphicBackColorBrush.Dispose()
	End Sub
End Class
