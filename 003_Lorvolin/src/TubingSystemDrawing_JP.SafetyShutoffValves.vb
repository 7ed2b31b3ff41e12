' Draws a safety shutoff valve hookup: a new power wire becomes a right-angle polyline through the
' given points, with a valve kit image centred on its last vertex and a red model-name label
' beside it.
Option Explicit On

Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Partial Public Class TubingSystemDrawing_JP
    Inherits TubingSystemDrawing

#Region "STV, SSV Shape"
    Private Sub CreateSSV(ByVal iu As IndoorUnit, ByVal pw As PowerWire, ByVal pts As List(Of SdoPoint))
        Dim ssv = _tubingSystem.PowerWires.Add
        ssv.Type = pw.Type

        Dim shape = _tubingSystem.SdoPage.Shapes.AddRightAnglePolylineShape(PpgGlobalModule.ReservedLayerKeys.PowerSupplyWiring)
        ' The wire and its shape are linked both ways through Tag and Shape.
        shape.Tag = ssv
        ssv.Shape = shape

        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.電源配線, ssv.Type)

        For Each pt In pts
            shape.Vertexes.Add(pt)
        Next
        shape.Refresh()

        '20170212 +++++++++++++++++++++
        Dim imageName As String = ""
        ' With more than one entry in Master, the dual kit image is used.
        If iu.TargetSSV.Master.Count > 1 Then
            imageName = "safety_shutoff_valve_kit_dual_Horizontal"
        Else
            imageName = "safety_shutoff_valve_kit_Horizontal"
        End If
        ' pts must hold at least one point, since the image is anchored to the last vertex.
        Dim sdoImage = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(_tubingSystem.SdoPage.Shapes, shape.Vertexes.Item(shape.Vertexes.Count - 1), imageName, PpgGlobalModule.ObjectTypeKeys.DevicesCommission, PpgGlobalModule.ReservedLayerKeys.SSV)
        sdoImage.PinType = SdoShapePinTypes.CenterMiddle
        sdoImage.Pin = shape.Vertexes.Item(shape.Vertexes.Count - 1)
        sdoImage.Tag = iu.TargetSSV
        sdoImage.Refresh()
        '--------------------End

        Dim textPoint As New SdoPoint(sdoImage.Pin.X, sdoImage.Pin.Y - sdoImage.Height / -2 + 8)
        Dim tshape = _tubingSystem.SdoPage.Shapes.AddText(textPoint.X, textPoint.Y, iu.TargetSSV.Master.ModelName, PpgGlobalModule.ReservedLayerKeys.SSV)
        tshape.TextFontName = _root.RootRunArgs.InformationFontName
        tshape.TextFontHeight = 8
        tshape.TextColor = System.Drawing.Color.Red
        tshape.PinType = SdoShapePinTypes.CenterMiddle
        tshape.Refresh()
    End Sub

#End Region

End Class
