' Drives a square drawing page for comment settings and turns its raw mouse and shape events into
' grid-aligned events for the owning form. BlockCount sets the page size in blocks of 200 units,
' and InitializeSdoPageBackGround rebuilds a locked background grid from it. AddSdoPage creates a
' page on the shared _sdo object and runs the base initialization, which leads into the background
' override. While the user works, handlers on the active page snap shapes to a 10-unit pitch and
' map pasted or moved shapes onto blocks through GetBlockRect. They then report the results
' through the class's own events.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms.Design
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.BaseCollections
Imports Belnedex.Utilities
Imports Lorvolin.DocumentObjects
Imports Lorvolin.UserSettingObjects
Imports Lorvolin.DialogObjects

Namespace DialogObjects

    ''' <summary>SPG用SDO管理クラス</summary>
    Friend Class CommentSettingsSdoWrapper
        Inherits SdoWrapperBase

        ''' <summary>
        ''' Page side length in blocks; the default of 10 gives a 2000 by 2000 page.
        ''' </summary>
        Private _blockCount As Integer = 10

        ''' <summary>
        ''' The handlers below raise ShapeSelected, ShowPopupMenu, SystemPasted and ZoomChanged.
        ''' </summary>
        Public Event ShapeSelected(ByVal shape As SdoShape)
        Public Event ShowPopupMenu(ByVal point As System.Drawing.Point)
        Public Event SystemPasted(ByVal point As SdoPoint)
        Public Event SystemRemoved()
        Public Event ZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Public Sub New(ByVal root As Root)
            MyBase.New(root)
        End Sub

        ''' <summary>
        ''' 紙サイズ（ブロック数）設定
        ''' </summary>
        Public Property BlockCount() As Integer
            Get
                Return _blockCount
            End Get
            Set(ByVal value As Integer)
                ' The value is stored before RefreshDrawArea is called, so the redraw sees the new
                ' size.
                _blockCount = value
                RefreshDrawArea()
            End Set
        End Property

        ''' <summary>
        ''' SdoPage初期処理
        ''' </summary>
        Protected Overrides Sub InitializeSdoPageBackGround(ByVal page As SdoPage)

            Dim x As Integer = BlockCount
            Dim y As Integer = BlockCount

            Dim newShape As SdoLineShape = Nothing
            Dim ts As TubingSystem = Nothing

            ' Each block is 200 units, so BlockCount 10 gives pageWidth = pageHeight = 2000.
            Dim pageWidth As Double = x * 200
            Dim pageHeight As Double = y * 200

            'ページサイズ設定
            page.PaperOriginalSize = New Size(CInt(pageWidth), CInt(pageHeight))

            '罫線作成
            Call RemoveShapesByLayerKey(page, ReservedLayerKeys.Grid)

            ' Passed as the z-order argument to Shapes.Add and incremented once per grid line.
            ' Grid lines therefore start from the lowest possible value. A 2000-unit page needs
            ' about 400 lines, far from overflow.
            Dim sdoZOrder As Integer = Integer.MinValue

            '中央線
            If PpgGlobalModule.SpgDrawingConfig.PageCenterColor <> Color.Empty Then
                ' Pass 0 draws the vertical centre line and pass 1 the horizontal one. Both are
                ' drawn only when a centre colour is configured.
                For i As Integer = 0 To 1
                    'グリッド作成
                    newShape = CType(page.Shapes.Add(SdoShapeTypes.線分, sdoZOrder, -1), SdoLineShape)
                    If i = 0 And Not ts Is Nothing Then
                        ts.LastGridShape = newShape
                    End If

                    With newShape
                        .LayerKey = CInt(ReservedLayerKeys.Grid)
                        .Closed = False
                        .LineColor = PpgGlobalModule.SpgDrawingConfig.PageCenterColor
                        .Vertexes.Clear()
                        If i = 0 Then
                            ' For a 2000-wide page this is the line x = 1000 from top to bottom.
                            .Vertexes.Add(New SdoPoint(pageWidth / 2, 0))
                            .Vertexes.Add(New SdoPoint(pageWidth / 2, pageHeight))
                        Else
                            .Vertexes.Add(New SdoPoint(0, pageHeight / 2))
                            .Vertexes.Add(New SdoPoint(pageWidth, pageHeight / 2))
                        End If
                        ' Locks the grid line so it cannot be dragged with the user's shapes.
                        .MoveLocked = True
                        .ZOrder(1)
                        .Refresh()
                    End With

                    sdoZOrder += 1
                Next
            End If

            For drawType As Integer = 0 To 1
                ' Pass 0 draws major lines every 200 units (one per block boundary). Pass 1 draws
                ' minor lines every 10 units.
                Dim lineStep As Integer = If(drawType = 0, 200, 10)

                For sizeIndex As Integer = 0 To 1
                    Dim size As Double = If(sizeIndex = 0, pageWidth, pageHeight)

                    ' The range includes size, so both page edges get a line. On a 2000 page the
                    ' major pass gives 11 lines per axis, at 0, 200, and so on up to 2000.
                    For i As Double = 0 To size Step lineStep
                        ' The minor pass skips multiples of 200 so it does not draw over a major
                        ' line. For example, i = 400 is skipped and i = 410 is drawn, leaving 190
                        ' minor lines per axis on a 2000 page.
                        If drawType = 0 Or (drawType = 1 And i Mod 200 > 0) Then
                            'グリッド作成
                            newShape = CType(page.Shapes.Add(SdoShapeTypes.線分, sdoZOrder, -1), SdoLineShape)
                            With newShape
                                .LayerKey = CInt(ReservedLayerKeys.Grid)
                                .Closed = False
                                ' Major lines use GridColor and minor lines use GridLightColor.
                                .LineColor = If(drawType = 0, PpgGlobalModule.SpgDrawingConfig.GridColor, PpgGlobalModule.SpgDrawingConfig.GridLightColor)
                                .Vertexes.Clear()
                                ' sizeIndex 0 walks the width and draws vertical lines. sizeIndex
                                ' 1 walks the height and draws horizontal lines.
                                If sizeIndex = 0 Then
                                    .Vertexes.Add(New SdoPoint(i, 0))
                                    .Vertexes.Add(New SdoPoint(i, pageHeight))
                                Else
                                    .Vertexes.Add(New SdoPoint(0, i))
                                    .Vertexes.Add(New SdoPoint(pageWidth, i))
                                End If
                                .MoveLocked = True
                                .ZOrder(1)
                                .Refresh()
                            End With

                            sdoZOrder += 1
                        End If
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' タブページを追加します。
        ''' </summary>
        Public Overloads Function AddSdoPage(ByVal container As System.Windows.Forms.Control) As SdoPage
            Dim sdoPage As SdoPage = Nothing

            sdoPage = New SdoPage(_sdo)
            sdoPage.Tag = Nothing
            sdoPage.OwnerContainer = container

            ' Undo is off for this page, so its edits are not recorded in the undo buffers.
            sdoPage.UndoBuffers.Enabled = False

            '描画エリアの初期化処理
            Call InitializeSdoPage(sdoPage)
            ' This runs after initialization, so it also reaches the layers that the
            ' initialization created.
            For Each l As SdoLayer In sdoPage.Layers
                l.FunctionPointsVisible = False
            Next

            Return sdoPage
        End Function

        ''' <summary>SdoPage用イベントハンドラ(マウスダウン)</summary>
        Private Sub _sdoActivePage_MouseDown(ByVal sender As System.Object, ByVal e As Belnedex.DrawingObjects.SdoMouseEventArgs) Handles _sdoActivePage.MouseDown

            '○右ボタン
            Select Case e.Button
                Case Windows.Forms.MouseButtons.Right
                    ' The popup is offered only when the page is idle, with no operation or action
                    ' mode in progress.
                    If _sdoActivePage.OperationMode = SdoOperationModes.None And _
                            _sdoActivePage.ActionMode = SdoActionModes.None Then
                        ' Reads the live button state, so a right-click made while the left button
                        ' is still held does not open the menu.
                        If (System.Windows.Forms.Control.MouseButtons And Windows.Forms.MouseButtons.Left) = 0 Then
                            RaiseEvent ShowPopupMenu(e.Location)
                        End If
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' SdoPage用イベントハンドラ(形状張り付け)
        ''' </summary>
        Private Sub _sdoActivePage_ShapeAdded(ByVal sender As Object, ByVal e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeAdded
            ' Clears the action mode that produced the paste before the block position is worked
            ' out.
            _sdoActivePage.ActionMode = SdoActionModes.None

            Dim shpRect As New SdoRectRegion
            ' Starts from the first shape's bounds and widens them to the union of all added
            ' shapes. The event must carry at least one shape.
            shpRect = e.ShapeList(0).RectRegion
            For idx As Integer = 1 To e.ShapeList.Count - 1
                Dim targetShape As SdoShape = Nothing
                targetShape = e.ShapeList(idx)
                If targetShape.RectRegion.X1 < shpRect.X1 Then shpRect.X1 = targetShape.RectRegion.X1
                If targetShape.RectRegion.Y1 < shpRect.Y1 Then shpRect.Y1 = targetShape.RectRegion.Y1
                If targetShape.RectRegion.X2 > shpRect.X2 Then shpRect.X2 = targetShape.RectRegion.X2
                If targetShape.RectRegion.Y2 > shpRect.Y2 Then shpRect.Y2 = targetShape.RectRegion.Y2
            Next

            ' The (X1, Y2) corner of the combined bounds is looked up with GetBlockRect. The Left
            ' and Top of that block rectangle are reported as the paste point.
            Dim pasteRect As SdoRectangle = GetBlockRect(New SdoPoint(shpRect.X1, shpRect.Y2))
            RaiseEvent SystemPasted(New SdoPoint(pasteRect.Left, pasteRect.Top))

        End Sub

        ''' <summary>
        ''' SdoPage用イベントハンドラ(形状移動)
        ''' </summary>
        Private Sub _sdoActivePage_ShapeMoved(ByVal sender As Object, ByVal e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeMoved

            Dim shpRect As New SdoRectRegion
            shpRect = e.ShapeList(0).RectRegion
            For idx As Integer = 1 To e.ShapeList.Count - 1
                Dim targetShape As SdoShape = e.ShapeList(idx)
                If targetShape.RectRegion.X1 < shpRect.X1 Then shpRect.X1 = targetShape.RectRegion.X1
                If targetShape.RectRegion.Y1 < shpRect.Y1 Then shpRect.Y1 = targetShape.RectRegion.Y1
                If targetShape.RectRegion.X2 > shpRect.X2 Then shpRect.X2 = targetShape.RectRegion.X2
                If targetShape.RectRegion.Y2 > shpRect.Y2 Then shpRect.Y2 = targetShape.RectRegion.Y2
            Next

            ' Unlike the paste handler, the probe point is shifted 10 units in +X and −Y from the
            ' (X1, Y2) corner before the block lookup.
            Dim pasteRect As SdoRectangle = GetBlockRect(New SdoPoint(shpRect.X1 + 10, shpRect.Y2 - 10))

            Dim movedShape As SdoShape = e.ShapeList(0)
            ' Only the first moved shape's tag is updated, and only when that tag is a
            ' PrintItemDetail.
            If TypeOf movedShape.Tag Is PrintItemDetail Then
                Dim prtItem As PrintItemDetail = CType(movedShape.Tag, PrintItemDetail)
                ' Y is stored measured from the other edge of the paper. With a paper height of
                ' 2000 and a block Top of 400, the point's Y becomes 1600.
                prtItem.Point = New SdoPoint(pasteRect.Left, _sdoActivePage.PaperSize.Height - pasteRect.Top)
                movedShape.Tag = prtItem
            End If

        End Sub

        ''' <summary>SdoPage用イベントハンドラ（形状選択時）</summary>
        Private Sub _sdoActivePage_ShapeSelected(ByVal sender As Object, ByVal e As EventArgs) Handles _sdoActivePage.ShapeSelected
            ' Forwards only the first selected shape. Nothing is raised when the selection is
            ' empty.
            For Each shape As SdoShape In _sdoActivePage.Selection
                RaiseEvent ShapeSelected(shape)
                Exit For
            Next
        End Sub

        ''' <summary>
        ''' SdoPage用イベントハンドラ(形状移動中)
        ''' </summary>
        Private Sub _sdoActivePage_ShapeMoving(ByVal sender As Object, ByVal e As SdoCancelShapesEventArgs) Handles _sdoActivePage.ShapeMoving
            For Each targetShape As SdoShape In e.ShapeList
                ' Floor of (Pin + 5) / 10 snaps each coordinate to the nearest multiple of 10,
                ' with halves rounding up. For example, X = 123 gives offset 3, so the pin moves
                ' to 120. X = 125 gives offset −5, so the pin moves to 130.
                Dim offset As New SdoPoint(targetShape.Pin.X - Math.Floor((targetShape.Pin.X + 5) / 10) * 10, targetShape.Pin.Y - Math.Floor((targetShape.Pin.Y + 5) / 10) * 10)
                targetShape.Pin = New SdoPoint(targetShape.Pin.X - offset.X, targetShape.Pin.Y - offset.Y)
                targetShape.Refresh()
            Next
        End Sub

        ''' <summary>
        ''' SdoPage用イベントハンドラ(ポイント検索)
        ''' </summary>
        Private Sub _sdoActivePage_ShapePointSearching(ByVal sender As Object, ByVal e As SdoPointSearchingEventArgs) Handles _sdoActivePage.ShapePointSearching
            ' Math.Round here uses its default round-half-to-even mode. A found point at 125
            ' becomes 120, while the same coordinate snaps to 130 in the moving handler. A point
            ' at 15 becomes 20.
            e.SearchFoundPointDatas.FoundPoint.X = Math.Round(e.SearchFoundPointDatas.FoundPoint.X / 10) * 10
            e.SearchFoundPointDatas.FoundPoint.Y = Math.Round(e.SearchFoundPointDatas.FoundPoint.Y / 10) * 10
        End Sub

        ''' <summary>SdoPage用イベントハンドラ(表示倍率変更)</summary>
        Private Sub _sdoActivePage_ZoomChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _sdoActivePage.ZoomChanged
            ' Re-raises the page's zoom event with the original sender and arguments unchanged.
            RaiseEvent ZoomChanged(sender, e)
        End Sub

    End Class

End Namespace
