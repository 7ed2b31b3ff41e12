' Keeps the set of shapes selected on one page and provides the editing operations that act on
' that set. It also holds a fixed catalog of shape types, each with a display name and an image.
' SdoShapeSelection stores each selected shape twice: in a list that keeps selection order, and in
' a dictionary keyed by shape Key for fast membership tests. Add, Insert, Remove and Clear update
' both structures. Many operations first reduce the set to its independent selections, meaning
' shapes whose parent and topmost ancestor are not themselves selected, so a linked child is not
' aligned, scaled or spaced a second time with its owner. Hit testing and handle drawing convert
' pixel margins to world units through the page's device, and Align routes its moves through the
' page's move steps and undo buffers.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing


''' <summary>
''' Selection set for one SdoPage, enumerable in selection order; most members read _page, _items or
''' _keyItems, so they expect the page to be assigned and Dispose not yet called.
''' </summary>
<Serializable()> Public Class SdoShapeSelection
    Implements IEnumerable(Of SdoShape), IDisposable

    '//2004.10.13　SdoTmpShapeSelectionにシリアル化を追加

    '-----------------------------------------------------------------
    'クラス変数定義
    '-----------------------------------------------------------------
    Protected _items As List(Of SdoShape) = Nothing
    ''' <summary>
    ''' Index of the same shapes by Key, kept in step with _items; a Key maps to one selected shape,
    ''' so adding a shape whose Key is already present makes Dictionary.Add throw.
    ''' </summary>
    Protected _keyItems As Dictionary(Of Integer, SdoShape) = Nothing

    '-----------------------------------------------------------------
    'クラス変数
    '-----------------------------------------------------------------
    Protected _page As SdoPage = Nothing
    ''' <summary>
    ''' Set once by Dispose(Boolean) so later calls do nothing; after that _items, _keyItems and
    ''' _page are Nothing and members that use them throw NullReferenceException.
    ''' </summary>
    Private _isDisposed As Boolean = False

    '-----------------------------------------------------------------
    'コンストラクタ定義
    '-----------------------------------------------------------------
    Public Sub New(ByVal page As SdoPage)
        _page = page
        _items = New List(Of SdoShape)
        _keyItems = New Dictionary(Of Integer, SdoShape)
    End Sub

    '-----------------------------------------------------------------
    'Disposeパターン
    '-----------------------------------------------------------------
    ''-------------------------------------------------------------------------------
    '' Dispose
    ''
    '' 機能：デストラクタにおいては Finalize ではなく、　Dispose を使用し、不要な
    ''       オブジェクト解放のためのコードを実装します。
    ''       Dispose はクライアントから呼ばれる場合にデフォルト引数に True が
    ''       設定され通常の処理を実行します。
    ''       GC が呼ばれた場合には、Dispose は引数に False が設定され呼ばれますが、
    ''       そこでは介入的な処理を行うべきではありません。
    ''
    '' 備考：このメソッドは仮想メソッドでオーバーライドされる可能性が大きいため、
    ''           Overridable で定義されます。
    ''           GC.SuppressFinalize() はデストラクタが定義されたクラスでのみ必要になります。
    ''           それは Finalize 処理がかなりの負荷であるためです。
    ''-------------------------------------------------------------------------------
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not _isDisposed Then
            If disposing Then
                '評価するコードを記述
            End If
            'メモリを解放させるコードを記述
            _items = Nothing
            _keyItems = Nothing
            _page = Nothing

            '2回目の呼び出しを無視するようにフラグをセット
            _isDisposed = True
        End If
    End Sub

    ''-------------------------------------------------------------------------------
    '' Dispose
    ''
    '' 機能：Dispose からのみ呼ばれ、不要になったオブジェクトを解放します。
    '' 備考：Dispose を呼んだあと、GC.SuppressFinaliz でGCの自動コールをクリアする
    ''       必要があります。
    ''-------------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    Public ReadOnly Property Root() As SdoRoot
        Get
            ' Root comes through the page, so it throws if the selection was built with a Nothing
            ' page or has been disposed.
            Return _page.Root
        End Get
    End Property

    Public ReadOnly Property Page() As SdoPage
        Get
            Return _page
        End Get
    End Property

    ''' <summary>
    ''' Shapes and Layers are the page's full collections, not the selection; Align and SetInterval
    ''' use Shapes to turn a stored Key back into a shape.
    ''' </summary>
    Protected ReadOnly Property Shapes() As SdoShapeCollection
        Get
            Return _page.Shapes
        End Get
    End Property
    Protected ReadOnly Property Layers() As SdoLayerCollection
        Get
            Return _page.Layers
        End Get
    End Property

    ''' <summary>
    ''' Enumerates _items directly, so adding or removing selections during a For Each over this
    ''' object makes the list enumerator throw.
    ''' </summary>
    Public Overridable Function GetEnumerator() As IEnumerator(Of SdoShape) Implements IEnumerable(Of SdoShape).GetEnumerator
        Return _items.GetEnumerator
    End Function

    Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
        Return _items.GetEnumerator
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return _items.Count
        End Get
    End Property

    ''' <summary>
    ''' Index is a position in selection order, not a shape Key; an index outside 0 to Count-1
    ''' throws ArgumentOutOfRangeException. Item below is the same lookup without Default.
    ''' </summary>
    Default Public ReadOnly Property ItemAt(ByVal index As Integer) As SdoShape
        Get
            Return _items(index)
        End Get
    End Property

    Public ReadOnly Property Item(ByVal index As Integer) As SdoShape
        Get
            Return _items(index)
        End Get
    End Property

    ''' <summary>
    ''' Looks the shape up by its Key, so it returns the instance stored in the selection and throws
    ''' KeyNotFoundException when that Key is not selected.
    ''' </summary>
    Public ReadOnly Property ItemOfShape(ByVal shape As SdoShape) As SdoShape
        Get
            Return _keyItems.Item(shape.Key)
        End Get
    End Property

    Public ReadOnly Property ItemOfKey(ByVal shapeKey As Integer) As SdoShape
        Get
            Return _keyItems.Item(shapeKey)
        End Get
    End Property

    ''' <summary>
    ''' Raises the page's OnShapeSelected only when something was actually removed, so clearing an
    ''' empty selection fires no event.
    ''' </summary>
    Public Sub Clear()
        Dim changed As Boolean = False
        If _items.Count <> 0 Then changed = True
        _items.Clear()
        _keyItems.Clear()

        If changed AndAlso Page IsNot Nothing Then Page.OnShapeSelected(EventArgs.Empty)
    End Sub

    Public Function Contains(ByVal shape As SdoShape) As Boolean
        ' Only this overload tolerates Nothing; the Integer overload accepts any key, including
        ' -1, and simply reports whether it is selected.
        If shape Is Nothing Then Return False
        Return _keyItems.ContainsKey(shape.Key)
    End Function

    Public Function Contains(ByVal shapeKey As Integer) As Boolean
        Return _keyItems.ContainsKey(shapeKey)
    End Function

    ''' <summary>
    ''' Only top-level selected shapes, whose ParentShape is Nothing, are tested against T; a
    ''' selection whose only T is a child gives False.
    ''' </summary>
    Public Function ContainsType(Of T)() As Boolean   '2011.07.04 引数をType→Tに変更
        Dim result As Boolean = False
        For Each item As SdoShape In _items
            If item.ParentShape Is Nothing Then
                If TypeOf item Is T Then
                    result = True
                    Exit For
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Each top-level item overwrites result, so this returns the last one in selection order, or
    ''' Nothing when the selection is empty or every selected shape has a parent.
    ''' </summary>
    Public Function FirstTopMostShape() As SdoShape
        Dim result As SdoShape = Nothing
        For Each item As SdoShape In _items
            If item.ParentShape Is Nothing Then result = item
        Next

        Return result
    End Function

    ''' <summary>
    ''' A shape can move on its own only if it is not MoveLocked and no selected ancestor stands in
    ''' the way. When its parent is selected, the result becomes the parent's MoveLocked, and the
    ''' same test is then applied to a different topmost ancestor. For example, an unlocked child
    ''' whose unlocked parent is selected gives False, while the same child with an unselected
    ''' parent gives True.
    ''' </summary>
    Public Function CanMove(ByVal shape As SdoShape) As Boolean
        Dim result As Boolean = Not shape.MoveLocked
        If result Then
            If shape.ParentShapeKey <> -1 Then
                Dim parentShape As SdoShape = shape.ParentShape
                ' Taking the parent's lock as the result means a selected but locked parent lets
                ' the child move independently.
                If _keyItems.ContainsKey(parentShape.Key) Then result = parentShape.MoveLocked
                If result Then
                    Dim TopMostShape As SdoShape = shape.TopMost
                    If (TopMostShape Is parentShape) Then
                        '同じ図形なので加算しない
                    Else
                        If _keyItems.ContainsKey(TopMostShape.Key) Then result = TopMostShape.MoveLocked
                    End If
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' True only for a selected shape that is either top-level (ParentShapeKey -1) or whose parent
    ''' and topmost ancestor are both unselected; a shape not in the selection always gives False.
    ''' </summary>
    Public Overridable Function IsIndependentSelect(ByVal shape As SdoShape) As Boolean

        'ある図形は、選択図形としてフラグが立っているが、
        '連携していない独立して選択された図形の場合True

        Dim result As Boolean = False

        If _keyItems.ContainsKey(shape.Key) Then
            If shape.ParentShapeKey = -1 Then
                'パン or ユニット図形なのでTrue
                result = True
            ElseIf (Not _keyItems.ContainsKey(shape.ParentShapeKey)) AndAlso Not _keyItems.ContainsKey(shape.TopMostKey) Then
                'リンク図形で親またはトップが未選択なのでTrue
                result = True
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Counts independent selections but stops at 2, so the result is 0, 1 or 2; the three
    ''' predicates below only need to tell those cases apart, which spares walking a large
    ''' selection.
    ''' </summary>
    Protected Function GetParentShapeLimitCount() As Integer
        Dim result As Integer = 0
        For Each item As SdoShape In _items
            If IsIndependentSelect(item) Then
                result += 1
                ' パスモード　メニュー常時相手 オフセットオブジェ　を使用する場合
                ' オブジェクトを選択すると、選択されたオブジェクト数カウントされるので
                ' 多数選択できなくなるので　１ケース　で終了にする
                If result >= 2 Then
                    Exit For
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Two or more independent selections switch hit testing and handle drawing to move-handle
    ''' behaviour in SearchEditHandle and Draw.
    ''' </summary>
    Public Function IsParentShapeTwoOrMore() As Boolean
        Return GetParentShapeLimitCount() >= 2
    End Function

    Public Function IsParentShapeOneOrMore() As Boolean
        Return GetParentShapeLimitCount() >= 1
    End Function

    ''' <summary>
    ''' True only when exactly one independent selection exists; two or more give False.
    ''' </summary>
    Public Function IsParentShapeOne() As Boolean
        Return GetParentShapeLimitCount() = 1
    End Function

    ''' <summary>
    ''' Returns the single text shape in the selection. A second item of type テキスト resets the result
    ''' to Nothing and ends the search, and a selection with no text gives Nothing. Children count
    ''' the same as top-level shapes.
    ''' </summary>
    Public Function GetOnlyOneTextShape() As SdoTextShape
        Dim result As SdoTextShape = Nothing
        Dim findFlag As Integer = 0

        For Each item As SdoShape In _items
            If item.ShapeType = SdoShapeTypes.テキスト Then
                If findFlag = 0 Then
                    ' DirectCast assumes an item whose ShapeType is テキスト is an SdoTextShape; any
                    ' other class carrying that type makes the cast throw InvalidCastException.
                    result = DirectCast(item, SdoTextShape)
                    findFlag = 1
                Else
                    result = Nothing
                    Exit For
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Appends in selection order; the shape must not already be selected, since the dictionary
    ''' rejects a repeated Key. No selection event is raised here, unlike Clear.
    ''' </summary>
    Public Sub Add(ByVal shape As SdoShape)
        _items.Add(shape)
        _keyItems.Add(shape.Key, shape)
    End Sub

    ''' <summary>
    ''' Same as Add but places the shape at index in the ordered list; index may equal Count to
    ''' append.
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal shape As SdoShape)
        _items.Insert(index, shape)
        _keyItems.Add(shape.Key, shape)
    End Sub

    Public Sub Remove(ByVal shape As SdoShape)
        Remove(shape.Key)
    End Sub

    ''' <summary>
    ''' Removes the shape's selected children before the shape itself, recursing through
    ''' ChildShapeKeys, so a selected grandchild is reached only through a selected child. Keys that
    ''' are not selected are ignored, which makes removing a shape already dropped with its parent
    ''' harmless.
    ''' </summary>
    Public Sub Remove(ByVal shapeKey As Integer)
        If Contains(shapeKey) Then
            Dim shape As SdoShape = ItemOfKey(shapeKey)
            Dim i As Integer
            For i = 0 To shape.ChildShapeKeys.Count - 1
                Remove(shape.ChildShapeKeys(i))
            Next
            ' The list entry is located through the instance stored in the dictionary, so both
            ' structures lose the same object.
            _items.Remove(_keyItems(shapeKey))
            _keyItems.Remove(shapeKey)
        End If
    End Sub

    ''' <summary>
    ''' Convenience overload for callers that only need the shape; the handle argument is a
    ''' temporary whose result is discarded.
    ''' </summary>
    Public Function SearchEditHandle(ByRef searchPoint As SdoPoint) As SdoShape
        Return SearchEditHandle(searchPoint, New SdoShapeEditHandle(SdoShapeEditHandleTypes.None))
    End Function

    ''' <summary>
    ''' Hit-tests edit handles of the selected shapes against a square around searchPoint, whose
    ''' half-size is HitTestPointMarginPixel converted to world units. Shapes are scanned from last
    ''' selected to first, and handles from last to first, so the most recently selected shape wins
    ''' where handles overlap. With no hit the result is Nothing and foundEditHandle is a None
    ''' handle at (0, 0) with -1 as its last argument.
    ''' </summary>
    Public Function SearchEditHandle(ByRef searchPoint As SdoPoint, ByRef foundEditHandle As SdoShapeEditHandle) As SdoShape
        Dim result As SdoShape = Nothing
        foundEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.None, New SdoPoint(0, 0), False, False, -1)
        Dim offsetWidth As Double = _page.ScreenDevice.GetWorldWidth(SdoConstants.HitTestPointMarginPixel)
        Dim offsetHeight As Double = _page.ScreenDevice.GetWorldHeight(SdoConstants.HitTestPointMarginPixel)
        Dim searchRect As New SdoRectRegion(searchPoint.X - offsetWidth, searchPoint.Y - offsetHeight, searchPoint.X + offsetWidth, searchPoint.Y + offsetHeight)

        Dim isParentShapeTwoOrMore As Boolean = Me.IsParentShapeTwoOrMore

        For index As Integer = _items.Count - 1 To 0 Step -1
            Dim shape As SdoShape = _items(index)
            Dim editHandles As SdoShapeEditHandleCollection = shape.EditHandles

            If editHandles IsNot Nothing Then
                For i As Integer = editHandles.Count - 1 To 0 Step -1
                    Dim editHandle As SdoShapeEditHandle = editHandles(i)

                    ' A move handle that is MoveLocked cannot be grabbed, but a locked handle of
                    ' any other type still can.
                    If Not editHandle.MoveLocked OrElse editHandle.HandleType <> SdoShapeEditHandleTypes.移動 Then
                        If SdoTools.PointInRect(searchRect, editHandle.Point.X, editHandle.Point.Y) Then
                            result = shape
                            foundEditHandle = editHandles(i)

                            ' With two or more independent selections any grabbed handle is
                            ' reported as a move handle, matching Draw, which then draws every
                            ' handle with the move pen.
                            If isParentShapeTwoOrMore Then
                                foundEditHandle.HandleType = SdoShapeEditHandleTypes.移動
                            End If

                            ' Setting both loop counters to 0 ends both loops after this pass,
                            ' because each Step -1 then takes the counter to -1; this keeps the
                            ' first hit found.
                            i = 0
                            index = 0
                        End If
                    End If
                Next
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Draws selection outlines and handles for each selected shape that is on an editable layer
    ''' and touches the visible area. Pin handles are held back and drawn last, handles with
    ''' FunctionPointStatus are skipped, and the rest are drawn as squares whose pen shows their
    ''' type.
    ''' </summary>
    Public Sub Draw(ByVal d As SdoShapeSelectionDrawArgs)
        Dim device As SdoDevice = d.Device
        Dim g As Graphics = d.Device.Graph

        Dim offsetWidth As Double = d.Device.GetWorldWidth(SdoConstants.SelectHandleMarkHarfPixel)
        Dim offsetHeight As Double = d.Device.GetWorldHeight(SdoConstants.SelectHandleMarkHarfPixel)
        ' The view region is widened by half a handle in world units, so a shape just outside the
        ' view still gets handles that overhang into it.
        Dim viewRectRegion As SdoRectRegion = d.Device.ViewWorldRectRegion
        viewRectRegion.X1 -= offsetWidth
        viewRectRegion.Y1 -= offsetHeight
        viewRectRegion.X2 += offsetWidth
        viewRectRegion.Y2 += offsetHeight

        Dim isParentShapeTwoOrMore As Boolean = Me.IsParentShapeTwoOrMore

        For Each shape As SdoShape In _items
            Dim shapeTmp As SdoShape = shape
            If shapeTmp.Layer.CanEdit Then
                If shapeTmp.ViewRectRegion.IsContact(viewRectRegion) Then
                    shapeTmp.DrawSelection(d)
                    ' Starts as a None handle, so the pin drawing step below is skipped when the
                    ' shape has no handle with PinFlag.
                    Dim pinHandle As New SdoShapeEditHandle(SdoShapeEditHandleTypes.None)

                    '移動/調整/変形のハンドルを描画し、操作ハンドルが１つでも選択されていたら
                    'シェイプの移動ハンドルを描画しない。
                    If shape.EditHandles IsNot Nothing Then

                        '----------------------
                        For Each editHandle As SdoShapeEditHandle In shape.EditHandles

                            If editHandle.PinFlag Then
                                ' If several handles have PinFlag set, the last one in the
                                ' collection is the one drawn.
                                pinHandle = editHandle
                            ElseIf editHandle.FunctionPointStatus Then
                            Else
                                Dim selectedHandlePen As Pen = Nothing
                                Dim resizeHandleDrawFlag As Boolean = True
                                ' Move handles, and every handle when two or more independent
                                ' shapes are selected, use the move pen and are not drawn at all
                                ' when the page's IsResizeHandleHidden is set.
                                If editHandle.HandleType = SdoShapeEditHandleTypes.移動 OrElse isParentShapeTwoOrMore Then
                                    If Page.IsResizeHandleHidden Then
                                        resizeHandleDrawFlag = False
                                    End If
                                    selectedHandlePen = d.EditHandleMovePen
                                ElseIf editHandle.HandleType = SdoShapeEditHandleTypes.調整点 Then
                                    selectedHandlePen = d.EditHandleAdjustPen
                                Else
                                    selectedHandlePen = d.EditHandleDeformPen
                                End If

                                Dim devicePoint As Point = device.GetDevicePoint(editHandle.Point)

                                If resizeHandleDrawFlag Then
                                    ' The inner square spans twice SelectHandleMarkHarfPixel
                                    ' around the device point, and the white square is one pixel
                                    ' larger on each side; with a half size of 4 at (100, 50) they
                                    ' are (96, 46, 8, 8) and (95, 45, 10, 10).
                                    Dim location As New Rectangle(devicePoint.X - SdoConstants.SelectHandleMarkHarfPixel, devicePoint.Y - SdoConstants.SelectHandleMarkHarfPixel, (SdoConstants.SelectHandleMarkHarfPixel * 2), (SdoConstants.SelectHandleMarkHarfPixel * 2))
                                    Dim location2 As New Rectangle(devicePoint.X - (SdoConstants.SelectHandleMarkHarfPixel + 1), devicePoint.Y - (SdoConstants.SelectHandleMarkHarfPixel + 1), ((SdoConstants.SelectHandleMarkHarfPixel + 1) * 2), ((SdoConstants.SelectHandleMarkHarfPixel + 1) * 2))

                                    If editHandle.MoveLocked Then
                                        g.FillRectangle(d.EditHandleLockedBrush, location)
                                    End If
                                    g.DrawRectangle(selectedHandlePen, location)
                                    g.DrawRectangle(Pens.White, location2)
                                End If

                                ' Snap marks appear only when fewer than two independent shapes
                                ' are selected. A start or end handle whose line tip has
                                ' connection info gets a red square of DrawSnapMarkHarfPixel
                                ' around it, even when its own handle square is hidden.
                                If Not isParentShapeTwoOrMore Then
                                    Dim snapMarkFlag As Boolean = False
                                    Select Case editHandle.HandleType
                                        Case SdoShapeEditHandleTypes.始点
                                            If shapeTmp.LineStartTipConnectionInfo IsNot Nothing Then snapMarkFlag = True
                                        Case SdoShapeEditHandleTypes.終点
                                            If shapeTmp.LineEndTipConnectionInfo IsNot Nothing Then snapMarkFlag = True
                                    End Select

                                    If snapMarkFlag Then
                                        Dim snapMarkWidth As Integer = SdoConstants.DrawSnapMarkHarfPixel
                                        Dim snapMarkHeight As Integer = SdoConstants.DrawSnapMarkHarfPixel
                                        ' This pen is created and disposed for each mark, while
                                        ' the handle pens come from the draw arguments.
                                        Dim snapPen As New Pen(Color.Red, 2.0F)
                                        g.DrawRectangle(snapPen, devicePoint.X - snapMarkWidth, devicePoint.Y - snapMarkHeight, snapMarkWidth * 2 + 1, snapMarkHeight * 2 + 1)
                                        snapPen.Dispose()
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' The pin handle is skipped when no handle had PinFlag set or the page hides
                    ' pin handles; otherwise it is drawn with the pin pen and without the white
                    ' border.
                    If pinHandle.HandleType = SdoShapeEditHandleTypes.None OrElse Page.IsPinHandleHidden Then
                    Else
                        Dim devicePoint As Point = device.GetDevicePoint(pinHandle.Point)
                        '長方形に pin ハンドルを描画
                        Dim location As New Rectangle(devicePoint.X - SdoConstants.SelectHandleMarkHarfPixel, devicePoint.Y - SdoConstants.SelectHandleMarkHarfPixel, (SdoConstants.SelectHandleMarkHarfPixel * 2), (SdoConstants.SelectHandleMarkHarfPixel * 2))
                        If pinHandle.MoveLocked Then g.FillRectangle(d.EditHandleLockedBrush, location)
                        g.DrawRectangle(d.EditHandlePinPen, location)
                    End If
                End If
            End If
            shapeTmp = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Previews only the shapes CanMove accepts, so a child whose selected owner is unlocked is not
    ''' drawn separately.
    ''' </summary>
    Public Sub DrawMoving(ByVal d As SdoMouseActionDrawArgs, ByVal offsetX As Double, ByVal offsetY As Double)
        For Each shape As SdoShape In Me.ToCanMoveShapeList()
            shape.DrawMoving(d, offsetX, offsetY)
        Next
    End Sub

    Public Function ToCanMoveShapeList() As SdoShapeList
        Dim result As New SdoShapeList
        For Each shape As SdoShape In _items
            If Me.CanMove(shape) Then result.Add(shape)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Aligns independent selections to a common edge: Left uses the smallest X1, Right the largest
    ''' X2, Top the largest Y2 and Bottom the smallest Y1, so a larger Y counts as higher. For Left
    ''' with X1 values 10, 4 and 7, the base is 4 and the offsets are -6, 0 and -3; the zero move is
    ''' not sent.
    ''' </summary>
    Public Sub Align(ByVal alignType As SdoAlignTypes)
        If Me.Count = 0 Then Exit Sub
        Dim itemList As New List(Of AlignDataType)
        Dim fisrtSetFlag As Boolean = False
        Dim basePosition As Double = 0

        For index As Integer = Me.Count - 1 To 0 Step -1
            Dim shape As SdoShape = _items(index)

            If shape.ParentShapeKey <> -1 Then
                If Me.Contains(shape.TopMost) Then
                    '同じシェイプが選択されている場合は無視
                    shape = Nothing
                End If
            End If

            If shape IsNot Nothing Then
                Dim rect As SdoRectRegion = shape.RectRegion

                Dim itemData As New AlignDataType
                itemData.ShapeKey = shape.Key
                Select Case alignType
                    Case SdoAlignTypes.Left
                        itemData.Position = rect.X1
                        If fisrtSetFlag Then
                            If itemData.Position < basePosition Then basePosition = itemData.Position
                        Else
                            basePosition = itemData.Position
                            fisrtSetFlag = True
                        End If
                    Case SdoAlignTypes.Right
                        itemData.Position = rect.X2
                        If fisrtSetFlag Then
                            If itemData.Position > basePosition Then basePosition = itemData.Position
                        Else
                            basePosition = itemData.Position
                            fisrtSetFlag = True
                        End If

                    Case SdoAlignTypes.Top
                        itemData.Position = rect.Y2
                        If fisrtSetFlag Then
                            If itemData.Position > basePosition Then basePosition = itemData.Position
                        Else
                            basePosition = itemData.Position
                            fisrtSetFlag = True
                        End If

                    Case Else  'Bottom
                        itemData.Position = rect.Y1
                        If fisrtSetFlag Then
                            If itemData.Position < basePosition Then basePosition = itemData.Position
                        Else
                            basePosition = itemData.Position
                            fisrtSetFlag = True
                        End If
                End Select
                itemList.Add(itemData)
            End If
        Next

        ' One undo buffer collects every move, so the whole alignment is registered as a single
        ' undo step.
        Dim undoBuffer As SdoUndoBuffer = Page.UndoBuffers.Create
        Dim eventArgsList As New List(Of SdoOffsetCancelShapesEventArgs)

        For index As Integer = 0 To itemList.Count - 1
            Dim itemData As AlignDataType = itemList(index)

            Dim offset As Double = basePosition - itemData.Position
            Dim offsetPoint As New SdoPoint(0, 0)

            If alignType = SdoAlignTypes.Left OrElse alignType = SdoAlignTypes.Right Then
                offsetPoint.X = offset
            Else
                offsetPoint.Y = offset
            End If

            If Not offsetPoint.IsZero Then
                Dim shp As SdoShape = Me.Shapes.Item(itemData.ShapeKey)
                ' Each shape is moved through the page's MoveShapesMoing step. A cancel stops
                ' further moves, but the cancelled arguments are already in the list and still get
                ' their MoveShapesMoved call below.
                Dim e As SdoOffsetCancelShapesEventArgs = Page.MoveShapesMoing(New SdoShapeList(shp), offsetPoint, undoBuffer)
                eventArgsList.Add(e)
                If e.Cancel Then
                    Exit For
                End If
            End If
        Next

        Dim processResult As Boolean = True
        For Each e As SdoOffsetCancelShapesEventArgs In eventArgsList
            ' Every started move is finished even after one fails, and the undo buffer is
            ' registered only when all of them return True.
            If Not Page.MoveShapesMoved(e, undoBuffer, Nothing) Then processResult = False
        Next

        If processResult Then Page.UndoBuffers.Add(undoBuffer)
    End Sub

    ''' <summary>
    ''' Scales each independent selection about pin, skipping shapes that do not support scaling or
    ''' are SizeLocked. Only both factors being zero stops the call; a single zero factor is passed
    ''' on to each shape.
    ''' </summary>
    Public Sub ChangeScale(ByVal pin As SdoPoint, ByVal scaleXValue As Double, ByVal scaleYValue As Double)

        '2005.05.25　追加　幅高さ更新

        If Me.Count = 0 Then Exit Sub
        If scaleXValue = 0 AndAlso scaleYValue = 0 Then Exit Sub

        For index As Integer = Me.Count - 1 To 0 Step -1
            Dim shape As SdoShape = _items(index)

            If shape.ParentShapeKey <> -1 Then
                If Me.Contains(shape.TopMost) Then
                    '同じシェイプが選択されている場合は無視
                    shape = Nothing
                End If
            End If

            If shape IsNot Nothing Then
                If shape.IsChangeScaleSupported Then
                    If shape.SizeLocked Then
                    Else
                        shape.ChangeScale(pin, scaleXValue, scaleYValue)
                        shape.Refresh()  '2005.05.25　追加　幅高さ更新
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the selected shapes with their descendants, depth first: each shape is followed by
    ''' its children through ChildShapeKeys, and a shape reached twice is added once.
    ''' </summary>
    Public Function ToShapeList() As SdoShapeList
        Dim result As New SdoShapeList
        Dim item As SdoShape
        For Each item In Me
            ToShapeCollectionSub(result, item)
        Next

        Return result
    End Function
    Protected Sub ToShapeCollectionSub(ByVal shapeList As SdoShapeList, ByVal shape As SdoShape)
        If Not shapeList.Contains(shape) Then
            shapeList.Add(shape)
            Dim itemKey As Integer
            For Each itemKey In shape.ChildShapeKeys
                ' Children are resolved by key through the shape's own OwnerCollection, so a
                ' descendant is included even when it is not selected.
                ToShapeCollectionSub(shapeList, shape.OwnerCollection.Item(itemKey))
            Next
        End If
    End Sub

    Public Function GetRangeRect() As SdoRectRegion
        Return Me.GetRangeRect(False)
    End Function
    ''' <summary>
    ''' With Independent True only independent selections widen the region. An empty selection
    ''' returns a new SdoRectRegion without InitMaxMin, while a selection with no independent shape
    ''' returns the InitMaxMin state unchanged.
    ''' </summary>
    Public Function GetRangeRect(ByVal Independent As Boolean) As SdoRectRegion
        Dim result As New SdoRectRegion
        If Me.Count = 0 Then
            GoTo Rtn
        End If

        Dim shape As SdoShape
        result.InitMaxMin()
        For Each shape In Me
            If Independent AndAlso IsIndependentSelect(shape) Then
                result.AddMaxMin(shape.RectRegion)
            ElseIf Not Independent Then
                result.AddMaxMin(shape.RectRegion)
            End If
        Next

Rtn:
        Return result
    End Function

    ''' <summary>
    ''' Checks whether independent selections are evenly spaced along the chosen edge. Positions are
    ''' sorted, equal neighbours count as one, the first gap becomes the interval, and any later gap
    ''' that differs makes the result -1. Positions 0, 10 and 20 give 10, and 0, 10 and 25 give -1.
    ''' A single shape or all-equal positions give 0, an empty selection gives -1, and the value is
    ''' rounded to four decimals.
    ''' </summary>
    Public Function GetInterval(ByVal baseType As SdoIntervalBaseTypes) As Double
        Dim result As Double = -1
        If Me.Count = 0 Then Return result
        ' IntervalSub resizes this one-element array to the selection size through ByRef, and only
        ' the first stockCount entries are filled.
        Dim dataItemArray(0) As AlignDataType
        Dim stockCount As Integer = IntervalSub(baseType, dataItemArray)
        result = 0
        For index As Integer = 1 To stockCount - 1
            If SdoPoint.IdenticalPointValue(dataItemArray(index).Position, dataItemArray(index - 1).Position) Then
                '重複位置のもの
            Else
                If result = 0 Then
                    result = Math.Abs(dataItemArray(index).Position - dataItemArray(0).Position)
                ElseIf SdoPoint.IdenticalPointValue(result, Math.Abs(dataItemArray(index).Position - dataItemArray(index - 1).Position)) Then
                Else
                    result = -1
                    Exit For
                End If
            End If
        Next index
        result = Math.Round(result, 4, MidpointRounding.AwayFromZero)

        Return result
    End Function

    ''' <summary>
    ''' Spaces independent selections along the chosen edge at the given interval, keeping the first
    ''' sorted shape in place. Identical positions share a slot, so interval 0 stacks every shape on
    ''' the first. Left with interval 5 and positions 2, 3, 3 and 9 gives slots 0, 1, 1 and 2,
    ''' targets 2, 7, 7 and 12, and offsets 0, 4, 4 and 3. Shapes move directly through MoveOffset
    ''' and Refresh, without an undo buffer or the page's move steps.
    ''' </summary>
    Public Sub SetInterval(ByVal baseType As SdoIntervalBaseTypes, ByVal interval As Double)
        If Me.Count = 0 Then Exit Sub
        If interval < 0 Then Exit Sub

        '2005.07.08　追加　重複位置のときは間隔0

        Dim dataItemArray(0) As AlignDataType
        Dim stockCount As Integer = IntervalSub(baseType, dataItemArray)
        Dim alignIndex As Integer = 0
        Dim basePosition As Double = dataItemArray(0).Position
        For index As Integer = 1 To stockCount - 1
            Dim offset As Double
            Dim shape As SdoShape = Me.Shapes.Item(dataItemArray(index).ShapeKey)
            ' The duplicate test compares original sorted positions, not moved ones, because
            ' moving shapes does not change the array.
            If SdoPoint.IdenticalPointValue(dataItemArray(index).Position, dataItemArray(index - 1).Position) Then
                '重複位置のもの
            Else
                alignIndex += 1
            End If
            ' Left and Bottom are sorted ascending, so later slots land at larger positions; Right
            ' and Top are sorted descending and land at smaller ones.
            If baseType = SdoIntervalBaseTypes.Left OrElse baseType = SdoIntervalBaseTypes.Bottom Then
                offset = basePosition + (interval * alignIndex) - dataItemArray(index).Position
            Else
                offset = basePosition - (interval * alignIndex) - dataItemArray(index).Position
            End If

            If baseType = SdoIntervalBaseTypes.Left OrElse baseType = SdoIntervalBaseTypes.Right Then
                shape.MoveOffset(offset, 0)
            Else
                shape.MoveOffset(0, offset)
            End If

            shape.Refresh()
        Next

    End Sub

    ''' <summary>
    ''' Fills datas with the edge position and Key of each independent selection, skipping children
    ''' whose topmost ancestor is selected. It then selection-sorts the filled part, ascending for
    ''' Left and Bottom and descending for Right and Top. Returns how many entries were filled;
    ''' entries past that keep default values.
    ''' </summary>
    Protected Function IntervalSub(ByVal baseType As SdoIntervalBaseTypes, ByRef datas() As AlignDataType) As Integer
        '全てのデータを配列に
        ReDim datas(Me.Count - 1)
        Dim stockCount As Integer = 0
        For index As Integer = Me.Count - 1 To 0 Step -1
            Dim shape As SdoShape = _items(index)

            If shape.ParentShapeKey <> -1 Then
                If Me.Contains(shape.TopMost) Then
                    '同じシェイプが選択されている場合は無視
                    shape = Nothing
                End If
            End If

            If shape IsNot Nothing Then
                Dim rect As SdoRectRegion = shape.RectRegion
                With datas(stockCount)
                    Select Case baseType
                        Case SdoIntervalBaseTypes.Left
                            .Position = rect.X1
                        Case SdoIntervalBaseTypes.Right
                            .Position = rect.X2
                        Case SdoIntervalBaseTypes.Top
                            .Position = rect.Y2
                        Case Else
                            .Position = rect.Y1
                    End Select
                    .ShapeKey = shape.Key
                End With
                stockCount += 1
            End If
        Next

        '位置別で降順/昇順ソート
        For index As Integer = 0 To stockCount - 2
            ' bmIndex tracks the extreme position in the unsorted tail, which is then swapped into
            ' slot index.
            Dim bmIndex As Integer = index

            For orderIndex As Integer = index + 1 To stockCount - 1
                Select Case baseType
                    Case SdoIntervalBaseTypes.Left, SdoIntervalBaseTypes.Bottom
                        If datas(orderIndex).Position < datas(bmIndex).Position Then bmIndex = orderIndex
                    Case Else  '上方、右方
                        If datas(orderIndex).Position > datas(bmIndex).Position Then bmIndex = orderIndex
                End Select
            Next

            If index = bmIndex Then
                '入れ替えの必要なし
            Else
                Dim tmp As AlignDataType = datas(index)
                datas(index) = datas(bmIndex)
                datas(bmIndex) = tmp
            End If
        Next

        Return stockCount
    End Function


    ''' <summary>
    ''' Pairs an edge position with the Key of its shape; the Key fetches the shape from the page
    ''' again after sorting.
    ''' </summary>
    Protected Structure AlignDataType
        Public Position As Double
        Public ShapeKey As Integer
    End Structure

    ''' <summary>
    ''' Looks only at the first two independent selections and returns the top-level ones among
    ''' them, so the list holds at most two shapes; an independent child still counts toward the two
    ''' but is not added.
    ''' </summary>
    Public Function GetShapeListOfLineEdit() As SdoShapeList
        Dim result As New SdoShapeList()
        Dim ownerCount As Integer = 0
        For Each item As SdoShape In Me
            If IsIndependentSelect(item) Then
                If item.ParentShapeKey = -1 Then
                    result.Add(item)
                End If

                ownerCount += 1
                If ownerCount >= 2 Then Exit For
            End If
        Next

        Return result
    End Function

    Public Function GetAllSelectedShapeList() As SdoShapeList
        Return GetAllSelectedShapeList(Nothing)
    End Function

    ''' <summary>
    ''' Walks every shape on the page and returns those whose topmost ancestor is selected, in the
    ''' page's collection order; when topMostShape is given, only shapes under that ancestor are
    ''' kept.
    ''' </summary>
    Public Function GetAllSelectedShapeList(ByVal topMostShape As SdoShape) As SdoShapeList
        Dim result As New SdoShapeList()
        For Each shp As SdoShape In _page.Shapes
            Dim topShape As SdoShape = shp.TopMost()
            If Me.Contains(topShape) Then
                If topMostShape Is Nothing OrElse topShape Is topMostShape Then
                    result.Add(shp)
                End If
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' 登録されている図形のリンク状態をチェックし、登録の内容を更新する。
    ''' <br/>・図形削除に伴う連結解除への対応
    ''' <br/>・パンモードでの連結図形への対応
    ''' </summary>
    Public Sub Refresh()
        '選択されているパン(単体=グループ図形も含む)がリンク図形を持っている
        '場合に、そのリンク図形が無い場合は、登録から抹消対象とする
        Dim addSelectionShape As New SdoShapeList

        '最後の図形から確認するため、逆順で確認する
        Dim snapshot As SdoShape() = _items.ToArray()
        For i As Integer = snapshot.Length - 1 To 0 Step -1
            ' The loop runs over a copy so that removing entries, including descendants,
            ' does not shift entries still to be visited.
            Dim item As SdoShape = snapshot(i)

            'パン図形の場合はリンク図形をチェック
            If item.ParentShapeKey = -1 Then
                ' Descendants with ParentAsync set that are not yet selected are collected here
                ' and added only after the loop, leaving the snapshot walk unaffected.
                Dim childShapes As SdoShapeList = item.GetAllChildShapeList

                'リンク図形をチェック、選択開始されていれば登録に追加
                For Each childShape As SdoShape In childShapes
                    If childShape.ParentAsync AndAlso Not _items.Contains(childShape) Then
                        addSelectionShape.Add(childShape)
                    End If
                Next

                'リンク図形の場合、選択開始状態か確認、解除されていれば
                '登録を抹消
            ElseIf Not item.ParentAsync Then
                ' A child whose ParentAsync is no longer set is dropped along with its selected
                ' children; if an ancestor's removal already took it, Remove ignores it.
                Me.Remove(item)
            End If
        Next

        '追加選択される図形があれば処理
        For Each item As SdoShape In addSelectionShape
            Add(item)
        Next

    End Sub

End Class

'----------------------------------------------------------------------------------------------------------------------
'----------------------------------------------------------------------------------------------------------------------
<Serializable()> Public Class SdoShapeTypeItem
    Inherits Belnedex.BaseCollections.DataFixedKeyObjectItemBase(Of _
        SdoShapeTypeItemCollection, _
        SdoShapeTypes, _
        SdoShapeTypeItem)
    '-----------------------------------------------------------------
    'コンストラクタ定義
    '-----------------------------------------------------------------
    Public Sub New(ByVal ownerCollection As SdoShapeTypeItemCollection, ByVal key As SdoShapeTypes)
        ' Passes the owning collection and the shape type key to the base item; this class adds no
        ' state of its own.
        MyBase.New(ownerCollection, key)
    End Sub
End Class

''' <summary>
''' Catalog of shape types, one item for each SdoShapeTypes value listed in the constructor, each
''' paired with a display name and an image resource.
''' </summary>
<Serializable()> Public Class SdoShapeTypeItemCollection
    Inherits Belnedex.BaseCollections.DataFixedKeyCollectionBase(Of _
        SdoShapeTypeItemCollection, _
        SdoShapeTypes, _
        SdoShapeTypeItem)

    '-----------------------------------------------------------------
    'コンストラクタ定義
    '-----------------------------------------------------------------
    Public Sub New()
        ' Each call passes a type key, its display name and an image; several types share an
        ' image, such as the two polyline kinds, and the CAD page with the custom types.
        Add(SdoShapeTypes.線分, "線分", My.Resources.ShapeLine)
        Add(SdoShapeTypes.円弧, "円弧", My.Resources.ShapeArc)
        Add(SdoShapeTypes.スプライン, "スプライン", My.Resources.ShapeSpline)
        Add(SdoShapeTypes.ポリライン, "ポリライン", My.Resources.ShapePolyline)  '2011.12.27 追加
        Add(SdoShapeTypes.直角ポリライン, "直角ポリライン", My.Resources.ShapePolyline)
        Add(SdoShapeTypes.長方形, "長方形", My.Resources.ShapeRectangle)
        Add(SdoShapeTypes.円, "円", My.Resources.ShapeCircle)
        Add(SdoShapeTypes.楕円, "楕円", My.Resources.ShapeEllipse)
        Add(SdoShapeTypes.点, "点", My.Resources.ShapePoint)   '2011.12.27 追加
        Add(SdoShapeTypes.図面間表示位置同期点, "図面間表示位置同期点", My.Resources.ShapeStartingPoint)
        Add(SdoShapeTypes.領域, "領域", My.Resources.ShapeRegion)
        Add(SdoShapeTypes.テキスト, "テキスト", My.Resources.ShapeText)
        Add(SdoShapeTypes.イメージ, "イメージ", My.Resources.ShapeImage)
        Add(SdoShapeTypes.CADページ, "CADページ", My.Resources.ShapeUser)
        Add(SdoShapeTypes.グループ, "グループ", My.Resources.ShapeGroup)
        Add(SdoShapeTypes.カスタム図形1, "カスタム図形1", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形2, "カスタム図形2", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形3, "カスタム図形3", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形4, "カスタム図形4", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形5, "カスタム図形5", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形6, "カスタム図形6", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形7, "カスタム図形7", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形8, "カスタム図形8", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形9, "カスタム図形9", My.Resources.ShapeUser)
        Add(SdoShapeTypes.カスタム図形10, "カスタム図形10", My.Resources.ShapeUser)
    End Sub

    ''' <summary>
    ''' Item factory for the base collection, returning a new SdoShapeTypeItem owned by this
    ''' collection for the given key.
    ''' </summary>
    Protected Overrides Function CreateItem(ByVal key As SdoShapeTypes) As Object
        Return New SdoShapeTypeItem(Me, key)
    End Function
End Class
