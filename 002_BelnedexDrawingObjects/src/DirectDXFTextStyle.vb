' Holds a text style's name, flag byte and angle; the constructor sets empty and zero defaults.
Option Strict On

Public Class DirectDXFTextStyle

    Public StyleName As String

    Public StandardFlagBitCode As Byte

    Public Angle As Double

    Public Sub New()
        StyleName = ""
        StandardFlagBitCode = 0
        Angle = 0.0
    End Sub

End Class
