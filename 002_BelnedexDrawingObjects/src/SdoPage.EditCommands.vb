' Implements the page's editing commands: availability checks, clipboard copy and paste, delete,
' grouping and ungrouping, rectangle and full selection, rotation and flips, and undo. Most
' commands that change the page follow one sequence. They create a buffer from _undoBuffers and
' raise a cancellable "-ing" event. If it is not cancelled, they record Add, Edit or Delete
' entries, push the buffer, raise the matching "-ed" event, redraw and raise ShapeSelected. Paste
' only arms a paste action through SetPasteAction; ActionMouseUpPaste later places copies at the
' mouse position through PasteActionSub. Undo replays the active buffer backwards, restores
' stacking order and steps the buffer list back.
Imports System.Windows.Forms

Partial Public NotInheritable Class SdoPage
    Implements IDisposable

#Region "ページドキュメント用フィールド"

#End Region

    ''' <summary>
    ''' Places a pasteShapesCountX by pasteShapesCountY grid of copies of sourceShapeList and
    ''' appends every new layer and shape to the caller's pasteLayerList and pasteShapeList. It then
    ''' raises ShapeAdding once for the whole grid. When accepted it records Add entries in
    ''' undoBuffer and returns the event args; when cancelled it removes every copy and returns
    ''' Nothing. A count of 0 or less on either axis makes no copies, but the event is still raised.
    ''' </summary>
    Public Function PasteActionSub(ByVal sourceShapeList As SdoShapeList, _
                                   ByVal baseOffset As SdoPoint, _
                                   ByVal pasteShapesCountX As Integer, _
                                   ByVal pasteShapesCountY As Integer, _
                                   ByVal pasteShapesStepX As Double, _
                                   ByVal pasteShapesStepY As Double, _
                                   ByVal undoBuffer As SdoUndoBuffer, _
                                   ByVal argument As Object, _
                                   ByVal pasteLayerList As List(Of SdoLayer), _
                                   ByVal pasteShapeList As SdoShapeList) As SdoCancelShapesEventArgs

        'ペースト処理
        For y As Integer = 0 To pasteShapesCountY - 1
            ' Each pass makes one complete copy of the source list for grid cell (x, y).
            For x As Integer = 0 To pasteShapesCountX - 1
                'レイヤーを取り込む
                Dim layerList As List(Of SdoLayer) = Nothing
                'オブジェクトリストをコピー
                Dim copylist As SdoShapeList = _
                    Me._shapes.AddShapesCopy(sourceShapeList, Nothing, layerList)
                '座標を合わせる
                For Each sdoShape As SdoShape In copylist
                    ' Only top-level copies (ParentShapeKey -1) are offset and refreshed here;
                    ' copied child shapes are not moved directly in this loop.
                    If sdoShape.ParentShapeKey = -1 Then
                        ' Cell offset = baseOffset + step × index. For example, with baseOffset
                        ' (70, 70), steps (10, 5), x = 2 and y = 1, the copy moves by (90, 75).
                        sdoShape.MoveOffset(baseOffset.X + (pasteShapesStepX * x), _
                                            baseOffset.Y + (pasteShapesStepY * y))
                        sdoShape.Refresh() '再描画
                    End If
                Next
                ' The caller's lists accumulate across all cells, so the cancel branch below can
                ' roll back the whole grid, not just the last copy.
                pasteLayerList.AddRange(layerList)
                pasteShapeList.AddRange(copylist)
            Next
        Next

        'イベントを起動
        Dim cancel As New SdoCancelShapesEventArgs( _
                                ShapeEventActionTypes.Paste, _
                                undoBuffer, _
                                pasteLayerList, _
                                pasteShapeList, _
                                argument)
        ' Handlers see the combined lists of all copies and may set Cancel.
        Me.OnShapeAdding(cancel)

        ' Undo entries are taken from the event's lists, while the rollback below walks the
        ' caller's lists, which hold everything this call created.
        If cancel.Cancel = False Then
            For Each sdoLayer As SdoLayer In cancel.LayerList
                undoBuffer.AddLayer(SdoUndoActionTypes.Add, sdoLayer)
            Next
            For Each gropuShape As SdoShape In cancel.ShapeList
                ' Shapes are recorded only as Add entries, so undoing this paste removes them
                ' again.
                undoBuffer.AddShape(SdoUndoActionTypes.Add, gropuShape.Key, False, False)
            Next
        Else
            For Each sdoLayer As SdoLayer In pasteLayerList
                Me._layers.Remove(sdoLayer.Key)
            Next
            For Each gropuShape As SdoShape In pasteShapeList
                Me._shapes.Remove(gropuShape.Key, True)
            Next
            '中止された場合Nothing
            cancel = Nothing
        End If

        ' A Nothing result tells ActionMouseUpPaste not to push the undo buffer or raise
        ' ShapeAdded.
        Return cancel
    End Function

    ''' <summary>
    ''' １つ以上の図形が選択されているか調べます。
    ''' </summary>
    ''' <returns>選択されている場合True</returns>
    Public Function IsSelected() As Boolean
        Return (_selection.Count > 0)
    End Function

    ''' <summary>
    ''' アンドゥ可能か調べます。
    ''' </summary>
    ''' <returns>アンドゥ可能な場合True</returns>
    Public Function CanUndo() As Boolean
        Return _undoBuffers.CanUndo
    End Function

    ''' <summary>
    ''' リドゥ可能か調べます。
    ''' </summary>
    ''' <returns>リドゥ可能な場合True</returns>
    Public Function CanRedo() As Boolean
        Return _undoBuffers.CanRado
    End Function

    ''' <summary>
    ''' コピー可能か調べます。
    ''' </summary>
    ''' <returns>コピー可能な場合True</returns>
    Public Function CanCopy() As Boolean
        ' Copying needs both the AllowShapeCopy switch and at least one selected shape.
        If Me.AllowShapeCopy = True Then
            Return Me.IsSelected
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' 削除可能か調べます。
    ''' </summary>
    ''' <returns>削除可能な場合True</returns>
    Public Function CanDelete() As Boolean
        ' Same rule as CanCopy, but gated by AllowShapeDelete.
        If Me.AllowShapeDelete = True Then
            Return Me.IsSelected
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' ペースト可能か調べます。
    ''' </summary>
    ''' <returns>ペースト可能な場合True</returns>
    Public Function CanPaste() As Boolean
        If Me.AllowShapePaste = True Then
            ' Checks only that the clipboard holds SdoPage data. Paste still discards empty pages
            ' and pages from another application ID, so this can return True when Paste ends up
            ' doing nothing.
            Return SdoClipboard.Contains(GetType(SdoPage))
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' グルーピング可能か調べます。
    ''' </summary>
    ''' <returns>グルーピング可能な場合True</returns>
    Public Function CanGroup() As Boolean
        Return _selection.IsParentShapeOneOrMore()
    End Function

    ''' <summary>
    ''' グループ解除可能か調べます。
    ''' </summary>
    ''' <returns>グループ解除可能な場合True</returns>
    Public Function CanUnGroup() As Boolean
        ' True as soon as any selected shape has the グループ type. UnGroup also requires the group to
        ' be top-level and not GroupLocked, so it may still ungroup nothing.
        Dim result As Boolean = False
        For Each parentShape As SdoShape In _selection
            If parentShape.ShapeType = SdoShapeTypes.グループ Then
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' 選択された図形をコピーします。
    ''' </summary>
    Public Sub Copy()
        ' The clipboard content is a separate SdoPage on the same root, holding copies of the
        ' selected shapes, so later edits to this page do not affect what was copied.
        Dim clipPage As New SdoPage(_root)
        Dim clipShapes As SdoShapeCollection = clipPage.Shapes

        Dim list As SdoShapeList = _selection.GetAllSelectedShapeList()
        Dim text As String
        Dim copyLayers As List(Of SdoLayer) = Nothing
        clipShapes.AddShapesCopy(list, Nothing, copyLayers)

        ' Plain text goes to the clipboard only when the copied shapes contain exactly one
        ' SdoTextShape. One text shape gives its Text; a second one resets text to Nothing and
        ' ends the scan.
        text = Nothing
        For Each shape As SdoShape In clipPage.Shapes
            Dim textShape As SdoTextShape = TryCast(shape, SdoTextShape)
            If textShape IsNot Nothing Then
                If text Is Nothing Then
                    text = textShape.Text
                Else
                    text = Nothing
                    Exit For
                End If
            End If
        Next

        ' With an empty selection nothing is copied, so the clipboard keeps its previous content.
        If clipPage.Shapes.Count > 0 Then
            SdoClipboard.SetData(text, clipPage)
        End If

    End Sub
    ''' <summary>
    ''' 貼り付けます。
    ''' </summary>
    ''' <returns>True=貼り付け完了、False=中断</returns>
    Public Function Paste() As Boolean
        ' Plain paste, with both extension flags False.
        Return Paste(False, False)
    End Function
    ''' <summary>
    ''' 貼り付けます。
    ''' </summary>
    ''' <returns>True=貼り付け完了、False=中断</returns>
    Public Function Paste(ByVal extensionOperationX As Boolean, ByVal extensionOperationY As Boolean) As Boolean
        Dim clipObj As SdoPage = Nothing
        Try
            ' Any failure reading the clipboard leaves clipObj as Nothing, so Paste returns False
            ' instead of throwing.
            clipObj = SdoClipboard.GetData(Of SdoPage)()
        Catch ex As Exception
        End Try

        'クリップボードに別アプリケーションでコピーされた図形が格納されていた場合は処理を中断。
        If (clipObj IsNot Nothing) AndAlso _
                (((clipObj.Shapes.Count <= 0) OrElse _
                (_root.IsOtherAppShapePaste = False) AndAlso (clipObj._applicationID <> Me._applicationID))) Then
            ' The clipboard page is dropped when it holds no shapes, or when it came from another
            ' application ID while _root.IsOtherAppShapePaste is False. AndAlso binds tighter than
            ' OrElse, so the ID test applies only in the second case.
            clipObj.Dispose()
            clipObj = Nothing
        End If

        'クリップボードの内容をペーストする。
        If clipObj IsNot Nothing Then
            Dim clipLayers As SdoLayerCollection = Nothing
            Dim clipShapes As SdoShapeCollection = Nothing
            If clipObj IsNot Nothing Then
                clipLayers = clipObj.Layers
                clipShapes = clipObj.Shapes

                clipShapes.Page = clipObj
            End If

            If (clipLayers IsNot Nothing) AndAlso (clipShapes IsNot Nothing) Then
                ' The number of top-level shapes decides the anchor point that will follow the
                ' mouse when the paste is placed.
                Dim parentShapeCount As Integer = 0
                For Each shape As SdoShape In clipShapes
                    If shape.ParentShapeKey = -1 Then
                        parentShapeCount += 1
                    End If
                Next

                ' A page holds at most one 図面間表示位置同期点. Pasting a lone one onto a page that already
                ' has one shows an error and arms no paste. Paste still returns True here, because
                ' clipObj is not Nothing.
                If (parentShapeCount = 1) AndAlso _
                        (clipShapes.First.TopMost.ShapeType = SdoShapeTypes.図面間表示位置同期点) AndAlso _
                        (Me._shapes.IsStartingPoint) Then
                    MessageBox.Show("2つ以上の図面間表示位置同期点は設定できません。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    Dim pastePin As New SdoPoint
                    If parentShapeCount > 1 Then
                        '複数の場合は図枠範囲の中央となる
                        Dim rect As SdoRectRegion = clipShapes.GetAllRangeRect
                        ' With several top-level shapes the anchor is the centre of their combined
                        ' range. For example, X1 = 10, X2 = 50, Y1 = 0 and Y2 = 20 give (30, 10).
                        pastePin = New SdoPoint((rect.X2 + rect.X1) / 2, (rect.Y2 + rect.Y1) / 2)
                    Else
                        ' With a single top-level shape the anchor is its top-most shape's Pin.
                        ' For a 円弧 it is the centre of the rectangle from its WorkDatas.
                        pastePin = clipShapes.First.TopMost.Pin
                        Dim s As SdoShape = clipShapes.First.TopMost
                        If s.ShapeType = SdoShapeTypes.円弧 Then
                            pastePin = s.WorkDatas.GetRectRegion.Center
                        End If
                    End If
                    'ペースト方法を設定
                    SetPasteAction(clipShapes, pastePin, extensionOperationX, extensionOperationY)
                End If
            End If
        End If
        ' True means a usable clipboard page was found, not that shapes were placed. Placement
        ' happens later in ActionMouseUpPaste.
        Return (clipObj IsNot Nothing)
    End Function

    ''' <summary>
    ''' アクションの実行をUndoBufferに展開します
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ActionMouseUpPaste(ByVal e As MouseEventArgs)
        ' Runs only when no shape was captured at mouse-down and a paste action is armed, meaning
        ' _activeActionShapes is not empty.
        If (_mouseDownShape Is Nothing) AndAlso (_activeActionShapes.Count > 0) Then
            'カーソルを待機カーソルにセット
            Dim cursor As Cursor = _windowPictureBox.Cursor
            ' The previous cursor is saved so it can be put back after drawing, whether or not the
            ' paste was cancelled.
            _windowPictureBox.Cursor = Cursors.WaitCursor

            Dim baseOutlineCenterShape As SdoShape = Nothing
            ' These lists receive every layer and shape that PasteActionSub creates. The shape
            ' list is then reported in ShapeAdded.
            Dim outlineCenterPinLayers As List(Of SdoLayer) = New List(Of SdoLayer)
            Dim outlineCenterPinShapes As SdoShapeList = New SdoShapeList
            Dim copyTargetStartPointExists As Boolean = _shapes.IsStartingPoint

            Dim startPointCheckedShapes As SdoShapeList = New SdoShapeList
            For Each s As SdoShape In _activeActionShapes
                Dim startPointCheck As Boolean = True
                ' A source shape is left out when it is, or contains among its children, a
                ' 図面間表示位置同期点 while the page already has one. This keeps the one-per-page rule that
                ' Paste enforces for a single shape.
                If (s.ShapeType = SdoShapeTypes.図面間表示位置同期点) AndAlso (_shapes.IsStartingPoint) Then
                    startPointCheck = False
                Else
                    For Each cs As SdoShape In s.GetAllChildShapeList
                        If (cs.ShapeType = SdoShapeTypes.図面間表示位置同期点) AndAlso (_shapes.IsStartingPoint) Then
                            startPointCheck = False
                            Exit For
                        End If
                    Next
                End If
                If startPointCheck Then
                    startPointCheckedShapes.Add(s)
                End If
            Next

            Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
            ' The offset moves the anchor onto the mouse-down point. For example, a mouse at (100,
            ' 80) and an anchor at (30, 10) give (70, 70).
            Dim baseOffset As New SdoPoint(_actionMouseDownLocation.X - _pasteShapesPin.X, _
                                           _actionMouseDownLocation.Y - _pasteShapesPin.Y)
            'ペーストオブジェクトのアクションを定義します
            Dim cancel As SdoCancelShapesEventArgs = _
                PasteActionSub(startPointCheckedShapes, _
                               baseOffset, _
                               _pasteShapesCountX, _
                               _pasteShapesCountY, _
                               _pasteShapesStepX, _
                               _pasteShapesStepY, _
                               undoBuffer, _
                               _activeActionArgument, _
                               outlineCenterPinLayers, _
                               outlineCenterPinShapes)
            ' The buffer is pushed and ShapeAdded raised only when the paste was not cancelled.
            ' The page is redrawn in either case.
            If cancel IsNot Nothing Then
                _undoBuffers.Add(undoBuffer)
                OnShapeAdded(New SdoShapesEventArgs( _
                                ShapeEventActionTypes.Paste, _
                                undoBuffer, _
                                outlineCenterPinShapes, _
                                _activeActionArgument))
            End If

            '描画する
            Draw()

            '元に戻す
            _windowPictureBox.Cursor = cursor
        End If
    End Sub


    ''' <summary>
    ''' 選択された図形を削除します。
    ''' </summary>
    Public Sub Delete()
        ' The selection is mapped to top-most shapes without duplicates, so selecting a child
        ' deletes its whole top-level hierarchy, and two members of one group give a single entry.
        Dim deleteShapeList As New SdoShapeList
        '削除する図形を階層の上位図形から取得
        For index As Integer = _selection.Count - 1 To 0 Step -1
            Dim selShape As SdoShape = _selection(index).TopMost
            If deleteShapeList.Contains(selShape) = False Then
                deleteShapeList.Add(selShape)
            End If
        Next

        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
        'オブジェクトを削除する
        Dim cancel As SdoCancelShapesEventArgs = DeleteSub(deleteShapeList, undoBuffer)
        ' A cancelled deletion leaves the undo buffer unpushed and the selection and drawing
        ' unchanged.
        If cancel IsNot Nothing Then
            _undoBuffers.Add(undoBuffer)

            OnShapeDeleted(New SdoShapesEventArgs(ShapeEventActionTypes.Delete, undoBuffer, cancel.ShapeList, Nothing))

            '描画する
            Draw()

            '選択の終了
            OnShapeSelected(EventArgs.Empty)
        End If
    End Sub


    ''' <summary>
    ''' 指定された図形を削除します。
    ''' </summary>
    ''' <param name="deleteShapeList">削除する図形リスト</param>
    ''' <param name="undoBuffer">アンドゥバッファー</param>
    ''' <returns>処理結果。削除されなかった場合はNothing。</returns>
    Public Function DeleteSub(ByVal deleteShapeList As SdoShapeList, ByVal undoBuffer As SdoUndoBuffer) As SdoCancelShapesEventArgs
        ' Raises ShapeDeleting for deleteShapeList. If not cancelled, it records a Delete entry
        ' for each shape still on the page, removes those shapes, updates line-tip information and
        ' clears the selection. It returns the event args, or Nothing when cancelled.
        Dim pRemoveShape As Boolean = False
        Dim cancel As New SdoCancelShapesEventArgs(ShapeEventActionTypes.Delete, _
                                                  undoBuffer, _
                                                  deleteShapeList, _
                                                  Nothing)

        '削除する図形を保存バッファに格納します
        OnShapeDeleting(cancel)

        If cancel.Cancel = False Then
            For Each layer As SdoLayer In cancel.LayerList
                undoBuffer.AddLayer(SdoUndoActionTypes.Delete, layer)
            Next

            'オブジェクトを図枠から除外する
            For Each sdoDelete As SdoShape In cancel.ShapeList
                ' A shape no longer on the page when its turn comes is skipped. The Delete entry
                ' is recorded before Remove, while the shape still exists, because Undo rebuilds
                ' deleted shapes from the data held in that entry.
                If _shapes.Contains(sdoDelete) = True Then
                    undoBuffer.AddShape(SdoUndoActionTypes.Delete, _
                                        sdoDelete.Key, _
                                        True, _
                                        False)

                    _shapes.Remove(sdoDelete.Key, True)
                    pRemoveShape = True
                End If
            Next

            ' MoveLineTipInfo runs only when at least one shape was actually removed, and it
            ' writes into the same undo buffer.
            If pRemoveShape Then
                '行先情報に含むまれている図形であればオブジェクトを省く
                MoveLineTipInfo(undoBuffer)
            End If
            ' Cleared whenever the deletion is not cancelled, even if no listed shape was still on
            ' the page.
            _selection.Clear()
        Else
            cancel = Nothing
        End If

        Return cancel
    End Function

    ''' <summary>
    ''' 選択された図形をグループにします。
    ''' </summary>
    Public Sub SetGroup()
        ' Only top-level selected shapes become members, so children of a selected group stay
        ' inside it. The new group goes on the layer of the first such shape; -1 remains if none
        ' was found.
        Dim parentLayerKey As Integer = -1
        '新規グループに追加する図形コレクション
        Dim groupShapeList As New SdoShapeList
        '対象図形を親レイヤーかつ親図形でフィルタリングし、レイヤーをチェック
        For Each selShape As SdoShape In _selection
            If selShape.ParentShapeKey = -1 Then
                If parentLayerKey = -1 Then
                    parentLayerKey = selShape.LayerKey
                End If
                groupShapeList.Add(selShape)
            End If
        Next

        ' Grouping a single shape that is already a group would only nest it, so the call returns
        ' without change.
        If groupShapeList.Count = 1 Then
            If groupShapeList(0).ShapeType = SdoShapeTypes.グループ Then
                Exit Sub
            End If
        End If

        '新しい図枠形状オブジェクトを作成する
        Dim groupShape As SdoGroupShape = Me._shapes.AddGroup(Nothing, parentLayerKey)
        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()
        Dim cancel As SdoCancelShapesEventArgs = _
            New SdoCancelShapesEventArgs( _
                ShapeEventActionTypes.Group, _
                undoBuffer, _
                groupShape, _
                _activeActionArgument)

        Me.OnShapeAdding(cancel)

        If cancel.Cancel = False Then
            For Each layer As SdoLayer In cancel.LayerList
                undoBuffer.AddLayer(SdoUndoActionTypes.Add, layer)
            Next
            For Each shape As SdoShape In cancel.ShapeList
                undoBuffer.AddShape(SdoUndoActionTypes.Add, shape.Key, False, False)
            Next

            '変更した図形をバッファに記録
            For Each shape As SdoShape In groupShapeList
                ' Members are recorded as Edit before SetGroup changes them below, so the entries
                ' keep their ungrouped state for Undo.
                undoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, False, False)
            Next
            '新規作成する図形をバッファに記録
            undoBuffer.AddShape(SdoUndoActionTypes.Edit, groupShape.Key, False, False)

            ' Empty buffers are not pushed, so an undo step always has something to replay.
            If undoBuffer.Count <> 0 Then
                Me._undoBuffers.Add(undoBuffer)
            End If

            '選択された図形を新規グループに追加
            _shapes.SetGroup(groupShape, groupShapeList)

            ' ShapeAdded is raised after the members have joined the group, and the group alone is
            ' then selected.
            Me.OnShapeAdded( _
                New SdoShapesEventArgs( _
                    ShapeEventActionTypes.Group, _
                    undoBuffer, _
                    cancel.ShapeList, _
                    _activeActionArgument))

            '選択を解除
            _selection.Clear()

            '新規作成したまるめオブジェクトを選択
            groupShape.Select()

            'グループ化したオブジェクトを描画する
            Draw()

            '選択の終了
            OnShapeSelected(EventArgs.Empty)
        Else
            '中止された場合、オブジェクトを図枠から除外する
            Me._shapes.Remove(groupShape.Key, True)
        End If
    End Sub

    ''' <summary>
    ''' 選択されたグループを解除します。
    ''' </summary>
    Public Sub UnGroup()
        ' Only top-level グループ shapes whose GroupLocked is False are collected. Nested groups and
        ' locked groups stay intact.
        Dim removeGrouprDrawShapes As New SdoShapeList
        '対象図形を階層でフィルタリング
        For index As Integer = _selection.Count - 1 To 0 Step -1
            Dim parentShape As SdoShape = _selection(index)
            If parentShape.ShapeType = SdoShapeTypes.グループ Then
                If parentShape.ParentShapeKey = -1 Then
                    '図形がロック中（まるめロックのメンバーがひとつでもロック中）の場合、
                    If parentShape.GroupLocked = False Then
                        removeGrouprDrawShapes.Add(parentShape)
                    End If
                End If
            End If
        Next

        '新しい図枠形状オブジェクトを作成する
        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create()
        ' The event uses the Group action type but is raised through ShapeDeleting, since each
        ' collected group shape is removed from the page.
        Dim cancel As SdoCancelShapesEventArgs = _
            New SdoCancelShapesEventArgs( _
                ShapeEventActionTypes.Group, _
                undoBuffer, _
                removeGrouprDrawShapes, _
                Nothing)

        Me.OnShapeDeleting(cancel)

        If cancel.Cancel = False Then
            For Each layer As SdoLayer In cancel.LayerList
                undoBuffer.AddLayer(SdoUndoActionTypes.Add, layer)
            Next

            For Each shape As SdoShape In cancel.ShapeList
                ' Each child and the group are recorded as Edit before their links change, and the
                ' group is recorded as Delete before its removal. Undo replays the items last to
                ' first, so it recreates the group before restoring the linked states.
                For Each shapekey As Integer In shape.ChildShapeKeys
                    undoBuffer.AddShape(SdoUndoActionTypes.Edit, _
                                        shapekey, _
                                        False, _
                                        False)
                Next

                undoBuffer.AddShape(SdoUndoActionTypes.Edit, _
                                    shape.Key, _
                                    False, _
                                    False)

                '子要素を親要素のグループにあたる部分
                ' 選択を解除する
                _selection.Remove(shape)

                ' Each child loses its parent key and is selected, so the selection moves from the
                ' group to its former members. Walking from the end does not matter here, because
                ' the key list is only read.
                For childCount As Integer = shape.ChildShapeKeys.Count - 1 To 0 Step -1
                    Dim childShape As SdoShape = _shapes(shape.ChildShapeKeys(childCount))
                    childShape.ParentShapeKey = -1
                    childShape.Select()
                Next
                ' The key list is emptied before the group is removed, so the removed group no
                ' longer lists any member.
                shape.ChildShapeKeys.Clear()

                undoBuffer.AddShape(SdoUndoActionTypes.Delete, _
                                    shape.Key, _
                                    False, _
                                    False)
                Me._shapes.Remove(shape, True)

            Next
            ' As in SetGroup, a buffer with no entries is not pushed.
            If undoBuffer.Count <> 0 Then
                Me._undoBuffers.Add(undoBuffer)
            End If

            OnShapeDeleted(New SdoShapesEventArgs(ShapeEventActionTypes.Group, undoBuffer, cancel.ShapeList, Nothing))

            Draw()

            '選択の終了
            OnShapeSelected(EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' 指定された矩形領域内の図形を選択します。
    ''' </summary>
    ''' <param name="rectRegion">矩形領域</param>
    ''' <returns>選択された数</returns>
    Public Function SelectAddRect(ByRef rectRegion As SdoRectRegion) As Integer
        ' Selects each visible hit on an enabled layer whose top parent and top-most shape are not
        ' already selected, and returns how many Select calls were made. The ByRef region is only
        ' read.
        Dim selectCount As Integer = 0
        '選択領域に触れている図形を選択する
        Dim selectionRect As SdoRectRegion = rectRegion
        For Each shape As SdoShape In _shapes
            If shape.Layer.Enabled Then
                If shape.SearchOfVisible(selectionRect) Then
                    If (_selection.Contains(shape.TopParentKey) = False) AndAlso _
                        (_selection.Contains(shape.TopMostKey) = False) Then
                        shape.Select()
                        selectCount += 1
                    End If
                End If
            End If
        Next

        Return selectCount
    End Function

    ''' <summary>
    ''' 指定された矩形領域内の図形の選択を反転します。
    ''' </summary>
    ''' <param name="rectRegion">矩形領域</param>
    ''' <returns>反転された数</returns>
    ''' <remarks></remarks>
    Public Function SelectAddReverseRect(ByRef rectRegion As SdoRectRegion) As Integer
        Dim selectCount As Integer = 0
        '選択領域に触れている図形を選択する
        Dim selectionRect As SdoRectRegion = rectRegion
        For Each shape As SdoShape In _shapes
            If shape.Layer.Enabled Then
                If shape.SearchOfVisible(selectionRect) Then
                    ' Reverses the selection for each hit: a selected top-most shape is removed,
                    ' otherwise a selected top parent is removed, otherwise the shape is selected.
                    ' Every hit is counted, including removals.
                    If _selection.Contains(shape.TopMost) = True Then
                        _selection.Remove(shape.TopMost)
                    ElseIf _selection.Contains(shape.TopParent) = True Then
                        _selection.Remove(shape.TopParent)
                    Else
                        shape.Select()
                    End If
                    selectCount += 1
                End If
            End If
        Next

        Return selectCount
    End Function

    ''' <summary>
    ''' まるめ形状も含めてすべての図形を選択します。
    ''' </summary>
    Public Sub SelectAll()
        '非編集ロック以外のレイヤーの図形を選択
        For Each shape As SdoShape In _shapes
            ' Uses Layer.CanEdit rather than the Layer.Enabled check used by the rectangle
            ' selection, so shapes on layers locked against editing are left out.
            If shape.Layer.CanEdit Then
                If _selection.Contains(shape.TopMost) = False Then
                    shape.Select()
                End If
            End If
        Next

        '描画する
        Draw()

        '選択の終了
        OnShapeSelected(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Adds angle to the Angle of each selected shape that supports rotation, is not MoveLocked,
    ''' and has no parent or has ParentAsync False. It returns the changed shapes plus those
    ''' returned by MoveLineTipInfo. For example, 15 added to a shape at 30 gives 45.
    ''' </summary>
    Public Function AddShapeAngle(ByVal angle As Double) As SdoShapeList
        Dim ret As New SdoShapeList

        'アンドゥバッファに登録する
        Dim undoBuffer As SdoUndoBuffer = Me.UndoBuffers.Create

        For Each sdoShape As SdoShape In Me.Selection
            If sdoShape.IsRotationSupported Then
                If (sdoShape.MoveLocked = False) AndAlso _
                    ((sdoShape.ParentShape Is Nothing) OrElse _
                    (sdoShape.ParentAsync = False)) Then
                    Dim edit As Boolean = False
                    ' Top-level shapes are always changed. A child is skipped when its TopMost or
                    ' TopParent is also selected, and changed on its own only when neither is.
                    If sdoShape.ParentShapeKey = -1 Then
                        edit = True
                    ElseIf (Me.Selection.Contains(sdoShape.TopMost) = True) Or _
                        (Me.Selection.Contains(sdoShape.TopParent) = True) Then
                    Else
                        edit = True
                    End If

                    If edit Then
                        ' The Edit entry is recorded before the change, so Undo can restore the
                        ' previous angle.
                        undoBuffer.AddShape(SdoUndoActionTypes.Edit, sdoShape.Key, True, False)
                        sdoShape.Angle += angle
                        sdoShape.Refresh()
                        ret.Add(sdoShape)
                    End If
                End If
            End If
        Next

        ' When no shape qualified, the buffer stays empty and is discarded, and an empty list is
        ' returned.
        If undoBuffer.Count > 0 Then
            ret.AddRange(MoveLineTipInfo(undoBuffer))
            Me.UndoBuffers.Add(undoBuffer)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' 選択された図形オブジェクトの左右反転を行います。
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FlipShpaeHorizontal() As SdoShapeList
        ' Uses the same selection filter as AddShapeAngle, but with IsReverseSupported. Each shape
        ' is mirrored at its own Pin.X.
        Dim ret As New SdoShapeList

        'アンドゥバッファに登録する
        Dim undoBuffer As SdoUndoBuffer = Me.UndoBuffers.Create
        For Each sdoShape As SdoShape In Me.Selection
            If sdoShape.IsReverseSupported Then
                If (sdoShape.MoveLocked = False) AndAlso _
                    ((sdoShape.ParentShape Is Nothing) OrElse _
                    (sdoShape.ParentAsync = False)) Then
                    Dim edit As Boolean = False
                    If sdoShape.ParentShapeKey = -1 Then
                        edit = True
                    ElseIf (Me.Selection.Contains(sdoShape.TopMost) = True) Or _
                        (Me.Selection.Contains(sdoShape.TopParent) = True) Then
                    Else
                        edit = True
                    End If

                    If edit Then
                        undoBuffer.AddShape(SdoUndoActionTypes.Edit, sdoShape.Key, True, False)
                        sdoShape.ReverseHorizon(sdoShape.Pin.X, True)
                        sdoShape.Refresh()
                        ret.Add(sdoShape)
                    End If
                End If
            End If
        Next

        ' Line-tip updates and the undo push happen only when at least one shape was flipped.
        If undoBuffer.Count > 0 Then
            ret.AddRange(MoveLineTipInfo(undoBuffer))
            Me.UndoBuffers.Add(undoBuffer)
        End If

        Return ret
    End Function
    ''' <summary>
    ''' 選択された図形オブジェクトの上下反転を行います。
    ''' </summary>
    ''' <remarks></remarks>
    Public Function FlipShpaeVertical() As SdoShapeList
        ' The vertical counterpart of FlipShpaeHorizontal, mirroring each shape at its own Pin.Y.
        Dim ret As New SdoShapeList

        'アンドゥバッファに登録する
        Dim undoBuffer As SdoUndoBuffer = Me.UndoBuffers.Create
        For Each sdoShape As SdoShape In Me.Selection
            If sdoShape.IsReverseSupported Then
                If (sdoShape.MoveLocked = False) AndAlso _
                    ((sdoShape.ParentShape Is Nothing) OrElse _
                    (sdoShape.ParentAsync = False)) Then
                    Dim edit As Boolean = False
                    If sdoShape.ParentShapeKey = -1 Then
                        edit = True
                    ElseIf (Me.Selection.Contains(sdoShape.TopMost) = True) Or _
                        (Me.Selection.Contains(sdoShape.TopParent) = True) Then
                    Else
                        edit = True
                    End If

                    If edit Then
                        undoBuffer.AddShape(SdoUndoActionTypes.Edit, sdoShape.Key, True, False)
                        sdoShape.ReverseVertical(sdoShape.Pin.Y, True)
                        sdoShape.Refresh()
                        ret.Add(sdoShape)
                    End If
                End If
            End If
        Next

        If undoBuffer.Count > 0 Then
            ret.AddRange(MoveLineTipInfo(undoBuffer))
            Me.UndoBuffers.Add(undoBuffer)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' 直前の操作を元に戻します。
    ''' </summary>
    Public Sub Undo()
        '直前のバッファーデータを取得
        Dim undoBuffer As SdoUndoBuffer = _undoBuffers.ActiveItem
        ' Undo works from the buffer at _undoBuffers.ActiveItem. The lists below gather restored
        ' layers, shapes that need reordering, shapes to remove and edited shapes, so that events
        ' and redraws can run once after all items are replayed.
        Dim undoLayerList As New List(Of SdoLayer)
        Dim undoShapeKeys As New HashSet(Of Integer)
        Dim undoOrders As New List(Of SdoPage.UndoOrderInfo)
        Dim undoShapeList As New SdoShapeList
        Dim deleteShapeList As New SdoShapeList
        Dim editOriginalShapeList As New SdoShapeList

        ' Items are replayed last to first, so the most recent change inside the step is reversed
        ' first.
        For index As Integer = undoBuffer.Count - 1 To 0 Step -1
            Dim undoItem As SdoUndoBufferItem = undoBuffer(index)
            If undoItem.ObjectType = SdoUndoObjectTypes.Shape Then
                Select Case undoItem.Action
                    Case SdoUndoActionTypes.Add
                        '追加された図形を削除
                        Dim shape As SdoShape = _shapes(undoItem.ShapeKey)
                        deleteShapeList.Add(shape)
                    Case SdoUndoActionTypes.Delete
                        '削除された図形を復元
                        Dim orvShape As SdoShape = SdoShape.FromSerializeData(undoItem.ShapeSerializeDatas)
                        ' A deleted shape is rebuilt under its original key, first without a
                        ' parent, from a temporary shape deserialized from the stored data. Its
                        ' key and recorded previous key are kept so its stacking position can be
                        ' restored below.
                        Dim shape As SdoShape = _shapes.Add(orvShape.ShapeType, undoItem.ShapeKey, -1)
                        shape.Import(orvShape)
                        shape.Tag = undoItem.ShapeTag
                        undoShapeKeys.Add(shape.Key)
                        undoOrders.Add(New SdoPage.UndoOrderInfo(shape, undoItem.ShapePrevKey))
                        undoShapeList.Add(shape)
                    Case SdoUndoActionTypes.Edit
                        '編集された図形を元に戻し、更新する。
                        Dim shapeKey As Integer = undoItem.ShapeKey
                        If _shapes.Contains(shapeKey) Then
                            Dim shape As SdoShape = _shapes(shapeKey)
                            ' The current data and previous key are captured before the import and
                            ' written back into the item below. After undo, the item holds the
                            ' state that undo replaced.
                            Dim shapeData As SdoSerializeData = shape.Serialize(False)
                            Dim prevKey As Integer = _shapes.PreviousKey(shapeKey)

                            Dim orvShape As SdoShape = SdoShape.FromSerializeData(undoItem.ShapeSerializeDatas)
                            shape.Import(orvShape)
                            shape.Tag = undoItem.ShapeTag
                            _selection.Remove(shapeKey)

                            '更新される図形のキーを記録
                            undoShapeKeys.Add(shape.Key)
                            undoOrders.Add(New SdoPage.UndoOrderInfo(shape, undoItem.ShapePrevKey))
                            undoItem.ShapeSerializeDatas = shapeData
                            undoItem.ShapePrevKey = prevKey

                            '異動した図形を記録
                            editOriginalShapeList.Add(shape)
                        End If
                End Select
            Else
                Select Case undoItem.Action
                    Case SdoUndoActionTypes.Add
                        '追加されたレイヤーを削除
                        Dim layer As SdoLayer = _layers(undoItem.LayerKey)
                        _layers.Remove(undoItem.LayerKey)
                    Case SdoUndoActionTypes.Delete
                        '削除されたレイヤーを復元
                        Dim srcLayer As SdoLayer = SdoLayer.Deserialize(undoItem.LayerSerializeDatas)
                        ' A deleted layer is recreated under its original key with its stored
                        ' data, tag and index.
                        Dim layer As SdoLayer = _layers.Add(undoItem.LayerKey)
                        layer.Import(srcLayer)
                        layer.Tag = undoItem.LayerTag
                        layer.SetIndex(undoItem.LayerIndex)

                        '復元されたレイヤーを記録
                        undoLayerList.Add(layer)
                    Case SdoUndoActionTypes.Edit
                        '編集されたレイヤーを元に戻し、更新する。
                        Dim layerKey As Integer = undoItem.LayerKey
                        If _layers.Contains(layerKey) Then
                            ' As with shapes, the layer's current data is swapped into the item in
                            ' place of the data being restored.
                            Dim srcLayerSerializeDatas() As Byte = _layers(layerKey).Serialize
                            Dim undoLayer As SdoLayer = _
                                SdoLayer.Deserialize(undoItem.LayerSerializeDatas)

                            _layers(layerKey).Import(undoLayer)
                            _layers(layerKey).Tag = undoItem.LayerTag

                            undoItem.LayerSerializeDatas = srcLayerSerializeDatas
                        End If
                End Select
            End If
        Next

        ' Each restored or edited shape is placed after its recorded previous shape, but only once
        ' that previous shape is no longer pending in undoShapeKeys. For example, B recorded after
        ' A waits until A has been placed and its key removed, then is placed after A.
        If undoOrders.Count > 0 Then
            Do While undoOrders.Count <> 0
                '異動中の図形数カウント
                Dim undoShapeCount As Integer = undoShapeKeys.Count

                '復元順序を反転させ、前の図形の次の階層に復元する
                undoOrders.Reverse()
                ' The list is reversed on each pass, so successive passes walk the pending orders
                ' in alternating directions.
                For index As Integer = undoOrders.Count - 1 To 0 Step -1
                    Dim order As SdoPage.UndoOrderInfo = undoOrders(index)
                    If _shapes.Contains(order.Shape.Key) Then
                        If undoShapeKeys.Contains(order.ShapePrevKey) = False Then
                            ' -1 means no previous shape was recorded, so the shape is passed to
                            ' SetOrderFront with Nothing.
                            If order.ShapePrevKey = -1 Then
                                _shapes.SetOrderFront(order.Shape, Nothing)
                            ElseIf _shapes.Contains(order.ShapePrevKey) Then
                                _shapes.SetOrderFront(order.Shape, _shapes(order.ShapePrevKey))
                            Else
                                Debug.Print("error!")
                            End If

                            undoShapeKeys.Remove(order.Shape.Key)
                            undoOrders.RemoveAt(index)
                        End If
                    Else
                        ' Shapes that are no longer on the page are dropped from ordering.
                        undoShapeKeys.Remove(order.Shape.Key)
                        undoOrders.RemoveAt(index)
                    End If
                Next

                ' When a whole pass places nothing, the pending keys are cleared. On the next pass
                ' every remaining order then qualifies and is removed, which ends the loop.
                If undoShapeCount = undoShapeKeys.Count Then
                    '順序が確定できない場合は打ち切る
                    undoShapeKeys.Clear()
                End If
            Loop
        End If

        '復元する図形のレイヤーオブジェクトとアクティブオブジェクトの再設定
        If undoShapeList.Count > 0 Then
            '復元された図形の親子関係を整理する
            OrganizeParentChildRelationship(undoShapeList)

            ' The parent is read, the key is reset and the parent is assigned back through
            ' ParentShape, so the link is set again through that property rather than left as the
            ' raw key.
            For Each shape As SdoShape In undoShapeList
                If shape.ParentShapeKey <> -1 Then
                    Dim parentShape As SdoShape = shape.ParentShape
                    shape.ParentShapeKey = -1
                    shape.ParentShape = parentShape
                End If
            Next

            '子要素を含めて再描画する
            Dim mintenanceShapeKeys As New HashSet(Of Integer)
            ' Refreshes the top-most shape of each affected hierarchy. The key set ensures that
            ' several restored members of one group trigger only one refresh.
            For Each shape As SdoShape In undoShapeList
                Dim mintenanceShape As SdoShape = shape
                If shape.ParentShapeKey <> -1 Then
                    mintenanceShape = shape.TopMost
                End If
                If mintenanceShapeKeys.Contains(mintenanceShape.Key) = False Then
                    mintenanceShapeKeys.Add(mintenanceShape.Key)
                    mintenanceShape.Refresh(True)
                End If
            Next
        End If

        If editOriginalShapeList.Count > 0 Then
            '親子関係を整理する
            OrganizeParentChildRelationship(undoShapeList)

            ' Edited shapes removed from the page while replaying are dropped before refreshing.
            For index As Integer = editOriginalShapeList.Count - 1 To 0 Step -1
                If Shapes.Contains(editOriginalShapeList(index).Key) = False Then
                    editOriginalShapeList.RemoveAt(index)
                End If
            Next

            '子要素を含めて再描画する
            Dim mintenanceShapeKeys As New HashSet(Of Integer)
            For Each shape As SdoShape In editOriginalShapeList
                Dim mintenanceShape As SdoShape = shape
                If shape.ParentShapeKey <> -1 Then
                    mintenanceShape = shape.TopMost
                End If
                If mintenanceShapeKeys.Contains(mintenanceShape.Key) = False Then
                    mintenanceShapeKeys.Add(mintenanceShape.Key)
                    mintenanceShape.Refresh(True)
                End If
            Next
        End If

        'アンドゥバッファーオブジェクトを１つ前に戻す
        _undoBuffers.MoveBack()

        '追加された図形の削除
        If deleteShapeList.Count > 0 Then
            ' Removal of added shapes happens after MoveBack. If ShapeDeleting is cancelled, the
            ' shapes stay on the page although the buffer position has already moved back.
            Dim deleteCancel As New SdoCancelShapesEventArgs( _
                ShapeEventActionTypes.UndoRedo, _
                Nothing, _
                deleteShapeList, _
                Nothing)
            OnShapeDeleting(deleteCancel)

            If deleteCancel.Cancel = False Then
                For Each shape As SdoShape In deleteCancel.ShapeList
                    _selection.Remove(shape.Key)
                    ' Each shape is removed from the selection first, then from the page with
                    ' False as the second argument, unlike the True that Delete passes.
                    _shapes.Remove(shape.Key, False)
                Next

                OnShapeDeleted(New SdoShapesEventArgs( _
                    ShapeEventActionTypes.UndoRedo, _
                    Nothing, _
                    deleteCancel.ShapeList, _
                    Nothing))
            End If
        End If

        '復元された図形
        If undoShapeList.Count > 0 Then
            ' The restored shapes are already on the page before ShapeAdding is raised. Cancelling
            ' only suppresses ShapeAdded and does not remove them.
            Dim undoCancel As New SdoCancelShapesEventArgs( _
                ShapeEventActionTypes.UndoRedo, _
                Nothing, _
                undoLayerList, _
                undoShapeList, _
                Nothing)
            OnShapeAdding(undoCancel)

            If undoCancel.Cancel = False Then
                OnShapeAdded(New SdoShapesEventArgs( _
                    ShapeEventActionTypes.UndoRedo, _
                    Nothing, _
                    undoCancel.ShapeList, _
                    Nothing))
            End If
        End If

        If editOriginalShapeList.Count > 0 Then
            ' Shapes restored from Edit entries are reported through ShapeRestoring rather than
            ' ShapeAdded.
            OnShapeRestoring(New SdoShapesEventArgs( _
                    ShapeEventActionTypes.UndoRedo, _
                    Nothing, _
                    editOriginalShapeList, _
                    Nothing))
        End If

        '選択オブジェクトの全解除
        _selection.Clear()

        '図枠を描画する
        Draw()

        ' オブジェクト選択終了イベントを呼び出す
        OnShapeSelected(EventArgs.Empty)
    End Sub

End Class
