' Draws refrigerant piping (冷媒配管) for a layout with one indoor unit. It first rejects the layout,
' with a message and no drawing, if the outdoor range is too tall or if the placed outdoor units,
' read left to right by pin X, don't match the configured outdoor-unit set. It then drops a short
' tube from each outdoor unit and joins the drops with a header, and does the same for each
' function point of the indoor unit. Last, it routes right-angle tubes from the right end of the
' outdoor header to the indoor unit's pin X. The route it picks depends on where _iuRangeRect lies
' relative to _ouRangeRect.
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
Partial Public Class AutoTubing

  Protected Overridable Sub PACFloorDuct_1Line_AutoTubing()
    '###############################################################
    'LNETTYPE=RR-VP13(L)-A-DC (OC)-PAC Floor Duct (IDU,IC) (IDU,IC)
    'LNETTYPE=N-PAC FD 1Line(OU,IU) Facility MultiV5 (L)-A (OC)
    'LNETTYPE=N-PAC FD 2Line for Mul-V5(OU,IU)(L)-A(PAC Floor Duct (IDU,IC))) (OC)
    '###############################################################
    If _ts.IndoorUnits.Count = 1 Then
      ' Nothing is drawn unless there is exactly one indoor unit. An outdoor range taller than 200
      ' units is rejected before any tube exists, so no partial piping is left on the page.
      If _ouRangeRect.Top - _ouRangeRect.Bottom > 200 Then
        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 20) & _
         vbNewLine & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName, _
                                      MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Exit Sub
      End If

      'Facility配置時、品番をチェック
      Dim blnMasterError As Boolean = False
      ' The list is keyed by pin X, so selList.Values gives the outdoor masters in left-to-right
      ' order. Two outdoor units with the same pin X make Add throw.
      Dim selList As New SortedList(Of Double, FixedDataObjects.FixedOutdoorUnit)

      For Each ou As OutdoorUnit In _ts.OutdoorUnits
        selList.Add(ou.Shape.Pin.X, ou.Master)
      Next

      Dim ij As Integer = 0
      ' SetOutdoorUnits is read 1-based while selList.Values is 0-based, so ij tracks the matching
      ' position. For example, with pins at X=300 and X=100, the set must list the unit at X=100
      ' first. Running out of placed units before the set ends counts as an error; placed units
      ' beyond the set count are not compared.
      For i As Integer = 1 To _ts.SetOutdoorUnit.SetOutdoorUnits.Count
        If ij >= selList.Count Then
          blnMasterError = True
          Exit For
        End If
        If CType(_ts.SetOutdoorUnit.SetOutdoorUnits.Item(i), FixedDataObjects.FixedOutdoorUnit).Key <> selList.Values(ij).Key Then
          blnMasterError = True
          Exit For
        End If
        ij += 1
      Next

      If blnMasterError Then
        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 29) &
          vbNewLine & _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), Application.ProductName,
          MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Exit Sub
      End If

      ' p1 and p2 become the left and right ends of the outdoor header; a Y of 0 marks them as not
      ' yet set.
      Dim p1, p2 As New SdoPoint(0, 0)
      Dim newTube As Tube
      Dim shape As SdoPolylineShape
      Dim p As SdoPoint
      For Each ou As OutdoorUnit In _ts.OutdoorUnits
        ' Each tube is built the same way: add a Tube, add a right-angle polyline, link the two
        ' both ways through Tag and Shape, then initialize the shape in refrigerant-pipe input
        ' mode.
        newTube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = newTube
        newTube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

        With ou
          shape.Vertexes.Add(.Shape.Pin)
        End With

        ' Each drop ends 100 below the pin, shifted by _ouOffsetY. For example, pin (100, 500)
        ' with _ouOffsetY 20 gives (100, 420).
        p = New SdoPoint(ou.Shape.Pin.X, ou.Shape.Pin.Y - 100 + _ouOffsetY)
        shape.Vertexes.Add(p)
        shape.Refresh()

        ' After the first point only X is widened, so both ends keep the Y of the first unit's
        ' drop. With drops (100,420) and (300,420), p1 = (100,420) and p2 = (300,420).
        If p1.Y = 0 Then
          p1 = p
        Else
          If p.X < p1.X Then p1.X = p.X
        End If
        If p2.Y = 0 Then
          p2 = p
        Else
          If p.X > p2.X Then p2.X = p.X
        End If
      Next

      ' The outdoor header joins the leftmost and rightmost drops.
      newTube = _ts.Tubes.Add
      shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
      shape.Tag = newTube
      newTube.Shape = shape
      _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

      shape.Vertexes.Add(p1)
      shape.Vertexes.Add(p2)
      shape.Refresh()

      Dim iu As IndoorUnit
      Dim iuSp(-1) As SdoPoint
      iu = _ts.IndoorUnits.ItemAt(0)
      ' Each function point gets one drop point at its Y + 100 - _itsuOffsetY. These points are
      ' kept in the array for the indoor header.
      ReDim iuSp(iu.Shape.FunctionPoints.Count - 1)
      For i As Integer = 0 To iu.Shape.FunctionPoints.Count - 1
        Dim fp As SdoFunctionPoint = iu.Shape.FunctionPoints.Item(i)
        iuSp(i) = New SdoPoint(fp.Location.X, fp.Location.Y + 100 - _itsuOffsetY)

        newTube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = newTube
        newTube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

        shape.Vertexes.Add(fp.Location)
        shape.Vertexes.Add(iuSp(i))
        shape.Refresh()
      Next

      newTube = _ts.Tubes.Add
      shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
      shape.Tag = newTube
      newTube.Shape = shape
      _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

      ' The indoor header runs from the first to the last function point's drop, so it follows the
      ' FunctionPoints order. The unit needs at least one function point, or iuSp(0) is out of
      ' range.
      shape.Vertexes.Add(iuSp(0))
      shape.Vertexes.Add(iuSp(iu.Shape.FunctionPoints.Count - 1))
      shape.Refresh()

      ' x is the route's target: the indoor pin X at the level of the indoor drops.
      Dim x As New SdoPoint(iu.Shape.Pin.X, iuSp(0).Y)
      ' When the indoor range's Top is at or below the outdoor range's Bottom, the route from p2
      ' is one straight tube if the X values match, otherwise three legs.
      If _iuRangeRect.Top <= _ouRangeRect.Bottom Then
        If p2.X = x.X Then
          newTube = _ts.Tubes.Add
          shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
          shape.Tag = newTube
          newTube.Shape = shape
          _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

          shape.Vertexes.Add(p2)
          shape.Vertexes.Add(x)
          shape.Refresh()
        Else
          newTube = _ts.Tubes.Add
          shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
          shape.Tag = newTube
          newTube.Shape = shape
          _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

          shape.Vertexes.Add(p2)
          ' The first leg shifts Y by _itsuOffsetY, the second runs horizontally to x.X, and the
          ' third reaches x.
          p = New SdoPoint(p2.X, p2.Y - _itsuOffsetY)
          shape.Vertexes.Add(p)
          shape.Refresh()

          newTube = _ts.Tubes.Add
          shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
          shape.Tag = newTube
          newTube.Shape = shape
          _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

          shape.Vertexes.Add(p)
          p = New SdoPoint(x.X, p.Y)
          shape.Vertexes.Add(p)
          shape.Refresh()

          newTube = _ts.Tubes.Add
          shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
          shape.Tag = newTube
          newTube.Shape = shape
          _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

          shape.Vertexes.Add(p)
          shape.Vertexes.Add(x)
          shape.Refresh()
        End If
      Else
        'make BENDアルゴリズム　小'
        If _iuRangeRect.Left >= _ouRangeRect.Right Then
          ' When the indoor range lies wholly to the right of the outdoor range, one horizontal
          ' run goes from p2 to _iuRangeRect.Left. It uses the Y still held in p from the last
          ' outdoor drop.
          newTube = _ts.Tubes.Add
          shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
          shape.Tag = newTube
          newTube.Shape = shape
          _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

          shape.Vertexes.Add(p2)
          'iu.Shape.Pin.Xの代わりに_iuRangeRect.Leftを利用
          p.X = _iuRangeRect.Left
          shape.Vertexes.Add(p)
          shape.Refresh()
        Else
          newTube = _ts.Tubes.Add
          shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
          shape.Tag = newTube
          newTube.Shape = shape
          _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

          shape.Vertexes.Add(p2)
          ' Otherwise the route first shifts from p2 by _itsuOffsetY, then runs to the smaller of
          ' the two ranges' Left values.
          p = New SdoPoint(p2.X, p2.Y - _itsuOffsetY)
          shape.Vertexes.Add(p)
          shape.Refresh()

          newTube = _ts.Tubes.Add
          shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
          shape.Tag = newTube
          newTube.Shape = shape
          _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

          shape.Vertexes.Add(p)
          p = New SdoPoint(Math.Min(_ouRangeRect.Left, _iuRangeRect.Left), p.Y)
          shape.Vertexes.Add(p)
          shape.Refresh()
        End If
        'make BENDアルゴリズム　小　ここまで'

        newTube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = newTube
        newTube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

        ' Both branches leave p at the bend corner. From there a vertical leg goes to _ouOffsetY
        ' short of the indoor range's Top, then a horizontal leg goes to x.X.
        shape.Vertexes.Add(p)
        p.Y = _iuRangeRect.Top - _ouOffsetY
        shape.Vertexes.Add(p)
        shape.Refresh()

        newTube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = newTube
        newTube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

        shape.Vertexes.Add(p)
        p = New SdoPoint(x.X, p.Y)
        shape.Vertexes.Add(p)
        shape.Refresh()

        newTube = _ts.Tubes.Add
        shape = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
        shape.Tag = newTube
        newTube.Shape = shape
        _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(shape, PpgGlobalModule.InputModeTypes.冷媒配管, 0)

        ' The final leg ends at x, the same target used by the other branch.
        shape.Vertexes.Add(p)
        shape.Vertexes.Add(x)
        shape.Refresh()
      End If
    End If
    '###############################################################
  End Sub

End Class
End Namespace
