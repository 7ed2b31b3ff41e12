' Checks whether shapes may be placed where they are on the drawing page, and lets the user edit a
' tube's length. UnitShapePositionCheck goes through the shapes of a cancellable shape event.
' Unit-type image symbols are rejected if they touch another unit or sit on air-handler or power
' equipment. Riser and rise/fall groups are rejected if their pin sits on a unit or on that
' equipment. PairRiserShapePositionCheck runs a similar test for a proposed point, with a
' tolerance, and both checks find nearby shapes through SeachShapePin. EditTubingLength opens a
' dialog at the tube's midpoint, applies a calculated or a typed length, and then refreshes
' errors, results, the information layer and the page.
Imports Belnedex
Imports Belnedex.DrawingObjects

Imports Lorvolin.DocumentObjects
Imports Lorvolin.TextResourceKeys

Partial Public Class PPGDSSdoWrapper_Drawing
    Inherits PPGDSSdoWrapper

    ''' <summary>
    ''' Returns True when no shape in e.ShapeList conflicts. On the first conflict found it shows
    ''' the message, sets e.Cancel and returns False, so any later shapes in the list are not
    ''' checked.
    ''' </summary>
    Protected Overrides Function UnitShapePositionCheck(ByVal e As DrawingObjects.SdoCancelShapesEventArgs) As Boolean
        For Each cancelShape In e.ShapeList

            ' ユニット
            If cancelShape.ShapeType = SdoShapeTypes.イメージ Then
                Dim imageShape As SdoImageShape = CType(cancelShape, SdoImageShape)
                Dim isUnitSymbol As Boolean = False
                ' The kind is read from a ShapeTagItem tag directly, or otherwise resolved through
                ' GetObjectType. The ShapeTagItem branch does not list 給湯器シンボル, while the
                ' GetObjectType branch does.
                If TypeOf imageShape.Tag Is PpgGlobalModule.ShapeTagItem Then
                    Select Case DirectCast(imageShape.Tag, PpgGlobalModule.ShapeTagItem).ItemType
                        Case PpgGlobalModule.ObjectTypeKeys.住戸専有部ユニット
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.共用部ユニット
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.ファンコイル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.空調機シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.動力シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.室外機シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.換気扇シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.照明シンボル
                            isUnitSymbol = True
                    End Select
                Else
                    Select Case PpgGlobalModule.GetObjectType(imageShape.Tag)
                        Case PpgGlobalModule.ObjectTypeKeys.住戸専有部ユニット
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.共用部ユニット
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.ファンコイル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.空調機シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.動力シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.室外機シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.給湯器シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.換気扇シンボル
                            isUnitSymbol = True
                        Case PpgGlobalModule.ObjectTypeKeys.照明シンボル
                            isUnitSymbol = True
                    End Select
                End If
                ' 対象のユニットシンボルでない場合は、次のシェイプへ
                If isUnitSymbol = False Then
                    Continue For
                End If
                ' 他のユニットに接触がないかチェック
                Dim seachShapePoint As DrawingObjects.SdoRectRegion = cancelShape.RectRegion
                Dim seachShape As DrawingObjects.SdoShape = Nothing
                ' Contact means overlapping the shape's own rectangle region. Shapes on background
                ' layers are ignored. The shape itself is skipped because it can appear in its own
                ' hit list.
                Dim hitList As DrawingObjects.SdoShapeList = _sdoActivePage.Shapes.HitTestShapeList(seachShapePoint, False)
                For Each hitShape In hitList
                    If hitShape.Layer.Background = False Then
                        If hitShape IsNot cancelShape Then
                            ' Only the three unit kinds count as contact here; other symbol kinds
                            ' overlapping the rectangle are not a conflict.
                            Select Case PpgGlobalModule.GetObjectType(hitShape.Tag)
                                Case PpgGlobalModule.ObjectTypeKeys.住戸専有部ユニット
                                    seachShape = hitShape
                                    Exit For
                                Case PpgGlobalModule.ObjectTypeKeys.共用部ユニット
                                    seachShape = hitShape
                                    Exit For
                                Case PpgGlobalModule.ObjectTypeKeys.ファンコイル
                                    seachShape = hitShape
                                    Exit For
                            End Select
                        End If
                    End If
                Next
                ' 他のユニットに接触するオブジェクトがない場合は、
                ' 対象のシンボルのPINの中心に空調機、動力が存在しているかチェック
                If seachShape Is Nothing Then
                    ' Runs only when no unit contact was found. With the default offset of 0, only
                    ' shapes whose pin equals cancelShape.Pin exactly are returned. Only group
                    ' shapes are considered, and each is lifted to its top-level group before the
                    ' layer and type tests.
                    Dim seachFlowList As List(Of SdoShape) = SeachShapePin(cancelShape.Pin, _sdoActivePage)
                    For Each flowShape In seachFlowList
                        If flowShape.ShapeType = SdoShapeTypes.グループ Then
                            flowShape = flowShape.TopMost
                            If flowShape.Layer.Background = False Then
                                If flowShape IsNot cancelShape Then
                                    Select Case PpgGlobalModule.GetObjectType(flowShape.Tag)
                                        Case PpgGlobalModule.ObjectTypeKeys.空調機
                                            seachShape = flowShape
                                            Exit For
                                        Case PpgGlobalModule.ObjectTypeKeys.動力
                                            seachShape = flowShape
                                            Exit For
                                    End Select
                                End If
                            End If
                        End If
                    Next
                End If
                ' グループと重なっている場合はエラー
                If seachShape IsNot Nothing Then
                    If seachShape IsNot cancelShape Then
                        ' All three checks share text key 9 of 全般 as the conflict message.
                        Dim cancelMessage As String = _root.TextManager.GetText(全般, 9)
                        MessageBox.Show(cancelMessage _
                                    , Application.ProductName _
                                    , MessageBoxButtons.OK _
                                    , MessageBoxIcon.Exclamation)
                        ' Setting e.Cancel is what rejects the operation for the event's raiser;
                        ' the False return mirrors it.
                        e.Cancel = True
                        Return False
                    End If
                End If
            End If

            ' ライザー
            If cancelShape.ShapeType = SdoShapeTypes.グループ Then
                ' The Riser/UpDown tag test reads the top-level group's Tag, while the ElseIf
                ' fallback reads cancelShape's own Tag.
                Dim groupShape As SdoGroupShape = CType(cancelShape.TopMost, SdoGroupShape)
                Dim isRiserUpDown As Boolean = False
                If TypeOf groupShape.Tag Is Riser Or TypeOf groupShape.Tag Is UpDown Then
                    isRiserUpDown = True
                ElseIf PpgGlobalModule.GetObjectType(cancelShape.Tag) = PpgGlobalModule.ObjectTypeKeys.ライザー _
                    OrElse PpgGlobalModule.GetObjectType(cancelShape.Tag) = PpgGlobalModule.ObjectTypeKeys.立上り立下がり Then
                    isRiserUpDown = True
                End If
                ' 対象のライザーでない場合は、次のシェイプへ
                If isRiserUpDown = False Then
                    Continue For
                End If

                Dim seachShape As DrawingObjects.SdoShape = Nothing
                ' 対象のシンボルのPINの中心にユニットが存在しているかチェック
                Dim seachShapePoint As New DrawingObjects.SdoRectRegion(cancelShape.Pin, cancelShape.Pin)
                ' Again an exact pin match. Unlike the unit path, non-group shapes found here are
                ' tested as they are; groups are lifted to their top-level group first. Both unit
                ' kinds and 空調機/動力 equipment count as a conflict.
                Dim seachFlowList As List(Of SdoShape) = SeachShapePin(cancelShape.Pin, _sdoActivePage)
                For Each flowShape In seachFlowList
                    If flowShape.ShapeType = SdoShapeTypes.グループ Then
                        flowShape = flowShape.TopMost
                    End If
                    If flowShape.Layer.Background = False Then
                        If flowShape IsNot cancelShape Then
                            Select Case PpgGlobalModule.GetObjectType(flowShape.Tag)
                                Case PpgGlobalModule.ObjectTypeKeys.住戸専有部ユニット
                                    seachShape = flowShape
                                    Exit For
                                Case PpgGlobalModule.ObjectTypeKeys.共用部ユニット
                                    seachShape = flowShape
                                    Exit For
                                Case PpgGlobalModule.ObjectTypeKeys.ファンコイル
                                    seachShape = flowShape
                                    Exit For
                                Case PpgGlobalModule.ObjectTypeKeys.空調機
                                    seachShape = flowShape
                                    Exit For
                                Case PpgGlobalModule.ObjectTypeKeys.動力
                                    seachShape = flowShape
                                    Exit For
                            End Select
                        End If
                    End If
                Next
                ' グループと重なっている場合はエラー
                If seachShape IsNot Nothing Then
                    If seachShape IsNot cancelShape Then
                        Dim cancelMessage As String = _root.TextManager.GetText(全般, 9)
                        MessageBox.Show(cancelMessage _
                                    , Application.ProductName _
                                    , MessageBoxButtons.OK _
                                    , MessageBoxIcon.Exclamation)
                        e.Cancel = True
                        Return False
                    End If
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' ペアライザー設置箇所が配管合流部、ユニットかをチェック
    ''' </summary>
    Protected Function PairRiserShapePositionCheck(ByVal pt As SdoPoint, ByVal fl As Floor) As Boolean
        ' Tolerance applied on each axis by SeachShapePin. For pt (1000, 2000), pins with X
        ' 850..1150 and Y 1850..2150 are examined.
        Dim seachOffset As Integer = 150

        Dim seachShape As DrawingObjects.SdoShape = Nothing
        ' 対象のシンボルのPINの中心にユニット、ライザーが存在しているかチェック
        Dim seachFlowList As List(Of SdoShape) = SeachShapePin(pt, fl.Page, seachOffset)
        For Each flowShape In seachFlowList
            If flowShape.ShapeType = SdoShapeTypes.グループ Then
                flowShape = flowShape.TopMost
            End If
            ' No shape is excluded here, and a ライザー also counts as a conflict. No event is
            ' cancelled; the caller must act on the False result.
            If flowShape.Layer.Background = False Then
                Select Case PpgGlobalModule.GetObjectType(flowShape.Tag)
                    Case PpgGlobalModule.ObjectTypeKeys.住戸専有部ユニット
                        seachShape = flowShape
                        Exit For
                    Case PpgGlobalModule.ObjectTypeKeys.共用部ユニット
                        seachShape = flowShape
                        Exit For
                    Case PpgGlobalModule.ObjectTypeKeys.ファンコイル
                        seachShape = flowShape
                        Exit For
                    Case PpgGlobalModule.ObjectTypeKeys.ライザー
                        seachShape = flowShape
                        Exit For
                End Select
            End If
        Next
        ' グループと重なっている場合はエラー
        If seachShape IsNot Nothing Then
            Dim cancelMessage As String = _root.TextManager.GetText(全般, 9)
            MessageBox.Show(cancelMessage _
                        , Application.ProductName _
                        , MessageBoxButtons.OK _
                        , MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Scans every shape on the page and keeps those whose pin lies within offset of seachPoint on
    ''' both axes, with inclusive bounds. With offset 0 the pin must equal the point exactly.
    ''' Results keep page.Shapes order, so callers that stop at the first match pick by that order.
    ''' Returns an empty list when nothing matches.
    ''' </summary>
    Private Function SeachShapePin(ByVal seachPoint As SdoPoint, ByVal page As SdoPage, Optional offset As Integer = 0) As List(Of DrawingObjects.SdoShape)
        Dim seachList As New List(Of DrawingObjects.SdoShape)
        For Each shape As DrawingObjects.SdoShape In page.Shapes
            If seachPoint.X + offset >= shape.Pin.X Then
                If seachPoint.X - offset <= shape.Pin.X Then
                    If seachPoint.Y + offset >= shape.Pin.Y Then
                        If seachPoint.Y - offset <= shape.Pin.Y Then
                            seachList.Add(shape)
                        End If
                    End If
                End If
            End If
        Next
        Return seachList
    End Function

    ''' <summary>
    ''' 配管長さプロパティダイアログを表示して、長さの編集を行う
    ''' </summary>
    Public Overrides Sub EditTubingLength(ByVal shape As SdoShape)
        ' Shapes whose Tag is not a Tube are ignored, and no dialog is shown.
        If TypeOf shape.Tag Is Tube Then
            Dim targetTube As Tube = CType(shape.Tag, Tube)

            Dim dm As PpgGlobalModule.LineDirectionKeys
            ' The dialog is anchored at the polyline's midpoint; the direction returned in dm is
            ' not used afterwards.
            Dim targetPoint As SdoPoint = GetSdoPolylineHalfPoint(shape, dm, 0)
            Dim dlg As New DialogObjects.InputTubeLengthDialog(_root)
            ' Offsets the anchor by the information text base height, converts it from page to
            ' device coordinates, and then to screen coordinates of the owner container.
            targetPoint.Y -= _root.RootRunArgs.Drawing_InformationTextBaseHeight
            dlg.StartPosition = FormStartPosition.Manual
            dlg.Location = _sdoActivePage.OwnerContainer.PointToScreen(_sdo.ActivePage.ScreenDevice.GetDevicePoint(targetPoint))
            _root.AppConfig.SetFormPosInScreen(dlg)

            ' A calculated length is recomputed before being shown, so the dialog starts from the
            ' current geometry rather than a stale value.
            If targetTube.IsDirectInput = False Then
                targetTube.RefreshLength()
            End If

            dlg.TubeLength = targetTube.Length

            ' The option to return to the calculated length is hidden unless the tube currently
            ' uses a directly entered length.
            If targetTube.IsDirectInput = False Then
                dlg.cancelDirectInputCheckBox.Visible = False
            End If

            Dim result As DialogResult = dlg.ShowDialog()

            If result = Windows.Forms.DialogResult.OK Then

                Dim isChanged As Boolean = False
                ' Cancelling direct input takes priority over any typed value: the tube goes back
                ' to a calculated length. Otherwise a different value switches the tube to direct
                ' input. Entering the same value changes nothing, even when the length was
                ' calculated.
                If dlg.CancelDirectInput Then
                    targetTube.IsDirectInput = False
                    targetTube.RefreshLength()
                    isChanged = True
                Else
                    If dlg.TubeLength <> targetTube.Length Then
                        targetTube.IsDirectInput = True
                        targetTube.Length = dlg.TubeLength
                        isChanged = True
                    End If
                End If

                If isChanged Then
                    ' Runs only after a real change: flag the error list for refresh, run the
                    ' common post-edit step, refresh results, rebuild the information layer in
                    ' Normal mode, then redraw the page.
                    _refreshErrorList = True
                    AfterEditProcedure(False, Nothing, Nothing)
                    OnRefreshResult()
                    _activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                    _sdoActivePage.Draw()
                End If
            End If
            ' Reached whether the dialog returned OK or not, so the dialog is released after every
            ' display.
            dlg.Dispose()
        End If
    End Sub

End Class
