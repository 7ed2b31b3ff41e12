' Splits polylines, creates polylines and sized image shapes, removes auto-placed comments after a
' move, and runs the pending recalculations after an edit. SplitSdoPolyline gets its second
' polyline from SpgAddSdoPolylineShape, so the new piece receives the object (tube or wire) of the
' current input mode, and then copies tube data onto it. AfterEditProcedure is driven by
' class-level _refresh flags: each gated pass runs only while its flag is set and then clears it.
' The passes run in a fixed order, with RAP valve placement before size-up, and size-up before the
' repeated branch, connection and model-number refresh. Image shapes are sized by object type
' before the base overload adds them.
Imports Belnedex.DrawingObjects
Imports Belnedex.CadRuntime.Enums
Imports Lorvolin.DocumentObjects.PipeOutlineDefinitions


Partial Public Class PPGDSSdoWrapper_Drawing

    Inherits PPGDSSdoWrapper


    ''' <summary>
    ''' Splits the polyline at splitPt into two polylines that share the split point. The original
    ''' keeps the vertices up to the split, and a new polyline on the same collection takes the
    ''' rest. Returns True only when the split happened. It returns False when the point is not on
    ''' the polyline, when it lies on either end, or when an exception is raised inside the split.
    ''' With halfSplit, a direct-input tube's length is divided between the two pieces.
    ''' </summary>
    Protected Overrides Function SplitSdoPolyline(shapes As SdoShapeCollection, polyline As SdoShape,
                                                  splitPt As SdoPoint, undo As SdoUndoBuffer,
                                                  Optional ByVal undoCancel As Boolean = False,
                                                  Optional ByVal halfSplit As Boolean = False) As Boolean
        Dim onVertex As Boolean = False
        ' A negative index means splitPt is not on the polyline. Otherwise the code treats the
        ' index as the vertex at or before the split point, and onVertex tells whether the point
        ' lies exactly on that vertex.
        Dim ptIndex As Integer = PointOnSdoPolyline(splitPt, polyline, onVertex)

        If ptIndex >= 0 Then
            ' And binds tighter than Or, so this rejects an index equal to the last vertex's, and
            ' index 0 only when the point is on the first vertex. A point inside the first segment
            ' (index 0, onVertex False) still splits.
            If ptIndex = polyline.Vertexes.Count - 1 Or ptIndex = 0 And onVertex = True Then
                Return False
            End If

            ' A second end check by exact distance, which catches a split point equal to the first
            ' or last vertex even when the index test above let it through.
            If (SdoTools.GetPointDistance(polyline.Vertexes.Item(0), splitPt) = 0) Or
               (SdoTools.GetPointDistance(polyline.Vertexes.Item(polyline.Vertexes.Count - 1), splitPt) = 0) Then
                Return False
            End If

            Try
                ' The vertices are copied before the original is cleared below, because both
                ' halves are rebuilt from this copy.
                Dim ptSrc As New SdoPointCollection(polyline.Vertexes)
                Dim polyNew As SdoPolylineShape
                ' No mode is given, so the new piece takes the current _inputMode and gets
                ' whatever tube or wire object that mode attaches.
                polyNew = SpgAddSdoPolylineShape(shapes)

                ' Example: for vertices A,B,C,D split at P inside segment B-C, ptIndex is 1 and
                ' the new polyline is P,C,D. For a split exactly on C, ptIndex is 2 and the new
                ' polyline is C,D.
                If onVertex = True Then
                    polyNew.Vertexes.Add(ptSrc(ptIndex))
                Else
                    polyNew.Vertexes.Add(splitPt)
                End If
                For i As Integer = ptIndex + 1 To ptSrc.Count - 1
                    polyNew.Vertexes.Add(ptSrc(i))
                Next i

                polyNew.Refresh()

                ' The add of the new shape, once it holds its vertices (a redo puts it back as
                ' recorded), and the edit of the original are recorded before the original's
                ' vertices are rewritten. Both are skipped when undoCancel is True.
                If undoCancel = False Then
                    undo.AddShape(SdoUndoActionTypes.Add, polyNew.Key, False, False)
                    undo.AddShape(SdoUndoActionTypes.Edit, polyline.Key, False, False)
                End If

                'Vertexの配置を元に戻す
                polyline.Vertexes.Clear()
                ' Continuing the example, the original becomes A,B,P for the mid-segment split (P
                ' is appended below) and A,B,C for the on-vertex split. In both cases the two
                ' halves meet at the same point.
                For i As Integer = 0 To ptIndex Step 1
                    polyline.Vertexes.Add(ptSrc(i))
                Next i
                If Not onVertex = True Then
                    polyline.Vertexes.Add(splitPt)
                End If

                polyline.Refresh()

                ' Tube data is copied only when both shapes carry a Tube. Import copies the source
                ' onto the new tube before the source's valve-connection flags are cleared, so
                ' only the shortened original is forced to lose them. Both size texts are flagged
                ' for reset and both lengths are refreshed.
                If TypeOf polyline.Tag Is Tube AndAlso
                    TypeOf polyNew.Tag Is Tube Then
                    Dim tubeSrc As Tube = DirectCast(polyline.Tag, Tube)
                    tubeSrc.SizeTextResetFlg = True
                    Dim tubeDst As Tube = DirectCast(polyNew.Tag, Tube)
                    tubeDst.Import(tubeSrc, False)

                    'バルブ接続情報をリセット
                    tubeSrc.RAPValveConnected = False
                    tubeSrc.EEEValveConnected = False
                    tubeSrc.BallValveConnected = False

                    tubeDst.SizeTextResetFlg = True

                    tubeSrc.RefreshLength()
                    tubeDst.RefreshLength()
                End If

                ' halfSplit divides a direct-input tube's length. The original gets half, rounded
                ' to one decimal away from zero, and the new tube gets the remainder. For example,
                ' a length of 10.5 gives 5.3 and 5.2.
                If halfSplit AndAlso DirectCast(polyline.Tag, Tube).IsDirectInput Then

                    Dim tubeSrc As Tube = DirectCast(polyline.Tag, Tube)
                    Dim tubeDst As Tube = DirectCast(polyNew.Tag, Tube)
                    Dim splitLen As Double = Math.Round(tubeSrc.Length / 2, 1, MidpointRounding.AwayFromZero)
                    tubeDst.Length = tubeSrc.Length - splitLen
                    tubeSrc.Length = splitLen
                End If

                Return True
            Catch ex As Exception

            End Try
        End If
        ' Reached when the point is not on the polyline or an exception was caught above.
        Return False

    End Function


#Region " AddControlWire "

    ''' <summary>
    ''' 操作配線用のポリラインを追加します
    ''' </summary>
    ''' <param name="shapes"></param>
    ''' <param name="inputMode"></param>
    ''' <param name="optionData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function SpgAddSdoPolylineShape(shapes As SdoShapeCollection,
                                                     Optional ByVal inputMode As PpgGlobalModule.InputModeTypes = PpgGlobalModule.InputModeTypes.None,
                                                     Optional ByVal optionData As Integer = 0) As SdoPolylineShape

        ' None means the caller gave no mode, so the wrapper's current _inputMode decides which
        ' object is bound below.
        If inputMode = PpgGlobalModule.InputModeTypes.None Then
            inputMode = _inputMode
        End If

        Dim shape As SdoPolylineShape = Nothing

        shape = shapes.AddPolyline(-1)
        InitializeSpgSdoPolylineShape(shape, inputMode, optionData)

        ' The shape is already in the collection and initialised. The mode then picks the bound
        ' object: a tube for both 冷媒配管 modes, a control wire for 操作配線, and a power wire for 電源配線
        ' only when power wiring is supported. Other modes leave the polyline without one.
        Select Case inputMode
            Case PpgGlobalModule.InputModeTypes.冷媒配管, PpgGlobalModule.InputModeTypes.冷媒配管_フリー
                AddTubeByShape(shape, Nothing)
            Case PpgGlobalModule.InputModeTypes.操作配線
                AddControlWireByShape(shape)
            Case PpgGlobalModule.InputModeTypes.電源配線
                If _root.PowerWiringSupported Then
                    AddPowerSupplyWireByShape(shape)
                End If
        End Select
        Return shape
    End Function

#End Region


#Region " EndEdit "


    ''' <summary>
    ''' 編集終了後の処理、入力操作後、ポリラインを選択した場合、保留中の作業を処理します
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub AfterEditProcedure(originObject As Object, Optional ByVal allInputMode As Boolean = False, Optional ByVal ts As TubingSystem = Nothing, Optional ByVal undoBuffer As SdoUndoBuffer = Nothing)

        '-----------------------------------------------------------------
        ' 入力操作後処理を行う
        '-----------------------------------------------------------------
        If _activeSystem Is Nothing OrElse _sdoActivePage Is Nothing OrElse _root.ActiveDocument Is Nothing Then
            ' 未初期化
            If Not (_activeSystem Is Nothing) AndAlso _sdoActivePage Is Nothing Then
                ' 階層表示中は、_sdoActivePageが空ですが、エラーチェックは実行します。
                _activeSystem.ErrorCheck(Lorvolin.DocumentObjects.ErrorCheckRangeKeys.All)
                ' エラーチェックを実行したため、アイドル時にエラーチェックを行わなくさせます。
                _refreshErrorList = False
            End If
            ' Every later step needs all three objects. On this early exit no pending flag is
            ' cleared except _refreshErrorList, and that only in the case of a system with no
            ' active page.
            Exit Sub
        End If


        ' 上下タグの高さ表示を選択に関わらず更新
        If _refreshElevation Then
            ' Elevations are refreshed in every input mode, before the piping-only block.
            _activeSystem.RefreshElevation()
            _refreshElevation = False
        End If


        ' The piping passes run only in the two 冷媒配管 modes, or in any mode when allInputMode is
        ' True. In other modes their flags stay set and are handled by a later call that
        ' qualifies.
        If _inputMode = PpgGlobalModule.InputModeTypes.冷媒配管 OrElse
           _inputMode = PpgGlobalModule.InputModeTypes.冷媒配管_フリー OrElse
           allInputMode = True Then

            ' ブランチを更新する
            If _refreshBranch Then
                ' Each gated pass in this block follows the same rule. It runs only while its flag
                ' is set and clears the flag afterwards, so repeated calls do nothing until some
                ' other code sets the flag again.
                _activeSystem.Drawing.RefreshBranch()
                _refreshBranch = False
            End If

            ' 接続関係を更新する
            If _refreshConnection Then
                _activeSystem.Connection.RefreshConnections()
                _refreshConnection = False
            End If

            ' 手動で配置したRAPバルブを、オートで配置した物に置き換える処理を行ってから、
            ' 外径自動判定を行う必要がある

            ' RAPバルブ自動配置処理
            If _refreshAutoRAPValve Then
                _activeSystem.Drawing.AutoCreateRAPValve()    ' Shape上にRAPバルブ及び、自動配置されたバルブを基に外部ユニットを再配置する
                _refreshAutoRAPValve = False
            End If

            ' 洗浄レスキットの自動配置処理
            If _root.ApplicationMode() = Root.ApplicationModeKeys.国内 Then
                ' Only in the 国内 application mode. In other modes _refreshCleanlessPipingKit stays
                ' set.
                If _refreshCleanlessPipingKit Then
                    Me._activeSystem.Drawing.AutoCreateCleanlessPipingKit()
                    _refreshCleanlessPipingKit = False
                End If
            End If

            ' 関連機器の型名の再チェック
            If _refreshModelName Then
                _activeSystem.Drawing.RefreshModelNumbers()
                _refreshModelName = False
            End If


            If _refreshSizeUp Then
                ' PerformSizeUp receives the edited object and, as its third argument, the inverse
                ' of the document's CancelMessage setting. When it reports NeedResetUndoBuffer,
                ' every undo buffer of the main window is reset.
                Dim sizeUp As New AutoSizeUp(_root)
                sizeUp.PerformSizeUp(_activeSystem, originObject, Not _activeSystem.Document.CancelMessage, Nothing)
                If sizeUp.NeedResetUndoBuffer Then
                    _root.MainWindow.ResetUndoBuffers()
                End If
            End If

            ' _refreshSizeUp is set back to True on every pass through this block, so size-up runs
            ' again on the next qualifying call unless other code clears it first. Branches,
            ' connections and model numbers are then refreshed again whatever their flags, so they
            ' are recomputed after any change PerformSizeUp made.
            _refreshSizeUp = True
            _activeSystem.Drawing.RefreshBranch()
            _activeSystem.Connection.RefreshConnections()
            _activeSystem.Drawing.RefreshModelNumbers()


            ' 配管附属品を配置する
            If _refreshGenerateAccessories Then
                ' Accessories are generated last in the piping block, after sizes, branches and
                ' connections have been refreshed.
                _activeSystem.Drawing.GenerateTubingAccessories()

                _refreshGenerateAccessories = False
            End If

        End If

        If _root.RenewalSupported Then
            ' Runs in every input mode when renewal is supported, after the piping block has
            ' finished.
            _activeSystem.TubeJudgement()
        End If
        'ハードコピーでの管の判定のため最初にサイズアップを行ってから判定する様に変更

        If Not _activeSystem.Tubes Is Nothing Then

            For Each tb As Tube In _activeSystem.Tubes

                ' Example: SizeUpIndex 0 with ManualSizeUpIndex 2 becomes 2. A nonzero SizeUpIndex
                ' is never overwritten here.
                If tb.SizeUpIndex = 0 AndAlso tb.ManualSizeUpIndex <> 0 Then
                    '手動でサイズアップしていた場合、高さがかわった途端に戻ってしまうため、
                    '上記条件を満たす場合、[自動判定結果]に手動の[ｻｲｽﾞｱｯﾌﾟ]の状態をコピーする
                    tb.SizeUpIndex = tb.ManualSizeUpIndex
                End If
            Next
        End If

        ' Height above floor, the information layer and the system border are refreshed on every
        ' call that gets past the guard.
        _activeSystem.RefreshHeightAboveFloor()

        _activeSystem.Drawing.RefreshInformationLayer(SdoWrapperActionModeKeys.Normal)
        _activeSystem.UpdateSystemBorder()
        If Not _sdoActivePage Is Nothing Then
            ' Shape order is collected for the active page and then for every floor page of the
            ' system.
            CollectShapeOrder(_sdoActivePage.Shapes)
        End If
        If _activeSystem.FloorList.Count > 0 Then
            For Each f As Floor In _activeSystem.FloorList.Values
                CollectShapeOrder(f.Page.Shapes)
            Next
        End If

        ' Results and the error check come last, so they see every change made above. The error
        ' check clears _refreshErrorList just as the guard path does.
        If _refreshResult Then
            _activeSystem.RefreshResult()
            _refreshResult = False
        End If

        If _refreshErrorList Then
            '----------------------------------------------------------------
            ' エラーチェック
            '----------------------------------------------------------------
            _activeSystem.ErrorCheck(Lorvolin.DocumentObjects.ErrorCheckRangeKeys.All)
            _refreshErrorList = False
        End If

    End Sub
    ''' <summary>
    ''' 編集終了後の処理、入力操作後、ポリラインを選択した場合、保留中の作業を処理します
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub AfterEditProcedure(Optional ByVal allInputMode As Boolean = False, Optional ByVal ts As TubingSystem = Nothing, Optional ByVal undoBuffer As SdoUndoBuffer = Nothing)
        ' Overload without an edited object. It forwards Nothing as originObject, which reaches
        ' PerformSizeUp as the origin.
        AfterEditProcedure(Nothing, allInputMode, ts, undoBuffer)
    End Sub


#End Region

    ''' <summary>
    ''' 移動操作によって自動で作成されたコメントを削除する
    ''' </summary>
    ''' <param name="e">SdoShapesEventargs</param>
    Protected Sub DeleteMovedUnitComment(ByVal e As SdoShapesEventArgs)
        ' Sorts the moved shapes' tags by type. Comments that were moved themselves go into
        ' commentlist and are skipped below, so a comment moved together with its owner is kept.
        Dim commentlist As New List(Of Lorvolin.DocumentObjects.Comment)
        Dim movelist_OU As New List(Of Lorvolin.DocumentObjects.OutdoorUnit)
        Dim movelist_IU As New List(Of Lorvolin.DocumentObjects.IndoorUnit)
        Dim movelist_TU As New List(Of Lorvolin.DocumentObjects.Tube)
        Dim movelist_RI As New List(Of Lorvolin.DocumentObjects.Riser)
        Dim movelist_UD As New List(Of Lorvolin.DocumentObjects.UpDown)

        For Each s As SdoShape In e.ShapeList
            If TypeOf s.Tag Is Lorvolin.DocumentObjects.Comment Then
                commentlist.Add(CType(s.Tag, Lorvolin.DocumentObjects.Comment))
            End If
            If TypeOf s.Tag Is Lorvolin.DocumentObjects.OutdoorUnit Then
                movelist_OU.Add(CType(s.Tag, Lorvolin.DocumentObjects.OutdoorUnit))
            End If
            If TypeOf s.Tag Is Lorvolin.DocumentObjects.IndoorUnit Then
                movelist_IU.Add(CType(s.Tag, Lorvolin.DocumentObjects.IndoorUnit))
            End If
            If TypeOf s.Tag Is Lorvolin.DocumentObjects.Tube Then
                movelist_TU.Add(CType(s.Tag, Lorvolin.DocumentObjects.Tube))
            End If
            If TypeOf s.Tag Is Lorvolin.DocumentObjects.Riser Then
                movelist_RI.Add(CType(s.Tag, Lorvolin.DocumentObjects.Riser))
            End If
            If TypeOf s.Tag Is Lorvolin.DocumentObjects.UpDown Then
                movelist_UD.Add(CType(s.Tag, Lorvolin.DocumentObjects.UpDown))
            End If
        Next

        ' For each moved outdoor unit with both a shape and a master, this finds its own unmoved
        ' comments with status OU_DrawingNo and OU_ModelNumber. The scan stops early once both are
        ' found.
        For Each ou As Lorvolin.DocumentObjects.OutdoorUnit In _activeSystem.OutdoorUnits
            If ou.Shape IsNot Nothing And ou.Master IsNot Nothing Then
                If movelist_OU.Contains(ou) Then
                    Dim comment_DNo As Lorvolin.DocumentObjects.Comment = Nothing
                    Dim comment_ModelNumber As Lorvolin.DocumentObjects.Comment = Nothing

                    For Each c As Lorvolin.DocumentObjects.Comment In _activeSystem.Comments
                        If commentlist.Contains(c) = False Then
                            Select Case c.Status
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.OU_DrawingNo
                                    If c.OwnerObject Is ou Then comment_DNo = c
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.OU_ModelNumber
                                    If c.OwnerObject Is ou Then comment_ModelNumber = c
                            End Select
                            If comment_DNo IsNot Nothing And comment_ModelNumber IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    Next

                    ' Removal happens only after the comment loop has finished, so
                    ' _activeSystem.Comments is not changed while it is being enumerated. Each
                    ' comment's shape leaves the owner's floor page and the comment leaves the
                    ' list.
                    If comment_DNo IsNot Nothing Then
                        ou.Floor.Page.Shapes.Remove(comment_DNo.Shape, True)
                        _activeSystem.Comments.Remove(comment_DNo)
                        comment_DNo = Nothing
                    End If
                    If comment_ModelNumber IsNot Nothing Then
                        ou.Floor.Page.Shapes.Remove(comment_ModelNumber.Shape, True)
                        _activeSystem.Comments.Remove(comment_ModelNumber)
                        comment_ModelNumber = Nothing
                    End If
                End If
            End If
        Next
        ' Indoor units follow the same pattern with three statuses: IU_RoomName, IU_DrawingNo and
        ' IU_ModelNumber. The scan stops early only once all three are found.
        For Each iu As Lorvolin.DocumentObjects.IndoorUnit In _activeSystem.IndoorUnits
            If iu.Shape IsNot Nothing And iu.Master IsNot Nothing Then
                If movelist_IU.Contains(iu) Then
                    Dim comment_DNo As Lorvolin.DocumentObjects.Comment = Nothing
                    Dim comment_Roomname As Lorvolin.DocumentObjects.Comment = Nothing
                    Dim comment_ModelNumber As Lorvolin.DocumentObjects.Comment = Nothing

                    For Each c As Lorvolin.DocumentObjects.Comment In _activeSystem.Comments
                        If commentlist.Contains(c) = False Then
                            Select Case c.Status
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.IU_RoomName
                                    If c.OwnerObject Is iu Then comment_Roomname = c
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.IU_DrawingNo
                                    If c.OwnerObject Is iu Then comment_DNo = c
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.IU_ModelNumber
                                    If c.OwnerObject Is iu Then comment_ModelNumber = c
                            End Select
                            If comment_DNo IsNot Nothing And comment_Roomname IsNot Nothing And comment_ModelNumber IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    Next

                    If comment_Roomname IsNot Nothing Then
                        iu.Floor.Page.Shapes.Remove(comment_Roomname.Shape, True)
                        _activeSystem.Comments.Remove(comment_Roomname)
                        comment_Roomname = Nothing
                    End If
                    If comment_DNo IsNot Nothing Then
                        iu.Floor.Page.Shapes.Remove(comment_DNo.Shape, True)
                        _activeSystem.Comments.Remove(comment_DNo)
                        comment_DNo = Nothing
                    End If
                    If comment_ModelNumber IsNot Nothing Then
                        iu.Floor.Page.Shapes.Remove(comment_ModelNumber.Shape, True)
                        _activeSystem.Comments.Remove(comment_ModelNumber)
                        comment_ModelNumber = Nothing
                    End If
                End If
            End If
        Next
        ' A tube has a single Tube_LengthText comment. Unlike the other kinds, it is removed only
        ' while the tube's floor page still contains its shape; otherwise it stays in Comments.
        For Each tu As Lorvolin.DocumentObjects.Tube In _activeSystem.Tubes
            If tu.Shape IsNot Nothing And tu.Master IsNot Nothing Then
                If movelist_TU.Contains(tu) Then
                    Dim comment_tubesize As Lorvolin.DocumentObjects.Comment = Nothing
                    For Each c As Lorvolin.DocumentObjects.Comment In _activeSystem.Comments
                        If commentlist.Contains(c) = False Then
                            Select Case c.Status
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.Tube_LengthText
                                    If c.OwnerObject Is tu Then comment_tubesize = c
                            End Select
                            If comment_tubesize IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    Next
                    If comment_tubesize IsNot Nothing Then
                        If tu.Floor.Page.Shapes.Contains(comment_tubesize.Shape) Then
                            tu.Floor.Page.Shapes.Remove(comment_tubesize.Shape, True)
                            _activeSystem.Comments.Remove(comment_tubesize)
                            comment_tubesize = Nothing
                        End If
                    End If
                End If
            End If
        Next
        ' Risers need only a shape, not a master. Each has one comment to remove, the one with
        ' status Riser_Information.
        For Each ri As Lorvolin.DocumentObjects.Riser In _activeSystem.Risers
            If ri.Shape IsNot Nothing Then
                If movelist_RI.Contains(ri) Then
                    Dim comment_risersize As Lorvolin.DocumentObjects.Comment = Nothing
                    For Each c As Lorvolin.DocumentObjects.Comment In _activeSystem.Comments
                        If commentlist.Contains(c) = False Then
                            Select Case c.Status
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.Riser_Information
                                    If c.OwnerObject Is ri Then comment_risersize = c
                            End Select
                            If comment_risersize IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    Next
                    If comment_risersize IsNot Nothing Then
                        ri.Floor.Page.Shapes.Remove(comment_risersize.Shape, True)
                        _activeSystem.Comments.Remove(comment_risersize)
                        comment_risersize = Nothing
                    End If
                End If
            End If
        Next
        ' Up-downs work the same way as risers, keyed on Ud_Information.
        For Each ud As Lorvolin.DocumentObjects.UpDown In _activeSystem.UpDowns
            If ud.Shape IsNot Nothing Then
                If movelist_UD.Contains(ud) Then
                    Dim comment_Updown As Lorvolin.DocumentObjects.Comment = Nothing
                    For Each c As Lorvolin.DocumentObjects.Comment In _activeSystem.Comments
                        If commentlist.Contains(c) = False Then
                            Select Case c.Status
                                Case Lorvolin.DocumentObjects.CommentStatusKeys.Ud_Information
                                    If c.OwnerObject Is ud Then comment_Updown = c
                            End Select
                            If comment_Updown IsNot Nothing Then
                                Exit For
                            End If
                        End If
                    Next
                    If comment_Updown IsNot Nothing Then
                        ud.Floor.Page.Shapes.Remove(comment_Updown.Shape, True)
                        _activeSystem.Comments.Remove(comment_Updown)
                        comment_Updown = Nothing
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Picks a drawing size by object type. The image's own dimensions matter only for the aspect
    ''' ratio of units and controller adapters. The size, image and name are then passed to the
    ''' overload that adds the shape.
    ''' </summary>
    Public Overrides Function SpgAddSdoImageShape(ByVal shapes As SdoShapeCollection, _
                                                  ByVal pt As SdoPoint, _
                                                  ByVal imageName As String, _
                                                  ByVal shapeType As ObjectTypeKeys, _
                                                  Optional ByVal layerKey As ReservedLayerKeys = ReservedLayerKeys.Unit) As SdoImageShape

        'イメージを取得する
        Dim Image As System.Drawing.Image = _root.ImageManager.GetImage(imageName)

        ' Some cases get no size assigned here: types not listed below, 電源開閉器 without power wiring
        ' support, and HRBox when it is unsupported or the image name is not one of the four
        ' listed.
        Dim imgSize As SdoSize
        Const size_width As Integer = 800
        Const size_height As Integer = 600
        Const size_pipe_width As Integer = 60
        Const size_pipe_height As Integer = 20


        '機器部品の場合はイメージサイズにかかわらず固定サイズを返す
        Select Case shapeType
            ' Units fit a box 800 wide or 600 high and keep their aspect ratio. A 400x200 image is
            ' wider, giving 800x400; a 300x600 image gives 300x600; a square image takes the
            ' second branch and becomes 600x600.
            Case ObjectTypeKeys.室外機, ObjectTypeKeys.室内機, ObjectTypeKeys.氷蓄熱ユニット
                '機器の場合
                If Image.Width > Image.Height Then
                    'ワイドな場合
                    imgSize = New SdoSize(size_width, size_width * Image.Height / Image.Width)
                Else
                    imgSize = New SdoSize(size_height * Image.Width / Image.Height, size_height)
                End If

            ' header_single is 80x20; every other header image is 160x20.
            Case ObjectTypeKeys.ヘッダー
                If imageName = "header_single" Then
                    imgSize = New SdoSize(80, size_pipe_height)
                Else
                    imgSize = New SdoSize(160, size_pipe_height)
                End If
            Case ObjectTypeKeys.集合電磁弁
                imgSize = New SdoSize(size_pipe_width, size_pipe_height)

            ' All these fittings share a 350 square; トリプル alone uses 400.
            Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.電磁弁, ObjectTypeKeys.ボールバルブ, _
                 ObjectTypeKeys.ガス管弁キット, ObjectTypeKeys.EEEバルブ, ObjectTypeKeys.レデューサー, _
                 ObjectTypeKeys.洗浄レス配管キット, ObjectTypeKeys.安全しゃ断弁キット
                imgSize = New SdoSize(350, 350)

            Case ObjectTypeKeys.トリプル
                imgSize = New SdoSize(400, 400)

            Case ObjectTypeKeys.インテリジェントコントローラ, _
                ObjectTypeKeys.マルチコントローラ, _
                ObjectTypeKeys.システムコントローラ, _
                ObjectTypeKeys.スケジュールタイマー, _
                ObjectTypeKeys.ゲートウェイ, _
                ObjectTypeKeys.通信アダプタ, _
                ObjectTypeKeys.ONOFF集中コントローラ

                imgSize = New SdoSize(200, 200)
            Case ObjectTypeKeys.電源開閉器

                If _root.PowerWiringSupported Then
                    imgSize = New SdoSize(20, 20)
                End If
            Case ObjectTypeKeys.HRBox
                If _root.HRBoxSupported Then
                    Select Case imageName
                        Case "hrbox_4port"
                            ' HRBox widths grow with port count at a height of 20: 80, 120, 160
                            ' and 220 for the 4, 6, 8 and 4x2 port images.
                            imgSize = New SdoSize(60 * 4 / 3, size_pipe_height)
                        Case "hrbox_6port"
                            imgSize = New SdoSize(60 * 2, size_pipe_height)
                        Case "hrbox_8port"
                            imgSize = New SdoSize(60 * 8 / 3, size_pipe_height)
                        Case "hrbox_4x2port"
                            imgSize = New SdoSize(60 * 11 / 3, size_pipe_height)
                    End Select
                End If

            ' Controller adapters fit a 40 box and keep their aspect ratio, so an 80x40 image
            ' becomes 40x20.
            Case ObjectTypeKeys.コントローラアダプタ
                If Image.Width > Image.Height Then
                    'ワイドな場合
                    imgSize = New SdoSize(40, 40 * Image.Height / Image.Width)
                Else
                    imgSize = New SdoSize(40 * Image.Width / Image.Height, 40)
                End If

        End Select


        ' The layer defaults to Unit unless the caller passed one.
        Return SpgAddSdoImageShape(shapes, pt, imgSize, Image, shapeType, layerKey, imageName)

    End Function


    ''' <summary>
    ''' Forwards the active page's ActionModeChanged event to OnActionModeChanged with the same
    ''' sender and arguments.
    ''' </summary>
    Protected Overrides Sub _sdoActivePage_ActionModeChanged(sender As Object, e As EventArgs) Handles _sdoActivePage.ActionModeChanged
        Me.OnActionModeChanged(sender, e)
    End Sub
End Class
