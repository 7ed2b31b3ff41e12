' Applies shape edits to the page and records them for undo. Redo replays the next undo buffer,
' and CopyShapes, MoveShapes, MoveShapeEditHandle, CopyParallel and MoldingCorner change shapes
' and store a new buffer. Most editing paths take the same steps in order: create a buffer from
' _undoBuffers, snapshot each shape into it before changing it, and raise a cancellable "ing"
' event. After that they either add the buffer and raise the matching "ed" event, or roll the
' shapes back from the snapshots. Line tip connection info links a line's first or last vertex to
' a location on another shape; UpdateChangedLineTipInfo rechecks it against vertex positions, and
' MoveLineTipInfo drags connected ends after their targets move. Most operations end with Draw and
' OnShapeSelected so the view and selection listeners catch up.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms
Partial Public NotInheritable Class SdoPage
    Implements IDisposable

    'アクティブなアクション実行時引数
    'Undoバッファコレクション
    'シェイプ選択管理オブジェクト
    'レイヤコレクション
    'シェイプコレクション

    ''' <summary>
    ''' Redo処理を行う
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Redo()

        '自身のRedoバッファを対象
        _undoBuffers.MoveNext()
        ' MoveNext advances the buffer cursor first, so ActiveItem is the buffer being redone. Its
        ' items are applied in stored order, and Edit items are rewritten in place below, so the
        ' buffer ends up holding the state this call replaced.
        Dim redo As SdoUndoBuffer = _undoBuffers.ActiveItem

        'Undoオブジェクトの状態を元に戻す
        Dim addLayerList As New List(Of SdoLayer)
        ' Keys of shapes whose z-order is still pending. A shape is not placed while its recorded
        ' predecessor key is still in this set, so predecessors are placed before the shapes that
        ' sit in front of them.
        Dim addShapeKeyHash As New HashSet(Of Integer)
        ' Pairs each added or edited shape with the key of the shape it was in front of when
        ' recorded; -1 means no predecessor.
        Dim movePrevInfoList As New List(Of UndoOrderInfo)

        ' The three lists below collect shapes during the item loop. Events for them are raised
        ' only after every item has been applied: deletes first, then adds, then restores.
        Dim addShapeList As New SdoShapeList
        Dim deleteShapeList As New SdoShapeList
        Dim restoreShapeList As New SdoShapeList

        ' Items are applied one at a time. An item can refer by key to a shape that an earlier
        ' item in the same buffer re-created.
        For i As Integer = 0 To redo.Count - 1

            Dim item As SdoUndoBufferItem = redo(i)

            If item.ObjectType = SdoUndoObjectTypes.Shape Then
                Select Case item.Action
                    Case SdoUndoActionTypes.Add

                        ' The stored data is rebuilt into a temporary shape to learn its type and
                        ' copy its properties. The live shape is created by _shapes.Add under the
                        ' recorded key, so ShapePrevKey values and child keys that name this key
                        ' resolve again.
                        Dim s As SdoShape = SdoShape.FromSerializeData(item.ShapeSerializeDatas)

                        Dim shp As SdoShape = _shapes.Add(s.ShapeType, item.ShapeKey, -1)
                        shp.Import(s)
                        shp.Tag = item.ShapeTag
                        addShapeKeyHash.Add(shp.Key)
                        ' Z-order is not set here because the predecessor may not exist yet; it is
                        ' set in the ordering pass after the loop.
                        movePrevInfoList.Add(New UndoOrderInfo(shp, item.ShapePrevKey))
                        addShapeList.Add(shp)

                    Case SdoUndoActionTypes.Delete
                        ' The shape is only looked up here. It stays in the collection until
                        ' OnShapeDeleting has run, so handlers still see it.
                        Dim shp As SdoShape = _shapes(item.ShapeKey)

                        '実際の削除処理は削除イベント後に行う
                        deleteShapeList.Add(shp)

                    Case SdoUndoActionTypes.Edit
                        ' An edit whose shape is no longer in the collection is skipped, and its
                        ' item is left unchanged.
                        Dim itemKey As Integer = item.ShapeKey
                        If _shapes.Contains(itemKey) Then

                            Dim shp As SdoShape = _shapes(itemKey)
                            ' The current state is serialized before the buffered state is
                            ' imported. It is written back into the item below, so the item now
                            ' holds the data this Redo overwrote.
                            Dim nowData As SdoSerializeData = shp.Serialize(False)
                            ' The current z-order predecessor is captured for the same swap and
                            ' stored into item.ShapePrevKey.
                            Dim prevKey As Integer = _shapes.PreviousKey(itemKey)

                            Dim s As SdoShape = SdoShape.FromSerializeData(item.ShapeSerializeDatas)

                            shp.Import(s)
                            shp.Tag = item.ShapeTag

                            'キーが同じなので入れ替えられてしまう可能性があるためここでいったん選択状態を解除する
                            _selection.Remove(itemKey)

                            ' Edited shapes also go through the z-order pass and are placed in
                            ' front of their recorded predecessor.
                            addShapeKeyHash.Add(shp.Key)
                            movePrevInfoList.Add(New UndoOrderInfo(shp, item.ShapePrevKey))

                            'UndoバッファのデータをOUTに置き換えて保存
                            item.ShapeSerializeDatas = nowData
                            ' Data and predecessor key are both replaced, so the item describes
                            ' the state before this Redo.
                            item.ShapePrevKey = prevKey

                            ' Edited shapes are reported through OnShapeRestoring, not through the
                            ' add events.
                            restoreShapeList.Add(shp)
                        End If
                End Select
            Else
                Select Case item.Action
                    Case SdoUndoActionTypes.Add

                        'レイヤを復元
                        Dim layerData As SdoLayer = SdoLayer.Deserialize(item.LayerSerializeDatas)
                        ' The layer is re-created under its recorded key. Its data, tag and index
                        ' are then restored, so shapes that refer to the layer find it at its old
                        ' position.
                        Dim lyr As SdoLayer = _layers.Add(item.LayerKey)
                        lyr.Import(layerData)
                        lyr.Tag = item.LayerTag
                        ' SetIndex runs after Import, so the recorded index is the one that
                        ' remains.
                        lyr.SetIndex(item.LayerIndex)
                        addLayerList.Add(lyr)

                    Case SdoUndoActionTypes.Delete
                        '他オブジェクト削除に伴ってレイヤも削除される為
                        '明示的に復元しなくてOK
                        _layers.Remove(item.LayerKey)

                    Case SdoUndoActionTypes.Edit
                        '変更前データ
                        If _layers.Contains(item.LayerKey) Then
                            ' The layer's current form is serialized before the overwrite and
                            ' stored back into the item at the end, in the same way as shape
                            ' edits.
                            Dim prevs As Byte() = _layers(item.LayerKey).Serialize()
                            'Undoオブジェクトの状態を元に戻す
                            Dim layerData As SdoLayer = SdoLayer.Deserialize(item.LayerSerializeDatas)
                            _layers(item.LayerKey).Import(layerData)
                            '変更を加えるとシェイプ情報が保持する参照情報が無効になるので
                            'この順序には要注意
                            _layers(item.LayerKey).Tag = item.LayerTag
                            ' Only LayerSerializeDatas is swapped; LayerTag in the item is left as
                            ' it was.
                            item.LayerSerializeDatas = prevs
                        End If
                End Select
            End If
        Next

        '移動順序情報（シェイプ）を逆順に復元
        If movePrevInfoList.Count > 0 Then
            ' Each pass places every shape whose predecessor is no longer pending. For example, if
            ' A was recorded after key 7 (not being restored) and B after A, A is placed in the
            ' first pass; B is placed in the same pass if it is visited after A, otherwise in the
            ' next one.
            While movePrevInfoList.Count <> 0

                Dim curCount As Integer = addShapeKeyHash.Count

                ' The list is reversed on every pass and then walked from its end, so successive
                ' passes scan in opposite directions. Walking backwards also keeps RemoveAt from
                ' skipping entries.
                movePrevInfoList.Reverse()

                For i As Integer = movePrevInfoList.Count - 1 To 0 Step -1
                    Dim info As UndoOrderInfo = movePrevInfoList(i)

                    '復元時に自身が存在するか
                    If _shapes.Contains(info.Shape.Key) Then
                        ' A shape that is not in the collection (for example, deleted by a later
                        ' item) is dropped from both trackers without any reordering. An existing
                        ' shape waits while its predecessor is still pending.
                        If Not addShapeKeyHash.Contains(info.ShapePrevKey) Then

                            If info.ShapePrevKey = -1 Then
                                _shapes.SetOrderFront(info.Shape, Nothing)
                            ElseIf _shapes.Contains(info.ShapePrevKey) Then
                                _shapes.SetOrderFront(info.Shape, _shapes(info.ShapePrevKey))
                            Else
                                Debug.Print("error!")
                            End If

                            addShapeKeyHash.Remove(info.Shape.Key)
                            movePrevInfoList.RemoveAt(i)

                        End If
                    Else
                        '消失している場合管理から落とす
                        addShapeKeyHash.Remove(info.Shape.Key)
                        movePrevInfoList.RemoveAt(i)
                    End If
                Next

                '状態が変わっていない場合力技で復元
                If addShapeKeyHash.Count = curCount Then
                    ' If a whole pass placed nothing, as when two shapes each wait on the other's
                    ' key, clearing the pending set lets the next pass place all remaining shapes.
                    ' Every entry is then removed, so the loop ends.
                    addShapeKeyHash.Clear()
                End If
            End While
        End If

        '復元時、他確認
        If addShapeList.Count > 0 Then
            ' Child keys and parent links that point at shapes absent after the replay are dropped
            ' before refreshing.
            OrganizeParentChildRelationship(addShapeList)
            '親子関係が勝手に戻されてしまう問題対策
            For Each s As SdoShape In addShapeList
                ' The parent object is read first, the key is reset to -1, and the same object is
                ' assigned back. The link is therefore set through the ParentShape property rather
                ' than left as the key restored from the buffer.
                If s.ParentShapeKey <> -1 Then
                    Dim ps As SdoShape = s.ParentShape
                    s.ParentShapeKey = -1
                    s.ParentShape = ps
                End If
            Next

            ' Each group is refreshed once, from its top-most shape. processedKeys stops other
            ' members that share the same top refreshing it again.
            Dim processedKeys As New HashSet(Of Integer)
            For Each s As SdoShape In addShapeList

                Dim find As SdoShape = s
                If s.ParentShapeKey <> -1 Then
                    find = s.TopMost()
                End If
                '追加された図形の再描画処理
                If Not processedKeys.Contains(find.Key) Then
                    processedKeys.Add(find.Key)
                    find.Refresh(True)
                End If
            Next

        End If
        If restoreShapeList.Count > 0 Then
            '対象がすでに消えている対象を除外
            OrganizeParentChildRelationship(restoreShapeList)
            ' Restored shapes no longer in the collection are removed back to front so the
            ' remaining indexes stay valid. The loop that follows repeats the
            ' refresh-once-per-group step used for added shapes.
            For i As Integer = restoreShapeList.Count - 1 To 0 Step -1
                If Not Me.Shapes.Contains(restoreShapeList(i).Key) Then
                    restoreShapeList.RemoveAt(i)
                End If
            Next

            Dim processedKeys As New HashSet(Of Integer)
            For Each s As SdoShape In restoreShapeList

                Dim find As SdoShape = s

                If s.ParentShapeKey <> -1 Then
                    find = s.TopMost()
                End If

                If Not processedKeys.Contains(find.Key) Then
                    processedKeys.Add(find.Key)
                    find.Refresh(True)
                End If

            Next

        End If


        '先に削除
        If deleteShapeList.Count > 0 Then
            ' The removal loop walks deletingArgs.ShapeList, not deleteShapeList, so it acts on
            ' whatever list the event args hold after the handlers have run.
            Dim deletingArgs As New SdoCancelShapesEventArgs(ShapeEventActionTypes.UndoRedo, Nothing, deleteShapeList, Nothing)
            OnShapeDeleting(deletingArgs)
            'キャンセルされないことが前提
            If Not deletingArgs.Cancel Then
                For Each s As SdoShape In deletingArgs.ShapeList
                    _selection.Remove(s.Key)
                    ' Each shape leaves the selection before the collection, so the selection
                    ' keeps no key of a removed shape.
                    _shapes.Remove(s.Key, False)
                Next
                OnShapeDeleted(New SdoShapesEventArgs(ShapeEventActionTypes.UndoRedo, Nothing, deletingArgs.ShapeList, Nothing))
            End If

        End If
        If addShapeList.Count > 0 Then
            ' This overload also carries the re-created layers to the adding handlers.
            Dim adding As New SdoCancelShapesEventArgs(ShapeEventActionTypes.UndoRedo, Nothing, addLayerList, addShapeList, Nothing)
            OnShapeAdding(adding)
            'キャンセルされないことが前提
            If Not adding.Cancel Then
                OnShapeAdded(New SdoShapesEventArgs(ShapeEventActionTypes.UndoRedo, Nothing, adding.ShapeList, Nothing))
            End If
        End If
        '再描画
        If restoreShapeList.Count > 0 Then
            OnShapeRestoring(New SdoShapesEventArgs(ShapeEventActionTypes.UndoRedo, Nothing, restoreShapeList, Nothing))
        End If

        ' The selection is cleared after every replay, whatever was applied; then the page is
        ' redrawn and the selection listeners are notified.
        _selection.Clear()
        Draw()
        OnShapeSelected(EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' 部品化されていない場合
    ''' parentShape == childShape の場合 parentShape != -1 となっていることが多いので
    ''' childShapeKeys の内容を
    ''' ChildShapeKeys をルールに基づいて整理する
    ''' </summary>
    ''' <param name="shapeList"></param>
    ''' <remarks></remarks>
    Public Sub OrganizeParentChildRelationship(ByVal shapeList As SdoShapeList)
        ' Applies the single-shape cleanup to each shape in turn. The cleanup only reads _shapes,
        ' so the order of the list does not change the outcome.
        For Each s As SdoShape In shapeList
            OrganizeParentChildRelationship(s)
        Next
    End Sub

    ''' <summary>
    ''' 部品化されていない場合
    ''' ノード(shape)の childShapeKeys をルールに基づいて整理する
    ''' </summary>
    ''' <param name="shape"></param>
    ''' <remarks></remarks>
    Public Sub OrganizeParentChildRelationship(ByVal shape As SdoShape)

        'チェック
        If shape.ChildShapeKeys.Count > 0 Then
            '子が存在しない場合消す
            For i As Integer = shape.ChildShapeKeys.Count - 1 To 0 Step -1
                ' Child keys are visited from the end so that RemoveAt does not shift entries not
                ' yet checked. Any key with no shape in _shapes is removed.
                Dim childKey As Integer = shape.ChildShapeKeys(i)
                If Not _shapes.Contains(childKey) Then
                    shape.ChildShapeKeys.RemoveAt(i)
                End If
            Next
        End If
        ' A parent key that points to a missing shape is cleared by setting ParentShape to
        ' Nothing, leaving the shape on its own. A parent that still exists is kept.
        If shape.ParentShapeKey <> -1 Then

            '自身は親鞘が存在する
            If Not _shapes.Contains(shape.ParentShapeKey) Then
                '親鞘が存在しない場合自身が親オブジェクトなので親鞘LINKを外す
                shape.ParentShape = Nothing
            End If

        End If
    End Sub

    ''' <summary>
    ''' バッファされたシェイプリストを指定先所へ追加する
    ''' </summary>
    ''' <param name="sourceAllShapeList">コピーシェイプリスト</param>
    ''' <param name="offset">差分情報</param>
    ''' <param name="copyCount">コピー個数</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyShapes(ByVal sourceAllShapeList As SdoShapeList, _
                                    ByVal offset As SdoPoint, _
                                    ByVal copyCount As Integer, _
                                    ByVal copyShapeSelect As Boolean) As Boolean

        ' Same as the full overload, but without connection info, so no line tip connections are
        ' carried over to the copies.
        Return CopyShapes(sourceAllShapeList, offset, copyCount, copyShapeSelect, Nothing)


    End Function

    ''' <summary>
    ''' バッファされたシェイプリストを指定先所へ追加する
    ''' </summary>
    ''' <param name="sourceAllShapeList">コピーシェイプリスト</param>
    ''' <param name="offset">差分情報</param>
    ''' <param name="copyCount">コピー個数</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CopyShapes(ByVal sourceAllShapeList As SdoShapeList, _
                                    ByVal offset As SdoPoint, _
                                    ByVal copyCount As Integer, _
                                    ByVal copyShapeSelect As Boolean, _
                                    ByVal lineTipConnectionInfoDic As Dictionary(Of SdoShape, SdoLineTipConnectionInfo())) As Boolean

        Dim result As Boolean = False

        ' Only shapes that support copying and are not of type 図面間表示位置同期点 are copied. Later code
        ' relies on this list's order, pairing pastedList(j) with sourcShapeList(j).
        Dim sourcShapeList As New SdoShapeList
        For Each s As SdoShape In sourceAllShapeList
            If s.IsCopySupported Then
                If s.ShapeType <> SdoShapeTypes.図面間表示位置同期点 Then
                    sourcShapeList.Add(s)
                End If
            End If
        Next

        'ディクショナリーコピー
        Dim changedDic As New Dictionary(Of SdoShape, SdoLineTipConnectionInfo())

        Dim addedShapes As New SdoShapeList
        Dim addedLayerList As New List(Of SdoLayer)

        ' Each pass pastes one full copy of the filtered list, and copy i is shifted by offset
        ' times (i + 1). With offset (10, 5) and copyCount 3, the copies land at (10, 5), (20, 10)
        ' and (30, 15) from the originals. A copyCount of 0 adds nothing.
        For i As Integer = 0 To copyCount - 1

            Dim addedLayers As List(Of SdoLayer) = Nothing
            ' AddShapesCopy can create layers and returns them through addedLayers. They are
            ' collected so they can be recorded for undo, or removed if the paste is cancelled.
            Dim pastedList As SdoShapeList = _shapes.AddShapesCopy(sourcShapeList, Nothing, addedLayers)
            If addedLayers IsNot Nothing Then
                addedLayerList.AddRange(addedLayers)
            End If

            'オフセット移動
            'ただし、子以外
            For Each ps As SdoShape In pastedList
                ' Only root shapes are given the offset; child shapes are not moved directly here.
                If ps.ParentShapeKey = -1 Then
                    ps.MoveOffset(offset.X * (i + 1), offset.Y * (i + 1))
                    ps.Refresh()
                End If
            Next
            addedShapes.AddRange(pastedList)

            If lineTipConnectionInfoDic IsNot Nothing Then
                ' The pairing assumes AddShapesCopy returns the copies in the same order as
                ' sourcShapeList. Each copy then receives its source's connection info.
                For j As Integer = 0 To sourcShapeList.Count - 1
                    Dim shp As SdoShape = sourcShapeList(j)
                    If lineTipConnectionInfoDic.ContainsKey(shp) Then
                        changedDic.Add(pastedList(j), lineTipConnectionInfoDic(shp))
                    End If
                Next
            End If

        Next

        If addedShapes.Count > 0 Then

            ' The buffer is created before the adding event so that handlers receive it. It is
            ' stored in _undoBuffers only when the paste is not cancelled.
            Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()

            Dim ca As New SdoOffsetCancelShapesEventArgs(ShapeEventActionTypes.Paste, _
                                                         undoBuffer, _
                                                         offset, _
                                                         addedLayerList, _
                                                         addedShapes, _
                                                         _activeActionArgument)

            OnShapeAdding(ca)

            If Not ca.Cancel Then

                If lineTipConnectionInfoDic IsNot Nothing Then
                    ' The copies' connection info is checked against their new positions, using
                    ' changedDic, which maps each copy to its source's info.
                    UpdateChangedLineTipInfo(ca.ShapeList, changedDic)
                End If

                For Each s As SdoShape In ca.ShapeList
                    ' Add records are made after the event, from ca.ShapeList and ca.LayerList, so
                    ' they match the lists the handlers left in the args.
                    undoBuffer.AddShape(SdoUndoActionTypes.Add, s.Key, False, False)
                Next
                For Each l As SdoLayer In ca.LayerList
                    undoBuffer.AddLayer(SdoUndoActionTypes.Add, l)
                Next
                _undoBuffers.Add(undoBuffer)

                Dim args As New SdoShapesEventArgs(ShapeEventActionTypes.Paste, _
                                                   undoBuffer, _
                                                   ca.ShapeList, _
                                                   _activeActionArgument)

                OnShapeAdded(args)

                ' When copyShapeSelect is set, the pasted shapes replace the current selection.
                If copyShapeSelect Then
                    _selection.Clear()
                    For Each s As SdoShape In args.ShapeList
                        s.Select()
                    Next
                End If

                result = True
            Else
                ' On cancel, only root copies are passed to Remove, and then the layers created
                ' for the paste are removed. No undo buffer is stored.
                For Each os As SdoShape In addedShapes
                    If os.ParentShapeKey = -1 Then
                        _shapes.Remove(os, True)
                    End If
                Next
                For Each l As SdoLayer In addedLayerList
                    _layers.Remove(l.Key)
                Next
            End If
        End If
        ' Redraw and the selection notification run on every path, including when nothing could be
        ' copied.
        Draw()
        OnShapeSelected(EventArgs.Empty)

        Return result


    End Function

    ''' <summary>
    ''' シェイプの移動
    ''' </summary>
    ''' <param name="targetShapeList">対象シェイプリスト</param>
    ''' <param name="offset">オフセット</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveShapes(ByVal targetShapeList As SdoShapeList, _
                                    ByVal offset As SdoPoint) As Boolean

        ' Delegates with no connection info, so UpdateChangedLineTipInfo is skipped; existing
        ' connections are still followed by MoveLineTipInfo.
        Return MoveShapes(targetShapeList, offset, Nothing)

    End Function

    ''' <summary>
    ''' シェイプの移動
    ''' </summary>
    ''' <param name="targetShapeList">対象シェイプリスト</param>
    ''' <param name="offset">オフセット</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MoveShapes(ByVal targetShapeList As SdoShapeList, _
                                    ByVal offset As SdoPoint, _
                                    ByVal lineTipConnectionInfoDic As Dictionary(Of SdoShape, SdoLineTipConnectionInfo())) As Boolean

        ' The move runs as two halves that share this buffer. The first moves the shapes and
        ' raises the moving event; the second either confirms the move or rolls it back.
        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()

        Dim eventArgs As SdoOffsetCancelShapesEventArgs = MoveShapesMoing(targetShapeList, offset, undoBuffer)

        Dim result As Boolean = MoveShapesMoved(eventArgs, undoBuffer, lineTipConnectionInfoDic)

        ' A move that recorded nothing leaves no undo step.
        If result AndAlso undoBuffer.Count <> 0 Then
            _undoBuffers.Add(undoBuffer)
        End If

        Draw()
        OnShapeSelected(EventArgs.Empty)

        Return result

    End Function

    ''' <summary>
    ''' Shapes are moved before OnShapeMoving is raised, so handlers see the new positions and can
    ''' set Cancel. The returned args are passed to MoveShapesMoved.
    ''' </summary>
    Friend Function MoveShapesMoing(ByVal targetShapeList As SdoShapeList, _
                                    ByVal offset As SdoPoint, _
                                    ByVal undoBuffer As SdoUndoBuffer) As SdoOffsetCancelShapesEventArgs


        For Each orgShape As SdoShape In targetShapeList
            Dim isRoot As Boolean = True
            ' A shape is skipped when the top-most shape of its group is also in the list, so each
            ' group is offset once, through its root. For example, a list holding a group root and
            ' one of its children moves only the root.
            If orgShape.ParentShapeKey <> -1 Then
                '親鞘が存在する
                If targetShapeList.Contains(orgShape.TopMost()) Then
                    '自身の親鞘が対象リストとしてみつかれば移動対象としては親だけでよい
                    isRoot = False
                End If
            End If

            If isRoot Then
                ' The Edit snapshot is taken before MoveOffset; MoveShapesMoved restores from it
                ' on cancel.
                undoBuffer.AddShape(SdoUndoActionTypes.Edit, orgShape.Key, True, False)
                orgShape.MoveOffset(offset.X, offset.Y)
                orgShape.Refresh()
            End If
        Next

        ' The event receives a new list built from every target, including the children skipped
        ' above.
        Dim shapes As New SdoShapeList(targetShapeList)

        Dim ea As New SdoOffsetCancelShapesEventArgs(ShapeEventActionTypes.Move, _
                                                     undoBuffer, _
                                                     offset, _
                                                     shapes, _
                                                     _activeActionArgument)
        OnShapeMoving(ea)

        Return ea

    End Function


    ''' <summary>
    ''' Completes a move started by MoveShapesMoing and returns True unless the moving event was
    ''' cancelled.
    ''' </summary>
    Friend Function MoveShapesMoved(ByVal eventArgs As SdoOffsetCancelShapesEventArgs, _
                                    ByVal undoBuffer As SdoUndoBuffer, _
                                    ByVal lineTipConnectionInfoDic As Dictionary(Of SdoShape, SdoLineTipConnectionInfo())) As Boolean

        Dim result As Boolean = False

        If Not eventArgs.Cancel Then

            If lineTipConnectionInfoDic IsNot Nothing Then
                ' New connections from the dictionary are applied to the moved shapes before the
                ' connected lines are dragged along.
                UpdateChangedLineTipInfo(eventArgs.ShapeList, lineTipConnectionInfoDic)
            End If

            ' Lines whose connected ends must follow the moved shapes are adjusted, and their
            ' prior state goes into the same buffer, so one undo step covers both.
            MoveLineTipInfo(undoBuffer)

            'Moveに関しては 引数の targetShapeList が移動後の状態を示しているものとする

            OnShapeMoved(New SdoShapesEventArgs(ShapeEventActionTypes.Move, _
                                                undoBuffer, _
                                                eventArgs.ShapeList, _
                                                _activeActionArgument))
            result = True

        Else
            '処理をキャンセル
            For Each undo As SdoUndoBufferItem In undoBuffer
                ' Cancel path: each snapshot is rebuilt and imported into the live shape with the
                ' same key, restoring the pre-move geometry and tag. At this point the buffer
                ' holds only the move snapshots, because MoveLineTipInfo has not run.
                Dim s As SdoShape = SdoShape.FromSerializeData(undo.ShapeSerializeDatas)
                If _shapes.Contains(s.Key) Then
                    _shapes(s.Key).Import(s)
                    _shapes(s.Key).Tag = undo.ShapeTag
                    _shapes(s.Key).Refresh()
                End If
            Next
        End If

        Return result

    End Function

    ''' <summary>
    ''' For each shape, an existing start or end connection is dropped when its target is not found
    ''' or the first/last vertex no longer sits on the connected location. Then each candidate from
    ''' the dictionary is attached to whichever end sits on its location.
    ''' </summary>
    Friend Sub UpdateChangedLineTipInfo(ByVal changedShapeList As IEnumerable(Of SdoShape), _
                                        ByVal lineTipConnectionInfoDic As Dictionary(Of SdoShape, SdoLineTipConnectionInfo()))
        'LineTipInfoをリセット
        For Each s As SdoShape In changedShapeList
            Dim isChanged As Boolean = False
            ' The start connection is checked against vertex 0 and the end connection against the
            ' last vertex.
            If s.LineStartTipConnectionInfo IsNot Nothing Then
                Dim cti As SdoLineTipConnectionInfo = s.LineStartTipConnectionInfo
                Dim isFound As Boolean = False
                Dim connectedLocation As SdoPoint = cti.GetConnectedLocation(_shapes, isFound)
                If Not isFound OrElse _
                    Not s.Vertexes.Item(0).Identical(connectedLocation) Then
                    s.LineStartTipConnectionInfo = Nothing
                    isChanged = True
                End If
            End If
            If s.LineEndTipConnectionInfo IsNot Nothing Then
                Dim cti As SdoLineTipConnectionInfo = s.LineEndTipConnectionInfo
                Dim isFound As Boolean = False
                Dim connectedLocation As SdoPoint = cti.GetConnectedLocation(_shapes, isFound)
                If Not isFound OrElse _
                    Not s.Vertexes.Item(s.Vertexes.Count - 1).Identical(connectedLocation) Then
                    s.LineEndTipConnectionInfo = Nothing
                    isChanged = True
                End If
            End If

            '変更後の情報
            If lineTipConnectionInfoDic.ContainsKey(s) Then
                '変更後状態の設定
                For Each cti As SdoLineTipConnectionInfo In lineTipConnectionInfoDic(s)
                    ' A candidate whose location cannot be found is ignored, which leaves that end
                    ' disconnected if the reset above cleared it.
                    Dim isFound As Boolean = False
                    Dim connectedLocation As SdoPoint = cti.GetConnectedLocation(_shapes, isFound)
                    '"移動後にみつかった"、"接続が外れる動作ではない"
                    If isFound Then
                        ' The start and end tests run independently, so one candidate sets both
                        ' ends when the first and last vertices both sit on its location.
                        If s.Vertexes.Item(0).Identical(connectedLocation) Then
                            '始点
                            If s.LineStartTipConnectionInfo Is Nothing Then
                                ' A new info object is built from cti when the end has none;
                                ' otherwise cti is imported into the existing object.
                                s.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(cti)
                            Else
                                s.LineStartTipConnectionInfo.Import(cti)
                            End If
                            isChanged = True
                        End If
                        If s.Vertexes.Item(s.Vertexes.Count - 1).Identical(connectedLocation) Then
                            '終点
                            If s.LineEndTipConnectionInfo Is Nothing Then
                                s.LineEndTipConnectionInfo = New SdoLineTipConnectionInfo(cti)
                            Else
                                s.LineEndTipConnectionInfo.Import(cti)
                            End If
                            isChanged = True
                        End If
                    End If
                Next
            End If

            ' Only shapes whose connection state changed are refreshed.
            If isChanged Then
                s.Refresh()
            End If

        Next

    End Sub

    '変更されたコネクトをしている図形を再登録
    Friend Function MoveLineTipInfo(ByVal undoBuffer As SdoUndoBuffer) As SdoShapeList

        ' Scans every key in LineTipConnectionInfoShapeKeys. For each line still present, a
        ' connected end whose target is found is moved to the target's current location if it
        ' differs, and an end whose target is gone loses its connection. Returns the lines that
        ' changed, after refreshing them.
        Dim result As New SdoShapeList

        '線の始終端情報から
        For Each s As Integer In Me._shapes.LineTipConnectionInfoShapeKeys
            If Me._shapes.Contains(s) Then
                Dim line As SdoShape = Me._shapes(s)
                Dim updated As Boolean = False
                'Verion1.1以降の始点と終点を持っているタイプの図形の場合
                Dim tipInfos As SdoLineTipConnectionInfo() = New SdoLineTipConnectionInfo() {line.LineStartTipConnectionInfo, _
                                                                                           line.LineEndTipConnectionInfo}
                ' Index 0 is the start tip and index 1 is the end tip. The index selects both the
                ' vertex (first or last) and which property is cleared.
                For i As Integer = 0 To tipInfos.Length - 1
                    Dim cti As SdoLineTipConnectionInfo = tipInfos(i)
                    If cti IsNot Nothing Then
                        Dim isFound As Boolean = False
                        Dim connectedLiocation As SdoPoint = cti.GetConnectedLocation(Me._shapes, isFound)
                        If isFound Then
                            ' For a line with 4 vertices, i = 1 targets vertex 3.
                            Dim targetIndex As Integer = If(i = 0, 0, line.Vertexes.Count - 1)
                            If Not line.Vertexes.Item(targetIndex).Identical(connectedLiocation) Then
                                ' The snapshot is taken once per line, before its first change, so
                                ' it holds the state from before either end was touched. When
                                ' undoBuffer is Nothing, no record is made.
                                If Not updated Then
                                    If undoBuffer IsNot Nothing Then
                                        undoBuffer.AddShape(SdoUndoActionTypes.Edit, line.Key, False, False)
                                    End If
                                    updated = True
                                End If
                                line.MoveVertexePoint(targetIndex, connectedLiocation)
                            End If
                        Else
                            If Not updated Then
                                If undoBuffer IsNot Nothing Then
                                    undoBuffer.AddShape(SdoUndoActionTypes.Edit, line.Key, False, False)
                                End If
                                updated = True
                            End If
                            If i = 0 Then
                                line.LineStartTipConnectionInfo = Nothing
                            Else
                                line.LineEndTipConnectionInfo = Nothing
                            End If
                        End If
                    End If
                Next

                '結果登録
                If updated Then
                    result.Add(line)
                End If

            End If
        Next

        '再描画
        For Each s As SdoShape In result
            ' Refresh runs after all lines are adjusted, once per changed line.
            s.Refresh()
        Next

        Return result

    End Function

    ''' <summary>
    ''' 編集ハンドルの移動(前回の続き)
    ''' </summary>
    ''' <param name="targetShape">対象シェイプ</param>
    ''' <param name="editHandle">編集ハンドル</param>
    ''' <param name="offsetX">オフセットX</param>
    ''' <param name="offsetY">オフセットY</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MoveShapeEditHandle(ByVal targetShape As SdoShape, _
                                        ByVal editHandle As SdoShapeEditHandle, _
                                        ByVal offsetX As Double, _
                                        ByVal offsetY As Double, _
                                        ByVal functionPointFoundInfo As SdoLineTipConnectionInfo) As Boolean

        ' Moves one edit handle by the offset and records a snapshot first. For the start or end
        ' handle of a line-type shape, it sets that end's connection from functionPointFoundInfo,
        ' where Nothing disconnects the end.
        Dim result As Boolean = False

        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()

        ' The args are built before the handle moves, and the same buffer is passed to the
        ' handlers.
        Dim e As New SdoCancelShapeEditHandleEventArgs(undoBuffer, targetShape, editHandle, offsetX, offsetY, targetShape.Pin, _activeActionArgument)

        ' The snapshot comes before MoveHandleOffset so the cancel path can restore the shape.
        undoBuffer.AddShape(SdoUndoActionTypes.Edit, targetShape.Key, True, False)

        targetShape.MoveHandleOffset(editHandle, offsetX, offsetY)

        ' Connection info is only touched for line-type shapes and only for the start or end
        ' handle; other handles keep their connections.
        If SdoLineTipConnectionInfo.IsLineTypeShape(targetShape) Then
            If editHandle.HandleType = SdoShapeEditHandleTypes.始点 Then
                If functionPointFoundInfo Is Nothing Then
                    targetShape.LineStartTipConnectionInfo = Nothing
                Else
                    targetShape.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(functionPointFoundInfo)
                End If
            ElseIf editHandle.HandleType = SdoShapeEditHandleTypes.終点 Then
                If functionPointFoundInfo Is Nothing Then
                    targetShape.LineEndTipConnectionInfo = Nothing
                Else
                    targetShape.LineEndTipConnectionInfo = New SdoLineTipConnectionInfo(functionPointFoundInfo)
                End If
            End If
        End If
        targetShape.Refresh()

        OnShapeEditHandleMoving(e)

        ' After the handlers have run, an arc whose radius has fallen below
        ' SdoConstants.MinValueRadius is cancelled whatever the handlers decided, so a drag that
        ' is too small is rolled back.
        If targetShape.ShapeType = SdoShapeTypes.円弧 Then
            Dim arc As SdoArcShape = CType(targetShape, SdoArcShape)
            If arc.Radius < SdoConstants.MinValueRadius Then
                e.Cancel = True
            End If
        End If

        If Not e.Cancel Then
            _undoBuffers.Add(undoBuffer)

            OnShapeEditHandleMoved(New SdoShapeEditHandleEventArgs(targetShape, editHandle, offsetX, offsetY, _activeActionArgument))
            result = True
        Else
            '変更をキャンセル
            For Each undo As SdoUndoBufferItem In undoBuffer
                ' Rollback imports each snapshot into the shape with the same key and refreshes
                ' it; the buffer is not stored.
                Dim s As SdoShape = SdoShape.FromSerializeData(undo.ShapeSerializeDatas)
                _shapes(s.Key).Import(s)
                _shapes(s.Key).Refresh()
            Next

        End If

        Draw()
        OnShapeSelected(EventArgs.Empty)

        Return result

    End Function

    ''' <summary>
    ''' 平行コピーを行う
    ''' </summary>
    ''' <param name="args">平行コピーオプション</param>
    ''' <returns>成否</returns>
    ''' <remarks></remarks>
    Public Function CopyParallel(ByVal args As SdoParallelCopyArgs, _
                                ByVal copyShapeSelect As Boolean) As Boolean

        Dim result As Boolean = False

        ' Acts on every selected shape, and args.GetOffset receives their combined range
        ' rectangle. A CopyCount of 0 turns the operation into a move by that offset; otherwise
        ' CopyCount copies are placed at successive multiples of it.
        Dim targets As SdoShapeList = _selection.GetAllSelectedShapeList()

        Dim offset As SdoPoint = args.GetOffset(targets.GetRangeRect())

        If args.CopyCount = 0 Then
            result = MoveShapes(targets, offset)
        Else
            result = CopyShapes(targets, offset, args.CopyCount, copyShapeSelect)
        End If

        Return result

    End Function

    ''' <summary>
    ''' Joins two selected open polylines at a corner. From each one, the segment from vertex 1 back
    ''' to vertex 0 is taken; if the two segments already meet at a tip, nothing changes, otherwise
    ''' one endpoint of each is moved onto their real or extended intersection.
    ''' </summary>
    Public Function MoldingCorner() As Boolean

        Dim result As Boolean = False

        Dim targetList As SdoShapeList = _selection.GetShapeListOfLineEdit()

        ' Exactly two shapes are required; any other count ends in the warning.
        If targetList.Count = 2 Then
            '各図形ごとの移動可能線分リスト
            Dim lineList As New List(Of List(Of SdoLine))
            For Each s As SdoShape In targetList
                Dim tempLineList As New List(Of SdoLine)
                Select Case s.ShapeType
                    Case SdoShapeTypes.線分
                        ' Only 線分 shapes that have at least two vertices and are not closed
                        ' contribute a segment. The first shape that contributes nothing ends the
                        ' loop, leaving lineList short of two.
                        If s.Vertexes.Count >= 2 Then
                            If Not s.Closed Then
                                ' P1 is vertex 1 and P2 is vertex 0. Each list holds this one
                                ' segment, so i and j are both 0 in the loops below.
                                tempLineList.Add(New SdoLine(s.Vertexes.Item(1), s.Vertexes.Item(0)))
                            End If
                        End If
                    Case Else
                End Select

                If tempLineList.Count <> 0 Then
                    lineList.Add(tempLineList)
                Else
                    Exit For
                End If
            Next

            If lineList.Count = 2 Then

                Dim lineList1 As List(Of SdoLine) = lineList(0)
                Dim lineList2 As List(Of SdoLine) = lineList(1)

                'フルチェック
                For i As Integer = 0 To lineList1.Count - 1
                    Dim p11 As SdoPoint = lineList1(i).P1
                    Dim p12 As SdoPoint = lineList1(i).P2

                    For j As Integer = 0 To lineList2.Count - 1
                        Dim p21 As SdoPoint = lineList2(j).P1
                        Dim p22 As SdoPoint = lineList2(j).P2

                        ' Tips that already meet count as success, with no edit and no undo
                        ' record.
                        If SdoTools.LineTipOnLineTip(p11, p12, p21, p22) Then
                            result = True
                        ElseIf Not SdoTools.LineOverlap(p11, p12, p21, p22) Then
                            Dim intersect As New SdoPoint
                            ' Overlapping segments get no intersection attempt. Otherwise the true
                            ' intersection is tried first, then the intersection of the extended
                            ' lines.
                            If SdoTools.GetLineIntersectPoint(p11, p12, p21, p22, intersect) OrElse _
                                SdoTools.GetLineVirtualIntersectPoint(p11, p12, p21, p22, intersect) Then

                                ' Both shapes are recorded in one buffer before any vertex
                                ' changes, so a single undo step reverts the corner.
                                Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()
                                undoBuffer.AddShape(SdoUndoActionTypes.Edit, targetList(0).Key, True, False)
                                undoBuffer.AddShape(SdoUndoActionTypes.Edit, targetList(1).Key, True, False)
                                _undoBuffers.Add(undoBuffer)

                                '始端が残る方を変更
                                If SdoTools.GetPointDistance(p11, intersect) < SdoTools.GetPointDistance(p12, intersect) Then
                                    ' The segment end nearer the intersection is moved onto it.
                                    ' With i = 0, if P1 (vertex 1) is nearer, vertex 1 is
                                    ' replaced, otherwise vertex 0. Example: P1 at (0, 0), P2 at
                                    ' (10, 0) and an intersection at (-3, 0) give distances 3 and
                                    ' 13, so vertex 1 becomes (-3, 0).
                                    targetList(0).Vertexes.Item(If(i = 0, 1, targetList(0).Vertexes.Count - 2)) = intersect
                                Else
                                    targetList(0).Vertexes.Item(If(i = 0, 0, targetList(0).Vertexes.Count - 1)) = intersect
                                End If
                                targetList(0).Refresh()

                                If SdoTools.GetPointDistance(p21, intersect) < SdoTools.GetPointDistance(p22, intersect) Then
                                    targetList(1).Vertexes.Item(If(j = 0, 1, targetList(1).Vertexes.Count - 2)) = intersect
                                Else
                                    targetList(1).Vertexes.Item(If(j = 0, 0, targetList(1).Vertexes.Count - 1)) = intersect
                                End If
                                targetList(1).Refresh()

                                result = True
                            End If
                        End If
                        ' Both loops stop at the first success.
                        If result Then
                            Exit For
                        End If
                    Next
                    If result Then
                        Exit For
                    End If
                Next
            End If
        End If

        If result Then
            Draw()
            OnShapeSelected(EventArgs.Empty)
        Else
            ' On failure, a warning is shown with Application.ProductName as its caption, and
            ' nothing is redrawn.
            MessageBox.Show("コーナー成形はできませんでした。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Return result

    End Function

End Class
