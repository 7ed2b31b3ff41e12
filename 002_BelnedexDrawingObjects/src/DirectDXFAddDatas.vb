' Bundles a DXF stream with flags and counters shared while adding data; both indexes start at -1.
Option Strict On

Public Class DirectDXFAddDatas

    ' DXFストリーム
    Public DirectDXF As DirectDXFStream = Nothing

    ' R13J 判別
    Public AutoCADR13J As Boolean = False

    ' HANDLE利用可否
    Public HandleEnable As Boolean = False

    ' HandleNumber
    Public HandleNumber As Integer = 0

    ' LTYPE
    Public LtypeIndex As Integer = -1
    Public EntitiesIndex As Integer = -1

    ''' <summary>
    ''' Only the stream is set here; every other field keeps its declared default.
    ''' </summary>
    Public Sub New(ByVal dxfStream As DirectDXFStream)
        DirectDXF = dxfStream
    End Sub

End Class
