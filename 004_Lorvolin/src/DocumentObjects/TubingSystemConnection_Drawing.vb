' Extends TubingSystemConnection for drawing, sets the tubing length digit count to 2, and offers
' an overridable check for a length position.
Imports Lorvolin.DocumentObjects

Namespace DocumentObjects
    Partial Public Class TubingSystemConnection_Drawing
        Inherits TubingSystemConnection

        Public Sub New(ByVal ts As TubingSystem)
            MyBase.New(ts)

            _tubingLengthDigits = 2
        End Sub

        Public Overridable Function DetectPositionOfSpecifiedLength(ByVal startTube As Tube, ByVal detectLength As Double) As Boolean
            ' The base version ignores its inputs and always reports no position found; subclasses
            ' override it to detect one.
            Return False
        End Function

    End Class
End Namespace
