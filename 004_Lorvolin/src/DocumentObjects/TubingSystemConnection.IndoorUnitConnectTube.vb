' Tells whether a non-main tube feeds an indoor unit sized 22 to 56, returning that unit's gas and
' liquid pipe sizes by reference.
Namespace DocumentObjects
Partial Public Class TubingSystemConnection

    '室内ユニット接続管の選定結果
    Public Function IsIndoorUnitConnectTube22_56(ByVal tb As Tube, ByRef GasPipeSize As Decimal, ByRef LiquidPipeSize As Decimal) As Boolean
        Dim ret As Boolean = False

        ' A null tube, a missing main tube or the main tube itself returns False and leaves the
        ' sizes untouched.
        If tb Is Nothing Then GoTo EndPath

        If _tubingSystem.MainTube Is Nothing Then GoTo EndPath
        If tb Is _tubingSystem.MainTube Then GoTo EndPath

        For Each it In tb.OutItems

            If TypeOf it Is IndoorUnit Then
                Dim iu As IndoorUnit = it

                ' The range is inclusive, and the first matching unit decides the result.
                If (iu.Master.UnitSize >= 22) And (iu.Master.UnitSize <= 56) Then

                    ret = True
                    GasPipeSize = iu.Master.GasPipeSize
                    LiquidPipeSize = iu.Master.LiquidPipeSize
                    Exit For

                End If
            End If

        Next

EndPath:

        Return ret
    End Function
End Class
End Namespace
