' Sets up and tears down an SdoPage: its layer and shape collections, its undo and selection
' state, and the WinForms window that displays it. The constructor gives the main layers and the
' three view layer sets (back, mid and front) one "#General" layer each, and it may allocate
' drawing devices straight away; otherwise the devices are created when OwnerContainer is set.
' Setting OwnerContainer builds a panel, scrollbars and a picture box, lays them out, and sizes
' the back and front SdoDevice to the picture box. AllocateDevice can reuse surfaces published on
' SdoRoot, so pages of the same size share them, and each reallocation rebuilds the pens and
' brushes, which are coloured from the paper colour. Activate refits the window, syncs the view
' with the root's current page and draws, and only after that makes this page the root's
' ActivePage.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Belnedex.Win32Api
Imports System.Drawing.Imaging
Imports System.Diagnostics.CodeAnalysis

Partial Public NotInheritable Class SdoPage
    Implements IDisposable

    ''' <summary>
    ''' The order matters: the layer collections and the "#General" layers must exist before
    ''' AllocateDevice runs, because building draw args reads the root's EnvironmentColors. A
    ''' non-empty surfaceSize therefore needs a non-null root. The font cache is created only after
    ''' AllocateDevice, so a DrawArgsInitialized handler raised during construction sees
    ''' TextFontCacheDic as Nothing.
    ''' </summary>
    Public Sub New(ByVal root As SdoRoot, ByVal surfaceSize As Size)
        _root = root

        _undoBuffers = New SdoUndoBufferCollection(Me)
        _selection = New SdoShapeSelection(Me)

        Dim gLayer As SdoLayer
        _layers = New SdoLayerCollection(Me)
        ' The key goes straight into the field rather than through ActiveLayerKey, so no
        ' ActiveLayerChanged event fires while the page is being built.
        gLayer = _layers.Add(0, "#General")
        gLayer.GroupName = "#General"
        _activeLayerKey = gLayer.Key

        _activeActionShapes = New SdoShapeCollection(Me)

        _shapes = New SdoShapeCollection(Me)

        Dim gBackLayer As SdoLayer
        _viewBackLayers = New SdoLayerCollection(Me)
        gBackLayer = _viewBackLayers.Add(0, "#General")
        gBackLayer.GroupName = "#General"
        ' Each view shape collection is bound to its own layer collection, so back, mid and front
        ' shapes resolve their layers separately from the main _layers.
        _viewBackShapes = New SdoShapeCollection(Me, _viewBackLayers, Nothing, False)

        Dim gMidLayer As SdoLayer
        _viewMidLayers = New SdoLayerCollection(Me)
        gMidLayer = _viewMidLayers.Add(0, "#General")
        gMidLayer.GroupName = "#General"
        _viewMidShapes = New SdoShapeCollection(Me, _viewMidLayers, Nothing, False)

        Dim gFrontLayer As SdoLayer
        _viewFrontLayers = New SdoLayerCollection(Me)
        gFrontLayer = _viewFrontLayers.Add(0, "#General")
        gFrontLayer.GroupName = "#General"
        _viewFrontShapes = New SdoShapeCollection(Me, _viewFrontLayers, Nothing, False)

        ' With an empty size no device is made here. The devices are then allocated later by
        ' ResizeWindowPictureBox, once OwnerContainer supplies a window.
        If Not surfaceSize.IsEmpty Then AllocateDevice(surfaceSize)

        _textFontCacheDic = New Dictionary(Of String, Font)
        ' The selection mode starts with the page's own mouse handlers.
        ResetActionMouseSelection()
    End Sub

    ''' <summary>
    ''' Runs only once. It first unhooks this page from the root, then disposes the window while the
    ''' window fields are still set, and only then drops the references, because DisposeWindow needs
    ''' them.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If _isDisposed Then Return
        If disposing Then
        End If

        If _root IsNot Nothing Then
            ' This is cleared only when the root points at this page, so another page that is
            ' active is left alone and the root never keeps a disposed page as its ActivePage.
            If _root.ActivePage Is Me Then _root.ActivePage = Nothing
        End If
        ' This must run before _windowPanel and the related fields are set to Nothing below.
        DisposeWindow(disposing)

        _root = Nothing '＜所有しない＞ SdoRoot
        _ownerContainer = Nothing '＜所有しない＞ System.Windows.Forms.Control
        _windowPanel = Nothing ' WindowPanel ※ DisposeWindowでDispose済み
        _windowPictureBox = Nothing '＜所有しない＞ WindowPictureBox
        _windowVScrollBar = Nothing ' System.Windows.Forms.VScrollBar
        _windowHScrollBar = Nothing ' System.Windows.Forms.HScrollBar
        _windowCornerPanel = Nothing ' System.Windows.Forms.Panel
        _autoScrollTimer = Nothing ' System.Windows.Forms.Timer
        _backDevice = Nothing ' SdoDevice
        _frontDevice = Nothing ' SdoDevice
        _screenDrawArgs = Nothing ' SdoShapeDrawArgs
        _shapeSelectionDrawArgs = Nothing ' SdoShapeSelectionDrawArgs
        _mouseActionDrawArgs = Nothing ' SdoMouseActionDrawArgs
        _paper = Nothing '＜所有しない＞ SdoPaper
        _activeActionShapes = Nothing ' SdoShapeCollection
        _activeActionShape = Nothing '＜所有しない＞ SdoShape
        _activeActionArgument = Nothing ' SdoShapeActionArgs
        _mouseDownEventArgs = Nothing ' System.Windows.Forms.MouseEventArgs
        _mouseDownShape = Nothing ' SdoShape
        _mouseDownShapeEditHandle = Nothing ' SdoShapeEditHandle
        _mouseDownHitTestRect = Nothing ' SdoRectRegion
        _mouseDownHitShapeList = Nothing ' List(Of SdoMouseDownHitShape)
        _mouseMoveEventArgs = Nothing ' System.Windows.Forms.MouseEventArgs
        _actionMouseMoveLineTipConnectionInfoDic = Nothing ' Dictionary(Of SdoShape, SdoLineTipConnectionInfo()) ※値はArray.Clear、値配列内はオブジェクト＜所有しない＞ SdoLineTipConnectionInfo
        _actionMouseMovedFunctionPointFoundInfo = Nothing ' SdoMouseMovedFunctionPointFoundInfo
        _actionMouseSaveCursor = Nothing ' System.Windows.Forms.Cursor
        _actionSelectionMouseDowndCursor = Nothing ' System.Windows.Forms.Cursor
        _tag = Nothing ' 要素：＜所有しない＞ String
        _backgroundPage = Nothing ' SdoPage
        _activeRegionFindLayerKeys = Nothing ' 要素：値
        _connectPointLinkPages = Nothing '＜所有しない＞ SdoPage
        _defaultScreenImageZoomQuality = Nothing '＜所有しない＞ ImageZoomQuality
        _viewBackShapes = Nothing ' SdoShapeCollection
        _viewBackLayers = Nothing ' SdoLayerCollection
        _viewMidShapes = Nothing ' SdoShapeCollection
        _viewMidLayers = Nothing ' SdoLayerCollection
        _viewFrontShapes = Nothing ' SdoShapeCollection
        _viewFrontLayers = Nothing ' SdoLayerCollection
        _selection = Nothing ' SdoShapeSelection
        _undoBuffers = Nothing ' SdoUndoBufferCollection
        _shapes = Nothing ' SdoShapeCollection
        _layers = Nothing ' SdoLayerCollection
        _textFontCacheDic = Nothing ' Dictionary(Of String, Font)

        ' The flag is set last, so a second Dispose call returns at the guard at the top.
        _isDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes the page's window and resources, then suppresses finalization, since the cleanup
    ''' has already run.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' このSdoPageの所有者であるSdoRootオブジェクト。
    ''' </summary>
    ''' <returns>SdoRootオブジェクトを返します。</returns>
    Public ReadOnly Property Root() As SdoRoot
        Get
            Return _root
        End Get
    End Property

    ''' <summary>
    ''' テキスト描画で使用するフォントのキャッシュDIC
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TextFontCacheDic As Dictionary(Of String, Font)
        Get
            Return _textFontCacheDic
        End Get
    End Property

    ''' <summary>
    ''' テキスト描画で使用するフォントのキャッシュDICをクリアします。
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearFontCache()
        ' Must not be called after Dispose, because Dispose sets the dictionary to Nothing.
        _textFontCacheDic.Clear()
    End Sub

    ''' <summary>
    ''' このSdoPageが保存されたか、されていないかを調べるためのフラグプロパティです。
    ''' SdoPageは直接保存できないので、ドキュメントとして保存した後はSdoDocumentからtrueに設定されます。
    ''' </summary>
    ''' <value>このSdoPageが保存されたか、されていないかを示す値を設定します。</value>
    ''' <returns>このSdoPageが保存されたか、されていないかを示す値を返します。</returns>
    ''' <remarks></remarks>
    Public Property Saved() As Boolean
        Get
            Return _saved
        End Get
        Set(ByVal Value As Boolean)
            _saved = Value
        End Set
    End Property

    ''' <summary>
    ''' A new page starts unsaved. Setting the value raises no event and runs no other code.
    ''' </summary>
    Private _saved As Boolean = False

    ''' <summary>
    ''' 操作対象図形リスト。ポインタは保持しますが、ポインタが参照しているオブジェクトを所有しません。
    ''' </summary>
    Public ReadOnly Property ActiveActionShapes() As SdoShapeCollection
        Get
            Return _activeActionShapes
        End Get
    End Property

    ''' <summary>
    ''' 図形のコピーが可なら true です。
    ''' </summary>
    Private _allowShapeCopy As Boolean = True

    ''' <summary>
    ''' 図形のコピーが可なら true です。
    ''' </summary>
    Public Property AllowShapeCopy() As Boolean
        Get
            Return _allowShapeCopy
        End Get
        Set(ByVal Value As Boolean)
            _allowShapeCopy = Value
        End Set
    End Property

    ''' <summary>
    ''' 他のアプリケーションに対する図形のコピーが可なら true です。
    ''' </summary>
    Private _allowShapeControlCopy As Boolean = True

    ''' <summary>
    ''' 他のアプリケーションに対する図形のコピーが可なら true です。
    ''' </summary>
    Public Property AllowShapeControlCopy() As Boolean
        Get
            Return _allowShapeControlCopy
        End Get
        Set(ByVal Value As Boolean)
            _allowShapeControlCopy = Value
        End Set
    End Property

    ''' <summary>
    ''' 図形のペーストが可なら true です。
    ''' </summary>
    Private _allowShapePaste As Boolean = True

    ''' <summary>
    ''' 図形のペーストが可なら true です。
    ''' </summary>
    Public Property AllowShapePaste() As Boolean
        Get
            Return _allowShapePaste
        End Get
        Set(ByVal Value As Boolean)
            _allowShapePaste = Value
        End Set
    End Property

    ''' <summary>
    ''' 図形の削除が可なら true です。
    ''' </summary>
    Private _allowShapeDelete As Boolean = True

    ''' <summary>
    ''' 図形の削除が可なら true です。
    ''' </summary>
    Public Property AllowShapeDelete() As Boolean
        Get
            Return _allowShapeDelete
        End Get
        Set(ByVal Value As Boolean)
            _allowShapeDelete = Value
        End Set
    End Property

    ''' <summary>
    ''' 図形の移動が可なら true です。
    ''' </summary>
    Private _allowShapeMove As Boolean = True

    ''' <summary>
    ''' 図形の移動が可なら true です。
    ''' </summary>
    Public Property AllowShapeMove() As Boolean
        Get
            Return _allowShapeMove
        End Get
        Set(ByVal Value As Boolean)
            _allowShapeMove = Value
        End Set
    End Property

    ''' <summary>
    ''' 自動的な線端の接続が有効なら true を返します。
    ''' </summary>
    Public ReadOnly Property IsAutoLineTipConnection() As Boolean
        Get
            ' Returns False when the page has no root, whereas EnvironmentColors below reads _root
            ' without any check.
            Return If(_root IsNot Nothing AndAlso _root.IsAutoLineTipConnection, True, False)
        End Get
    End Property

    ''' <summary>
    ''' このSdoPageで使用する環境色を格納しているSdoEnvironmentColorsオブジェクト。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EnvironmentColors() As SdoEnvironmentColors
        Get
            Return _root.EnvironmentColors
        End Get
    End Property

    ''' <summary>
    ''' このSdoPageのレイヤー構成を保持しているSdoLayerCollectionオブジェクト。
    ''' </summary>
    Public ReadOnly Property Layers() As SdoLayerCollection
        Get
            Return _layers
        End Get
    End Property

    ''' <summary>
    ''' 操作対象のレイヤーキー。
    ''' </summary>
    Public Property ActiveLayerKey() As Integer
        Get
            Return _activeLayerKey
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value again does nothing, so ActiveLayerChanged fires only on
            ' a real change. The key is not checked against _layers; an unknown key just makes
            ' ActiveLayer return Nothing.
            If value = _activeLayerKey Then Return

            _activeLayerKey = value
            OnActiveLayerChanged(New EventArgs())
        End Set
    End Property
    ''' <summary>
    ''' -1 is only the starting value; the constructor replaces it with the key of the "#General"
    ''' layer.
    ''' </summary>
    Private _activeLayerKey As Integer = -1

    ''' <summary>
    ''' 操作可能対象の、現在の操作対象のSdoLayerへの参照。
    ''' </summary>
    ''' <returns>操作可能対象の、現在の操作対象のSdoLayerへの参照を返します。</returns>
    Public ReadOnly Property ActiveLayer() As SdoLayer
        Get
            ' Looks the key up first, so a key that is stale or unknown gives Nothing rather than
            ' an indexer failure.
            Return If(_layers.Contains(_activeLayerKey), _layers(_activeLayerKey), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' 選択中の図形の属するレイヤーキーを取得します。（１つの場合のみ）
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSelectedShapeLayerKey() As Integer
        ' -1 means either that nothing is selected or that the selected shapes span more than one
        ' layer. Every shape in _shapes is checked, and a shape counts when the selection holds
        ' its TopMostKey or its TopParentKey, so members of a selected group are checked through
        ' their top key. For example, a group whose members are all on layer 2 gives 2; if one
        ' member is on layer 3, the loop resets to -1 and stops.
        Dim lk As Integer = -1
        If _selection.Count <> 0 Then
            For Each shape In _shapes
                If _selection.Contains(shape.TopMostKey) OrElse _selection.Contains(shape.TopParentKey) Then
                    'Selectionの最上位キーとshapeの最上位キーが同じの場合のみ対象
                    If lk = -1 Then
                        lk = shape.LayerKey
                    ElseIf lk <> shape.LayerKey Then
                        lk = -1
                        Exit For
                    End If
                End If
            Next
        End If
        Return lk
    End Function

    ''' <summary>
    ''' 選択中の図形の属するレイヤーを取得します。（１つの場合のみ）
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSelectedShapeLayer() As SdoLayer
        ' Uses the same single-layer rule as GetSelectedShapeLayerKey, and returns Nothing when
        ' the resulting key is not in _layers.
        Dim lk = GetSelectedShapeLayerKey()
        Return If(_layers.Contains(lk), _layers(lk), Nothing)
    End Function


    ''' <summary>
    ''' 領域検索で有効なレイヤーキーリスト
    ''' </summary>
    Public Property ActiveRegionFindLayerKeys As Integer()
        Get
            ' Returns a copy, so changing the returned array leaves the stored list unchanged.
            Return _activeRegionFindLayerKeys.ToArray()
        End Get
        Set(ByVal value As Integer())
            ' The comparison depends on order: storing {1, 2} over {2, 1} counts as a change and
            ' replaces the list. Nothing or an empty array clears the list, and the event fires
            ' only if the list had items. Duplicate keys are stored exactly as given.
            Dim changed As Boolean = False
            If value IsNot Nothing AndAlso value.Length <> 0 Then
                ' 比較
                If _activeRegionFindLayerKeys.Count = value.Length Then
                    For i As Integer = 0 To _activeRegionFindLayerKeys.Count - 1
                        If _activeRegionFindLayerKeys(i) <> value(i) Then
                            changed = True
                            Exit For
                        End If
                    Next
                Else
                    changed = True
                End If
                ' 値の設定
                If changed Then
                    _activeRegionFindLayerKeys.Clear()
                    _activeRegionFindLayerKeys.AddRange(value)
                End If
            Else
                If _activeRegionFindLayerKeys.Count <> 0 Then
                    _activeRegionFindLayerKeys.Clear()
                    changed = True
                End If
            End If
            If changed Then OnActiveRegionFindLayersChanged(New EventArgs())
        End Set
    End Property
    Private _activeRegionFindLayerKeys As New List(Of Integer)

    ''' <summary>
    ''' 領域検索で有効なレイヤー
    ''' </summary>
    Public ReadOnly Property ActiveRegionFindLayers As SdoLayer()
        Get
            Dim lst As New List(Of SdoLayer)
            For Each lkey In _activeRegionFindLayerKeys
                ' Keys with no matching layer are skipped without notice, so the result can be
                ' shorter than ActiveRegionFindLayerKeys. Its order follows the key list.
                If _layers.Contains(lkey) Then lst.Add(_layers(lkey))
            Next
            Return lst.ToArray
        End Get
    End Property

#Region "Shapes"
    ''' <summary>
    ''' このSdoPageに所属するすべての図形が格納されているSdoShapeCollectionオブジェクト。
    ''' SdoShapeクラスを参照してください。図形は単一で存在する他に、複数で「グループ」という系列を作っている場合がありますが、このプロパティから得られるSdoShapeCollectionには既にグループ化されている図形同士や、単独図形、また「有効な寸法を持たない制御図形」も含んでいます（ShapesプロパティによってSdoPageに所属するすべての図形を得ます）。
    ''' </summary>
    Public ReadOnly Property Shapes() As SdoShapeCollection
        Get
            Return _shapes
        End Get
    End Property
#End Region

#Region "Selection"
    ''' <summary>
    ''' 選択中の図形リスト。
    ''' </summary>
    Public ReadOnly Property Selection() As SdoShapeSelection
        Get
            Return _selection
        End Get
    End Property

#End Region

#Region "Undo"
    ''' <summary>
    ''' アンドゥバッファ。
    ''' </summary>
    Public ReadOnly Property UndoBuffers() As SdoUndoBufferCollection
        Get
            Return _undoBuffers
        End Get
    End Property
#End Region

#Region "LaneLink"
    ''' <summary>
    ''' LaneLink情報
    ''' </summary>
    Public Property ConnectPointLinkPages() As ICollection(Of SdoPage)

#End Region

#Region "ViewFrontBack"
    ''' <summary>
    ''' 最背面レイヤー用 SdoLayerCollection。
    ''' </summary>
    Public ReadOnly Property ViewBackLayers() As SdoLayerCollection
        Get
            Return _viewBackLayers
        End Get
    End Property

    ''' <summary>
    ''' 最背面レイヤーに属する図形リスト。
    ''' </summary>
    Public ReadOnly Property ViewBackShapes() As SdoShapeCollection
        Get
            Return _viewBackShapes
        End Get
    End Property

    ''' <summary>
    ''' 中間レイヤー用 SdoLayerCollection。
    ''' </summary>
    Public ReadOnly Property ViewMidLayers() As SdoLayerCollection
        Get
            Return _viewMidLayers
        End Get
    End Property

    ''' <summary>
    ''' 中間レイヤーに属する図形リスト。
    ''' </summary>
    Public ReadOnly Property ViewMidShapes() As SdoShapeCollection
        Get
            Return _viewMidShapes
        End Get
    End Property

    ''' <summary>
    ''' 最前面レイヤー用 SdoLayerCollection。
    ''' </summary>
    Public ReadOnly Property ViewFrontLayers() As SdoLayerCollection
        Get
            Return _viewFrontLayers
        End Get
    End Property

    ''' <summary>
    ''' 最前面レイヤーに属する図形リスト。
    ''' </summary>
    Public ReadOnly Property ViewFrontShapes() As SdoShapeCollection
        Get
            Return _viewFrontShapes
        End Get
    End Property
#End Region

#Region "DefaultScreenImageZoomQuality"
    ''' <summary>
    ''' スクリーン描画デバイスの画像イメージ補間品質
    ''' </summary>
    Public Property DefaultScreenImageZoomQuality() As ImageZoomQuality

#End Region

#Region "Window"
    ''' <summary>
    ''' このSdoPage が属する Parentコンテナコントロールの Child が WindowsForm.Controls.Add() された時に、それを受け取ります。
    ''' </summary>
    Public Property OwnerContainer() As Control
        Get
            Return _ownerContainer
        End Get
        Set(ByVal value As Control)
            ' Assigning the same container again keeps the existing window as it is. Any other
            ' value first disposes the old window.
            If value Is _ownerContainer Then Return

            DisposeWindow(True)
            ' The field must be assigned before CreateWindow, because CreateWindow subscribes to
            ' Resize through _ownerContainer.
            _ownerContainer = value

            ' Nothing leaves the page with no window, and therefore with no reallocated devices.
            If value Is Nothing Then Return

            CreateWindow(_ownerContainer)

            ' The resize is forced because the new panel's default bounds could already equal the
            ' client rectangle. That would skip the layout and leave the picture box and devices
            ' unsized.
            ResizeWindow(_ownerContainer.ClientRectangle.Location, _ownerContainer.ClientRectangle.Size, True) ' ForceResize

            ZoomAll()

            ' Copies the view position from whichever page the root currently has active, which is
            ' usually a different page.
            If _root.IsSyncViewLocation Then ImportViewLocation(_root.ActivePage)

            AdjustScrollBarPos()
        End Set
    End Property

    ''' <summary>
    ''' 属しているフォームオブジェクト。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OwnerForm() As System.Windows.Forms.Form
        Get
            ' Gives Nothing when there is no container; FindForm also gives Nothing when the
            ' container is not placed on a form.
            Return If(_ownerContainer IsNot Nothing, _ownerContainer.FindForm, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' 操作対象にします。
    ''' このメソッドが呼ばれるとSdoRootオブジェクトは呼び出されたSdoPageを操作対象に設定します。
    ''' </summary>
    Public Sub Activate()
        ' Without a container the page is neither redrawn nor made the root's ActivePage.
        If _ownerContainer Is Nothing Then Return

        Dim changed As Boolean = False

        ' The window is relaid out and the scale refreshed with the current _zoom only when the
        ' container's client bounds have changed since the last layout.
        If ResizeWindow(_ownerContainer.ClientRectangle.Location, _ownerContainer.ClientRectangle.Size, False) Then
            RefreshViewScale(_zoom)
            changed = True
        End If

        If _root.IsSyncViewLocation Then
            ' This runs before Root.ActivePage is reassigned, so _root.ActivePage here is still
            ' the previously active page whose view location is imported.
            If ImportViewLocation(_root.ActivePage) Then changed = True
        End If
        If changed Then AdjustScrollBarPos()

        ' The page is drawn before the panel is shown, so the old device contents are not
        ' displayed first.
        Draw()

        If _windowPanel IsNot Nothing Then _windowPanel.Visible = True

        Root.ActivePage = Me

        ' The mode and zoom events are raised after the page has become active, so root-level
        ' menus read this page's state.
        OnActionModeChanged(New EventArgs()) ' ルートメニューに統一
        OnZoomChanged(New EventArgs()) ' ルートメニューに統一
    End Sub

#Region "Window Event"
    ''' <summary>
    ''' Window要素の基となるコントロールを作成します。
    ''' </summary>
    ''' <param name="ownerContainer"></param>
    ''' <remarks></remarks>
    Private Sub CreateWindow(ByVal ownerContainer As Control)
        ' The panel is added to the container before its children, so the scrollbars, corner panel
        ' and picture box are laid out against its client area.
        _windowPanel = New WindowPanel
        With _windowPanel
            .BackColor = SystemColors.Control
        End With
        ownerContainer.Controls.Add(_windowPanel)

        If _windowScrollbarVisible Then
            _windowVScrollBar = New VScrollBar
            With _windowVScrollBar
                ' The vertical range runs from -32767 to 0 and the value starts at -32767. The
                ' horizontal bar below runs from 0 to 32767 and starts at 0.
                .Minimum = -32767
                .Tag = "1"  ' スクロールバー連動起動
                .Value = .Minimum
                .Tag = ""  ' スクロールバー連動起動
                .Maximum = 0
            End With
            _windowPanel.Controls.Add(_windowVScrollBar)

            _windowHScrollBar = New HScrollBar
            With _windowHScrollBar
                .Minimum = 0
                .Tag = "1"  ' スクロールバー連動起動
                .Value = .Minimum
                .Tag = ""  ' スクロールバー連動起動
                .Maximum = 32767
            End With
            _windowPanel.Controls.Add(_windowHScrollBar)

            _windowCornerPanel = New WindowCornerPanel
            With _windowCornerPanel
                .BackColor = SystemColors.Control
            End With
            _windowPanel.Controls.Add(_windowCornerPanel)
        End If

        _windowPictureBox = New WindowPictureBox
        ' Only key events are wired here; the picture box is the control that receives keyboard
        ' input for the page.
        AddHandler _windowPictureBox.KeyDown, AddressOf _windowPictureBox_KeyDown
        AddHandler _windowPictureBox.KeyUp, AddressOf _windowPictureBox_KeyUp
        _windowPanel.Controls.Add(_windowPictureBox)

        ' The timer is created disabled and is not started anywhere in this code.
        _autoScrollTimer = New Timer
        With _autoScrollTimer
            .Interval = SdoConstants.AutoScrollInterval
            .Enabled = False
        End With
        ' Removing the handler before adding it keeps a single Resize subscription when the window
        ' is rebuilt for a container that is already hooked.
        RemoveHandler _ownerContainer.Resize, AddressOf _ownerContainer_Resize
        AddHandler _ownerContainer.Resize, AddressOf _ownerContainer_Resize
    End Sub

    ''' <summary>
    ''' Returns True when the layout was applied, either because it was forced or because the bounds
    ''' differ. Activate uses that result to decide whether to refresh the scale and scrollbars. The
    ''' ByRef arguments are only read, never modified.
    ''' </summary>
    Private Function ResizeWindow(ByRef location As Point, ByRef size As Size, ByVal isAlways As Boolean) As Boolean
        Dim changed As Boolean = False
        If isAlways OrElse (_windowPanel.Location <> location OrElse _windowPanel.Size <> size) Then
            _windowPanel.Location = location
            _windowPanel.Size = size
            _windowPanel.TabStop = False

            If _windowVScrollBar IsNot Nothing Then
                ' The vertical bar stops short of the horizontal bar, and it is clamped to 1 pixel
                ' so a collapsed panel never gets a zero or negative size.
                Dim vSriollbarHeight As Integer = _windowPanel.ClientSize.Height - SystemInformation.HorizontalScrollBarHeight
                If vSriollbarHeight <= 0 Then vSriollbarHeight = 1
                _windowVScrollBar.Size = New Size(SystemInformation.VerticalScrollBarWidth, vSriollbarHeight)
                _windowVScrollBar.Location = New Point(_windowPanel.ClientSize.Width - _windowVScrollBar.Width, 0)
                _windowVScrollBar.Visible = _windowScrollbarVisible
                _windowVScrollBar.TabStop = False
            End If

            If _windowHScrollBar IsNot Nothing Then
                Dim hSriollbarWidth As Integer = _windowPanel.ClientSize.Width - SystemInformation.VerticalScrollBarWidth
                If hSriollbarWidth <= 0 Then hSriollbarWidth = 1
                _windowHScrollBar.Size = New Size(hSriollbarWidth, SystemInformation.HorizontalScrollBarHeight)
                ' With a 400x300 client area and 17-pixel system scrollbars, the vertical bar is
                ' 17x283 at (383,0), the horizontal bar is 383x17 at (0,283), and the corner panel
                ' is 17x17 at (383,283).
                _windowHScrollBar.Location = New Point(0, _windowPanel.ClientSize.Height - _windowHScrollBar.Height)
                _windowHScrollBar.Visible = _windowScrollbarVisible
                _windowHScrollBar.TabStop = False
            End If

            If _windowCornerPanel IsNot Nothing Then
                _windowCornerPanel.Size = New Size(SystemInformation.VerticalScrollBarWidth, SystemInformation.HorizontalScrollBarHeight)
                _windowCornerPanel.Location = New Point(_windowPanel.ClientSize.Width - _windowCornerPanel.Width, _windowPanel.ClientSize.Height - _windowCornerPanel.Height)
                _windowCornerPanel.Visible = _windowScrollbarVisible
                _windowCornerPanel.TabStop = False
            End If

            ' Resize WindowPictureBox
            ResizeWindowPictureBox()

            changed = True
        End If
        Return changed
    End Function

    ''' <summary>
    ''' The picture box fills the part of the panel that the scrollbars leave free. For a 400x300
    ''' client area with 17-pixel bars, that is 383x283 at (0,0). This relies on the scrollbars
    ''' having been created under the same _windowScrollbarVisible value.
    ''' </summary>
    Private Sub ResizeWindowPictureBox()
        With _windowPictureBox
            .Location = New Point(0, 0)
            Dim width As Integer = _windowPanel.ClientSize.Width
            Dim height As Integer = _windowPanel.ClientSize.Height
            If _windowScrollbarVisible Then
                width -= _windowVScrollBar.Width
                height -= _windowHScrollBar.Height
            End If
            ' Clamping to 1 keeps the device size that AllocateDevice receives non-empty when the
            ' panel is collapsed.
            If width <= 0 Then width = 1
            If height <= 0 Then height = 1
            .Size = New Size(width, height)
        End With
        AllocateDevice(_windowPictureBox.ClientSize)
    End Sub

    Private Sub AllocateDevice(ByVal size As Size)
        ' Reallocation happens only when no back device exists or when its view size differs from
        ' the requested size; the front device is assumed to track the back device's size.
        If _backDevice Is Nothing OrElse (_backDevice.ViewDeviceWidth <> size.Width OrElse _backDevice.ViewDeviceHeight <> size.Height) Then
            ' The old draw args are dropped before the devices change, because they were built
            ' against the previous devices.
            DisposeDrawArgs()

            If _backDevice Is Nothing Then
                If _root.SharedBackDeviceSurface Is Nothing Then
                    ' When the root holds no shared surface, the page allocates its own surface at
                    ' the requested size.
                    _backDevice = New SdoDevice(size, _root.IsSharedDeviceSurface)
                Else
                    ' The new device starts on the root's shared surface. If that surface has a
                    ' different size, the device allocates its own surface and clears the root's
                    ' reference, so the surface of the new size is published again below.
                    _backDevice = New SdoDevice(_root.SharedBackDeviceSurface, _root.IsSharedDeviceSurface)
                    If _root.SharedBackDeviceSurface.Size <> size Then
                        _backDevice.Allocate(size)
                        _root.SharedBackDeviceSurface = Nothing
                    End If
                End If
            Else
                ' An existing device either gets a fresh allocation, when nothing is shared or the
                ' sizes differ, or is switched onto the shared surface of the same size.
                If _root.SharedBackDeviceSurface Is Nothing OrElse (_root.SharedBackDeviceSurface.Size <> size) Then
                    _backDevice.Allocate(size)
                    _root.SharedBackDeviceSurface = Nothing
                Else
                    _backDevice.Allocate(_root.SharedBackDeviceSurface)
                End If
            End If

            ' The front device follows the same sharing rules as the back device, using the root's
            ' SharedFrontDeviceSurface.
            If _frontDevice Is Nothing Then
                If _root.SharedFrontDeviceSurface Is Nothing Then
                    _frontDevice = New SdoDevice(size, _root.IsSharedDeviceSurface)
                Else
                    _frontDevice = New SdoDevice(_root.SharedFrontDeviceSurface, _root.IsSharedDeviceSurface)
                    If _root.SharedFrontDeviceSurface.Size <> size Then
                        _frontDevice.Allocate(size)
                        _root.SharedFrontDeviceSurface = Nothing
                    End If
                End If
            Else
                If _root.SharedFrontDeviceSurface Is Nothing OrElse (_root.SharedFrontDeviceSurface.Size <> size) Then
                    _frontDevice.Allocate(size)
                    _root.SharedFrontDeviceSurface = Nothing
                Else
                    _frontDevice.Allocate(_root.SharedFrontDeviceSurface)
                End If
            End If

            ' When sharing is on and the root holds no surface, this page publishes its surfaces.
            ' For example, page A at 383x283 publishes its surfaces, page B of the same size
            ' reuses them, and page C at 500x400 allocates its own, clears the root's reference
            ' and publishes its own instead.
            If _root.IsSharedDeviceSurface Then
                If _root.SharedBackDeviceSurface Is Nothing Then _root.SharedBackDeviceSurface = _backDevice.Surface
                If _root.SharedFrontDeviceSurface Is Nothing Then _root.SharedFrontDeviceSurface = _frontDevice.Surface
            End If

            AllocateDrawArgs()

            ' Both flags are reset so that the new or reassigned surfaces count as not yet
            ' rendered.
            _isDeviceUpdated = False
            _root.IsSharedUpdateDeviceSurface = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the three draw-arg sets: the screen args and selection args draw on the back device,
    ''' and the mouse-action args draw on the front device. Every colour that depends on the paper
    ''' is taken from the current EnvironmentColors.Paper, so changing the paper colour takes effect
    ''' only after the next rebuild.
    ''' </summary>
    Private Sub AllocateDrawArgs()
        If _backDevice Is Nothing Then Return

        DisposeDrawArgs()

        Dim paperColor = EnvironmentColors.Paper

        _screenDrawArgs = New SdoShapeDrawArgs(_backDevice)
        With _screenDrawArgs
            .ConnectPointDrawPen = New Pen(Color.Blue, 2)
            .ConnectPointBackPen = New Pen(paperColor, 4)
            .LocationPointDrawPen = New Pen(Color.Red, 0)
            .LocationPointFillBrash = New SolidBrush(Color.Red)

            .PaperDraw = _paperVisible
            .OriginDraw = _originVisible
            .GridDraw = _gridVisible
            .LineWidthDraw = _lineWidthDraw
            .LineWidthEdgeDraw = _lineWidthEdgeDraw
            .FillDraw = True
            .StartingPointDraw = True
            .FunctionPointsDraw = True
            .ShapeColor = Color.Empty
            ' The mode comes from the paper's HSL brightness: white paper (1.0) gives Bright and
            ' black paper (0.0) gives Dark, with 0.5 itself counted as Bright.
            .PaperColorRightDarkMode = If(paperColor.GetBrightness >= 0.5F, SdoColorRightDarkModes.Bright, SdoColorRightDarkModes.Dark)


            ' VB names ignore case, so this field is the backing store of the
            ' DefaultScreenImageZoomQuality auto-property. A value set there is applied only when
            ' the draw args are next rebuilt, and Nothing keeps the SdoShapeDrawArgs default.
            If _defaultScreenImageZoomQuality IsNot Nothing Then
                .ImageZoomQuality = _defaultScreenImageZoomQuality
            End If
        End With

        _shapeSelectionDrawArgs = New SdoShapeSelectionDrawArgs(_screenDrawArgs.Device)
        With _shapeSelectionDrawArgs
            ' The base selection pen is chosen for contrast: light blue on dark paper and dark
            ' blue on bright paper.
            If _screenDrawArgs.PaperColorRightDarkMode = SdoColorRightDarkModes.Dark Then
                .DrawPenOfBase = New Pen(Color.LightBlue, 0)
            Else
                .DrawPenOfBase = New Pen(Color.DarkBlue, 0)
            End If
            .DrawPen = New Pen(paperColor, 0)
            .DrawPen.DashPattern = New Single() {3, 3}
            ' The hatch colour is the inverse of the paper colour at alpha 128. For example, white
            ' paper (255,255,255) gives semi-transparent black (128,0,0,0).
            .RegionBrush = New HatchBrush(HatchStyle.BackwardDiagonal, Color.FromArgb(128, 255 - paperColor.R, 255 - paperColor.G, 255 - paperColor.B), Color.Empty)
            .EditHandleOuterPen = New Pen(paperColor, 0)
            .EditHandlePinPen = New Pen(Color.Red, 0)
            .EditHandleMovePen = New Pen(Color.FromArgb(128, 128, 128))
            .EditHandleDeformPen = New Pen(Color.Blue, 0)
            .EditHandleAdjustPen = New Pen(Color.Green, 0)
            .EditHandleLockedBrush = New SolidBrush(Color.FromArgb(192, 192, 192))
        End With

        ' The mouse-action args draw on the front device but are built from the screen args. They
        ' come after the screen args because of that dependency.
        _mouseActionDrawArgs = New SdoMouseActionDrawArgs(_frontDevice, _screenDrawArgs)
        With _mouseActionDrawArgs
            .LineWidthDraw = False
            .LineWidthEdgeDraw = False

            ' Applying Not to the byte and masking with &HFF inverts the channel: for R = 200, Not
            ' gives -201, and -201 And &HFF gives 55, which is 255 - 200. This matches the
            ' inversion used for the hatch colour above.
            Dim r As Integer = &HFF And Not (paperColor.R)
            Dim g As Integer = &HFF And Not (paperColor.G)
            Dim b As Integer = &HFF And Not (paperColor.B)
            Dim invertedColor As Color = Color.FromArgb(r, g, b)
            ' The inverted colour at alpha 128 is used for the shape outline, the support lines,
            ' the pole lines and the selection rectangle, so they stay visible on any paper. Only
            ' SnapPoleLineOnPointPen uses the opaque inverted colour.
            Dim argbColor As Color = Color.FromArgb(128, r, g, b)
            .ShapeColor = argbColor
            .DrawPen = New Pen(argbColor, 0)
            .SupportDrawPen = New Pen(argbColor, 0)
            .SupportDrawPen.DashStyle = Drawing2D.DashStyle.Dash
            .PoleLinePen = New Pen(argbColor, 0)
            .PoleLinePen.DashStyle = Drawing2D.DashStyle.Dot
            .SelectionRectPen = New Pen(argbColor, 0)
            .SelectionRectPen.DashStyle = Drawing2D.DashStyle.Dash

            .SnapGridPen = New Pen(Color.DarkBlue, 1)
            .SnapIntersectPointPen = New Pen(Color.Blue, 2)
            .SnapTipPointPen = New Pen(Color.Blue, 2)
            .SnapMiddlePointPen = New Pen(Color.Blue, 2)
            .SnapOnLinePointPen = New Pen(Color.Blue, 2)
            .SnapConnectPointPen = New Pen(Color.Red, 2)
            .SnapConnectPointShapePen = New Pen(Color.LightCoral, 2)
            .SnapRightAngleNearConnectPointPen = New Pen(Color.LightSkyBlue, 2)
            .SnapLineIntervalPointPen = New Pen(Color.Blue, 1)
            .SnapPoleLineOnPointPen = New Pen(invertedColor, 0)

            .FitConnectPointBrush = New SolidBrush(Color.Red)
            .ActiveEditHandleBrush = New SolidBrush(Color.Red)

        End With
        ' The event is raised after all three sets exist, so handlers can adjust any pen or brush
        ' before the next draw.
        OnDrawArgsInitialized(EventArgs.Empty)
    End Sub
#End Region

#Region "WindowPinnedEvent"
    ''' <summary>
    ''' 更新が必要であることを示す値を返します。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private _isDeviceUpdated As Boolean = False
#End Region

#End Region

#Region "CustomShape Editor ID"
    ''' <summary>
    ''' A public field, not a property: assigning it runs no code and raises no event. The same
    ''' holds for every field below.
    ''' </summary>
    Public OperationModeCustomShapeUniqueName As String = ""
#End Region
#Region "Flag"
    ''' <summary>
    ''' These flags start as False and are only stored here; no code in this part of the class reads
    ''' them.
    ''' </summary>
    Public IsRAPolylineMoveEndpointsAddVertexesMode As Boolean = False
    Public IsClassicSdoRightAnglePolylineShapeDrawMode As Boolean = False
    Public IsPinHandleHidden As Boolean = False
    Public IsResizeHandleHidden As Boolean = False
#End Region
    ''' <summary>
    ''' These start as False and 0 and, like the fields above, can be written by any caller without
    ''' notification.
    ''' </summary>
    Public DrawArc2_isRightRotation As Boolean = False
    Public DrawArc2_lineLength As Double = 0
End Class
