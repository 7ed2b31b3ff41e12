' Adds short control wires that link horizontal runs of right-angle polylines to nearby outdoor
' and indoor unit images, and registers each new wire with the page's undo buffer. It also tears
' down the text box, picture box and branch-selection overlays on the active page before a renewal
' edit. It switches the wrapper into branch-pipe selection mode, and it reports whether editing
' needs manager mode. Most page event handlers and the drawing hook are empty overridable members
' for derived classes to fill. SelectBranchStart always runs RenewalCallBefore first, so any open
' overlay is closed, the selection is cleared and the page is redrawn before the mode changes.
Option Strict Off
Option Explicit On

Imports Belnedex.DrawingObjects
Imports System
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class PPGDSSdoWrapper
    Inherits SdoWrapperBase
#Region "ステータス関連"

#End Region

#Region "Rapidコントロール取得"
#End Region

#Region "DrawingObject 取得"

    ''' <summary>
    ''' For each right-angle polyline in the given list, looks at each horizontal segment and finds
    ''' unit images on the Unit layer of the active page that lie on the expected side of it and
    ''' within 90 of it. For each match, adds a two-vertex wire from the point straight above or
    ''' below the pin on the segment's Y to the pin itself, unless an existing control-wiring
    ''' polyline already overlaps that drop.
    ''' </summary>
    Protected Overridable Sub AutoCreateUnitConnectControlWire(ByVal shapes As SdoShapeList)
        For Each shape As SdoShape In shapes
            Select Case shape.ShapeType
                Case SdoShapeTypes.直角ポリライン
                    Dim workPolyline As SdoPolylineShape = CType(shape, SdoPolylineShape)
                    ' Runs to Count - 2 so that i + 1 is always a valid vertex; a polyline with
                    ' zero or one vertex runs no iterations.
                    For i As Integer = 0 To workPolyline.Vertexes.Count - 2
                        ' Only segments whose two ends share a Y value, which are horizontal runs,
                        ' get wires; any other segment is skipped.
                        If workPolyline.Vertexes.Item(i).Y = workPolyline.Vertexes.Item(i + 1).Y Then
                            Dim blnPlusLoopFlag As Boolean = False
                            ' After each wire is added, the Exit For below leaves the shape scan
                            ' and this loop starts scanning the page's shapes again from the
                            ' start. A pass that adds no wire ends the loop for this segment.
                            Do
                                blnPlusLoopFlag = False
                                For Each workShape As SdoShape In _sdoActivePage.Shapes
                                    If workShape.LayerKey = ReservedLayerKeys.Unit And _
                                       workShape.ShapeType = SdoShapeTypes.イメージ Then
                                        Select Case GetObjectType(workShape.Tag)
                                            Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機
                                                Dim blnFlag As Boolean = False
                                                ' Outdoor units need the segment at a smaller Y than
                                                ' their pin, and indoor units need it at a larger Y.
                                                ' For example, with a segment at Y=100, an outdoor
                                                ' pin at Y=150 passes and an indoor pin at Y=50
                                                ' passes.
                                                If GetObjectType(workShape.Tag) = ObjectTypeKeys.室外機 Then
                                                    blnFlag = workPolyline.Vertexes.Item(i).Y < workShape.Pin.Y
                                                Else
                                                    blnFlag = workPolyline.Vertexes.Item(i).Y > workShape.Pin.Y
                                                End If
                                                ' Worked case: a segment from (0,100) to (200,100)
                                                ' and a pin at (40,160) are 60 apart, which is
                                                ' within the 90 limit, so the wire would run from
                                                ' (40,100) to (40,160).
                                                Dim distance As Double = SdoTools.GetDistanceLineAndPoint(workPolyline.Vertexes.Item(i), _
                                                                                               workPolyline.Vertexes.Item(i + 1), _
                                                                                               workShape.Pin)
                                                If blnFlag And distance <= 90 Then
                                                    Dim tmpPoint As SdoPoint
                                                    ' Projects the pin vertically onto the segment's Y;
                                                    ' this point becomes the wire's first vertex.
                                                    tmpPoint = New SdoPoint(workShape.Pin.X, workPolyline.Vertexes.Item(i).Y)
                                                    ' A pin that already lies at that projected point
                                                    ' would give a zero-length wire, so none is made.
                                                    If workShape.Pin.Identical(tmpPoint) = False Then
                                                        '同一座標に っぽい線がなければ作成
                                                        Dim isBranchSameXcoord As Boolean = False
                                                        ' Any one segment of any control-wiring polyline
                                                        ' that overlaps the planned drop is enough to
                                                        ' suppress it. Exit For leaves only the j loop, and
                                                        ' the flag stays True for the rest of the scan.
                                                        For Each tmpShape As SdoShape In _sdoActivePage.Shapes
                                                            If tmpShape.LayerKey = ReservedLayerKeys.ControlWiring AndAlso _
                                                               tmpShape.ShapeType = SdoShapeTypes.直角ポリライン Then
                                                                Dim tmpWorkPolyline As SdoPolylineShape = CType(tmpShape, SdoPolylineShape)
                                                                For j As Integer = 0 To tmpWorkPolyline.Vertexes.Count - 2
                                                                    If SpgIsLineOverlapped(tmpPoint, workShape.Pin, _
                                                                                           tmpWorkPolyline.Vertexes.Item(j), _
                                                                                           tmpWorkPolyline.Vertexes.Item(j + 1)) Then
                                                                        isBranchSameXcoord = True
                                                                        Exit For
                                                                    End If
                                                                Next j
                                                            End If
                                                        Next tmpShape
                                                        If isBranchSameXcoord = False Then
                                                            Dim addPolyLineShape As SdoPolylineShape
                                                            ' Vertices are added in order, the segment point and
                                                            ' then the pin, before Refresh, so the wire runs
                                                            ' from the horizontal run to the unit.
                                                            addPolyLineShape = SpgAddSdoPolylineShape(_sdoActivePage.Shapes, InputModeTypes.操作配線, 0)
                                                            addPolyLineShape.Vertexes.Add(tmpPoint)
                                                            addPolyLineShape.Vertexes.Add(workShape.Pin)
                                                            addPolyLineShape.Refresh()
                                                            ' Records the new wire in the active undo item so
                                                            ' that an undo removes it together with the rest of
                                                            ' that edit.
                                                            _sdoActivePage.UndoBuffers.ActiveItem.AddShape(SdoUndoActionTypes.Add, addPolyLineShape.Key, False, False)
                                                            'ループ方式に変更(SPG対応)
                                                            blnPlusLoopFlag = True
                                                            Exit For
                                                        End If
                                                    End If
                                                End If
                                            ' Shapes on the Unit layer with any other object type
                                            ' are passed over, and the scan moves on to the next
                                            ' shape.
                                            Case Else
                                                Continue For
                                        End Select
                                    End If
                                Next workShape
                            Loop While blnPlusLoopFlag
                        End If
                    Next i
            End Select
        Next shape
    End Sub

#End Region

#Region "描画系 RefreshLinkSystemShape"

    ''' <summary>
    ''' Empty here; derived wrappers override it to redraw a shape for the given link system
    ''' relative to basePt.
    ''' </summary>
    Protected Overridable Sub RefreshLinkSystemShape( _
                ByVal ls As Lorvolin.DocumentObjects.LinkSystem, _
                ByVal shape As Belnedex.DrawingObjects.SdoShape, _
                ByVal basePt As Belnedex.DrawingObjects.SdoPoint)
    End Sub

#End Region

#Region "SdoPage イベント処理"

    ''' <summary>
    ''' Handlers for the page's action-mode, shape, mouse, zoom and key events follow; each is an
    ''' empty overridable member, so all behaviour for them comes from derived classes.
    ''' </summary>
    Protected Overridable Sub _sdoActivePage_ActionModeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeAdded(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapesEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeAdding(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoCancelShapesEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeDeleted(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapesEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeDeleting(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoCancelShapesEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeEditHandleMoving(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoCancelShapeEditHandleEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeEditHandleMoved(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapeEditHandleEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeMoved(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapesEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeMoving(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoOffsetCancelShapesEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapePointSearching(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoPointSearchingEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_MouseMove(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoMouseEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_MouseDoubleClick(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoMouseEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeSelected(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeRestoring(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapesEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ShapeQueryContinueInput(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoShapeQueryContinueInputEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_ZoomChanged(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Protected Overridable Sub tbInputing_mouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_MouseZoom(ByVal sender As Object, ByVal e As SdoCancelMouseEventArgs)
    End Sub

    Protected Overridable Sub _sdoActivePage_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)
    End Sub

#End Region

#Region "SdoPage 取得"

    ''' <summary>
    ''' Returns True only when the active system has an outdoor-unit division with password
    ''' management on and the active document is not in manager mode. A missing system or division
    ''' gives False.
    ''' </summary>
    Protected Function EditOnlyManagerMode() As Boolean
        EditOnlyManagerMode = False

        If _activeSystem IsNot Nothing Then
            If _activeSystem.OutdoorUnitDivision IsNot Nothing Then
                If _activeSystem.OutdoorUnitDivision.PasswordManegement Then
                    If _root.ActiveDocument.Properties.ManagerMode = False Then
                        EditOnlyManagerMode = True
                    End If
                End If
            End If
        End If
    End Function

#End Region

#Region "描画定義メソッド(継承先でOverride) 編集(Renewal) 描画クリア処理"

    ''' <summary>
    ''' Runs before a renewal edit. It removes and disposes the inline text box whenever one exists.
    ''' The picture box and branch-selection box are handled only when the root reports renewal
    ''' support. It ends by clearing the selection and redrawing.
    ''' </summary>
    Protected Overridable Sub RenewalCallBefore()

        If _textBox IsNot Nothing Then
            If _sdoActivePage.WindowClient.Controls.Contains(_textBox) Then
                _sdoActivePage.WindowClient.Controls.Remove(_textBox)
            End If

            _textBox.Dispose()
        End If

        If _root.RenewalSupported Then
            If _pictBox IsNot Nothing Then
                If _pictBox.Tag IsNot Nothing Then
                    ' The shape held in the picture box's Tag gets its normal line color back
                    ' before the reference is dropped, so it does not stay highlighted after the
                    ' box closes.
                    CType(_pictBox.Tag, SdoShape).LineColor = _normalLineColor
                    _pictBox.Tag = Nothing
                End If

                If _sdoActivePage.WindowClient.Controls.Contains(_pictBox) Then
                    _sdoActivePage.WindowClient.Controls.Remove(_pictBox)
                End If

                _pictBox.Dispose()
                ' Shapes on the UserInterface layer are removed along with the picture box.
                RemoveShapesByLayerKey(_sdoActivePage, ReservedLayerKeys.UserInterface)
            End If

            If _selectBranchBox IsNot Nothing Then
                If _sdoActivePage.WindowClient.Controls.Contains(_selectBranchBox) Then
                    _sdoActivePage.WindowClient.Controls.Remove(_selectBranchBox)
                End If

                _selectBranchBox.Dispose()
            End If
        End If

        ' Clearing the selection and redrawing makes the removed overlays disappear from the
        ' window.
        _sdoActivePage.Selection.Clear()
        _sdoActivePage.Draw()
    End Sub

    ''' <summary>
    ''' アイテム・ゾーン名表示リニューアルのピクチャーボックスをクローズする
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseRenewalPictureBox()
        ' Performs the same picture-box teardown as RenewalCallBefore, and does nothing at all
        ' when renewal is not supported.
        If Not _root.RenewalSupported Then
            Exit Sub
        End If

        If _pictBox IsNot Nothing Then
            If _pictBox.Tag IsNot Nothing Then
                CType(_pictBox.Tag, SdoShape).LineColor = _normalLineColor
                _pictBox.Tag = Nothing
            End If

            If _sdoActivePage.WindowClient.Controls.Contains(_pictBox) Then
                _sdoActivePage.WindowClient.Controls.Remove(_pictBox)
            End If

            _pictBox.Dispose()
            RemoveShapesByLayerKey(_sdoActivePage, ReservedLayerKeys.UserInterface)
        End If
    End Sub
#End Region

#Region "入力モード"
    ' グローバル分岐管選択メソッド
    Public Overridable Sub SelectBranchStart()
        ' The overlay cleanup, selection clear and redraw run even when the wrapper is already in
        ' branch selection mode. The tooltip is hidden and the mode is set only on an actual
        ' change of mode.
        Call RenewalCallBefore()
        If Me.SdoWrapperActionMode <> SdoWrapperActionModeKeys.分岐管選択 Then
            If _toolTip IsNot Nothing Then
                _toolTip.Hide(_sdo.ActivePage.WindowClient)
            End If

            Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.分岐管選択
        End If

    End Sub

#End Region

End Class
