' Builds refrigerant tube routes from the selected indoor units to one selected header joint or HR
' box on the current page. Each function scans the page selection and checks the junction count,
' the unit count, the unit X spacing and the unit positions. It then deletes the units' existing
' tubes and draws one right-angle polyline per unit. Units are taken in ascending X order and
' matched to the junction's function points from index 2 upward. Every rejection shows a message
' box and returns False before anything is deleted, while the HR box half-up directions are handed
' to HRBoxHalfUpAutoConnect. Both functions share _ts (the page, tubes and comments), _root and
' _iuOffsetY.
Option Strict Off
Option Explicit On

Imports Belnedex.DrawingObjects
Namespace DocumentObjects
Partial Public Class AutoTubing

    '20121219
    '++++++++++++++++++++++++++++++++++++++
    '
    '   Public
    '
    '++++++++++++++++++++++++++++++++++++++

    ''' <summary>
    ''' Auto Connect
    ''' Header Joint and IUs auto connect. 20071128
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function HeaderJointAutoTubing() As Boolean
        ' Returns True only once routing completes; every early return leaves result False.
        Dim result As Boolean = False

        Dim sp As SdoPoint

        Dim tube As Tube
        Dim line As SdoPolylineShape

        Dim hj As HeaderJoint = Nothing
        Dim hjCount As Integer = 0
        ' Keyed by pin X, so iteration runs in ascending X and the i-th value is wired to
        ' FunctionPoints(i + 2). A second unit at an X already used is not added, which the count
        ' comparison below detects.
        Dim iuList As New SortedList(Of Double, IndoorUnit)
        Dim iuCount As Integer = 0
        Dim iuMaxCount As Integer = 0
        ' Grows below into the union of the units' block rectangles: smallest Left and Bottom,
        ' largest Top and Right. Only Top is read later in this function.
        Dim arrangeRect As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
        ' Only IndoorUnit and HeaderJoint tags are counted and other selected shapes are ignored;
        ' with several headers hj keeps the last one, but that case is refused next.
        For Each shape As SdoShape In _ts.SdoPage.Selection
            If TypeOf shape.Tag Is IndoorUnit Then
                Dim iu As IndoorUnit = DirectCast(shape.Tag, IndoorUnit)
                If Not iuList.ContainsKey(shape.Pin.X) Then
                    iuList.Add(shape.Pin.X, iu)
                End If
                iuCount += 1
            ElseIf TypeOf shape.Tag Is HeaderJoint Then
                hj = DirectCast(shape.Tag, HeaderJoint)
                hjCount += 1
            End If
        Next
        If hjCount > 1 Then
            MessageBox.Show(_root.TextManager.GetText(5015) & vbCrLf & _
                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If
        ' Unit i uses FunctionPoints(i + 2), so a header with 6 points offers indices 2 to 5,
        ' which is 4 units. Any other point count allows up to 8 units.
        If hj.Shape.FunctionPoints.Count = 6 Then
            iuMaxCount = 4
        Else
            iuMaxCount = 8
        End If
        If iuCount > iuMaxCount Then
            MessageBox.Show(_root.TextManager.GetText(5016) & vbCrLf & _
                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If
        '20090324
        'check 
        If iuList.Count <> iuCount Then
            ' Reached when two selected units share a pin X: the SortedList kept only the first,
            ' so its count falls below iuCount and routing by X could not tell them apart.
            MessageBox.Show(_root.TextManager.GetText(5019) & vbCrLf & _
                             _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                         Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If
        ' maxIuY becomes the largest unit pin Y, the reference for both position checks below.
        Dim maxIuY As Double = 0
        Dim sr As SdoRectangle
        For Each iu As IndoorUnit In iuList.Values
            sr = GetBlockRect(iu.Shape.Pin)
            If sr.Left < arrangeRect.Left Then arrangeRect.Left = sr.Left
            If sr.Top > arrangeRect.Top Then arrangeRect.Top = sr.Top
            If sr.Right > arrangeRect.Right Then arrangeRect.Right = sr.Right
            If sr.Bottom < arrangeRect.Bottom Then arrangeRect.Bottom = sr.Bottom
            If iu.Shape.Pin.Y > maxIuY Then maxIuY = iu.Shape.Pin.Y
        Next
        '20090324
        'Checking
        If hj.Shape.Pin.Y < maxIuY Then
            ' The header must sit at or above the highest unit pin in Y.
            MessageBox.Show(_root.TextManager.GetText(5017) & vbCrLf & _
                         _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                     Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If
        '20090324
        'Checking
        If Math.Abs(hj.Shape.Pin.Y - maxIuY) < 10 * (8 + iuCount - 1) Then
            ' The vertical gap must allow 10 per lane. For 3 units the limit is 10 * (8 + 3 - 1) =
            ' 100, so a header only 90 above the highest unit is refused.
            MessageBox.Show(_root.TextManager.GetText(5018) & vbCrLf & _
                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If

        '++++++++++++++++++++++++++++++++++++++
        'Delete TUBE
        For Each iu As IndoorUnit In iuList.Values
            ' Only the tube held as the unit's first InItem is removed, along with its page shape
            ' and, when present, its size-text shape and comment. The Contains checks skip shapes
            ' that are no longer on the page.
            If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems.Item(0) Is Tube Then
                tube = DirectCast(iu.InItems.Item(0), Tube)

                If tube.Shape IsNot Nothing AndAlso _
                _ts.SdoPage.Shapes.Contains(tube.Shape) Then
                    _ts.SdoPage.Shapes.Remove(tube.Shape, True)
                End If
                If tube.SizeText IsNot Nothing Then
                    If tube.SizeText.Shape IsNot Nothing AndAlso _
                    _ts.SdoPage.Shapes.Contains(tube.SizeText.Shape) Then
                        _ts.SdoPage.Shapes.Remove(tube.SizeText.Shape, True)
                    End If
                    _ts.Comments.Remove(tube.SizeText)
                End If
                _ts.Tubes.Remove(tube)
            End If
        Next
        '20080620 horizontal
        'Line set that CornerArrangement is true
        '20080624 
        'Shape exists between Header&&Tube 
        'shortest way
        Dim columnCount As Integer = 0
        ' columnCount counts the units lying left of their assigned port. Example: ports at X 100,
        ' 110 and 120 with units at X 50, 90 and 200 give columnCount 2.
        For i As Integer = 0 To iuList.Count - 1
            If iuList.Values(i).Shape.Pin.X < hj.Shape.FunctionPoints(i + 2).Location.X Then
                columnCount += 1
            End If
        Next

        ' Each unit gets a new Tube whose shape is a right-angle polyline tagged back to it. The
        ' route runs from the unit pin to a lane point at the pin's X, then takes a horizontal hop
        ' to the port X when needed, then ends on the port.
        For i As Integer = 0 To iuList.Count - 1
            tube = _ts.Tubes.Add
            line = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
            line.Tag = tube
            tube.Shape = line
            _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)

            line.Vertexes.Add(iuList.Values(i).Shape.Pin)
            '上
            If i < columnCount Then
                ' Units left of their port take lanes counting down to the base Top - _iuOffsetY:
                ' with columnCount 2, unit 0 is at base + 10 and unit 1 at base. Units from index
                ' columnCount on start at base - 10 and step by 10, so unit 2 is at base - 10.
                sp = New SdoPoint(iuList.Values(i).Shape.Pin.X, arrangeRect.Top - _iuOffsetY + (10 * (columnCount - i - 1)))
            Else
                sp = New SdoPoint(iuList.Values(i).Shape.Pin.X, arrangeRect.Top - _iuOffsetY - 10 + (10 * (i - columnCount)))
            End If
            line.Vertexes.Add(sp)
            ' A unit within 0.0001 of its port X needs no horizontal hop. Instead columnCount
            ' grows by one, which shifts the lane of every later unit by 10 and can move it into
            ' the first formula.
            If Math.Abs(sp.X - hj.Shape.FunctionPoints(i + 2).Location.X) > 0.0001 Then
                sp = New SdoPoint(hj.Shape.FunctionPoints(i + 2).Location.X, sp.Y)
                line.Vertexes.Add(sp)
            Else
                columnCount += 1
            End If
            ' sp.X equals the port X in both branches, so the last vertical segment ends exactly
            ' on the port.
            line.Vertexes.Add(sp.X, hj.Shape.FunctionPoints(i + 2).Location.Y)
            line.Refresh()
        Next

        '20081111 comment shape
        _root.MainWindow.SdoWrapper.CollectPolygonShapes(_ts.SdoPage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)

        ' Reached only after every unit has a route and CollectPolygonShapes has run on the
        ' refrigerant tubing layer.
        result = True
        Return result
    End Function
    ''' <summary>
    ''' Auto Connect
    ''' HR Box and IUs auto connect. 20081111
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Function HRBoxJointAutoTubing() As Boolean
        ' Follows the header flow, but reads the unit limit from the box and picks the route shape
        ' from hr.Direction.
        Dim result As Boolean = False

        Dim sp As SdoPoint

        Dim tube As Tube
        Dim line As SdoPolylineShape

        Dim hr As HRBox = Nothing
        Dim hrCount As Integer = 0
        Dim iuList As New SortedList(Of Double, IndoorUnit)
        Dim iuCount As Integer = 0
        Dim iuMaxCount As Integer = 0
        Dim arrangeRect As New SdoRectangle(Double.MaxValue, 0, 0, Double.MaxValue)
        For Each shape As SdoShape In _ts.SdoPage.Selection
            If TypeOf shape.Tag Is IndoorUnit Then
                Dim iu As IndoorUnit = DirectCast(shape.Tag, IndoorUnit)
                If Not iuList.ContainsKey(shape.Pin.X) Then
                    iuList.Add(shape.Pin.X, iu)
                End If
                iuCount += 1
            ElseIf TypeOf shape.Tag Is HRBox Then
                hr = DirectCast(shape.Tag, HRBox)
                hrCount += 1
            End If
        Next
        ' More than one selected HR box is refused; the message reuses a text resource with part
        ' of its wording replaced.
        If hrCount > 1 Then
            MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 23).Replace("Indoor Unit is arranged in same XCoordinates", "HR Box is arranged in same selection") & vbCrLf & _
                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If
        ' Unlike headers, the limit comes from hr.Master.IndoorUnits rather than from the function
        ' point count.
        iuMaxCount = hr.Master.IndoorUnits
        If iuCount > iuMaxCount Then
            MessageBox.Show(_root.TextManager.GetText(5016).Replace("headers", "HR Boxes") & vbCrLf & _
                            _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If
        '20010 HRBox exist under header/outside boxes
        If hr.Direction = HRBoxDirectionKeys.HalfUp OrElse _
           hr.Direction = HRBoxDirectionKeys.HalfUpLeft Then
            ' Half-up directions are handed over before the duplicate-X check, the position checks
            ' and the tube deletion, and the delegate's result is returned unchanged.
            Return HRBoxHalfUpAutoConnect(hr)
        End If

        ' This check runs before the box's tubes are deleted, so a rejection here leaves
        ' those tubes in place.
        If iuList.Count <> iuCount Then
            MessageBox.Show(_root.TextManager.GetText(5019) & vbCrLf & _
                             _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                         Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return result
        End If

        ' Only AllUp and AllDown get position checks and new routes. For any other direction both
        ' are skipped, the old tubes are still deleted, and True is returned with no tubes drawn.
        If hr.Direction = HRBoxDirectionKeys.AllUp Then
            '20100706
            'Checking
            Dim maxIuY As Double = 0
            ' minIuY tracks the lowest unit pin, so the AllUp gap is measured from that unit.
            Dim minIuY As Double = Double.MaxValue
            Dim sr As SdoRectangle
            For Each iu As IndoorUnit In iuList.Values
                sr = GetBlockRect(iu.Shape.Pin)
                If sr.Left < arrangeRect.Left Then arrangeRect.Left = sr.Left
                If sr.Top > arrangeRect.Top Then arrangeRect.Top = sr.Top
                If sr.Right > arrangeRect.Right Then arrangeRect.Right = sr.Right
                If sr.Bottom < arrangeRect.Bottom Then arrangeRect.Bottom = sr.Bottom
                If iu.Shape.Pin.Y > maxIuY Then maxIuY = iu.Shape.Pin.Y
                If iu.Shape.Pin.Y < minIuY Then minIuY = iu.Shape.Pin.Y
            Next
            '20100706
            'Checking
            '20100804
            If hr.Shape.Pin.Y > maxIuY Then
                ' For AllUp the box must not lie above the highest unit pin in Y.
                MessageBox.Show(_root.TextManager.GetText(5017) & vbCrLf & _
                                _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return result
            End If
            ' The gap to the lowest unit must reach 10 * (8 + iuCount), one lane more than the
            ' header rule, so 3 units need 110.
            If Math.Abs(minIuY - hr.Shape.Pin.Y) < 10 * (8 + iuCount) Then
                MessageBox.Show(_root.TextManager.GetText(5018).Replace("header", "HR Box") & vbCrLf & _
                                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return result
            End If
        ElseIf hr.Direction = HRBoxDirectionKeys.AllDown Then
            '20010706
            'Checking
            Dim maxIuY As Double = 0
            Dim sr As SdoRectangle
            For Each iu As IndoorUnit In iuList.Values
                sr = GetBlockRect(iu.Shape.Pin)
                If sr.Left < arrangeRect.Left Then arrangeRect.Left = sr.Left
                If sr.Top > arrangeRect.Top Then arrangeRect.Top = sr.Top
                If sr.Right > arrangeRect.Right Then arrangeRect.Right = sr.Right
                If sr.Bottom < arrangeRect.Bottom Then arrangeRect.Bottom = sr.Bottom
                If iu.Shape.Pin.Y > maxIuY Then maxIuY = iu.Shape.Pin.Y
            Next
            '20010706
            'Checking
            '20100804
            If hr.Shape.Pin.Y < maxIuY Then
                ' For AllDown the box must be at or above the highest unit pin, the same rule as
                ' for headers.
                MessageBox.Show(_root.TextManager.GetText(5017) & vbCrLf & _
                                _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                            Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return result
            End If
            ' Uses the same 10 * (8 + iuCount) minimum, measured from the highest unit; for
            ' example 4 units need 120.
            If Math.Abs(hr.Shape.Pin.Y - maxIuY) < 10 * (8 + iuCount) Then
                MessageBox.Show(_root.TextManager.GetText(5018).Replace("header", "HR Box") & vbCrLf & _
                                    _root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Message, 30), _
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return result
            End If
        End If
        '++++++++++++++++++++++++++++++++++++++
        'Delete TUBE
        '++++++++++++++++++++++++++++++++++++++
        Dim ob As Object
        ' Tubes leaving the box are removed first. The search covers every unit in
        ' _ts.IndoorUnits, so a tube from this box to an unselected unit is removed as well.
        If hr.OutItems.Count > 0 Then
            For Each ob In hr.OutItems
                If TypeOf ob Is Tube Then
                    Dim t As Tube = CType(ob, Tube)
                    For Each iu As IndoorUnit In _ts.IndoorUnits
                        ' A tube is removed only where it is some unit's first InItem; that unit's
                        ' InItems is cleared and the search stops at the first match. OutItems is
                        ' cleared afterwards whether or not each tube was matched.
                        If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems.Item(0) Is Tube AndAlso CType(iu.InItems.Item(0), Tube) Is t Then
                            iu.InItems.Clear()
                            _ts.SdoPage.Shapes.Remove(t.Shape, True)
                            If t.SizeText IsNot Nothing Then
                                If t.SizeText.Shape IsNot Nothing AndAlso _
                                _ts.SdoPage.Shapes.Contains(t.SizeText.Shape) Then
                                    _ts.SdoPage.Shapes.Remove(t.SizeText.Shape, True)
                                End If
                                _ts.Comments.Remove(t.SizeText)
                            End If
                            _ts.Tubes.Remove(t)

                            Exit For
                        End If
                    Next
                End If
            Next
            hr.OutItems.Clear()
        End If

        '++++++++++++++++++++++++++++++++++++++
        'Delete TUBE
        For Each iu As IndoorUnit In iuList.Values
            ' Then each selected unit's own incoming tube is removed, as in the header version,
            ' whatever it connected to.
            If iu.InItems.Count > 0 AndAlso TypeOf iu.InItems.Item(0) Is Tube Then
                tube = DirectCast(iu.InItems.Item(0), Tube)

                If tube.Shape IsNot Nothing AndAlso _
                _ts.SdoPage.Shapes.Contains(tube.Shape) Then
                    _ts.SdoPage.Shapes.Remove(tube.Shape, True)
                End If
                If tube.SizeText IsNot Nothing Then
                    If tube.SizeText.Shape IsNot Nothing AndAlso _
                    _ts.SdoPage.Shapes.Contains(tube.SizeText.Shape) Then
                        _ts.SdoPage.Shapes.Remove(tube.SizeText.Shape, True)
                    End If
                    _ts.Comments.Remove(tube.SizeText)
                End If
                _ts.Tubes.Remove(tube)
            End If
        Next

        '20081111 horizontal
        'Line set that CornerArrangement is true
        '20081203
        'Shape exists between HR&&Tube 
        'shortest way
        Dim columnCount As Integer = 0
        ' Computed as in the header version and shared by both direction branches below.
        For i As Integer = 0 To iuList.Count - 1
            If iuList.Values(i).Shape.Pin.X < hr.Shape.FunctionPoints(i + 2).Location.X Then
                columnCount += 1
            End If
        Next
        If hr.Direction = HRBoxDirectionKeys.AllUp Then
            For i As Integer = 0 To iuList.Count - 1
                tube = _ts.Tubes.Add
                line = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                line.Tag = tube
                tube.Shape = line
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)

                line.Vertexes.Add(iuList.Values(i).Shape.Pin)
                If i < columnCount Then
                    ' AllUp lanes are offsets from arrangeRect.Bottom. With columnCount 2, unit 0
                    ' gets Bottom + 20 and unit 1 gets Bottom + 30. Units from index 2 step back
                    ' down by 10, so unit 2 gets Bottom + 30 and unit 3 gets Bottom + 20.
                    sp = New SdoPoint(iuList.Values(i).Shape.Pin.X, arrangeRect.Bottom + (10 * (i - columnCount + 4)))
                Else
                    sp = New SdoPoint(iuList.Values(i).Shape.Pin.X, arrangeRect.Bottom + (10 * (columnCount + (3 - i))))
                End If
                line.Vertexes.Add(sp)
                If Math.Abs(sp.X - hr.Shape.FunctionPoints(i + 2).Location.X) > 0.0001 Then
                    sp = New SdoPoint(hr.Shape.FunctionPoints(i + 2).Location.X, sp.Y)
                    line.Vertexes.Add(sp)
                Else
                    ' An aligned unit skips the hop and bumps columnCount for later lanes, as in
                    ' the header routing.
                    columnCount += 1
                End If
                line.Vertexes.Add(sp.X, hr.Shape.FunctionPoints(i + 2).Location.Y)
                line.Refresh()
            Next
        ElseIf hr.Direction = HRBoxDirectionKeys.AllDown Then
            For i As Integer = 0 To iuList.Count - 1
                tube = _ts.Tubes.Add
                line = _ts.SdoPage.Shapes.AddRightAnglePolylineShape(1)
                line.Tag = tube
                tube.Shape = line
                _root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(line, InputModeTypes.冷媒配管, 0)

                line.Vertexes.Add(iuList.Values(i).Shape.Pin)
                '↓
                If i < columnCount Then
                    ' AllDown uses the header's lane formula, counted from arrangeRect.Top -
                    ' _iuOffsetY.
                    sp = New SdoPoint(iuList.Values(i).Shape.Pin.X, arrangeRect.Top - _iuOffsetY + (10 * (columnCount - i - 1)))
                Else
                    sp = New SdoPoint(iuList.Values(i).Shape.Pin.X, arrangeRect.Top - _iuOffsetY - 10 + (10 * (i - columnCount)))
                End If
                line.Vertexes.Add(sp)
                If Math.Abs(sp.X - hr.Shape.FunctionPoints(i + 2).Location.X) > 0.0001 Then
                    sp = New SdoPoint(hr.Shape.FunctionPoints(i + 2).Location.X, sp.Y)
                    line.Vertexes.Add(sp)
                Else
                    columnCount += 1
                End If
                line.Vertexes.Add(sp.X, hr.Shape.FunctionPoints(i + 2).Location.Y)
                line.Refresh()
            Next
        End If

        '20081111 comment shape
        _root.MainWindow.SdoWrapper.CollectPolygonShapes(_ts.SdoPage.Shapes, ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)

        ' Also reached for directions other than AllUp and AllDown, where no routes were drawn.
        result = True

        Return result
    End Function
End Class
End Namespace
