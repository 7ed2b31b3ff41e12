' Removes drawn objects and their collection entries from a tubing system drawing, and draws
' control-wiring decorations. The clear routines share one pattern: remove each item's shape from
' the page that holds it, then empty the matching collection in _tubingSystem. Size and riser
' texts are Comment objects, so they leave both the page shapes and _tubingSystem.Comments.
' RefreshGroupControlWires lays the indoor units of each control-wiring group onto a square block
' grid of 200-unit cells. It then links the units of each group in scan order with short labelled
' wire stubs, using AddSlush for the slash marks.
Option Strict On
Option Explicit On
Imports C1.C1Excel
Imports Belnedex.DrawingObjects
Imports System.Math

Namespace DocumentObjects

	Partial Public Class TubingSystemDrawing_Drawing
        Inherits TubingSystemDrawing

        ''' <summary>
        ''' With renewalOnly set, the main SizeText is kept, but the gas, liquid and discharge texts
        ''' are still cleared.
        ''' </summary>
        Protected Overrides Sub ClearPipeSizeTexts(ByVal tb As Tube, Optional ByVal renewalOnly As Boolean = False)
            If Not renewalOnly AndAlso Not tb.SizeText Is Nothing Then
                ' Each text is checked against the page and against Comments separately, so a text
                ' that is missing from either one is still cleaned out of the other.
                If tb.Floor.Page.Shapes.Contains(tb.SizeText.Shape) Then
                    tb.Floor.Page.Shapes.Remove(tb.SizeText.Shape, True)
                End If

                If _tubingSystem.Comments.Contains(tb.SizeText.Key) Then
                    _tubingSystem.Comments.Remove(tb.SizeText)
                End If

                ' Setting the reference to Nothing keeps a later call from trying to remove the
                ' same text again.
                tb.SizeText = Nothing
            End If

            If tb.GazSizeText IsNot Nothing Then
                If tb.Floor.Page.Shapes.Contains(tb.GazSizeText.Shape) Then
                    tb.Floor.Page.Shapes.Remove(tb.GazSizeText.Shape, True)
                End If

                If _tubingSystem.Comments.Contains(tb.GazSizeText.Key) Then
                    _tubingSystem.Comments.Remove(tb.GazSizeText)
                End If

                tb.GazSizeText = Nothing
            End If

            If tb.LiquidSizeText IsNot Nothing Then
                If tb.Floor.Page.Shapes.Contains(tb.LiquidSizeText.Shape) Then
                    tb.Floor.Page.Shapes.Remove(tb.LiquidSizeText.Shape, True)
                End If

                If _tubingSystem.Comments.Contains(tb.LiquidSizeText.Key) Then
                    _tubingSystem.Comments.Remove(tb.LiquidSizeText)
                End If

                tb.LiquidSizeText = Nothing
            End If

            If Not tb.DischargeText Is Nothing Then
                If tb.Floor.Page.Shapes.Contains(tb.DischargeText.Shape) Then
                    tb.Floor.Page.Shapes.Remove(tb.DischargeText.Shape, True)
                End If

                If _tubingSystem.Comments.Contains(tb.DischargeText.Key) Then
                    _tubingSystem.Comments.Remove(tb.DischargeText)
                End If

                tb.DischargeText = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Removes only the first Riser_Information comment owned by this riser, from both the
        ''' riser's floor page and Comments.
        ''' </summary>
        Protected Sub ClearRiserSizeText(ByVal rs As Riser)
            For Each cmt As Comment In _tubingSystem.Comments
                If cmt.Status = CommentStatusKeys.[Riser_Information] AndAlso cmt.OwnerObject Is rs Then
                    If rs.Floor.Page.Shapes.Contains(cmt.Shape) Then
                        rs.Floor.Page.Shapes.Remove(cmt.Shape, True)
                    End If

                    If _tubingSystem.Comments.Contains(cmt.Key) Then
                        _tubingSystem.Comments.Remove(cmt)
                    End If
                    ' Leaving the loop right after Remove means the enumeration never continues
                    ' over the collection it has just changed, and it also limits the work to one
                    ' comment.
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each object type is taken off the page it sits on before its collection is emptied,
        ''' because the collection is what supplies the shapes to remove.
        ''' </summary>
        Public Overrides Sub ClearTubingObjects()
            For Each h As Branch In _tubingSystem.Branches
                ' The Shape null check lets objects that were never drawn be skipped without an
                ' error.
                If Not h.Shape Is Nothing AndAlso h.Floor.Page.Shapes.Contains(h.Shape.Key) Then h.Floor.Page.Shapes.Remove(h.Shape, True)
            Next
            _tubingSystem.Branches.Clear()

            For Each tb As Tube In _tubingSystem.Tubes
                If Not tb.Shape Is Nothing AndAlso tb.Floor.Page.Shapes.Contains(tb.Shape) Then tb.Floor.Page.Shapes.Remove(tb.Shape, True)
            Next
            _tubingSystem.Tubes.Clear()

            For Each sylv As SolenoidValve In _tubingSystem.SolenoidValves
                If Not sylv.Shape Is Nothing AndAlso sylv.Floor.Page.Shapes.Contains(sylv.Shape.Key) Then sylv.Floor.Page.Shapes.Remove(sylv.Shape, True)
            Next
            _tubingSystem.SolenoidValves.Clear()

            ' Safety shutoff valve kits are cleared only in 国内 mode; in any other mode the
            ' collection keeps its entries.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each smsv As SafetyShutoffValveKit In _tubingSystem.SafetyShutoffValveKits
                    If Not smsv.Shape Is Nothing AndAlso smsv.Floor.Page.Shapes.Contains(smsv.Shape.Key) Then smsv.Floor.Page.Shapes.Remove(smsv.Shape, True)
                Next
                _tubingSystem.SafetyShutoffValveKits.Clear()
            End If

            For Each hj As HeaderJoint In _tubingSystem.HeaderJoints
                If Not hj.Shape Is Nothing AndAlso hj.Floor.Page.Shapes.Contains(hj.Shape) Then hj.Floor.Page.Shapes.Remove(hj.Shape.Key, True)
            Next
            _tubingSystem.HeaderJoints.Clear()

            For Each csv As CompoundSolenoidValve In _tubingSystem.CompoundSolenoidValves
                If Not csv.Shape Is Nothing AndAlso csv.Floor.Page.Shapes.Contains(csv.Shape.Key) Then csv.Floor.Page.Shapes.Remove(csv.Shape, True)
            Next
            _tubingSystem.CompoundSolenoidValves.Clear()

            ' HR boxes are cleared only when the root reports HRBoxSupported; otherwise they are
            ' left as they are.
            If _tubingSystem.Root.HRBoxSupported Then
                For Each hr As HRBox In _tubingSystem.HRBoxes
                    If Not hr.Shape Is Nothing AndAlso hr.Floor.Page.Shapes.Contains(hr.Shape.Key) Then hr.Floor.Page.Shapes.Remove(hr.Shape, True)
                Next
                _tubingSystem.HRBoxes.Clear()
            End If

            For Each tb As TripleBranch In _tubingSystem.TripleBranches
                If Not tb.Shape Is Nothing AndAlso tb.Floor.Page.Shapes.Contains(tb.Shape.Key) Then tb.Floor.Page.Shapes.Remove(tb.Shape, True)
            Next
            _tubingSystem.TripleBranches.Clear()

            For Each rd As Reducer In _tubingSystem.Reducers
                If Not rd.Shape Is Nothing AndAlso rd.Floor.Page.Shapes.Contains(rd.Shape.Key) Then rd.Floor.Page.Shapes.Remove(rd.Shape, True)
            Next
            _tubingSystem.Reducers.Clear()

            ' Comments cannot be removed while For Each is running over them, so each pass removes
            ' one matching comment and starts the scan again. The loop ends on the first pass that
            ' finds none.
            Dim retryFlag As Boolean = False
            Do
                retryFlag = False
                For Each cmt As Comment In _tubingSystem.Comments

                    ' Only comments on the TubingLength and BranchInfomation layers belong to
                    ' tubing; comments on other layers stay.
                    If cmt.Shape.LayerKey = ReservedLayerKeys.TubingLength OrElse cmt.Shape.LayerKey = ReservedLayerKeys.BranchInfomation Then
                        If cmt.Floor.Page.Shapes.Contains(cmt.Shape.Key) Then cmt.Floor.Page.Shapes.Remove(cmt.Shape, True)
                        _tubingSystem.Comments.Remove(cmt)
                        retryFlag = True
                        Exit For
                    End If
                Next
            Loop While retryFlag
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each kt As CleanlessPipingKit In _tubingSystem.CleanlessPipingKits
                    If Not kt.Shape Is Nothing AndAlso kt.Floor.Page.Shapes.Contains(kt.Shape.Key) Then kt.Floor.Page.Shapes.Remove(kt.Shape, True)
                Next
                _tubingSystem.CleanlessPipingKits.Clear()
            End If

            For Each rz As Riser In _tubingSystem.Risers
                If Not rz.Shape Is Nothing AndAlso rz.Floor.Page.Shapes.Contains(rz.Shape.Key) Then rz.Floor.Page.Shapes.Remove(rz.Shape.Key, True)
            Next
            _tubingSystem.Risers.Clear()

            For Each ud As UpDown In _tubingSystem.UpDowns
                If Not ud.Shape Is Nothing AndAlso ud.Floor.Page.Shapes.Contains(ud.Shape.Key) Then ud.Floor.Page.Shapes.Remove(ud.Shape.Key, True)
            Next
            _tubingSystem.UpDowns.Clear()
        End Sub

        ''' <summary>
        ''' Control wires live on _tubingSystem.SdoPage, not on a floor page, so that page is the
        ''' one checked and changed.
        ''' </summary>
        Public Overrides Sub ClearControlWiringObjects()
            For Each cw As ControlWire In _tubingSystem.ControlWires
                If Not cw.Shape Is Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(cw.Shape) Then _tubingSystem.SdoPage.Shapes.Remove(cw.Shape, True)
            Next
            _tubingSystem.ControlWires.Clear()
        End Sub

        ''' <summary>
        ''' Power switches are cleared together with the power wires.
        ''' </summary>
        Public Overrides Sub ClearPowerWiringObjects()
            For Each pw As PowerWire In _tubingSystem.PowerWires
                If Not pw.Shape Is Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(pw.Shape) Then _tubingSystem.SdoPage.Shapes.Remove(pw.Shape, True)
            Next
            _tubingSystem.PowerWires.Clear()

            For Each pwsw As PowerSwitch In _tubingSystem.PowerSwitches
                If Not pwsw.Shape Is Nothing AndAlso _tubingSystem.SdoPage.Shapes.Contains(pwsw.Shape) Then _tubingSystem.SdoPage.Shapes.Remove(pwsw.Shape, True)
            Next
            _tubingSystem.PowerSwitches.Clear()
        End Sub

        ''' <summary>
        ''' Draws count parallel slash lines centred on pt, spaced along X when horizontal and along
        ''' Y otherwise. An empty lineColor makes the colour follow the layer.
        ''' </summary>
        Protected Overrides Sub AddSlush(ByVal pt As SdoPoint, ByVal count As Integer, ByVal layerKey As ReservedLayerKeys, ByVal lineColor As Color, Optional ByVal horizontal As Boolean = True)
            Dim x As Double
            Dim y As Double
            Dim slushHeight As Double
            Dim slushWidth As Double
            Dim blockLength As Double
            Dim ln As SdoLineShape = Nothing

            If horizontal Then
                slushHeight = 10
                slushWidth = 5
                blockLength = slushWidth * count
                ' Centres the run of marks on pt. For example, count 2 at X 300 gives blockLength
                ' 10 and a first centre of 300 - 5 + 2.5 = 297.5. The lines then run 295–300 and
                ' 300–305, each 10 units tall around pt.Y.
                x = pt.X - (blockLength / 2) + slushWidth / 2
                y = pt.Y
            Else
                slushHeight = 5
                slushWidth = 10
                blockLength = slushHeight * count
                x = pt.X
                ' In the vertical case the marks are 10 wide and step 5 in Y, centred on pt.Y in
                ' the same way.
                y = pt.Y - (blockLength / 2) + slushHeight / 2
            End If

            For i As Integer = 0 To count - 1
                If horizontal Then
                    ln = _tubingSystem.SdoPage.Shapes.AddLine(x - slushWidth / 2, y - slushHeight / 2, x + slushWidth / 2, y + slushHeight / 2, CType(layerKey, Integer))
                    x += slushWidth
                Else
                    ln = _tubingSystem.SdoPage.Shapes.AddLine(x - slushWidth / 2, y - slushHeight / 2, x + slushWidth / 2, y + slushHeight / 2, CType(layerKey, Integer))
                    y += slushHeight
                End If

                ' With Color.Empty, only the two listed layers get a colour; any other layer keeps
                ' the default line colour.
                If lineColor = Color.Empty Then
                    Select Case layerKey
                        Case ReservedLayerKeys.ControlWiringDecoration
                            ln.LineColor = SpgDrawingConfig.ControlWire
                        Case ReservedLayerKeys.GroupControlWire
                            ln.LineColor = SpgDrawingConfig.GroupingWire
                    End Select
                Else
                    ln.LineColor = lineColor
                End If
                ln.LineWidth = 1
                ln.Refresh()
            Next
        End Sub

        'グループコントロール配線の作成 Version: 1.0.0.19
        Public Overrides Sub RefreshGroupControlWires()
            ' Every shape on the GroupControlWire layer, slash marks included, is removed first,
            ' so each refresh redraws all group wiring from nothing.
            _root.MainWindow.SdoWrapper.RemoveShapesByLayerKey(_tubingSystem.SdoPage, ReservedLayerKeys.GroupControlWire)

            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' Grows CanvasBlockCount in 国内 mode so that every grouped unit's block index fits
                ' inside the grid. For example, a count of 5 (top index 4) and a unit at block
                ' (6,2) raise blockCount to 6 and the count to 7.
                Dim blockCount As Integer = _tubingSystem.CanvasBlockCount - 1
                For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
                    If iu.ControlWiringGroupKey > 0 Then
                        If blockCount >= iu.BlockIndex.X AndAlso blockCount >= iu.BlockIndex.Y Then
                            Continue For
                        End If

                        ' This branch runs only when X or Y is above blockCount, so Max always
                        ' raises it.
                        blockCount = Math.Max(iu.BlockIndex.X, iu.BlockIndex.Y)
                    End If
                Next
                If blockCount > _tubingSystem.CanvasBlockCount - 1 Then _tubingSystem.CanvasBlockCount = blockCount + 1
            End If

            ' Converts the drawing border into block rows and columns (200 units per block) for
            ' the scan. y1 is the row 100 units inside Y2, so Y2 = 1500 gives 1400 \ 200 = 7, held
            ' within the grid.
            Dim y1 As Integer = CType(_tubingSystem.BorderRect.Y2 - 100, Integer) \ 200
            If y1 > _tubingSystem.CanvasBlockCount - 1 Then y1 = _tubingSystem.CanvasBlockCount - 1
            Dim y2 As Integer = CType(_tubingSystem.BorderRect.Y1 + 100, Integer) \ 200
            Dim x1 As Integer = CType(_tubingSystem.BorderRect.X1, Integer) \ 200
            Dim x2 As Integer = CType(_tubingSystem.BorderRect.X2, Integer) \ 200
            If x2 > _tubingSystem.CanvasBlockCount - 1 Then x2 = _tubingSystem.CanvasBlockCount - 1

            ' VB upper bounds are inclusive, so both dimensions hold CanvasBlockCount entries,
            ' indexed 0 to CanvasBlockCount - 1.
            Dim iuMatrix(_tubingSystem.CanvasBlockCount - 1, _tubingSystem.CanvasBlockCount - 1) As Integer
            For y As Integer = 0 To _tubingSystem.CanvasBlockCount - 1
                For x As Integer = 0 To _tubingSystem.CanvasBlockCount - 1
                    iuMatrix(y, x) = 0
                Next
            Next

            Dim maxGroupKey As Integer = _tubingSystem.IndoorUnits.GetMaxControlWiringGroupKey
            For Each iu As IndoorUnit In _tubingSystem.IndoorUnits
                If iu.ControlWiringGroupKey > 0 Then
                    ' The matrix is indexed as (X, Y) and holds one group key per block; a later
                    ' unit in the same block overwrites an earlier one.
                    iuMatrix(iu.BlockIndex.X, iu.BlockIndex.Y) = iu.ControlWiringGroupKey
                End If
            Next

            'Control wiring group数だけループする
            Dim priorPoint As New SdoPoint(0, 0)
            Dim priorIndex As New Point(0, 0)
            Dim textPoint As New SdoPoint(0, 0)

            ' Group numbers run from 1 to the largest key; a number that no unit uses draws
            ' nothing.
            For groupNumber As Integer = 1 To maxGroupKey
                ' isFirst is reset for each group, so a wire never joins units of different groups
                ' even though priorPoint carries over.
                Dim isFirst As Boolean = False
                ' Scans rows from y1 down to y2 and, within a row, columns from left to right.
                ' Each group's units are chained in that order.
                For startY As Integer = y1 To y2 Step -1
                    For startX As Integer = x1 To x2
                        If iuMatrix(startX, startY) <> groupNumber Then Continue For

                        ' The unit is drawn at its block centre, so block (2,3) gives point
                        ' (500,700) and index (2,3) again.
                        Dim iuPoint As New SdoPoint(startX * 200 + 100, startY * 200 + 100)
                        Dim currentIndex As New Point(CType(iuPoint.X, Integer) \ 200, CType(iuPoint.Y, Integer) \ 200)

                        ' The first unit found in a group only becomes the prior point; wires are
                        ' drawn from the second unit onward.
                        If Not isFirst Then
                            isFirst = True
                        Else
                            'グループ頭出し配線の作成（送り線）
                            Dim ln As SdoLineShape = _tubingSystem.SdoPage.Shapes.AddLine(priorPoint.X, priorPoint.Y, priorPoint.X + 30, priorPoint.Y - 30, ReservedLayerKeys.GroupControlWire)
                            ln.LineColor = SpgDrawingConfig.GroupingWire
                            ln.LineWidth = 1
                            Dim elbowPoint = New SdoPoint(priorPoint.X + 100, priorPoint.Y - 30)
                            ' For a direct right-hand neighbour, the sending elbow at prior X +
                            ' 100 lies on the block boundary. Otherwise it is pulled back 10 so
                            ' the stub ends short of the boundary.
                            If currentIndex.X <> priorIndex.X + 1 Then
                                elbowPoint.X -= 10
                            End If
                            ln = _tubingSystem.SdoPage.Shapes.AddLine(elbowPoint.X, elbowPoint.Y, priorPoint.X + 30, priorPoint.Y - 30, ReservedLayerKeys.GroupControlWire)
                            ln.LineColor = SpgDrawingConfig.GroupingWire
                            ln.LineWidth = 1
                            textPoint.X = (priorPoint.X + 30 + priorPoint.X + 100) / 2
                            textPoint.Y = priorPoint.Y - 30
                            ' For a right neighbour in the same row, the send and receive stubs
                            ' meet. With prior (300,500) and current (500,500), both elbows fall
                            ' at (400,470), and the label moves from 365 to 400 to sit on the
                            ' join.
                            If (currentIndex.Y = priorIndex.Y) And (currentIndex.X = priorIndex.X + 1) Then
                                textPoint.X += 35
                            End If

                            AddSlush(textPoint, 2, ReservedLayerKeys.GroupControlWire, Color.Empty, True)

                            ' The "*n" group label is placed 5 units off the slash mark's centre
                            ' line.
                            textPoint.Y -= 5
                            Dim txt As SdoTextShape = _tubingSystem.SdoPage.Shapes.AddText(textPoint.X, textPoint.Y, "*" & groupNumber.ToString, ReservedLayerKeys.GroupControlWire)
                            txt.TextFontName = _root.RootRunArgs.InformationFontName
                            txt.TextFontHeight = CType(_root.RootRunArgs.NormalTextBaseHeight, Short)
                            txt.PinType = SdoShapePinTypes.CenterMiddle
                            txt.Refresh()

                            'グループ頭出し配線の作成（受け線とグループ番号）
                            ln = _tubingSystem.SdoPage.Shapes.AddLine(iuPoint.X, iuPoint.Y, iuPoint.X - 30, iuPoint.Y - 30, ReservedLayerKeys.GroupControlWire)
                            ln.LineColor = SpgDrawingConfig.GroupingWire
                            ln.LineWidth = 1
                            elbowPoint = New SdoPoint(iuPoint.X - 100, iuPoint.Y - 30)
                            If currentIndex.X <> priorIndex.X + 1 Then elbowPoint.X += 10
                            ln = _tubingSystem.SdoPage.Shapes.AddLine(elbowPoint.X, elbowPoint.Y, iuPoint.X - 30, iuPoint.Y - 30, ReservedLayerKeys.GroupControlWire)
                            ln.LineColor = SpgDrawingConfig.GroupingWire
                            ln.LineWidth = 1
                            ' The receiving end gets its own slash and label only when the two
                            ' units are not joined into one wire, meaning a different row or a
                            ' column other than the next one.
                            If currentIndex.Y <> priorIndex.Y Or currentIndex.X <> priorIndex.X + 1 Then
                                textPoint.X = (iuPoint.X - 30 + iuPoint.X - 100) / 2
                                textPoint.Y = iuPoint.Y - 30

                                AddSlush(textPoint, 2, ReservedLayerKeys.GroupControlWire, Color.Empty, True)

                                textPoint.Y -= 5
                                txt = _tubingSystem.SdoPage.Shapes.AddText(textPoint.X, textPoint.Y, "*" & groupNumber.ToString, ReservedLayerKeys.GroupControlWire)
                                txt.TextFontName = _root.RootRunArgs.InformationFontName
                                txt.TextFontHeight = CType(_root.RootRunArgs.NormalTextBaseHeight, Short)
                                txt.PinType = SdoShapePinTypes.CenterMiddle
                                txt.Refresh()
                            End If
                        End If

                        ' Every unit found, including the first one in a group, becomes the start
                        ' point for the next unit's wire.
                        priorPoint = iuPoint
                        priorIndex = currentIndex
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' The override has no body, so calling it on this drawing draws and removes nothing.
        ''' </summary>
        Public Overrides Sub RefreshPowerSupplyWiringDecoration()

        End Sub

    End Class

End Namespace
