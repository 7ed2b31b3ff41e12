' Angle helpers: degree and radian conversion, wrapping into one turn, and a four-quadrant
' arctangent.
Imports System.Math

Public Class SdoMath

    Public Shared Function Degrees(ByVal radians As Double) As Double
        Return (radians * 180 / PI)
    End Function

    Public Shared Function Radians(ByVal degrees As Double) As Double
        Return (degrees * PI / 180)
    End Function

    Public Shared Function RepairDegrees(ByVal degrees As Double) As Double
        If (degrees < 0) OrElse (degrees >= 360) Then
            ' Int rounds toward negative infinity, so the result lands in [0, 360): -30 becomes
            ' 330 and 725 becomes 5.
            degrees -= Int(degrees / 360) * 360
        End If
        Return degrees
    End Function

    Public Shared Function RepairRadians(ByVal radians As Double) As Double
        If (radians < 0) OrElse (radians >= (2 * PI)) Then
            radians -= Int(radians / (2 * PI)) * (2 * PI)
        End If
        Return radians
    End Function

    ''' <summary>
    ''' Returns radians in (-π, π], with 0 when both inputs are zero; for example, y 1 and x -1 give
    ''' π + atan(-1) = 3π/4.
    ''' </summary>
    Public Shared Function Atan2(ByVal Y_f As Double, ByVal X_f As Double) As Double
        If X_f = 0 Then
            If Y_f = 0 Then   ' 不定
                Return 0
            Else
                Return Math.Sign(Y_f) * PI / 2
            End If
        ElseIf X_f < 0 Then
            If Y_f = 0 Then
                Return PI
            Else
                Return Math.Sign(Y_f) * PI + Atan(Y_f / X_f)
            End If
        End If
        Return Atan(Y_f / X_f)
    End Function

End Class
