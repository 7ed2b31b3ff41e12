' Keeps the wrapper's editing state and runs its polyline joins and splits. Setting the action
' mode updates the active page's height layer, the shared default cursor and the status text. The
' display toggles push background and origin visibility to every floor page of the active document
' and redraw it. The refresh-flag setters only store booleans, and the On* methods re-raise page
' events to the wrapper's own listeners. The join and split routines rebuild vertex lists from
' copies, log each change in an undo buffer unless told not to, and carry tube or wire data across
' the resulting pieces.
Imports Belnedex
Imports Belnedex.DrawingObjects
Imports System.Windows.Forms
Imports Talvato.CalculationObjects
Imports Lorvolin.DocumentObjects
Imports ppg = Lorvolin.PpgGlobalModule
Imports sdo = Belnedex.DrawingObjects
Imports System.Drawing

Partial Public Class PPGDSSdoWrapper : Inherits SdoWrapperBase

    ''' <summary>
    ''' The setter stores the key first and then applies that mode's side effects. Every handled
    ''' case sets the shared SdoConstants.DefaultCursor and raises a status message. The height
    ''' layer is made visible only in 高低差入力. The text index is 6 for EEEバルブ入力 and 5 for リンク入力, so
    ''' message order does not follow case order.
    ''' </summary>
    Public Property SdoWrapperActionMode() As SdoWrapperActionModeKeys
        Get
            Return _sdoWrapperActionMode
        End Get
        Set(ByVal value As SdoWrapperActionModeKeys)
            _sdoWrapperActionMode = value
            Select Case _sdoWrapperActionMode
                Case SdoWrapperActionModeKeys.Normal
                    ' Normal is the only case that resets the page's ActionMode and
                    ' WindowEnterFocus and clears the status text to an empty string.
                    Me._sdoActivePage.ActionMode = SdoActionModes.None
                    Me._sdoActivePage.Layers(ppg.ReservedLayerKeys.HeightLayer).Visible = False
                    Me._sdoActivePage.WindowEnterFocus = True
                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage("")
                Case SdoWrapperActionModeKeys.配管長入力 '配管長入力
                    '寸法入力(横)モードの終了
                    Me._sdoActivePage.Layers(ppg.ReservedLayerKeys.HeightLayer).Visible = False

                    ' Assigning InputMode goes through the override below, so any visible text box
                    ' is hidden as part of this mode switch.
                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 0))
                Case SdoWrapperActionModeKeys.高低差入力 '高低差入力
                    '寸法入力(横)モードの終了
                    Me._sdoActivePage.Layers(ppg.ReservedLayerKeys.HeightLayer).Visible = True

                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 1))
                Case SdoWrapperActionModeKeys.テキスト入力 'テキスト入力モードのキャンセル
                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 2))
                Case SdoWrapperActionModeKeys.ボールバルブ入力 'ボールバルブ入力のキャンセル
                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = PpgGlobalModule.SpgCursors.ModeBallvalveCursor
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 3))
                Case SdoWrapperActionModeKeys.ガス管弁キット入力 'RAPバルブ入力のキャンセル
                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = PpgGlobalModule.SpgCursors.ModeRAPvalveCursor
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 4))
                Case SdoWrapperActionModeKeys.EEEバルブ入力  'EEEバルブ入力のキャンセル
                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = PpgGlobalModule.SpgCursors.ModeEEEvalveCursor
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 6))
                Case SdoWrapperActionModeKeys.リンク入力 'リンク入力のキャンセル
                    InputMode = ppg.InputModeTypes.操作配線

                    SdoConstants.DefaultCursor = PpgGlobalModule.SpgCursors.ModeLinkCursor
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 5))
                Case SdoWrapperActionModeKeys.配管径入力
                    '寸法入力(横)モードの終了
                    Me._sdoActivePage.Layers(ppg.ReservedLayerKeys.HeightLayer).Visible = False

                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage("サイズ(径)を入力する配管をクリックしてください。")
                Case SdoWrapperActionModeKeys.分岐管選択
                    '寸法入力(横)モードの終了
                    Me._sdoActivePage.Layers(ppg.ReservedLayerKeys.HeightLayer).Visible = False

                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage("変更する分岐管にマウスを合わせてください。")
                Case SdoWrapperActionModeKeys.ライザー '2018/07/09 ライザー設定の解除
                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 7))
                Case SdoWrapperActionModeKeys.配管立上り立下がり
                    InputMode = ppg.InputModeTypes.冷媒配管

                    SdoConstants.DefaultCursor = Cursors.Default
                    RaiseEvent RefreshStatusMessage(_root.TextManager.GetText(TextResourceKeys.MSG_編集モード関連, 8))
                ' These two modes only store the key; cursor, layers and status text keep whatever
                ' the previous mode left.
                Case SdoWrapperActionModeKeys.フリーライン入力
                Case SdoWrapperActionModeKeys.フリー円弧入力
            End Select
        End Set
    End Property

    ''' <summary>
    ''' With no active document the setter only stores the field, and pages pick up nothing until
    ''' the property is set again.
    ''' </summary>
    Public Property ShowBackgroundImage() As Boolean
        Get
            Return Me._showBackgroundImage
        End Get
        Set(ByVal value As Boolean)
            Me._showBackgroundImage = value

            If Not _root.ActiveDocument Is Nothing Then
                For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems

                    For Each fl As Floor In ts.FloorList.Values
                        ' Both capture layers are looked up with Contains first, because a floor
                        ' page may have neither layer, and indexing a missing key would fail.
                        If fl.Page.Layers.Contains(ppg.ReservedLayerKeys.DrawingCaptureBackgroundPicture) Then
                            fl.Page.Layers(ppg.ReservedLayerKeys.DrawingCaptureBackgroundPicture).Visible = Me._showBackgroundImage
                        End If
                        If fl.Page.Layers.Contains(ppg.ReservedLayerKeys.DrawingCaptureBackgroundCAD) Then
                            fl.Page.Layers(ppg.ReservedLayerKeys.DrawingCaptureBackgroundCAD).Visible = Me._showBackgroundImage
                        End If
                        ' Every floor page is redrawn, even one that has neither background layer.
                        fl.Page.Draw()
                    Next
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same walk as ShowBackgroundImage: every floor page of every tubing system gets
    ''' the origin flag and is redrawn.
    ''' </summary>
    Public Property ShowOrigin() As Boolean
        Get
            Return Me._showOrigin
        End Get
        Set(ByVal value As Boolean)
            Me._showOrigin = value

            If Not _root.ActiveDocument Is Nothing Then
                For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems

                    For Each fl As Floor In ts.FloorList.Values
                        fl.Page.OriginVisible = Me._showOrigin
                        fl.Page.Draw()
                    Next
                Next
            End If
        End Set
    End Property

    Public ReadOnly Property TextBox() As TextBox
        Get
            Return Me._textBox
        End Get
    End Property

    ''' <summary>
    ''' Each SetRefreshFlg_ method sets one field and defaults to True, so calling it with False
    ''' clears that flag. Note that ModelNumber writes _refreshModelName and Accessories writes
    ''' _refreshGenerateAccessories.
    ''' </summary>
    Public Sub SetRefreshFlg_Branch(Optional ByVal value As Boolean = True)
        Me._refreshBranch = value
    End Sub

    Public Sub SetRefreshFlg_Connection(Optional ByVal value As Boolean = True)
        Me._refreshConnection = value
    End Sub

    Public Sub SetRefreshFlg_AutoRAPValve(Optional ByVal value As Boolean = True)
        Me._refreshAutoRAPValve = value
    End Sub

    Public Sub SetRefreshFlg_ModelNumber(Optional ByVal value As Boolean = True)
        Me._refreshModelName = value
    End Sub

    Public Sub SetRefreshFlg_Accessories(Optional ByVal value As Boolean = True)
        Me._refreshGenerateAccessories = value
    End Sub

    Public Sub SetRefreshFlg_Result(Optional ByVal value As Boolean = True)
        Me._refreshResult = value
    End Sub

    Public Sub SetRefreshFlg_ErrorList(Optional ByVal value As Boolean = True)
        Me._refreshErrorList = value
    End Sub

    Public Sub SetRefreshFlg_CleanlessPipingKit(Optional ByVal value As Boolean = True)
        Me._refreshCleanlessPipingKit = value
    End Sub

    Public Sub SetRefreshFlg_SizeUp(Optional ByVal value As Boolean = True)
        Me._refreshSizeUp = value
    End Sub

    Public Sub SetRefreshFlg_Elevation(Optional ByVal value As Boolean = True)
        Me._refreshElevation = value
    End Sub

    ''' <summary>
    ''' Sets every flag to value except two. _refreshAutoRAPValve is forced to False, and
    ''' _refreshSizeUp is left untouched. It also sets _refreshMainTubeSizeUp, which no single
    ''' setter here covers.
    ''' </summary>
    Public Sub SetRefreshFlg_All(Optional ByVal value As Boolean = True)
        Me._refreshBranch = value
        Me._refreshConnection = value
        Me._refreshModelName = value
        Me._refreshGenerateAccessories = value
        Me._refreshErrorList = value
        Me._refreshResult = value
        ' Cleared even when value is True, so the RAP valve refresh can only be requested through
        ' SetRefreshFlg_AutoRAPValve.
        Me._refreshAutoRAPValve = False
        Me._refreshCleanlessPipingKit = value
        Me._refreshElevation = value

        Me._refreshMainTubeSizeUp = value
    End Sub

    ''' <summary>
    ''' The On* methods pass the original sender and arguments straight through, so handlers
    ''' attached to the wrapper see the page's event unchanged.
    ''' </summary>
    Public Sub OnActionModeChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ActionModeChanged(sender, e)
    End Sub


    Public Sub OnShowContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs)
        RaiseEvent ShowContextMenu(sender, e)
    End Sub

    Public Sub OnShowCapacityErrorContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal obj As Object)
        RaiseEvent ShowCapacityErrorContextMenu(sender, e, obj)
    End Sub

    Public Sub OnZoomChanged(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ZoomChanged(sender, e)
    End Sub

    Public Sub OnShapeSelected(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ShapeSelected(sender, e)
    End Sub

    Public Sub OnRefreshResult()
        RaiseEvent RefreshResult()
    End Sub
    Public Sub OnRefreshToolBox()
        RaiseEvent RefreshToolBox()
    End Sub
    Public Sub OnRefreshStatusMessage(ByVal message As String)
        RaiseEvent RefreshStatusMessage(message)
    End Sub

    ''' <summary>
    ''' The base class stores the mode. Afterwards the text box is hidden if it exists and is
    ''' showing, so it does not stay on screen across input-mode changes.
    ''' </summary>
    Public Overrides Property InputMode() As PpgGlobalModule.InputModeTypes
        Get
            Return MyBase.InputMode
        End Get
        Set(ByVal value As PpgGlobalModule.InputModeTypes)

            MyBase.InputMode = value

            If Not Me._textBox Is Nothing Then
                If Me._textBox.Visible = True Then
                    Me._textBox.Hide()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds a page on the wrapper's _sdo object and tags it with its tubing system. Passing
    ''' initializeCancel = True skips InitializeSdoPage, which leaves the page without the setup
    ''' that call performs.
    ''' </summary>
    Public Overloads Function AddSdoPage(ByVal ts As TubingSystem, ByVal container As Control, Optional ByVal initializeCancel As Boolean = False, Optional ByVal fl As Floor = Nothing) As SdoPage

        Dim page As New SdoPage(Me._sdo)
        page.InitializeMouseEventArgsOnContainerLostFocus = False

        ' The Tag holds the tubing system, so code that has only the page can read the system back
        ' from it.
        page.Tag = ts

        If initializeCancel = False Then
            InitializeSdoPage(page)
        End If
        ' Set once the page has its paper, so the container's ZoomAll opens it on the whole paper.
        page.OwnerContainer = container

        Return page

    End Function

    ''' <summary>
    ''' The key is ts.Key × 1000 + fl.Key. For example, system 3 with floor 12 gives 3012, and
    ''' system 3 with no floor gives 3000. With no system the key is 0 even when a floor is given.
    ''' Keys stay distinct only while floor keys lie from 0 to 999; system 1 with floor 1000 equals
    ''' system 2 with no floor.
    ''' </summary>
    Public Function GetSdoPageKey(ByVal ts As TubingSystem, Optional ByVal fl As Floor = Nothing) As Integer
        Dim key As Integer = 0
        If Not ts Is Nothing Then
            key = ts.Key * 1000
            If Not fl Is Nothing Then
                key += fl.Key
            End If
        End If
        Return key
    End Function



    ''' <summary>
    ''' The body is empty, so it returns False unless a derived class overrides it.
    ''' </summary>
    Public Overridable Function ShowProperty(Optional ByVal editShape As sdo.SdoShape = Nothing) As Boolean
    End Function


    ''' <summary>
    ''' Looks at each image shape in the pending operation whose tag resolves to 室外機, 室内機, 氷蓄熱ユニット
    ''' or one of the listed controller types. For each, it checks whether another image already
    ''' sits in the same 200-unit grid cell. At the first conflict it shows a warning, sets e.Cancel
    ''' and returns False without looking at the remaining shapes. Otherwise it returns True.
    ''' </summary>
    Protected Overridable Function UnitShapePositionCheck(ByVal e As SdoCancelShapesEventArgs) As Boolean

        For Each sh As SdoShape In e.ShapeList
            If sh.ShapeType = SdoShapeTypes.イメージ Then
                Dim img As SdoImageShape = CType(sh, SdoImageShape)
                '2015/02/13 バインド座標のチェックよりも自由位置の室内機が少しでもかぶっていたらエラーとする
                '会議室・コンサートホール・映像・照明制御
                'ライトコントローラ・シアターコントローラ・ダミーコントローラ
                'LDラインコントローラ・LDインタフェースユニットを加える。
                Dim del_flg As Boolean = False
                ' A ShapeTagItem tag gives its type through ItemType, and any other tag is
                ' resolved with GetObjectType. Both branches accept the same list of types.
                If Not img.Tag Is Nothing AndAlso TypeOf img.Tag Is PpgGlobalModule.ShapeTagItem Then
                    Select Case CType(img.Tag, PpgGlobalModule.ShapeTagItem).ItemType

                        Case PpgGlobalModule.ObjectTypeKeys.室外機,
                                PpgGlobalModule.ObjectTypeKeys.室内機,
                                PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                            del_flg = True

                        Case PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ,
                        PpgGlobalModule.ObjectTypeKeys.マルチコントローラ,
                        PpgGlobalModule.ObjectTypeKeys.システムコントローラ,
                        PpgGlobalModule.ObjectTypeKeys.ゲートウェイ,
                        PpgGlobalModule.ObjectTypeKeys.通信アダプタ,
                        PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ
                            del_flg = True
                        Case Else

                    End Select
                Else
                    Select Case PpgGlobalModule.GetObjectType(img.Tag)

                        Case PpgGlobalModule.ObjectTypeKeys.室外機,
                            PpgGlobalModule.ObjectTypeKeys.室内機,
                            PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                            del_flg = True

                        Case PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ,
                            PpgGlobalModule.ObjectTypeKeys.マルチコントローラ,
                            PpgGlobalModule.ObjectTypeKeys.システムコントローラ,
                            PpgGlobalModule.ObjectTypeKeys.ゲートウェイ,
                            PpgGlobalModule.ObjectTypeKeys.通信アダプタ,
                            PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ
                            del_flg = True
                        Case Else

                    End Select
                End If
                If del_flg Then
                    ' Snaps the pin to the centre of its 200-unit cell using integer division. For
                    ' example, pin (450, 130) gives (2×200+100, 0×200+100) = (500, 100). A pin of
                    ' (-50, 0) also lands on (100, 100), because \ truncates toward zero.
                    Dim pp As New SdoPoint((img.Pin.X \ 200) * 200 + 100, (img.Pin.Y \ 200) * 200 + 100)

                    Dim hitShape As SdoShape = SearchSdoShapeEx(Me._sdoActivePage, pp, PpgGlobalModule.ReservedLayerKeys.None, SdoShapeTypes.イメージ, Nothing)
                    'エラーチェック
                    While Not hitShape Is Nothing
                        If Not hitShape Is img Then
                            Exit While
                        Else
                            ' When the hit is the shape itself, the search is repeated from that
                            ' hit to find the next image. This follow-up search uses img.Pin, not
                            ' the snapped point pp.
                            hitShape = SearchSdoShapeEx(Me._sdoActivePage, img.Pin, PpgGlobalModule.ReservedLayerKeys.None, SdoShapeTypes.イメージ, hitShape)
                        End If
                    End While
                    '2017/06/20
                    If Not hitShape Is Nothing AndAlso Not hitShape Is img Then
                        MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.全般, 9), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Setting Cancel rejects the whole operation, not just the shape that
                        ' caused the conflict.
                        e.Cancel = True
                        Return False
                    End If
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Joins shape2 onto the end of shape1 at a shared endpoint and deletes shape2. It returns
    ''' False, with nothing changed, when no endpoint of shape1 matches an endpoint of shape2.
    ''' shape1's vertexes are copied first because its list is cleared and rebuilt.
    ''' </summary>
    Public Overridable Function CombineSdoPolyline(ByVal shapes As SdoShapeCollection, ByVal shape1 As SdoShape, ByVal shape2 As SdoShape, ByVal undo As SdoUndoBuffer, Optional ByVal undoCancel As Boolean = False) As Boolean


        Dim vertexes As SdoPointCollection = New SdoPointCollection(shape1.Vertexes)
        Dim i0, i1, dt As Integer
        dt = 1
        ' shape1 keeps its order when its last vertex is the joint, and is reversed when its first
        ' vertex is. If both ends match, the last end wins.
        If (vertexes.Item(vertexes.Count - 1).Identical(shape2.Vertexes.Item(0))) Or (vertexes.Item(vertexes.Count - 1).Identical(shape2.Vertexes.Item(shape2.Vertexes.Count - 1))) Then
            i0 = 0 : i1 = vertexes.Count - 1 : dt = 1
        ElseIf (vertexes.Item(0).Identical(shape2.Vertexes.Item(0))) Or (vertexes.Item(0).Identical(shape2.Vertexes.Item(shape2.Vertexes.Count - 1))) Then
            i0 = vertexes.Count - 1 : i1 = 0 : dt = -1
        Else
            Return False '接続点みつからず
        End If

        If Not undoCancel Then undo.AddShape(SdoUndoActionTypes.Edit, shape1.Key)
        shape1.Vertexes.Clear()
        For i As Integer = i0 To i1 Step dt
            shape1.Vertexes.Add(vertexes.Item(i))
        Next

        ' shape2 is appended starting just after the shared vertex, either forwards or backwards
        ' from its second-to-last vertex. For example, shape1 A,B,C and shape2 E,D,C: shape1 stays
        ' A,B,C, then i runs from 1 down to 0, adding D and E, for A,B,C,D,E.
        If (shape2.Vertexes.Item(0).Identical(vertexes.Item(0))) Or (shape2.Vertexes.Item(0).Identical(vertexes.Item(vertexes.Count - 1))) Then
            i0 = 1 : i1 = shape2.Vertexes.Count - 1 : dt = 1
        Else
            i0 = shape2.Vertexes.Count - 2 : i1 = 0 : dt = -1
        End If
        For i As Integer = i0 To i1 Step dt
            shape1.Vertexes.Add(shape2.Vertexes.Item(i))
        Next

        ' Only shape1's vertexes change here. The undo Edit entry above was logged before the list
        ' was cleared.
        shape1.Refresh()
        'サイズ変更を行っていた場合は、修正した線分のサイズ文字を再表示するものに設定
        If TypeOf shape1.Tag Is Tube Then
            CType(shape1.Tag, Tube).SizeTextResetFlg = True
        End If

        ' The tube lengths are summed, for example 3.5 + 2.0 = 5.5. The size-up flags are merged
        ' as follows: a DeltaL size-up on tube1 records tube2's length as its Main50 length when
        ' tube2 was sized up by Main50. Otherwise Main50Swap copies tube2's Main50 flag, and when
        ' neither tube has that flag, both size-up indices are reset to 0.
        If TypeOf shape1.Tag Is Tube AndAlso TypeOf shape2.Tag Is Tube Then

            Dim tube1 As Tube = CType(shape1.Tag, Tube)
            Dim tube2 As Tube = CType(shape2.Tag, Tube)

            tube1.Length += tube2.Length
            '2018/12/28 室内追加配管に係る修正
            If tube1.SizeUpedByDeltaL Then
                If tube2.SizeUpedByMain50 Then
                    tube1.SizeUpedByMain50Length = tube2.Length
                    tube1.DoubleAddReducer = True
                    If Me._activeSystem.Connection.GetTubeConnectObject(tube2, InOutKeys.下流) = PpgGlobalModule.ObjectTypeKeys.分岐菅 Then
                    End If
                End If
            Else
                If tube1.SizeUpedByMain50 OrElse tube2.SizeUpedByMain50 Then
                    tube1.Main50Swap = tube2.SizeUpedByMain50
                Else
                    tube1.SizeUpIndex = 0
                    tube2.SizeUpIndex = 0
                End If
            End If

        End If

        ' The deletion is logged before shape2 is removed. Its connected objects are detached
        ' while shape2 is still in the collection, and only then is it taken out of shapes.
        If Not undoCancel Then undo.AddShape(SdoUndoActionTypes.Delete, shape2.Key)
        Me.RemoveLineWithConnectedObjects(shape2)
        shapes.Remove(shape2, True)

        Return True
    End Function

    ''' <summary>
    ''' Splits a polyline at splitPt into the original shape and a new polyline. PointOnSdoPolyline
    ''' returns the index and sets in_out. When in_out is True, the vertex at index itself becomes
    ''' the joint; otherwise splitPt is inserted as a new joint vertex.
    ''' </summary>
    Protected Overridable Function SplitSdoPolyline(ByVal shapes As SdoShapeCollection, ByVal polyline As SdoShape, ByVal splitPt As SdoPoint, ByVal undo As SdoUndoBuffer, Optional ByVal undoCancel As Boolean = False, Optional ByVal halfSplit As Boolean = False) As Boolean

        Dim in_out As Boolean = False

        Dim index As Integer = PointOnSdoPolyline(splitPt, polyline, in_out)
        If index >= 0 Then

            ' A split at the last vertex, or at the first vertex when in_out is set, would leave
            ' one piece with a single point, so it is refused.
            If index = polyline.Vertexes.Count - 1 Or (index = 0 And in_out = True) Then

                Return False
            Else
                ' A split point that coincides with either endpoint is also refused, even when the
                ' index test above passed.
                If SdoTools.GetPointDistance(polyline.Vertexes.Item(0), splitPt) = 0 Or _
                    SdoTools.GetPointDistance(polyline.Vertexes.Item(polyline.Vertexes.Count - 1), splitPt) = 0 Then
                    '始点、終点および移動対象販以内の頂点には設定不可。  2015/02/08
                    Return False
                End If

            End If

            ' Any exception makes the method return False. Changes made before the exception,
            ' including the new polyline and any undo entries, are not rolled back here.
            Try


                Dim baseVertexes As SdoPointCollection = New SdoPointCollection(polyline.Vertexes)

                '配管の分岐
                Dim polyline2 As SdoPolylineShape = SpgAddSdoPolylineShape(shapes, ppg.InputModeTypes.None, 0)

                ' For example, with vertexes A(0,0), B(10,0), C(10,10) and a split at (5,0) on
                ' segment 0, the result is A,(5,0) and (5,0),B,C. A split at B with in_out set
                ' gives A,B and B,C instead.
                If in_out Then
                    polyline2.Vertexes.Add(baseVertexes.Item(index))
                Else
                    polyline2.Vertexes.Add(splitPt)
                End If

                For i As Integer = index + 1 To baseVertexes.Count - 1
                    polyline2.Vertexes.Add(baseVertexes.Item(i))
                Next
                polyline2.Refresh()

                ' The new piece is recorded once it holds its vertices, as a redo puts it back as recorded.
                If Not undoCancel Then undo.AddShape(SdoUndoActionTypes.Add, polyline2.Key)
                If Not undoCancel Then undo.AddShape(SdoUndoActionTypes.Edit, polyline.Key)

                ' The original is rebuilt from the copy, taking vertexes 0 through index and then
                ' splitPt when the joint is not an existing vertex.
                polyline.Vertexes.Clear()
                For i As Integer = 0 To index
                    polyline.Vertexes.Add(baseVertexes.Item(i))
                Next
                If in_out = False Then
                    polyline.Vertexes.Add(splitPt)
                End If
                polyline.Refresh()
                'サイズ変更を行っていた場合は、修正した線分のサイズ文字を再表示するものに設定
                If TypeOf polyline.Tag Is Tube Then
                    CType(polyline.Tag, Tube).SizeTextResetFlg = True
                End If

                ' In a half split the new tube imports the old tube's data. The old length is
                ' halved, rounded to one decimal away from zero, and the new tube takes the
                ' remainder, so the total is kept. For example, 7.5 gives 3.8 and 3.7. A Tag that
                ' is not a Tube makes the cast throw, and the Catch returns False.
                If halfSplit Then
                    Dim oldTube As Tube = CType(polyline.Tag, Tube)
                    Dim newTube As Tube = CType(polyline2.Tag, Tube)
                    newTube.Import(oldTube, False)
                    Dim length1 As Double = Math.Round(oldTube.Length / 2, 1, MidpointRounding.AwayFromZero)
                    newTube.Length = oldTube.Length - length1
                    oldTube.Length = length1
                End If

                ' The new piece starts with the RAP, EEE and ball valve flags cleared, even after
                ' Import in a half split. Power wires copy only their Type to the new piece.
                If TypeOf polyline2.Tag Is Tube Then
                    Dim splitTube As Tube = CType(polyline2.Tag, Tube)
                    splitTube.RAPValveConnected = False
                    splitTube.EEEValveConnected = False
                    splitTube.BallValveConnected = False
                    splitTube.Shape.Refresh()
                ElseIf TypeOf polyline.Tag Is PowerWire AndAlso TypeOf polyline2.Tag Is PowerWire Then
                    Dim baseWire As PowerWire = CType(polyline.Tag, PowerWire)
                    CType(polyline2.Tag, PowerWire).Type = baseWire.Type
                End If

                Return True

            Catch ex As Exception

                Return False
            End Try


        End If

        ' Reached only when PointOnSdoPolyline returns a negative index, meaning the point is not
        ' on the polyline.
        Return False
    End Function

End Class
