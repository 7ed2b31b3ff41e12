' Wraps a drawing surface for editing print items. It sizes a square page of BlockCount blocks of
' 200 units per side and draws grid and optional centre lines on it. It also turns the active
' page's mouse, add, move, select and zoom notifications into the class's own events. While shapes
' are being moved they are snapped, either together onto the centre of a 200-unit block or one by
' one to 10-unit steps or block centres. When the move ends, the first shape's PrintItemDetail
' receives the block position, and changing BlockCount redraws the page through RefreshDrawArea.
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.BaseCollections
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
    Partial Friend Class PrintItemEditSdoWrapper
        Inherits SdoWrapperBase

        Public Event ShapeSelected(shape As SdoShape)
        Public Event ShowPopupMenu(point As Point)
        Public Event SystemPasted(point As SdoPoint)

        Public Event SystemRemoved()
        Public Event ZoomChanged(sender As Object, e As EventArgs)

        ''' <summary>
        ''' Number of 200-unit blocks along each side of the page; the default of 10 gives a 2000 by
        ''' 2000 page.
        ''' </summary>
        Private _blockCount As Integer = 10

        Public Sub New(root As Root)
            MyBase.New(root)
        End Sub

        Public Property BlockCount As Integer
            Get
                Return _blockCount
            End Get
            Set(value As Integer)
                _blockCount = value
                ' Redraws after storing the value so the page size and grid are rebuilt from the
                ' new count.
                RefreshDrawArea()
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the page background from BlockCount, which is used for both sides, so the page
        ''' is always square and each side is a multiple of 200.
        ''' </summary>
        Protected Overrides Sub InitializeSdoPageBackGround(page As SdoPage)
            Dim blockKenCount As Integer = BlockCount
            Dim blockKouCount As Integer = BlockCount
            Dim ken As Double = blockKenCount * 200
            Dim kou As Double = blockKouCount * 200
            page.PaperOriginalSize = New Size(ken, kou)

            ' Existing grid-layer shapes are removed first, so calling this again does not stack
            ' duplicate lines on the page.
            RemoveShapesByLayerKey(page, ReservedLayerKeys.Grid)

            ' Passed to each Shapes.Add and incremented after every line is created, so each
            ' centre or grid line gets its own value counting up from Integer.MinValue.
            Dim showLayerKey As Integer = Integer.MinValue
            Dim gridLineShape As SdoLineShape = Nothing

            '中心線
            If PpgGlobalModule.SpgDrawingConfig.PageCenterColor <> Color.Empty Then
                Dim lastGridShape As TubingSystem = Nothing

                ' With j = 0 this draws the vertical line at half the width, and with j = 1 the
                ' horizontal line at half the height; both are locked against moving.
                For j = 0 To 1
                    gridLineShape = page.Shapes.Add(SdoShapeTypes.線分, showLayerKey, -1)
                    If j = 0 And lastGridShape IsNot Nothing Then lastGridShape.LastGridShape = gridLineShape
                    With gridLineShape
                        .LayerKey = ReservedLayerKeys.Grid
                        .Closed = False
                        .LineColor = PpgGlobalModule.SpgDrawingConfig.PageCenterColor
                        .Vertexes.Clear()
                        If j = 0 Then
                            .Vertexes.Add(New SdoPoint(ken / 2, 0))
                            .Vertexes.Add(New SdoPoint(ken / 2, kou))
                        Else
                            .Vertexes.Add(New SdoPoint(0, kou / 2))
                            .Vertexes.Add(New SdoPoint(ken, kou / 2))
                        End If
                        .MoveLocked = True
                        .ZOrder(1)
                        .Refresh()
                    End With
                    showLayerKey += 1
                Next
            End If

            '10,200㎜グリッド線
            For i = 0 To 0
                '200㎜か10㎜
                Dim blockLength As Integer
                ' With i = 0 the step is 200 units and the lines use GridColor.
                If i = 0 Then
                    blockLength = 10 * 20
                Else
                    blockLength = 10
                End If

                ' With j = 0 this draws vertical lines stepping across the width, and with j = 1
                ' horizontal lines stepping down the height.
                For j = 0 To 1
                    Dim pagePoint As Double
                    If j = 0 Then
                        pagePoint = ken
                    Else
                        pagePoint = kou
                    End If

                    Dim p As Double = 0
                    ' The comparison is inclusive, so both page edges get a line. With BlockCount
                    ' 10, p takes 0, 200 and so on up to 2000, giving 11 lines in each direction.
                    Do While p <= pagePoint
                        If i = 0 Or (i = 1 And p Mod 200 > 0) Then
                            gridLineShape = page.Shapes.Add(SdoShapeTypes.線分, showLayerKey, -1)
                            With gridLineShape
                                .LayerKey = ReservedLayerKeys.Grid
                                .Closed = False
                                .LineColor = If(i = 0, SpgDrawingConfig.GridColor, SpgDrawingConfig.GridLightColor)
                                .Vertexes.Clear()
                                If j = 0 Then
                                    .Vertexes.Add(New SdoPoint(p, 0))
                                    .Vertexes.Add(New SdoPoint(p, kou))
                                Else
                                    .Vertexes.Add(New SdoPoint(0, p))
                                    .Vertexes.Add(New SdoPoint(ken, p))
                                End If
                                .MoveLocked = True
                                .ZOrder(1)
                                .Refresh()
                            End With
                            showLayerKey += 1
                        End If
                        p += blockLength
                    Loop
                Next
            Next
        End Sub

        ''' <summary>
        ''' Builds a new page on the shared drawing object for the given container, runs the base
        ''' page initialisation, then hides function points on every layer the page ends up with.
        ''' </summary>
        Public Overloads Function AddSdoPage(container As Control) As SdoPage
            Dim objSdoPage As SdoPage = Nothing
            objSdoPage = New SdoPage(MyBase._sdo)
            objSdoPage.Tag = Nothing
            objSdoPage.OwnerContainer = container
            ' Undo buffering is switched off for pages made here.
            objSdoPage.UndoBuffers.Enabled = False
            Me.InitializeSdoPage(objSdoPage)
            For Each lay As SdoLayer In objSdoPage.Layers
                lay.FunctionPointsVisible = False
            Next
            Return objSdoPage
        End Function

#Region "部品のSDO関連"

        ''' <summary>
        ''' A right click opens the context menu only when the page is in neither an operation mode
        ''' nor an action mode.
        ''' </summary>
        Private Sub _sdoActivePage_MouseDown(sender As Object, e As SdoMouseEventArgs) Handles _sdoActivePage.MouseDown

            Select Case e.Button
                Case Windows.Forms.MouseButtons.Right '右クリック時にコンテキストメニュー
                    If Me._sdoActivePage.OperationMode = SdoOperationModes.None And Me._sdoActivePage.ActionMode = SdoActionModes.None Then
                        ' Also requires that the left button is not held down at the same time, so
                        ' a two-button press does not raise ShowPopupMenu.
                        If (Control.MouseButtons And Windows.Forms.MouseButtons.Left) = 0 Then
                            RaiseEvent ShowPopupMenu(e.Location)
                        End If
                    End If
            End Select

        End Sub

        ''' <summary>
        ''' Resets the action mode, then reports the block that the pasted shapes landed in.
        ''' </summary>
        Private Sub _sdoActivePage_ShapeAdded(sender As Object, e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeAdded

            ' 動作モード標準
            Me._sdoActivePage.ActionMode = SdoActionModes.None

            '貼り付けブロックの左上座標を求める
            Dim minRect As New SdoRectRegion
            ' This assumes the list holds at least one shape. It starts from the first shape's
            ' bounds and widens them over every other shape, so minRect ends as the rectangle
            ' enclosing them all.
            minRect = e.ShapeList(0).RectRegion
            For imax = 1 To e.ShapeList.Count - 1
                With e.ShapeList(imax)
                    If .RectRegion.X1 < minRect.X1 Then minRect.X1 = .RectRegion.X1
                    If .RectRegion.Y1 < minRect.Y1 Then minRect.Y1 = .RectRegion.Y1
                    If .RectRegion.X2 > minRect.X2 Then minRect.X2 = .RectRegion.X2
                    If .RectRegion.Y2 > minRect.Y2 Then minRect.Y2 = .RectRegion.Y2
                End With
            Next imax
            ' The block is looked up at (X1, Y2), which the comment above treats as the top-left
            ' corner. The event then carries the block's Left and Top rather than the raw corner,
            ' so listeners get a block-aligned point.
            Dim pasteTarget As SdoRectangle = PpgGlobalModule.GetBlockRect(New SdoPoint(minRect.X1, minRect.Y2))
            RaiseEvent SystemPasted(New SdoPoint(pasteTarget.Left, pasteTarget.Top))

        End Sub

        ''' <summary>
        ''' After a move, finds the enclosing rectangle of the moved shapes and writes the matching
        ''' block position into the first shape's PrintItemDetail.
        ''' </summary>
        Private Sub _sdoActivePage_ShapeMoved(sender As Object, e As SdoShapesEventArgs) Handles _sdoActivePage.ShapeMoved

            '移動ブロックの左上座標を求める
            Dim minRect As New SdoRectRegion
            minRect = e.ShapeList(0).RectRegion
            For imax = 1 To e.ShapeList.Count - 1
                With e.ShapeList(imax)
                    If .RectRegion.X1 < minRect.X1 Then minRect.X1 = .RectRegion.X1
                    If .RectRegion.Y1 < minRect.Y1 Then minRect.Y1 = .RectRegion.Y1
                    If .RectRegion.X2 > minRect.X2 Then minRect.X2 = .RectRegion.X2
                    If .RectRegion.Y2 > minRect.Y2 Then minRect.Y2 = .RectRegion.Y2
                End With
            Next imax
            '移動ブロックの左上座標を求める
            Dim pasteTarget As SdoRectangle = PpgGlobalModule.GetBlockRect(New SdoPoint(minRect.X1 + 10, minRect.Y2 - 10))
            ' The block is probed 10 units inside the corner (X1 + 10, Y2 - 10) rather than on it.
            ' Only the first shape's tag is updated, and its Y is measured down from the paper
            ' height: a height of 2000 and a block Top of 1800 stores 200.
            Dim shape As SdoShape = e.ShapeList(0)
            If TypeOf shape.Tag Is PrintItemDetail Then
                Dim printItem As PrintItemDetail = CType(shape.Tag, PrintItemDetail)
                printItem.Point = New SdoPoint(pasteTarget.Left, _sdoActivePage.PaperSize.Height - pasteTarget.Top)
                shape.Tag = printItem
            End If

        End Sub

        ''' <summary>
        ''' Snaps shapes during a move in two passes. The first pass looks for an image, alone or
        ''' inside a group, whose object type is one of the three listed types. If one is found,
        ''' every shape is shifted by that image's offset from its block centre; otherwise each
        ''' shape is snapped on its own.
        ''' </summary>
        Private Sub _sdoActivePage_ShapeMoving(sender As Object, e As SdoCancelShapesEventArgs) Handles _sdoActivePage.ShapeMoving

            '選択中のシェイプのどれかに親機があるかどうか
            Dim isOyaKiOn As Boolean = False
            ' The offset stays at its default when no such image is found, and it is then not
            ' used.
            Dim moveOffset As New SdoPoint
            For Each shape As SdoShape In e.ShapeList
                Select Case shape.ShapeType
                    Case SdoShapeTypes.イメージ
                        ' Images tagged with ShapeTagItem are not considered in this search; the
                        ' second pass handles them by item type.
                        If shape.Tag IsNot Nothing AndAlso TypeOf shape.Tag Is ShapeTagItem Then
                            Exit Select
                        End If
                        Dim oyakiTypeKey As ObjectTypeKeys = GetObjectType(shape.Tag)
                        Select Case oyakiTypeKey
                            Case ObjectTypeKeys.ヒートポンプ室外機, ObjectTypeKeys.ヒートポンプ室内機, ObjectTypeKeys.氷蓄熱システム
                                ' Offset from the pin to its block centre. For example, pin X
                                ' 437.6 rounds to 438, 438 \ 200 = 2, and the centre is 2 * 200 +
                                ' 100 = 500, so the X offset is -62.4.
                                moveOffset = New SdoPoint(shape.Pin.X - ((Math.Round(shape.Pin.X) \ 200) * 200 + 100), shape.Pin.Y - ((Math.Round(shape.Pin.Y) \ 200) * 200 + 100))
                                isOyaKiOn = True
                                ' Exit For here leaves the For Each over the shapes, because
                                ' Select Case is not a loop.
                                Exit For
                        End Select

                    Case SdoShapeTypes.グループ
                        '親機詳細図を含んだグループの場合
                        If shape.ChildShapeKeys.Count <= 0 Then Continue For
                        ' Only direct children that are images are checked; this Exit For leaves
                        ' just the child loop, and the check after the Select ends the outer loop.
                        For i = 0 To shape.ChildShapeKeys.Count - 1
                            Dim childShape As SdoShape = _sdoActivePage.Shapes(shape.ChildShapeKeys.Item(i))
                            If childShape.ShapeType = SdoShapeTypes.イメージ Then
                                'グループの子シェイプが親機詳細図の場合
                                Dim oyakiTypeKey As ObjectTypeKeys = GetObjectType(childShape.Tag)
                                Select Case oyakiTypeKey
                                    Case ObjectTypeKeys.ヒートポンプ室外機, ObjectTypeKeys.ヒートポンプ室内機, ObjectTypeKeys.氷蓄熱システム
                                        moveOffset = New SdoPoint(childShape.Pin.X - ((Math.Round(childShape.Pin.X) \ 200) * 200 + 100), childShape.Pin.Y - ((Math.Round(childShape.Pin.Y) \ 200) * 200 + 100))
                                        isOyaKiOn = True
                                        Exit For
                                End Select
                            End If
                        Next
                End Select
                If isOyaKiOn Then Exit For

            Next

            For Each shape As SdoShape In e.ShapeList
                If isOyaKiOn Then
                    ' Every selected shape moves by the same offset, so the group keeps its layout
                    ' while the found image lands exactly on its block centre.
                    shape.Pin = New SdoPoint(shape.Pin.X - moveOffset.X, shape.Pin.Y - moveOffset.Y)
                    shape.Refresh()
                Else
                    Select Case shape.ShapeType
                        Case SdoShapeTypes.線分, SdoShapeTypes.ポリライン, SdoShapeTypes.直角ポリライン
                            ' Snaps the first vertex to the nearest multiple of 10 and moves the
                            ' pin by the same difference. A vertex X of 123 gives Floor(12.8) * 10
                            ' = 120, so the pin shifts by -3.
                            Dim vertOrg As New SdoPoint(shape.Vertexes.Item(0).X - (Math.Floor((shape.Vertexes.Item(0).X + 5) / 10) * 10), shape.Vertexes.Item(0).Y - (Math.Floor((shape.Vertexes.Item(0).Y + 5) / 10) * 10))
                            shape.Pin = New SdoPoint(shape.Pin.X - vertOrg.X, shape.Pin.Y - vertOrg.Y)
                            shape.Refresh()

                        Case SdoShapeTypes.イメージ
                            If Not TypeOf shape.Tag Is ShapeTagItem Then
                                Dim familyKey As ObjectTypeKeys = GetObjectType(shape.Tag)
                                If familyKey = ObjectTypeKeys.ヒートポンプ室外機 Or familyKey = ObjectTypeKeys.ヒートポンプ室内機 Or familyKey = ObjectTypeKeys.氷蓄熱システム Then
                                    ' Math.Round rounds halves to even by default, so a pin X of
                                    ' 200.5 rounds to 200 and lands in block 1, centre 300.
                                    shape.Pin = New SdoPoint(((Math.Round(shape.Pin.X) \ 200) * 200 + 100), ((Math.Round(shape.Pin.Y) \ 200) * 200 + 100))
                                Else
                                    ' Any other type is snapped to the nearest 10. Halves round to
                                    ' even here too: 125 / 10 = 12.5 rounds to 12, giving 120.
                                    shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                End If

                            Else
                                Dim shapeTagItem As ShapeTagItem = CType(shape.Tag, ShapeTagItem)
                                Select Case shapeTagItem.ItemType
                                    ' These item types are left where they are dropped; no
                                    ' snapping is applied to them.
                                    Case ObjectTypeKeys.[氷蓄熱ユニット],
                                        ObjectTypeKeys.分岐菅, ObjectTypeKeys.[集合電磁弁],
                                        ObjectTypeKeys.[HRBox]
                                    Case ObjectTypeKeys.[室外機], ObjectTypeKeys.[室内機]
                                        shape.Pin = New SdoPoint(((Math.Round(shape.Pin.X) \ 200) * 200 + 100), ((Math.Round(shape.Pin.Y) \ 200) * 200 + 100))
                                    Case ObjectTypeKeys.[ヘッダー]
                                        shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                    Case ObjectTypeKeys.[トリプル], ObjectTypeKeys.[電磁弁], ObjectTypeKeys.[ボールバルブ], ObjectTypeKeys.[ガス管弁キット], ObjectTypeKeys.[安全しゃ断弁キット]
                                        shape.Pin = New SdoPoint(Math.Round(shape.Pin.X / 10) * 10, Math.Round(shape.Pin.Y / 10) * 10)
                                End Select

                            End If
                            shape.Refresh()
                    End Select
                End If
            Next

        End Sub

        ''' <summary>
        ''' Raises ShapeSelected for the first shape in the selection only, and not at all when the
        ''' selection is empty.
        ''' </summary>
        Private Sub _sdoActivePage_ShapeSelected(sender As Object, e As EventArgs) Handles _sdoActivePage.ShapeSelected

            For Each shape As SdoShape In Me._sdoActivePage.Selection
                RaiseEvent ShapeSelected(shape)
                Exit For
            Next shape

        End Sub

        ''' <summary>
        ''' Passes the page's zoom notification on unchanged, with the original sender and
        ''' arguments.
        ''' </summary>
        Private Sub _sdoActivePage_ZoomChanged(sender As Object, e As EventArgs) Handles _sdoActivePage.ZoomChanged

            RaiseEvent ZoomChanged(sender, e)

        End Sub

#End Region

    End Class
End Namespace
