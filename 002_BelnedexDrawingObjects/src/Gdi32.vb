Imports System.Runtime.InteropServices

''' <summary>
''' GDI の関数 (SdoDevice と SdoDeviceSurface が使う分)。Windows では gdi32 を呼ぶ。gdi32 の無い
''' 環境 (Mono) では、メモリDCをここで持ち、選択したビットマップの画素の写しを GDI+ で転送する。
''' </summary>
Friend NotInheritable Class Gdi32

	''' <summary>
	''' SRCCOPY is the only operation defined. Off Windows, BitBlt ignores rop and always copies.
	''' </summary>
	Public Enum Rops As Integer
		SRCCOPY = &HCC0020
	End Enum

	''' <summary>
	''' This is read once. Win32NT uses the gdi32 imports, and any other platform uses MemoryDC
	''' emulation.
	''' </summary>
	Private Shared ReadOnly _isWindows As Boolean = (Environment.OSVersion.Platform = PlatformID.Win32NT)

	''' <summary>gdi32 の無い環境のメモリDC: 選択中のオブジェクトとその画素の写し</summary>
	Private Class MemoryDC
		''' <summary>
		''' SelectObject returns this as the previous object. Image is a GDI+ copy made when the
		''' bitmap is selected, so later changes to that bitmap are not seen by BitBlt.
		''' </summary>
		Public SelectedObject As IntPtr
		Public Image As Bitmap
	End Class

	Public Shared Function CreateCompatibleDC(ByVal hdc As IntPtr) As IntPtr
		If _isWindows Then Return NativeCreateCompatibleDC(hdc)
		' Off Windows, the handle is a GCHandle to a MemoryDC and stays alive until DeleteDC frees
		' it. SelectObject and BitBlt's hdcSrc need such a handle, not a real HDC.
		Return GCHandle.ToIntPtr(GCHandle.Alloc(New MemoryDC))
	End Function

	Public Shared Function SelectObject(ByVal hdc As IntPtr, ByVal obj As IntPtr) As IntPtr
		If _isWindows Then Return NativeSelectObject(hdc, obj)
		Dim dc As MemoryDC = GetMemoryDC(hdc)
		Dim previous As IntPtr = dc.SelectedObject
		' The previous copy is disposed before it is replaced. Selecting IntPtr.Zero leaves no
		' image, so BitBlt then returns False.
		If dc.Image IsNot Nothing Then dc.Image.Dispose()
		dc.SelectedObject = obj
		dc.Image = If(obj = IntPtr.Zero, Nothing, Image.FromHbitmap(obj))
		Return previous
	End Function

	Public Shared Function DeleteDC(ByVal hdc As IntPtr) As Boolean
		If _isWindows Then Return NativeDeleteDC(hdc)
		' After Free, the handle must not be passed to SelectObject or BitBlt again.
		Dim handle As GCHandle = GCHandle.FromIntPtr(hdc)
		Dim dc As MemoryDC = DirectCast(handle.Target, MemoryDC)
		If dc.Image IsNot Nothing Then dc.Image.Dispose()
		handle.Free()
		Return True
	End Function

	''' <summary>Bitmap.GetHbitmap で作ったビットマップを解放します。</summary>
	Public Shared Function DeleteObject(ByVal obj As IntPtr) As Boolean
		If _isWindows Then Return NativeDeleteObject(obj)
		' Without gdi32, GetHbitmap hands out a GDI+ image, which GDI+ releases.
		Return GdipDisposeImage(obj) = 0
	End Function

	Public Shared Function BitBlt(ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
								  ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal rop As Rops) As Boolean
		If _isWindows Then Return NativeBitBlt(hdc, x, y, width, height, hdcSrc, xSrc, ySrc, rop)
		' Only SRCCOPY is used: the source pixels replace the destination ones.
		Dim dc As MemoryDC = GetMemoryDC(hdcSrc)
		' Only the source is a MemoryDC. The destination hdc is wrapped with Graphics.FromHdc.
		If dc.Image Is Nothing Then Return False
		Using g As Graphics = Graphics.FromHdc(hdc)
			' SourceCopy replaces destination pixels, including alpha, instead of blending them.
			' Both rectangles are the same size, so nothing is scaled.
			g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
			g.DrawImage(dc.Image, New Rectangle(x, y, width, height), New Rectangle(xSrc, ySrc, width, height), GraphicsUnit.Pixel)
		End Using
		Return True
	End Function

	Private Shared Function GetMemoryDC(ByVal hdc As IntPtr) As MemoryDC
		Return DirectCast(GCHandle.FromIntPtr(hdc).Target, MemoryDC)
	End Function

	''' <summary>
	''' These imports are called only when _isWindows is True.
	''' </summary>
	<DllImport("gdi32.dll", EntryPoint:="CreateCompatibleDC")>
	Private Shared Function NativeCreateCompatibleDC(ByVal hdc As IntPtr) As IntPtr
	End Function

	<DllImport("gdi32.dll", EntryPoint:="SelectObject")>
	Private Shared Function NativeSelectObject(ByVal hdc As IntPtr, ByVal obj As IntPtr) As IntPtr
	End Function

	<DllImport("gdi32.dll", EntryPoint:="DeleteDC")>
	Private Shared Function NativeDeleteDC(ByVal hdc As IntPtr) As <MarshalAs(UnmanagedType.Bool)> Boolean
	End Function

	<DllImport("gdi32.dll", EntryPoint:="DeleteObject")>
	Private Shared Function NativeDeleteObject(ByVal obj As IntPtr) As <MarshalAs(UnmanagedType.Bool)> Boolean
	End Function

	<DllImport("gdi32.dll", EntryPoint:="BitBlt")>
	Private Shared Function NativeBitBlt(ByVal hdc As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
										 ByVal hdcSrc As IntPtr, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal rop As Rops) As <MarshalAs(UnmanagedType.Bool)> Boolean
	End Function

	''' <summary>
	''' This returns a GDI+ Status, where 0 means Ok.
	''' </summary>
	<DllImport("gdiplus.dll")>
	Private Shared Function GdipDisposeImage(ByVal image As IntPtr) As Integer
	End Function

End Class
