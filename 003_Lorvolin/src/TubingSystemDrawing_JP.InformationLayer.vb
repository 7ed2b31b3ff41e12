' Rebuilds the information layer of one tubing system's drawing page: the labels, markers and
' pipe-size texts drawn around its units, fittings and tubes. RefreshInformationLayer first
' deletes the shapes on layers that are redrawn from scratch. It then walks the system's
' collections in turn, either creating a text shape tied to a new Comment (kept in the system's
' Comments with a status and an owner object) or rewriting the text of the Comment already found
' for that owner. Tube labels hang off the tube's own SizeText, GazSizeText, DischargeText and
' LiquidSizeText comments, laid out one way for three-way renewal, another for ordinary renewal
' and another for normal mode. The method ends by removing comments and shapes whose owning object
' has left the system.
Imports System.Drawing
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.DocumentObjects
Imports Lorvolin.BaseCollections
Imports Lorvolin.PPGDSSdoWrapper
Imports Belnedex.DrawingObjects

Partial Public Class TubingSystemDrawing_JP
    Inherits DocumentObjects.TubingSystemDrawing

#Region "Drawing"

    ''' <summary>
    ''' Drawing refresh for information layer
    ''' </summary>
    Public Overrides Sub RefreshInformationLayer(Optional ByVal sdoMode As SdoWrapperActionModeKeys = SdoWrapperActionModeKeys.System)
        ' A refresh is skipped while the system flags its last edit as cancelled, so labels are
        ' not rebuilt from a state the edit did not commit.
        If Me._tubingSystem.AfterEditEventCancel = True Then Return
        ' Every step below adds, edits or removes shapes on this page, so there is nothing to draw
        ' on without one.
        If Me._tubingSystem.SdoPage Is Nothing Then Return

        ' 関連文字削除
        Dim layerkeys As New List(Of ReservedLayerKeys)
        ' Shapes on these layers hold no Comment that later passes look up, so they are deleted
        ' and drawn again on every call; the markers, header joint, HR box, valve, kit and RAP
        ' labels added below use these layers, which is what keeps them from piling up across
        ' refreshes.
        layerkeys.Add(ReservedLayerKeys.PipeNumber)
        layerkeys.Add(ReservedLayerKeys.SizeErrorComment)
        layerkeys.Add(ReservedLayerKeys.ExtensionBrakeet)
        ' The comment-backed labels (model, size and branch texts) are kept and updated in place;
        ' the elevation labels, made afresh below, go.
        layerkeys.Add(ReservedLayerKeys.Elevation)
        ' Deletion has to come before any drawing below, otherwise the freshly drawn elevation
        ' labels and red markers would be removed along with the stale ones.
        Me._root.MainWindow.SdoWrapper.RemoveShapesByLayerKeys(Me._tubingSystem.SdoPage, layerkeys)

        ' Prefix is stripped from the front of master texts in the unit labels below. PAC
        ' divisions take it from the run arguments, other division types use the fixed literal,
        ' and a system without a division chooses no division-based prefix.
        Dim Prefix As String = ""
        If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
            If Me._tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.PAC Then
                Prefix = Me._root.RootRunArgs.StockNumberDefaultPrefix_PAC
            Else
                Prefix = "SGP-"
            End If
        End If

        ' 設置単位オフセット
        Dim ConstructionUnitOffset As SdoPoint = Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_ModelName)

        ' 日本の表示オフセット
        Dim numberOffset As SdoPoint = Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber)


        ' Counter goes up for every outdoor unit, including ones skipped later for a missing shape
        ' or master, so the ①/② split below counts positions in OutdoorUnits and not labels drawn.
        Dim Counter As Integer = 0

        ' 室名の文字を追加
        If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
            Dim nameText As SdoTextShape = Nothing

            ' The border is recomputed before BorderRect is read, so a newly created name label is
            ' anchored to the current extent of the system.
            Me._tubingSystem.UpdateSystemBorder()
            Dim bst = Me._tubingSystem.BorderRect


            ' The system's one-based position in its owner collection, padded to two digits,
            ' prefixes the name; for example a system at index 2 named "A" gives "[03] A".
            Dim txt = "[" & (Me._tubingSystem.OwnerCollection.IndexOf(Me._tubingSystem) + 1).ToString("00") & "] " & Me._tubingSystem.SystemName
            ' The name label is created only once. Later calls change its text but never move it,
            ' so a label the user has dragged keeps its place.
            If Me._tubingSystem.NameComment Is Nothing Then
                ' The shape is created with layer key -1 and given the TubingSystemName layer a
                ' few lines later; that layer is not in the deletion list above, so the label
                ' survives refreshes.
                nameText = Me._tubingSystem.SdoPage.Shapes.AddText(bst.X1, bst.Y2, txt, -1)
                Dim RelativeModelOffset = New SdoPoint(0, 0)
                RelativeModelOffset.X = 0
                RelativeModelOffset.Y = 20

                ' The pin is inset 2.5 units from the border's (X1, Y2) corner, and the LeftTop
                ' pin type set next makes that point the text's left-top corner.
                nameText.Pin = New SdoPoint(bst.X1 + 2.5, bst.Y2 - 2.5)
                nameText.PinType = SdoShapePinTypes.LeftTop
                nameText.TextFontName = Me._root.RootRunArgs.InformationFontName
                nameText.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                nameText.TextColor = Color.Black
                nameText.FillColor = SpgDrawingConfig.PaperColor
                nameText.LayerKey = ReservedLayerKeys.TubingSystemName
                nameText.Refresh()
                ' Linking both ways (comment to shape, shape Tag to comment) lets NameComment find
                ' its shape on the next call and lets code starting from the shape find its
                ' comment.
                Me._tubingSystem.NameComment = Me._tubingSystem.Comments.Add()
                Me._tubingSystem.NameComment.Shape = nameText
                Me._tubingSystem.NameComment.Status = CommentStatusKeys.TS_Name
                nameText.Tag = Me._tubingSystem.NameComment
            Else
                ' On later calls only the text is rewritten, so a change of system name or of the
                ' system's position in its collection shows up in the existing label.
                nameText = Me._tubingSystem.NameComment.Shape
                nameText.Text = txt
                nameText.Refresh()
            End If

        End If

        ' 室外機の文字を追加
        Dim flg = True
        ' Each outdoor unit gets a model label and, when it has one, a drawing-number label; both
        ' are Comments owned by the unit and are looked up again on the next refresh.
        For Each ODU As OutdoorUnit In Me._tubingSystem.OutdoorUnits
            Counter += 1
            ' Units missing either a shape or a master get no labels at all, but the
            ' unconnected-unit check after this block still runs for them.
            If ODU.Shape IsNot Nothing And ODU.Master IsNot Nothing Then
                Dim UnitPoint As New SdoPoint(ODU.Shape.Pin.X, ODU.Shape.Pin.Y)
                Dim ModelComment As Comment = Nothing
                Dim NumberComment As Comment = Nothing

                ' The comment scan matches owners by reference (Is), so a comment belongs to this
                ' exact unit object; the loop stops early once both kinds are found.
                For Each cmt As Comment In Me._tubingSystem.Comments
                    Select Case cmt.Status

                        Case CommentStatusKeys.OU_DrawingNo
                            If cmt.OwnerObject Is ODU Then NumberComment = cmt

                        Case CommentStatusKeys.OU_ModelNumber
                            If cmt.OwnerObject Is ODU Then ModelComment = cmt

                    End Select
                    If NumberComment IsNot Nothing And ModelComment IsNot Nothing Then Exit For
                Next

                Dim ModelText As String = ""
                ' flg is cleared only inside the shape and master check, so the set model name
                ' line goes on the first labelled unit, which is not always the first in the
                ' collection.
                If flg Then
                    flg = False
                    If Me._tubingSystem.SetOutdoorUnit IsNot Nothing Then
                        ModelText = Me._tubingSystem.SetOutdoorUnit.ModelName & vbCrLf
                    End If
                End If

                If Me._tubingSystem.IsUXEquipment1600 Then
                    ' For UX 1600 equipment the units are treated as two halves, marked ① and ②.
                    ' With 4 units, Count / 2 + 1 is 3, so units 1 and 3 get a marker line; with 3
                    ' units it is 2.5, which no Counter equals, so only unit 1 gets one. The
                    ' marker line replaces the set model name line.
                    If Counter = 1 OrElse Counter = (Me._tubingSystem.OutdoorUnits.Count / 2) + 1 Then
                        ModelText = ""
                        If Counter = 1 Then
                            ModelText = "①"
                        Else
                            ModelText = "②"
                        End If
                        ' The "x 2" part is removed from the set model name, since each marked
                        ' half stands for one of the two.
                        ModelText += Me._tubingSystem.SetOutdoorUnit.ModelName.Replace("x 2", "")
                        ModelText += vbCrLf
                    End If
                End If

                ' The label continues with the unit's one-based IndexOf in brackets and then its
                ' master text. For example, with Prefix "SGP-" and master text "SGP-20" the label
                ' ends "(1) 20". A text that is exactly the prefix is kept whole, because the
                ' length check requires something to be left after stripping.
                ModelText = ModelText & "(" & (ODU.IndexOf + 1).ToString & ") "
                If ODU.Master.Text.Length > Prefix.Length AndAlso ODU.Master.Text.StartsWith(Prefix) Then
                    ModelText = ModelText & ODU.Master.Text.Substring(Prefix.Length)
                Else
                    ModelText = ModelText & ODU.Master.Text
                End If

                Dim ModelText_AddMode As SdoTextShape = Nothing
                If ModelComment Is Nothing Then
                    ' The model-name offset is applied only when the label is created, and only
                    ' its Y part is used for outdoor units; X stays at the unit's pin.
                    UnitPoint.Y += ConstructionUnitOffset.Y

                    ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(UnitPoint.X, UnitPoint.Y, ModelText, ReservedLayerKeys.PipeNumberWarning)
                    ' Labels wider than 200 units are moved right by half of the excess and
                    ' re-pinned. For example, a width of 260 gives X + 30. Narrower labels keep
                    ' the point passed to AddText.
                    If ModelText_AddMode.Width > 200 Then
                        UnitPoint.X += (ModelText_AddMode.Width - 200) / 2
                        ModelText_AddMode.Pin = UnitPoint
                    End If
                    ModelText_AddMode.PinType = SdoShapePinTypes.CenterBottom
                    ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                    ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                    ' The new comment records status OU_ModelNumber and the unit as owner, which
                    ' is exactly what the scan above looks for on the next call.
                    ModelComment = Me._tubingSystem.Comments.Add()
                    ModelComment.Shape = ModelText_AddMode
                    ModelComment.Status = CommentStatusKeys.OU_ModelNumber
                    ModelComment.OwnerObject = ODU
                    ModelText_AddMode.Tag = ModelComment
                Else
                    ' An existing label keeps its position, font and pin type; only its text is
                    ' replaced.
                    ModelText_AddMode = ModelComment.Shape
                    ModelText_AddMode.Text = ModelText
                End If
                ModelText_AddMode.Refresh()

                ' 設計図番の追加

                If ODU.DrawingNumber.Length > 0 Then
                    If NumberComment Is Nothing Then
                        ' A new drawing-number label is placed at the unit's pin shifted by the
                        ' configured OutdoorUnit_DrawingNumber offset.
                        UnitPoint = ODU.Shape.Pin
                        UnitPoint.X += Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber).X
                        UnitPoint.Y += Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber).Y
                        ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(UnitPoint.X, UnitPoint.Y, ODU.DrawingNumber, ReservedLayerKeys.PipeNumberWarning)
                        NumberComment = Me._tubingSystem.Comments.Add()
                        NumberComment.Shape = ModelText_AddMode
                        NumberComment.Status = CommentStatusKeys.OU_DrawingNo
                        NumberComment.OwnerObject = ODU
                        ModelText_AddMode.Tag = NumberComment
                        ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                        ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                    Else
                        ModelText_AddMode = NumberComment.Shape
                        ModelText_AddMode.Text = ODU.DrawingNumber
                    End If
                    ModelText_AddMode.Refresh()
                Else
                    If NumberComment IsNot Nothing Then
                        ' The shape is removed from the page before the comment is removed from
                        ' Comments, so neither one is left without the other.
                        Me._tubingSystem.SdoPage.Shapes.Remove(NumberComment.Shape, True)
                        Me._tubingSystem.Comments.Remove(NumberComment)
                    End If
                End If
            End If

            ' 配管が接続されていない機器の場合
            If ODU.OutItems.Count = 0 Then
                If ODU.Shape IsNot Nothing Then
                    Dim pst = New SdoPoint(ODU.Shape.RectRegion.X1, ODU.Shape.RectRegion.Y2)
                    Dim pend = New SdoPoint(ODU.Shape.RectRegion.X2, ODU.Shape.RectRegion.Y1)
                    Dim error_rect = Me._tubingSystem.SdoPage.Shapes.AddRectangle(pst, pend, ReservedLayerKeys.ExtensionBrakeet)
                    error_rect.LineColor = Color.Red
                    ' Clearing LinePrintWidth items before LineWidth = 3 leaves the 3-unit width
                    ' as the only width setting on the rectangle.
                    error_rect.LinePrintWidth.Items.Clear()
                    error_rect.LineWidth = 3
                    error_rect.Refresh()
                End If
            End If

        Next

        ' 蓄熱槽の配置
        For Each i As IceThermalStorageUnit In Me._tubingSystem.IceThermalStorageUnits
            If i.Shape IsNot Nothing And i.Master IsNot Nothing Then
                Dim UnitPoint As New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y)
                Dim NumberComment As Comment = Nothing

                For Each cmt As Comment In Me._tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.SU_ModelNumber
                            If cmt.OwnerObject Is i Then NumberComment = cmt
                    End Select
                    If NumberComment IsNot Nothing Then Exit For
                Next

                ' Same "(n) " index and prefix-stripping rule as the outdoor units, using the
                ' Prefix chosen from the system's division.
                Dim ModelText = "(" & (i.IndexOf + 1).ToString & ") "
                If i.Master.Text.Length > Prefix.Length AndAlso i.Master.Text.StartsWith(Prefix) Then
                    ModelText = ModelText & i.Master.Text.Substring(Prefix.Length)
                Else
                    ModelText = ModelText & i.Master.Text
                End If

                Dim ModelText_AddMode As SdoTextShape = Nothing
                If NumberComment Is Nothing Then
                    ' On creation only the Y part of the outdoor model-name offset is applied, and
                    ' the label is anchored by its left-bottom corner.
                    UnitPoint.Y += ConstructionUnitOffset.Y

                    ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(UnitPoint.X, UnitPoint.Y, ModelText, ReservedLayerKeys.PipeNumberWarning)
                    ModelText_AddMode.PinType = SdoShapePinTypes.LeftBottom
                    ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                    ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                    NumberComment = Me._tubingSystem.Comments.Add()
                    NumberComment.Shape = ModelText_AddMode
                    NumberComment.Status = CommentStatusKeys.SU_ModelNumber
                    NumberComment.OwnerObject = i
                    ModelText_AddMode.Tag = NumberComment
                Else
                    ModelText_AddMode = NumberComment.Shape
                    ModelText_AddMode.Text = ModelText
                End If
                ModelText_AddMode.Refresh()
            End If

            ' 配管が接続されていない機器の場合

            If i.OutItems.Count = 0 Then
                If i.Shape IsNot Nothing Then
                    Dim pst = New SdoPoint(i.Shape.RectRegion.X1 - 5, i.Shape.RectRegion.Y2 + 5)
                    Dim pend = New SdoPoint(i.Shape.RectRegion.X2 + 5, i.Shape.RectRegion.Y1 - 5)
                    Dim error_rect = Me._tubingSystem.SdoPage.Shapes.AddRectangle(pst, pend, ReservedLayerKeys.ExtensionBrakeet)
                    error_rect.LineColor = Color.Red
                    error_rect.LinePrintWidth.Items.Clear()
                    error_rect.LineWidth = 3
                    error_rect.Refresh()
                End If
            End If
        Next

        ' 室内機の文字を追加
        ' レイアウトの設定値が変わったため最新にする
        ConstructionUnitOffset = Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_ModelName)
        Dim modelOffset As SdoPoint = Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber)
        ' indoorUnitNumberKey marks the first hyphen or digit in an indoor model text, which is
        ' where the domestic layout breaks the text onto a second line.
        Dim indoorUnitNumberKey As Char() = {"-"c, "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}

        ' Each indoor unit can get four labels: model, elevation, room name and drawing number.
        ' All except the elevation label are Comments found again by status and owner.
        For Each IDU As IndoorUnit In Me._tubingSystem.IndoorUnits
            If IDU.Shape IsNot Nothing And IDU.Master IsNot Nothing Then
                Dim UnitPoint As New SdoPoint(IDU.Shape.Pin.X, IDU.Shape.Pin.Y)
                Dim NameComment As Comment = Nothing
                Dim aliasComment As Comment = Nothing
                Dim ModelComment As Comment = Nothing

                ' The status names do not match the variable names. IU_RoomName holds the
                ' room-name label (aliasComment), IU_DrawingNo the drawing-number label
                ' (NameComment), and IU_ModelNumber the model label (ModelComment). Keep this
                ' mapping in step with the Status values assigned further down and in the
                ' cleanup Select below.
                For Each cmt As Comment In Me._tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.IU_RoomName
                            If cmt.OwnerObject Is IDU Then aliasComment = cmt
                        Case CommentStatusKeys.IU_DrawingNo
                            If cmt.OwnerObject Is IDU Then NameComment = cmt
                        Case CommentStatusKeys.IU_ModelNumber
                            If cmt.OwnerObject Is IDU Then ModelComment = cmt
                    End Select
                    ' The scan exits early only when all three labelled comments exist for this
                    ' unit; otherwise it reads the whole Comments collection.
                    If NameComment IsNot Nothing And aliasComment IsNot Nothing And ModelComment IsNot Nothing Then Exit For
                Next

                ' The model label is always two lines, "(n)" followed by the model text, where n
                ' is the unit's one-based IndexOf.
                Dim ModelText = "(" & (IDU.IndexOf + 1).ToString & ")"
                Dim index = IDU.Master.Text.IndexOfAny(indoorUnitNumberKey)

                ' When the prefix matches, the second line is the text after the prefix, and
                ' ApplicationMode is not consulted.
                If IDU.Master.Text.Length > Prefix.Length AndAlso IDU.Master.Text.StartsWith(Prefix) Then
                    ModelText = ModelText & vbCrLf
                    ModelText = ModelText & IDU.Master.Text.Substring(Prefix.Length)

                Else
                    ' Without a prefix match, 国内 mode splits the master text at its first hyphen
                    ' or digit. For example "ABC-12" (index 3) gives "ABC" on one line and "-12"
                    ' on the next. A match at position 0 or at the last character does not split,
                    ' and the whole text goes on the second line. Other modes than the two listed
                    ' add no text after "(n)".
                    Select Case Me._root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            If index > 0 And index < IDU.Master.Text.Length - 1 Then
                                ModelText = ModelText & IDU.Master.Text.Substring(0, index) & vbCrLf
                                ModelText = ModelText & IDU.Master.Text.Substring(index)
                            Else
                                ModelText = ModelText & vbCrLf
                                ModelText = ModelText & IDU.Master.Text
                            End If
                        Case Root.ApplicationModeKeys.海外版
                            ModelText = ModelText & vbCrLf
                            ModelText = ModelText & IDU.Master.Text

                    End Select


                End If

                Dim ModelText_AddMode As SdoTextShape = Nothing
                ' Unlike the outdoor labels, both the X and Y parts of the indoor model-name
                ' offset are applied when the label is created.
                If ModelComment Is Nothing Then
                    UnitPoint.X += ConstructionUnitOffset.X
                    UnitPoint.Y += ConstructionUnitOffset.Y
                    ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(UnitPoint.X, UnitPoint.Y, ModelText, ReservedLayerKeys.PipeNumberWarning)
                    ModelText_AddMode.PinType = SdoShapePinTypes.LeftBottom
                    ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                    ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                    ModelComment = Me._tubingSystem.Comments.Add()
                    ModelComment.Shape = ModelText_AddMode
                    ModelComment.Status = CommentStatusKeys.IU_ModelNumber
                    ModelComment.OwnerObject = IDU
                    ModelText_AddMode.Tag = ModelComment
                Else
                    ModelText_AddMode = ModelComment.Shape
                    ModelText_AddMode.Text = ModelText
                End If
                ModelText_AddMode.Refresh()

                'L1 L2レベルの追加
                Dim elevtext = "[" & IDU.Elevation.ToString("0.0") & "]"
                ' The elevation label is placed 30 units from the unit pin on the Elevation layer.
                ' That layer is cleared at the top of every call, so the label is always recreated
                ' and no comment tracks it.
                ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(IDU.Shape.Pin.X, IDU.Shape.Pin.Y - 30, elevtext, ReservedLayerKeys.Elevation)
                ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.InfomationTextBaseHeight)
                ModelText_AddMode.FillColor = SpgDrawingConfig.PaperColor
                ModelText_AddMode.TextColor = Color.DarkMagenta
                ModelText_AddMode.PinType = SdoShapePinTypes.LeftTop
                ' ZOrder(0) changes the label's place in the drawing order on each redraw; the
                ' paper-colour fill set above covers whatever it overlaps.
                ModelText_AddMode.ZOrder(0)
                ModelText_AddMode.Refresh()

                ' 室名の追加

                If IDU.RoomName.Length > 0 Then
                    If aliasComment Is Nothing Then
                        UnitPoint = IDU.Shape.Pin
                        UnitPoint.X += Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_RoomName).X
                        UnitPoint.Y += Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_RoomName).Y
                        ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(UnitPoint.X, UnitPoint.Y, IDU.RoomName, ReservedLayerKeys.PipeNumberWarning)
                        aliasComment = Me._tubingSystem.Comments.Add()
                        aliasComment.Shape = ModelText_AddMode
                        aliasComment.Status = CommentStatusKeys.IU_RoomName
                        aliasComment.OwnerObject = IDU
                        ModelText_AddMode.Tag = aliasComment
                        ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                        ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                    Else
                        ModelText_AddMode = aliasComment.Shape
                        ModelText_AddMode.Text = IDU.RoomName
                    End If
                    ModelText_AddMode.Refresh()
                Else
                    If aliasComment IsNot Nothing Then
                        Me._tubingSystem.SdoPage.Shapes.Remove(aliasComment.Shape, True)
                        Me._tubingSystem.Comments.Remove(aliasComment)
                    End If
                End If

                ' 室内機番号の追加

                If IDU.DrawingNumber.Length > 0 Then
                    If NameComment Is Nothing Then
                        UnitPoint = IDU.Shape.Pin
                        UnitPoint.X += Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber).X
                        UnitPoint.Y += Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber).Y
                        ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(UnitPoint.X, UnitPoint.Y, IDU.DrawingNumber, ReservedLayerKeys.PipeNumberWarning)
                        NameComment = Me._tubingSystem.Comments.Add()
                        NameComment.Shape = ModelText_AddMode
                        NameComment.Status = CommentStatusKeys.IU_DrawingNo
                        NameComment.OwnerObject = IDU
                        ModelText_AddMode.Tag = NameComment
                        ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                        ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                    Else
                        ModelText_AddMode = NameComment.Shape
                        ModelText_AddMode.Text = IDU.DrawingNumber
                    End If
                    ModelText_AddMode.Refresh()
                Else
                    If NameComment IsNot Nothing Then
                        Me._tubingSystem.SdoPage.Shapes.Remove(NameComment.Shape, True)
                        Me._tubingSystem.Comments.Remove(NameComment)
                    End If
                End If

                ' Units with Extension set get a black dashed rectangle over their exact bounds,
                ' created on layer -1 and then moved to the Information layer.
                If IDU.Extension = True Then
                    If IDU.Shape IsNot Nothing Then
                        Dim dash_rect = Me._tubingSystem.SdoPage.Shapes.AddRectangle(IDU.Shape.RectRegion.X1, IDU.Shape.RectRegion.Y1, IDU.Shape.RectRegion.X2, IDU.Shape.RectRegion.Y2, -1)
                        dash_rect.LayerKey = ReservedLayerKeys.Information
                        dash_rect.LineStyle = Drawing.Drawing2D.DashStyle.Dash
                        dash_rect.LineColor = Color.Black
                        dash_rect.Refresh()
                    End If
                End If
            End If

            ' 配管が接続されていない機器の場合
            If IDU.InItems.Count = 0 Then
                If IDU.Shape IsNot Nothing Then
                    Dim pst = New SdoPoint(IDU.Shape.RectRegion.X1 - 5, IDU.Shape.RectRegion.Y2 + 5)
                    Dim pend = New SdoPoint(IDU.Shape.RectRegion.X2 + 5, IDU.Shape.RectRegion.Y1 - 5)
                    Dim error_rect = Me._tubingSystem.SdoPage.Shapes.AddRectangle(pst, pend, ReservedLayerKeys.ExtensionBrakeet)
                    error_rect.LineColor = Color.Red
                    error_rect.LinePrintWidth.Items.Clear()
                    error_rect.LineWidth = 3
                    error_rect.Refresh()
                End If
            End If
        Next

        ' 分岐管の追加
        For Each i As Branch In Me._tubingSystem.Branches
            If i.Shape IsNot Nothing And i.Master IsNot Nothing Then

                ' 分岐管番号の座標
                Dim NumberComment As Comment = Nothing
                For Each cmt As Comment In Me._tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.Br_Information
                            If cmt.OwnerObject Is i Then
                                NumberComment = cmt
                                Exit For
                            End If
                    End Select
                Next

                ' The label position starts one DebugTextBaseHeight from the branch pin along Y.
                Dim loc As New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y + Me._root.RootRunArgs.DebugTextBaseHeight)

                Dim ModelText = ""
                ' The text depends on the document's AccessoriesDisplayMode: Code shows the
                ' master's one-based index, Model shows its model name, and Hide leaves the text
                ' empty. A label is still created or kept in Hide mode, with no text.
                Select Case Me._tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                    Case TextDisplayModes.Code
                        ModelText = "[" & (i.Master.IndexOf + 1).ToString & "]"
                    Case TextDisplayModes.Model
                        ModelText = "[" & i.Master.ModelName.ToString & "]"
                    Case TextDisplayModes.Hide
                End Select

                ' 分岐管番号の追加

                If NumberComment Is Nothing Then
                    Dim newText = Me._tubingSystem.SdoPage.Shapes.AddText(loc.X, loc.Y, ModelText, ReservedLayerKeys.DrawingInformation)
                    NumberComment = Me._tubingSystem.Comments.Add()
                    NumberComment.Shape = newText
                    NumberComment.Status = CommentStatusKeys.Br_Information
                    NumberComment.OwnerObject = i
                    newText.Tag = NumberComment
                    ' Near the page's left edge the label goes on the other side of the pin. For
                    ' example, a pin X of 20 gives 20 - 30 < 0, so X becomes 25 with a left-bottom
                    ' anchor; a pin X of 100 gives X 95 with a right-bottom anchor. Y moves by a
                    ' further 5 units either way.
                    If loc.X - 30 < 0 Then
                        loc.X += 5
                        newText.PinType = SdoShapePinTypes.LeftBottom
                    Else
                        loc.X -= 5
                        newText.PinType = SdoShapePinTypes.RightBottom
                    End If
                    loc.Y += 5
                    newText.Pin = loc
                    newText.TextFontName = Me._root.RootRunArgs.InformationFontName
                    ' Branch labels use a font 5 units smaller than the debug text height, and the
                    ' same DarkGreen as the other fitting labels.
                    newText.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight - 5)
                    newText.TextColor = Color.DarkGreen
                    newText.Refresh()
                Else
                    Dim newText = NumberComment.Shape
                    ' Only the text of an existing branch label is changed, so a mode switch
                    ' updates the wording without moving the label.
                    newText.Text = ModelText
                    newText.Refresh()
                End If

            End If
        Next

        ' ヘッダージョイントの追加
        For Each i As HeaderJoint In Me._tubingSystem.HeaderJoints
            If i.Shape IsNot Nothing And i.Master IsNot Nothing Then

                Dim loc As New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y)
                loc.X += 10
                loc.Y += 15

                Dim ModelText = "[" & (i.Master.IndexOf + 1).ToString & "]"
                Dim newText = Me._tubingSystem.SdoPage.Shapes.AddText(loc.X, loc.Y, ModelText, ReservedLayerKeys.SizeErrorComment)
                newText.PinType = SdoShapePinTypes.LeftMiddle
                newText.TextFontName = Me._root.RootRunArgs.InformationFontName
                newText.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight)
                newText.TextColor = Color.DarkGreen
                newText.Refresh()

            End If
        Next

        ' HR box labels are drawn only when the root reports HR box support; they too sit on the
        ' SizeErrorComment layer and are rebuilt on every call.
        If Me._root.HRBoxSupported Then
            ' HRBOXの追加
            For Each i As HRBox In Me._tubingSystem.HRBoxes
                If i.Shape IsNot Nothing And i.Master IsNot Nothing Then

                    Dim loc As New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y)
                    ' The label starts half the shape width to the left of the pin. Boxes facing
                    ' Left or Right move 15 units down in Y, and other directions move 20 units
                    ' up.
                    loc.X -= i.Shape.Width / 2

                    If i.Direction = HRBoxDirectionKeys.Left OrElse _
                       i.Direction = HRBoxDirectionKeys.Right Then
                        loc.Y -= 15
                    Else
                        loc.Y += 20
                    End If

                    Dim ModelText = "<" & (i.Master.IndexOf + 1).ToString & ">"
                    Dim newText = Me._tubingSystem.SdoPage.Shapes.AddText(loc.X, loc.Y, ModelText, ReservedLayerKeys.SizeErrorComment)
                    newText.PinType = SdoShapePinTypes.LeftMiddle
                    newText.TextFontName = Me._root.RootRunArgs.InformationFontName
                    newText.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight)
                    newText.TextColor = Color.DarkGreen
                    newText.Refresh()

                    'ネジモデル関連の追加
                    'HR BOX配管情報の追加
                    'モデルが設定されていたらネジモデルを表示
                    If i.Master.SetFlag = True Then

                        'ネジの配管情報の取得
                        Dim UseTubeConnectBranch As FixedTube = Nothing
                        Dim SumCapacity As Double = 0
                        Dim IDUs As New List(Of IndoorUnit)
                        ' Function points 6 through 9 of the HR box are its connection points
                        ' here. For each one, the first outgoing tube with a vertex at that point
                        ' gives the indoor units connected below it, and each unit is collected
                        ' once.
                        For j As Integer = 6 To 9
                            Dim femaleUnitFunc = False
                            Dim funcPoint = i.Shape.FunctionPoints(j)
                            For Each refobj In i.OutItems
                                If TypeOf refobj Is Tube Then
                                    For Each ss In CType(refobj, Tube).Shape.Vertexes.Item
                                        If ss.Equals(funcPoint.Location) Then
                                            For Each u In Me._tubingSystem.Connection.GetBottomConnectedIndoorUnits(refobj)
                                                If Not IDUs.Contains(u) Then IDUs.Add(u)
                                            Next
                                            femaleUnitFunc = True
                                            Exit For
                                        End If
                                    Next

                                End If
                                If femaleUnitFunc = True Then Exit For
                            Next
                        Next

                        For Each u In IDUs
                            ' The capacity is requested per collected unit and summed, so
                            ' SumCapacity is the total connected below the box's outlets.
                            SumCapacity += Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(u, False, Nothing)
                        Next

                        'SumCapacity --> 上位の分岐管のネジ配管 を検索
                        Dim TableKey As Integer = 0
                        Dim mulchTubeDataItem As FixedTubeSizeTableItem = Nothing
                        ' With no outdoor division, mulchTubeDataItem stays Nothing and the pipe
                        ' text becomes "?".
                        If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                            TableKey = Me._tubingSystem.OutdoorUnitDivision.TubingTableKey
                            Dim b_find_3wayPipe = False
                            ' The table is read in its stored order. Rows with the division's
                            ' TableKey and a three-way gas size are considered, and the scan ends
                            ' at the first row of another key once matching rows have started.
                            ' Each row whose capacity is at most SumCapacity replaces the pick. At
                            ' the first row above it, an earlier pick is kept, or that row is
                            ' taken if none exists. For example, with capacities 10, 20 and 30: a
                            ' sum of 25 picks 20, 5 picks 10, and 40 ends on 30.
                            For Each tubeItem In FixedDatas.TubeSizeTable_BranchToCompound.Values
                                If tubeItem.TableKey = TableKey Then
                                    If tubeItem.GasPipeSize3Way > 0 Then
                                        b_find_3wayPipe = True
                                        If SumCapacity < tubeItem.Capacity Then
                                            If mulchTubeDataItem IsNot Nothing Then Exit For
                                            mulchTubeDataItem = tubeItem
                                            Exit For
                                        Else
                                            mulchTubeDataItem = tubeItem
                                        End If
                                    End If
                                Else
                                    If b_find_3wayPipe Then Exit For
                                End If
                            Next

                        End If

                        Dim newMlutyTubeText = ""
                        If mulchTubeDataItem IsNot Nothing Then
                            With mulchTubeDataItem
                                ' A tube is looked up only when the picked row has all three
                                ' three-way sizes; if any is zero the label shows "?".
                                If .GasPipeSize3Way > 0 And .LiquidPipeSize3Way > 0 And .DischargePipeSize3Way > 0 Then
                                    UseTubeConnectBranch = FixedDatas.Tubes.Find(.GasPipeSize3Way, .LiquidPipeSize3Way, .DischargePipeSize3Way)
                                End If
                            End With
                        End If

                        If UseTubeConnectBranch IsNot Nothing Then
                            newMlutyTubeText = UseTubeConnectBranch.Text
                            ' The found tube is disposed right after its Text is read, and only
                            ' the string goes on to the label.
                            UseTubeConnectBranch.Dispose()
                        Else
                            newMlutyTubeText = "?"
                        End If

                        ' The text ends with the system's HRBoxBetweenLength in brackets. For
                        ' example, a tube text "T" and a length of 5 give "T:[5]".
                        newMlutyTubeText = newMlutyTubeText & ":[" & Me._tubingSystem.HRBoxBetweenLength.ToString & "]"

                        Dim coord = New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y)
                        ' The pipe label is centred just above or below the box pin (Y + 5,
                        ' CenterBottom anchor) and coloured with the renewal blue.
                        Dim newMlutyTubeNameText = Me._tubingSystem.SdoPage.Shapes.AddText(i.Shape.Pin.X, i.Shape.Pin.Y + 5, newMlutyTubeText, ReservedLayerKeys.SizeErrorComment)
                        newMlutyTubeNameText.PinType = SdoShapePinTypes.CenterBottom
                        newMlutyTubeNameText.TextFontName = Me._root.RootRunArgs.InformationFontName
                        newMlutyTubeNameText.TextFontHeight = CSng(Me._root.RootRunArgs.DebugTextBaseHeight)
                        newMlutyTubeNameText.TextColor = SpgDrawingConfig.RenewalText_Blue
                        newMlutyTubeNameText.Refresh()

                    End If
                End If
            Next
        End If

        ' 電磁弁の追加
        For Each i As SolenoidValve In Me._tubingSystem.SolenoidValves
            If i.Shape IsNot Nothing And i.Master IsNot Nothing Then
                Dim loc As New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y)
                If i.InItems.Count > 0 AndAlso TypeOf i.InItems(0) Is Tube Then
                    Dim t = CType(i.InItems(0), Tube)
                    ' Equal Y on the tube's first two vertices means a horizontal first segment,
                    ' and the label then moves 15 units along Y. Otherwise it moves 5 left and 5
                    ' along Y, and a valve with no tube moves only 5 left. The RightMiddle anchor
                    ' puts the text to the left of the resulting point.
                    If t.Shape.Vertexes.Item(0).Y = t.Shape.Vertexes.Item(1).Y Then
                        loc.Y += 15
                    Else
                        loc.X -= 5
                        loc.Y += 5
                    End If
                ElseIf i.OutItems.Count > 0 AndAlso TypeOf i.OutItems(0) Is Tube Then
                    Dim t = CType(i.OutItems(0), Tube)
                    If t.Shape.Vertexes.Item(0).Y = t.Shape.Vertexes.Item(1).Y Then
                        loc.Y += 15
                    Else
                        loc.X -= 5
                        loc.Y += 5
                    End If
                Else
                    loc.X -= 5
                End If

                Dim ModelText = ""
                ' When the master refers to another valve (Count above 1 and a non-zero
                ' ReferKey1), the label names the referenced valve with "x2". For example, a
                ' referenced valve at index 3 in Code mode shows "<4>x2". Hide mode leaves the
                ' text empty, but a shape is still added.
                If i.Master.Count > 1 AndAlso i.Master.ReferKey1 <> 0 Then
                    Dim rm = FixedDatas.SolenoidValves(i.Master.ReferKey1)
                    Select Case Me._tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                        Case TextDisplayModes.Code
                            ModelText = "<" & (rm.IndexOf + 1).ToString & ">x2"
                        Case TextDisplayModes.Model
                            ModelText = "<" & rm.ModelName.ToString & ">x2"
                        Case TextDisplayModes.Hide
                    End Select
                Else
                    Select Case Me._tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                        Case TextDisplayModes.Code
                            ModelText = "<" & (i.Master.IndexOf + 1).ToString & ">"
                        Case TextDisplayModes.Model
                            ModelText = "<" & i.Master.ModelName.ToString & ">"
                        Case TextDisplayModes.Hide
                    End Select
                End If

                Dim newText = Me._tubingSystem.SdoPage.Shapes.AddText(loc.X, loc.Y, ModelText, ReservedLayerKeys.SizeErrorComment)
                newText.PinType = SdoShapePinTypes.RightMiddle
                newText.TextFontName = Me._root.RootRunArgs.InformationFontName
                newText.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight)
                newText.TextColor = Color.DarkGreen
                newText.Refresh()
            End If
        Next

        ' 防油バルブキットの追加
        For Each i As SafetyShutoffValveKit In Me._tubingSystem.SafetyShutoffValveKits
            If i.Shape IsNot Nothing And i.Master IsNot Nothing Then
                Dim loc As New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y)
                If i.InItems.Count > 0 AndAlso TypeOf i.InItems(0) Is Tube Then
                    Dim t = CType(i.InItems(0), Tube)
                    If t.Shape.Vertexes.Item(0).Y = t.Shape.Vertexes.Item(1).Y Then
                        loc.Y += 15
                    Else
                        loc.X -= 5
                        loc.Y += 5
                    End If
                ElseIf i.OutItems.Count > 0 AndAlso TypeOf i.OutItems(0) Is Tube Then
                    Dim t = CType(i.OutItems(0), Tube)
                    If t.Shape.Vertexes.Item(0).Y = t.Shape.Vertexes.Item(1).Y Then
                        loc.Y += 15
                    Else
                        loc.X -= 5
                        loc.Y += 5
                    End If
                Else
                    loc.X -= 5
                End If

                Dim ModelText = ""
                If i.Master.Count > 1 AndAlso i.Master.ReferKey1 <> 0 Then
                    Dim rm = FixedDatas.SafetyShutoffValveKits(i.Master.ReferKey1)
                    Select Case Me._tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                        Case TextDisplayModes.Code
                            ModelText = "<" & (rm.IndexOf + 1).ToString & ">x2"
                        Case TextDisplayModes.Model
                            ModelText = "<" & rm.ModelName.ToString & ">x2"
                        Case TextDisplayModes.Hide
                    End Select
                Else
                    Select Case Me._tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                        Case TextDisplayModes.Code
                            ModelText = "<" & (i.Master.IndexOf + 1).ToString & ">"
                        Case TextDisplayModes.Model
                            ModelText = "<" & i.Master.ModelName.ToString & ">"
                        Case TextDisplayModes.Hide
                    End Select
                End If

                Dim newText = Me._tubingSystem.SdoPage.Shapes.AddText(loc.X, loc.Y, ModelText, ReservedLayerKeys.SizeErrorComment)
                newText.PinType = SdoShapePinTypes.RightMiddle
                newText.TextFontName = Me._root.RootRunArgs.InformationFontName
                newText.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight)
                newText.TextColor = Color.DarkGreen
                newText.Refresh()
            End If
        Next

        'クリーンレス配管キットの追加
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            For Each i As CleanlessPipingKit In Me._tubingSystem.CleanlessPipingKits
                If i.Shape IsNot Nothing And i.Master IsNot Nothing Then
                    Dim loc As New SdoPoint(i.Shape.Pin.X, i.Shape.Pin.Y)
                    Dim ModelText = "[" & (i.Master.IndexOf + 1).ToString & "]"
                    Dim newText = Me._tubingSystem.SdoPage.Shapes.AddText(loc.X, loc.Y, ModelText, ReservedLayerKeys.SizeErrorComment)
                    loc.X -= 25
                    loc.Y -= 20
                    newText.PinType = SdoShapePinTypes.LeftBottom
                    newText.Pin = loc
                    newText.TextFontName = Me._root.RootRunArgs.InformationFontName
                    newText.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight)
                    newText.TextColor = Color.DarkGreen
                    newText.Refresh()
                End If
            Next
        End If


        'コメントエリアに設定
        Dim newCommentS As Comment = Nothing
        Dim newCommentG As Comment = Nothing
        Dim newCommentL As Comment = Nothing
        Dim newCommentD As Comment = Nothing

        '①流量の設定
        'メニュー　→　システム設定　→　流量（初期値：3方弁、ユーザー設定：2方弁）
        Dim Is_3way As Boolean = (Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル) _
            AndAlso Me._tubingSystem.OutdoorUnitDivision IsNot Nothing _
            AndAlso Me._tubingSystem.OutdoorUnitDivision.Is3way

        '②文章表示エリアの計算式
        Dim CommentFontName As String = Me._root.RootRunArgs.InformationFontName
        Dim CommentFontHeight As Single = SpgDrawingConfig.PipingFontHeight
        Dim CommentFontColor As Color = SpgDrawingConfig.RenewalText_Blue
        Dim CommentGLFontName As String = SpgDrawingConfig.RenewalFontName
        ' The renewal font height for the gas, discharge and liquid labels depends on Is_3way; the
        ' main size label keeps the piping font height until the scan below changes it.
        Dim CommentGLFontHeight As Single = If(Is_3way, SpgDrawingConfig.RenewalFontHeight_3Way, SpgDrawingConfig.RenewalFontHeight_2Way)
        Dim CommentGLFontColor As Color = SpgDrawingConfig.RenewalText_Red

        ' The first tube whose size label differs from the defaults in font name or height
        ' supplies the font name and height for every tube label in this call, and in 通常 mode its
        ' colour too. Changing one label's font therefore carries over to all of them on the next
        ' refresh. If every label matches, the defaults stand.
        For Each wkTube As Tube In Me._tubingSystem.Tubes
            If wkTube.SizeText IsNot Nothing Then
                Dim wkComment = wkTube.SizeText.Shape

                If wkComment.TextFontName <> CommentFontName _
                    Or wkComment.TextFontHeight <> CommentFontHeight Then
                    CommentFontName = wkComment.TextFontName
                    CommentFontHeight = wkComment.TextFontHeight
                    ' The gas and liquid label height is overwritten with the main label's height
                    ' here, so the two height settings chosen by Is_3way no longer apply once a
                    ' differing label is found.
                    CommentGLFontHeight = wkComment.TextFontHeight
                    If Me._tubingSystem.OperationMode = OperationModeKeys.通常 Then
                        If wkComment.TextColor <> CommentFontColor Then
                            CommentFontColor = wkComment.TextColor
                        End If
                    End If

                    Exit For
                End If
            End If
        Next

        Dim aDirection As LineDirectionKeys
        ' Each tube with a shape gets a main size label (status Tube_LengthText, kept in
        ' Tube.SizeText). In renewal mode it also gets gas and liquid labels, plus a discharge
        ' label for three-way tubes.
        For Each Tube As Tube In Me._tubingSystem.Tubes
            If Tube.Shape IsNot Nothing Then
                ' 配管番号の挿入
                Dim aMidPoint As SdoPoint = Me._root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(Tube.Shape, aDirection, 0)
                Dim newSizeText As SdoTextShape = Nothing


                Dim newGaZSizeText As SdoTextShape = Nothing
                Dim newLiquidSizeText As SdoTextShape = Nothing

                Dim LinesizeStg As String = ""
                Dim NoneMasterstg As String = "?"

                Dim newPointG As New SdoPoint(0, 0)
                Dim newPointL As New SdoPoint(0, 0)

                Dim DischargePipSizeText As SdoTextShape = Nothing
                Dim newPointD As New SdoPoint

                'Middle
                Dim renewSizeText As SdoPoint = aMidPoint

                '配管管に記載する文字を作成する
                Dim LenText As String = ""
                ' A length part is shown when length display is not hidden and the tube has a
                ' positive length. For example, 12.46 becomes "[12.5]".
                If Me._tubingSystem.OwnerCollection.Document.Properties.PipeLengthDisplayMode <> TextDisplayModes.Hide AndAlso
                    Tube.Length > 0 Then
                    LenText = "[" & Tube.Length.ToString("0.0") & "]"
                End If

                '表示しない--------------------------
                Select Case Me._tubingSystem.OwnerCollection.Document.Properties.PipeDisplayMode
                    Case TextDisplayModes.Hide
                        LinesizeStg = LenText

                        '型式表示--------------------------
                    Case TextDisplayModes.Code
                        If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                            LinesizeStg = LenText
                        Else

                            If Tube.Master IsNot Nothing Then
                                LinesizeStg = Tube.Master.Text
                            Else
                                LinesizeStg = NoneMasterstg
                            End If

                            If Tube.Length > 0 Then
                                If (LinesizeStg.Length > 0 AndAlso LenText.Length > 0) Then
                                    LinesizeStg &= ":"
                                End If
                                LinesizeStg &= LenText
                            End If

                        End If

                        '管種別表示--------------------------
                    Case TextDisplayModes.Size
                        If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                            LinesizeStg = LenText
                        Else
                            If Tube.Type = TubeTypes._3Way Then

                                If Tube.Master IsNot Nothing Then
                                    Dim strG As String = Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 25) & CStr(Tube.Master.GasPipeSize)
                                    Dim strD As String = Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 26) & CStr(Tube.Master.DischargePipeSize)
                                    Dim strL As String = Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 27) & CStr(Tube.Master.LiquidPipeSize)
                                    LinesizeStg = strG & "/" & strD & "/" & strL
                                Else
                                    LinesizeStg = "?"
                                End If
                            Else
                                If Tube.Master IsNot Nothing Then
                                    Dim strG As String = Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 25) & CStr(Tube.Master.GasPipeSize)
                                    Dim strL As String = Me._root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 27) & CStr(Tube.Master.LiquidPipeSize)
                                    LinesizeStg = strG & "/" & strL

                                Else
                                    LinesizeStg = "?"
                                End If
                            End If

                            If Tube.Length > 0 Then
                                If (LinesizeStg.Length > 0 AndAlso LenText.Length > 0) Then
                                    LinesizeStg += ":"
                                End If
                                LinesizeStg += LenText
                            End If
                        End If
                End Select

                '管径が入力されたら改行処理を行う
                If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                    If Not Is_3way Then
                        LinesizeStg = LinesizeStg & vbCrLf & vbCrLf & vbCrLf
                    End If
                End If

                ' A pending reset calls ClearPipeSizeTexts before any label is looked up, and the
                ' flag is cleared so the reset runs once per request. The SizeText, GazSizeText,
                ' DischargeText and LiquidSizeText checks below see whatever state that call
                ' leaves.
                If Tube.SizeTextResetFlg Then
                    ClearPipeSizeTexts(Tube, False)
                    Tube.SizeTextResetFlg = False
                End If

                If Is_3way Then
                    '3way用仕様の場合
                    If Tube.SizeText Is Nothing Then
                        Dim Psp As SdoShapePinTypes = SdoShapePinTypes.LeftBottom
                        '文字の表示方向と文字の位置指定を動的に設定する
                        If aDirection = LineDirectionKeys.Vertical Then
                            If Tube.IsMainTube Then
                                renewSizeText.Y -= 3
                            Else
                                renewSizeText.Y += 10 * If(Tube.Type = TubeTypes._3Way, 3.75, 2.5)
                            End If
                            renewSizeText.X -= 20
                        Else
                            '水平に配置して紙からはみ出る場合
                            If (aMidPoint.X + 7.5) > Me._tubingSystem.SdoPage.PaperSize.Width Then
                                renewSizeText.X -= 40
                                renewSizeText.Y += 2
                            Else
                                If Tube.IsConnectOutdoorUnit Then
                                    renewSizeText.X += 30
                                    renewSizeText.Y += 27.5
                                Else

                                    renewSizeText.X += 5
                                    renewSizeText.Y += 10
                                End If
                            End If
                        End If
                        newSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(renewSizeText.X, renewSizeText.Y, LinesizeStg, ReservedLayerKeys.PipeSizeText)
                        newSizeText.PinType = Psp
                        newSizeText.TextFontName = CommentFontName
                        newSizeText.FillColor = SpgDrawingConfig.PaperColor
                        newSizeText.TextFontHeight = CommentGLFontHeight
                        newSizeText.TextColor = CommentFontColor
                        newCommentS = Me._tubingSystem.Comments.Add()
                        newCommentS.Shape = newSizeText
                        newCommentS.OwnerObject = Tube
                        newCommentS.Status = CommentStatusKeys.Tube_LengthText
                        newSizeText.Tag = newCommentS
                        Tube.SizeText = newCommentS
                        newSizeText.PinType = SdoShapePinTypes.LeftBottom
                        ' The sub-labels stack one font height apart from the main label's pin:
                        ' gas at Pin.Y - H, discharge at gas - H for three-way tubes, and liquid
                        ' after the last of these. For example, with Pin.Y 100 and H 3, gas is at
                        ' 97, discharge at 94 and liquid at 91.
                        newPointG = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y - CommentGLFontHeight)
                        If Tube.GazSizeText Is Nothing Then
                            newGaZSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointG.X, newPointG.Y, Tube.textG, ReservedLayerKeys.PipeSizeText)
                            newCommentG = Me._tubingSystem.Comments.Add()
                            newCommentG.Shape = newGaZSizeText
                            newCommentG.OwnerObject = Tube
                            newCommentG.Status = CommentStatusKeys.Tube_RenewalGaz
                            newGaZSizeText.Tag = newCommentG
                            Tube.GazSizeText = newCommentG
                        Else
                            newGaZSizeText = Tube.GazSizeText.Shape
                            newGaZSizeText.Pin = newPointG
                            newGaZSizeText.Text = Tube.textG
                        End If
                        ' Every sub-label copies the main label's width and is move-locked, so it
                        ' can only follow the main label through these recomputed pins.
                        newGaZSizeText.Width = newSizeText.Width
                        newGaZSizeText.TextFontName = CommentGLFontName
                        newGaZSizeText.TextFontHeight = CommentGLFontHeight
                        ' The gas text turns the renewal red when the tube's gazNoMach flag is set
                        ' and stays in the normal comment colour otherwise; the discharge and
                        ' liquid labels use disNoMatch and liqNoMach in the same way.
                        newGaZSizeText.TextColor = If(Tube.gazNoMach, CommentGLFontColor, CommentFontColor)
                        newGaZSizeText.MoveLocked = True
                        newGaZSizeText.PinType = SdoShapePinTypes.LeftBottom
                        If Tube.Type = TubeTypes._3Way Then

                            newPointD = New SdoPoint(newSizeText.Pin.X, newPointG.Y - CommentGLFontHeight)
                            If Tube.DischargeText Is Nothing Then
                                DischargePipSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointD.X, newPointD.Y, Tube.textD, ReservedLayerKeys.PipeSizeText)
                                newCommentD = Me._tubingSystem.Comments.Add()
                                newCommentD.Shape = DischargePipSizeText
                                newCommentD.OwnerObject = Tube
                                newCommentD.Status = CommentStatusKeys.Tube_RenewalDischarge
                                DischargePipSizeText.Tag = newCommentD
                                Tube.DischargeText = newCommentD
                            Else
                                DischargePipSizeText = Tube.DischargeText.Shape
                                DischargePipSizeText.Pin = newPointD
                                DischargePipSizeText.Text = Tube.textD
                            End If

                            DischargePipSizeText.Width = newSizeText.Width
                            DischargePipSizeText.TextFontName = CommentGLFontName
                            DischargePipSizeText.TextFontHeight = CommentGLFontHeight
                            DischargePipSizeText.TextColor = If(Tube.disNoMatch, CommentGLFontColor, CommentFontColor)
                            DischargePipSizeText.MoveLocked = True
                            DischargePipSizeText.PinType = SdoShapePinTypes.LeftBottom

                        End If
                        If Tube.Type = TubeTypes._3Way Then
                            newPointL = New SdoPoint(newSizeText.Pin.X, newPointD.Y - CommentGLFontHeight)
                        Else
                            newPointL = New SdoPoint(newSizeText.Pin.X, newPointG.Y - CommentGLFontHeight)
                        End If
                        If Tube.LiquidSizeText Is Nothing Then
                            newLiquidSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointL.X, newPointL.Y, Tube.textL, ReservedLayerKeys.PipeSizeText)
                            newCommentL = Me._tubingSystem.Comments.Add()
                            newCommentL.Shape = newLiquidSizeText
                            newCommentL.OwnerObject = Tube
                            newCommentL.Status = CommentStatusKeys.Tube_RenewalLiquid
                            newLiquidSizeText.Tag = newCommentL
                            Tube.LiquidSizeText = newCommentL
                        Else
                            newLiquidSizeText = Tube.LiquidSizeText.Shape
                            newLiquidSizeText.Pin = newPointL
                            newLiquidSizeText.Text = Tube.textL
                        End If
                        newLiquidSizeText.Width = newSizeText.Width
                        newLiquidSizeText.TextFontName = CommentGLFontName
                        newLiquidSizeText.TextFontHeight = CommentGLFontHeight
                        newLiquidSizeText.TextColor = If(Tube.liqNoMach, CommentGLFontColor, CommentFontColor)
                        newLiquidSizeText.MoveLocked = True
                        newLiquidSizeText.PinType = SdoShapePinTypes.LeftBottom
                    Else

                        '登録されている場合はそのまま
                        Tube.SizeText.Status = CommentStatusKeys.Tube_LengthText

                        newSizeText = Tube.SizeText.Shape
                        newSizeText.TextFontName = CommentGLFontName
                        newSizeText.TextFontHeight = CommentGLFontHeight
                        newSizeText.TextColor = CommentFontColor
                        newSizeText.Text = LinesizeStg
                        newSizeText.FillColor = SpgDrawingConfig.PaperColor
                        ' The main label is left movable while the sub-labels below are locked, so
                        ' the user repositions the whole group through the main label.
                        newSizeText.MoveLocked = False
                        newSizeText.PinType = SdoShapePinTypes.LeftBottom

                        newPointG = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y - CommentGLFontHeight)
                        If Tube.GazSizeText Is Nothing Then
                            newGaZSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointG.X, newPointG.Y, Tube.textG, ReservedLayerKeys.PipeSizeText)
                            newCommentG = Me._tubingSystem.Comments.Add()
                            newCommentG.Shape = newGaZSizeText
                            newCommentG.OwnerObject = Tube
                            newCommentG.Status = CommentStatusKeys.Tube_RenewalGaz
                            newGaZSizeText.Tag = newCommentG
                            Tube.GazSizeText = newCommentG
                        Else
                            newGaZSizeText = Tube.GazSizeText.Shape
                            newGaZSizeText.Pin = newPointG
                            newGaZSizeText.Text = Tube.textG
                        End If

                        newGaZSizeText.Width = newSizeText.Width
                        newGaZSizeText.TextFontName = CommentGLFontName
                        newGaZSizeText.TextFontHeight = CommentGLFontHeight
                        newGaZSizeText.TextColor = If(Tube.gazNoMach, CommentGLFontColor, CommentFontColor)
                        newGaZSizeText.MoveLocked = True
                        newGaZSizeText.PinType = SdoShapePinTypes.LeftBottom

                        If Tube.Type = TubeTypes._3Way Then

                            newPointD = New SdoPoint(newSizeText.Pin.X, newPointG.Y - CommentGLFontHeight)
                            If Tube.DischargeText Is Nothing Then
                                DischargePipSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointD.X, newPointD.Y, Tube.textD, ReservedLayerKeys.PipeSizeText)
                                newCommentD = Me._tubingSystem.Comments.Add()
                                newCommentD.Shape = DischargePipSizeText
                                newCommentD.OwnerObject = Tube
                                newCommentD.Status = CommentStatusKeys.Tube_RenewalDischarge
                                DischargePipSizeText.Tag = newCommentD
                                Tube.DischargeText = newCommentD
                            Else
                                DischargePipSizeText = Tube.DischargeText.Shape
                                DischargePipSizeText.Pin = newPointD
                                DischargePipSizeText.Text = Tube.textD
                            End If

                            DischargePipSizeText.Width = newSizeText.Width
                            DischargePipSizeText.TextFontName = CommentGLFontName
                            DischargePipSizeText.TextFontHeight = CommentGLFontHeight
                            DischargePipSizeText.TextColor = If(Tube.disNoMatch, CommentGLFontColor, CommentFontColor)
                            DischargePipSizeText.MoveLocked = True
                            DischargePipSizeText.PinType = SdoShapePinTypes.LeftBottom

                        Else

                            ' A tube that is no longer three-way loses its discharge label: the
                            ' shape, the comment, the tube's reference and its
                            ' RenewalDischargePipe value are all cleared.
                            If Tube.DischargeText IsNot Nothing Then
                                Me._tubingSystem.SdoPage.Shapes.Remove(Tube.DischargeText.Shape, True)
                                Me._tubingSystem.Comments.Remove(Tube.DischargeText)
                                Tube.DischargeText = Nothing
                                Tube.RenewalDischargePipe = ""
                            End If

                        End If

                        If Tube.Type = TubeTypes._3Way Then
                            '接続配管の場合はすぐ横に表示する
                            newPointL = New SdoPoint(newSizeText.Pin.X, newPointD.Y - CommentGLFontHeight)
                        Else
                            newPointL = New SdoPoint(newSizeText.Pin.X, newPointG.Y - CommentGLFontHeight)
                        End If

                        If Tube.LiquidSizeText Is Nothing Then
                            newLiquidSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointL.X, newPointL.Y, Tube.textL, ReservedLayerKeys.PipeSizeText)
                            newCommentL = Me._tubingSystem.Comments.Add()
                            newCommentL.Shape = newLiquidSizeText
                            newCommentL.OwnerObject = Tube
                            newCommentL.Status = CommentStatusKeys.Tube_RenewalLiquid
                            newLiquidSizeText.Tag = newCommentL
                            Tube.LiquidSizeText = newCommentL
                        Else
                            newLiquidSizeText = Tube.LiquidSizeText.Shape
                            newLiquidSizeText.Pin = newPointL
                            newLiquidSizeText.Text = Tube.textL
                        End If

                        newLiquidSizeText.Width = newSizeText.Width
                        newLiquidSizeText.TextFontName = CommentGLFontName
                        newLiquidSizeText.TextFontHeight = CommentGLFontHeight
                        newLiquidSizeText.TextColor = If(Tube.liqNoMach, CommentGLFontColor, CommentFontColor)
                        newLiquidSizeText.MoveLocked = True
                        newLiquidSizeText.PinType = SdoShapePinTypes.LeftBottom
                    End If
                Else
                    '3way用仕様ではない場合
                    Dim OutDoorUnitConection As Boolean = False
                    Dim pairCounterConection As Boolean = False
                    ' Both flags below are set only in 国内 mode and change where the label is
                    ' placed in the non-three-way layout.
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' GroupNumber_600 = 室内機1台
                        If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso Me._tubingSystem.IndoorUnits.Count = 1 Then
                            ' OutDoorUnitConection needs all of the following: a division, exactly
                            ' one indoor unit, GroupKey 600 or 610, a tube whose only outgoing
                            ' item is that indoor unit, a set outdoor unit, and a UnitSize from
                            ' the listed values.
                            If Me._tubingSystem.GroupKey = 600 OrElse Me._tubingSystem.GroupKey = 610 Then
                                If Tube.OutItems.Count = 1 AndAlso TypeOf Tube.OutItems(0) Is IndoorUnit AndAlso Me._tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                    Select Case Me._tubingSystem.SetOutdoorUnit.UnitSize
                                        Case 850, 1120, 1400
                                            OutDoorUnitConection = True
                                    End Select
                                End If
                            End If
                        End If

                        'コントロールチューブ　2台分
                        If Me._tubingSystem.GroupKey = 610 _
                            AndAlso Me._tubingSystem.OutdoorUnits.Count > 1 _
                            AndAlso Tube.IsConnectOutdoorUnit Then
                            pairCounterConection = True
                        End If

                    End If

                    If Tube.SizeText Is Nothing Then
                        newSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(aMidPoint.X, aMidPoint.Y, LinesizeStg, ReservedLayerKeys.PipeSizeText)
                        newSizeText.TextFontName = CommentFontName
                        newSizeText.FillColor = SpgDrawingConfig.PaperColor
                        newSizeText.TextFontHeight = If(Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル, CommentGLFontHeight, CommentFontHeight)
                        newSizeText.TextColor = CommentFontColor

                        If OutDoorUnitConection Then
                            '室内機を接続する場合の配管
                            Dim IDU = CType(Tube.OutItems(0), IndoorUnit)
                            ' With exactly two function points, the one lying on the tube's
                            ' vertices decides the side. The label goes right-aligned to the left
                            ' when the connected point is left of the other, and left-aligned to
                            ' the right otherwise. If neither point lies on the tube, the label
                            ' goes to the right.
                            If IDU.Shape.FunctionPoints.Count = 2 Then
                                Dim Reverse As Boolean = False

                                Dim funcP1 = IDU.Shape.FunctionPoints(0).Location
                                Dim funcP2 = IDU.Shape.FunctionPoints(1).Location

                                Dim CenterP As New SdoPoint(0, 0)

                                If Tube.Shape.Vertexes.Contains(funcP1, True) Then
                                    CenterP = funcP1
                                    Reverse = funcP1.X < funcP2.X
                                ElseIf Tube.Shape.Vertexes.Contains(funcP2, True) Then
                                    CenterP = funcP2
                                    Reverse = funcP1.X > funcP2.X
                                End If

                                ' The anchor is the vertex next to the tube's end: the second
                                ' vertex, or the second-to-last one when the last vertex is the
                                ' connected point. It is then moved 5 units sideways.
                                Dim CenterPS As SdoPoint = Tube.Shape.Vertexes.Item(1)
                                If Tube.Shape.Vertexes.Item(Tube.Shape.Vertexes.Count - 1).Identical(CenterP) Then
                                    CenterPS = Tube.Shape.Vertexes.Item(Tube.Shape.Vertexes.Count - 2)
                                End If

                                If Reverse Then
                                    CenterPS.X -= 5
                                    newSizeText.Pin = CenterPS
                                    newSizeText.PinType = SdoShapePinTypes.RightTop
                                    newSizeText.TextHAligin = SdoTextHAlignTypes.右揃え
                                Else
                                    CenterPS.X += 5
                                    newSizeText.Pin = CenterPS
                                    newSizeText.PinType = SdoShapePinTypes.LeftTop
                                    newSizeText.TextHAligin = SdoTextHAlignTypes.左揃え
                                End If
                            End If
                        Else
                            ' Vertical main tubes centre the label 3 units from the midpoint.
                            ' Other vertical tubes centre it on the opposite side, first moving 14
                            ' units left in renewal mode.
                            If aDirection = LineDirectionKeys.Vertical Then
                                If Tube.IsMainTube Then
                                    newSizeText.Pin = New SdoPoint(aMidPoint.X, aMidPoint.Y - 3)
                                    newSizeText.PinType = SdoShapePinTypes.CenterTop
                                Else
                                    If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then aMidPoint.X -= 14
                                    newSizeText.Pin = New SdoPoint(aMidPoint.X, aMidPoint.Y + 3)
                                    newSizeText.PinType = SdoShapePinTypes.CenterBottom
                                End If
                            Else
                                '水平に配置して紙からはみ出る場合

                                If (aMidPoint.X + 7.5) > Me._tubingSystem.SdoPage.PaperSize.Width Then
                                    If (Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル) Then aMidPoint.Y += 2
                                    newSizeText.Pin = New SdoPoint(aMidPoint.X - newSizeText.Width - 7.5, aMidPoint.Y)
                                Else
                                    If (Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル) Then
                                        aMidPoint.Y += 8
                                        If pairCounterConection Then aMidPoint.Y -= 7
                                    End If
                                    newSizeText.Pin = New SdoPoint(aMidPoint.X + 5, aMidPoint.Y)
                                End If
                                newSizeText.PinType = SdoShapePinTypes.LeftMiddle
                            End If
                        End If

                        ' 配管が室内機に直接接続している場合Y軸方向へ1台分ずらす
                        If Tube.OutItems.Count > 0 AndAlso TypeOf Tube.OutItems(0) Is IndoorUnit Then
                            newSizeText.Pin = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y + Me._root.RootRunArgs.DebugTextBaseHeight)
                        End If

                        newCommentS = Me._tubingSystem.Comments.Add()
                        newCommentS.Shape = newSizeText
                        newCommentS.OwnerObject = Tube
                        newCommentS.Status = CommentStatusKeys.Tube_LengthText
                        newSizeText.Tag = newCommentS
                        Tube.SizeText = newCommentS

                        ' Renewal mode turns centre anchors into left anchors so the gas and
                        ' liquid labels can line up on the left edge. Other modes turn left
                        ' anchors into centre anchors, except for the indoor-unit layout above,
                        ' which keeps its side anchors.
                        If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                            If newSizeText.PinType = SdoShapePinTypes.CenterTop Then newSizeText.PinType = SdoShapePinTypes.LeftTop
                            If newSizeText.PinType = SdoShapePinTypes.CenterBottom Then newSizeText.PinType = SdoShapePinTypes.LeftBottom
                        Else
                            If OutDoorUnitConection = False Then
                                If newSizeText.PinType = SdoShapePinTypes.LeftTop Then newSizeText.PinType = SdoShapePinTypes.CenterTop
                                If newSizeText.PinType = SdoShapePinTypes.LeftBottom Then newSizeText.PinType = SdoShapePinTypes.CenterBottom
                            End If
                        End If

                        ' New renewal labels are stacked below the main pin: gas at one font
                        ' height and liquid at two. Their anchor mirrors the main label's: LeftTop
                        ' stays LeftTop, LeftMiddle and LeftBottom become LeftBottom, and RightTop
                        ' stays RightTop with right alignment.
                        If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                            renewSizeText = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y - CommentGLFontHeight)
                            newGaZSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(renewSizeText.X, renewSizeText.Y, Tube.textG, ReservedLayerKeys.PipeSizeText)
                            Select Case newSizeText.PinType
                                Case SdoShapePinTypes.LeftTop : newGaZSizeText.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom : newGaZSizeText.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop : newGaZSizeText.PinType = SdoShapePinTypes.RightTop
                                    newGaZSizeText.TextHAligin = SdoTextHAlignTypes.右揃え
                            End Select
                            newGaZSizeText.Width = newSizeText.Width
                            newGaZSizeText.TextFontName = CommentGLFontName
                            newGaZSizeText.TextFontHeight = CommentGLFontHeight
                            newGaZSizeText.TextColor = If(Tube.gazNoMach, CommentGLFontColor, CommentFontColor)
                            newGaZSizeText.MoveLocked = True
                            newCommentG = Me._tubingSystem.Comments.Add()
                            newCommentG.Shape = newGaZSizeText
                            newCommentG.OwnerObject = Tube
                            newCommentG.Status = CommentStatusKeys.Tube_RenewalGaz
                            newGaZSizeText.Tag = newCommentG
                            Tube.GazSizeText = newCommentG
                            newPointL = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y - CommentGLFontHeight * 2)
                            newLiquidSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointL.X, newPointL.Y, Tube.textL, ReservedLayerKeys.PipeSizeText)
                            Select Case newSizeText.PinType
                                Case SdoShapePinTypes.LeftTop : newLiquidSizeText.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom : newLiquidSizeText.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop : newLiquidSizeText.PinType = SdoShapePinTypes.RightTop
                                    newLiquidSizeText.TextHAligin = SdoTextHAlignTypes.右揃え
                            End Select
                            newLiquidSizeText.Width = newSizeText.Width
                            newLiquidSizeText.TextFontName = CommentGLFontName
                            newLiquidSizeText.TextFontHeight = CommentGLFontHeight
                            newLiquidSizeText.TextColor = If(Tube.liqNoMach, CommentGLFontColor, CommentFontColor)
                            newLiquidSizeText.MoveLocked = True
                            newCommentL = Me._tubingSystem.Comments.Add()
                            newCommentL.Shape = newLiquidSizeText
                            newCommentL.OwnerObject = Tube
                            newCommentL.Status = CommentStatusKeys.Tube_RenewalLiquid
                            newLiquidSizeText.Tag = newCommentL
                            Tube.LiquidSizeText = newCommentL
                        End If
                    Else
                        '登録されている場合はそのまま
                        Tube.SizeText.Status = CommentStatusKeys.Tube_LengthText

                        newSizeText = Tube.SizeText.Shape
                        newSizeText.TextFontName = If(Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル, CommentGLFontName, CommentFontName)
                        newSizeText.TextFontHeight = If(Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル, CommentGLFontHeight, CommentFontHeight)
                        newSizeText.TextColor = CommentFontColor
                        newSizeText.Text = LinesizeStg
                        ' A zero-length tube's label gets a transparent fill, so an empty label
                        ' does not cover the pipe with a paper-colour box.
                        If Tube.Length = 0 Then newSizeText.FillColor = Color.Transparent Else newSizeText.FillColor = SpgDrawingConfig.PaperColor

                        If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                            If newSizeText.PinType = SdoShapePinTypes.CenterTop Then newSizeText.PinType = SdoShapePinTypes.LeftTop
                            If newSizeText.PinType = SdoShapePinTypes.CenterBottom Then newSizeText.PinType = SdoShapePinTypes.LeftBottom
                        Else
                            ' 配管が室内機に直接接続している場合ウェイに対応した上に
                            If OutDoorUnitConection = False Then
                                If newSizeText.PinType = SdoShapePinTypes.LeftTop Then newSizeText.PinType = SdoShapePinTypes.CenterTop
                                If newSizeText.PinType = SdoShapePinTypes.LeftBottom Then newSizeText.PinType = SdoShapePinTypes.CenterBottom

                                '非表示にしたら品番表示を消す処理対応
                                ClearPipeSizeTexts(Tube, True)
                            End If
                        End If

                        If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then

                            If OutDoorUnitConection Then

                                renewSizeText = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y - CommentGLFontHeight)

                            Else

                                '書く座標の決定
                                '砲弾型の機器の配管接続線が途中から始まっている場合を真ん中に配置
                                If aDirection = LineDirectionKeys.Vertical AndAlso Not Tube.IsMainTube Then
                                    renewSizeText = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y + CommentGLFontHeight)
                                Else
                                    ' コメントが配管に干渉し無いように座標を探す
                                    Dim GaZY As Double = newSizeText.Pin.Y - CommentGLFontHeight
                                    Select Case newSizeText.PinType
                                        Case SdoShapePinTypes.LeftTop, SdoShapePinTypes.RightTop
                                            GaZY = newSizeText.Pin.Y - CommentGLFontHeight
                                        Case SdoShapePinTypes.LeftMiddle
                                            GaZY = newSizeText.Pin.Y - CommentGLFontHeight / 2
                                        Case SdoShapePinTypes.LeftBottom
                                            GaZY = newSizeText.Pin.Y + CommentGLFontHeight
                                    End Select
                                    renewSizeText = New SdoPoint(newSizeText.Pin.X, GaZY)
                                End If

                            End If

                            If Tube.GazSizeText Is Nothing Then
                                newGaZSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(renewSizeText.X, renewSizeText.Y, Tube.textG, ReservedLayerKeys.PipeSizeText)
                                newCommentG = Me._tubingSystem.Comments.Add()
                                newCommentG.Shape = newGaZSizeText
                                newCommentG.OwnerObject = Tube
                                newCommentG.Status = CommentStatusKeys.Tube_RenewalGaz
                                newGaZSizeText.Tag = newCommentG
                                Tube.GazSizeText = newCommentG
                            Else
                                newGaZSizeText = Tube.GazSizeText.Shape
                                newGaZSizeText.Pin = renewSizeText
                                newGaZSizeText.Text = Tube.textG
                            End If

                            newGaZSizeText.Width = newSizeText.Width
                            newGaZSizeText.TextFontName = CommentGLFontName
                            newGaZSizeText.TextFontHeight = CommentGLFontHeight
                            newGaZSizeText.TextColor = If(Tube.gazNoMach, CommentGLFontColor, CommentFontColor)
                            newGaZSizeText.MoveLocked = True

                            Select Case newSizeText.PinType
                                Case SdoShapePinTypes.LeftTop : newGaZSizeText.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom : newGaZSizeText.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop : newGaZSizeText.PinType = SdoShapePinTypes.RightTop
                            End Select

                            ' The liquid label goes at Pin.Y - 2H for the indoor-unit layout, at
                            ' the main pin itself for vertical branch tubes, and one font height
                            ' past the gas label otherwise. For example, gas at 48 with H 4 puts
                            ' liquid at 44.
                            If OutDoorUnitConection Then

                                newPointL = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y - CommentGLFontHeight * 2)

                            Else

                                '書く座標の決定
                                'コントロールチューブの場合
                                If aDirection = LineDirectionKeys.Vertical AndAlso Not Tube.IsMainTube Then
                                    newPointL = New SdoPoint(newSizeText.Pin.X, newSizeText.Pin.Y)
                                Else
                                    '書く座標の決定 メインチューブ 液管の場合
                                    newPointL = New SdoPoint(renewSizeText.X, renewSizeText.Y - CommentGLFontHeight)
                                End If
                            End If

                            If Tube.LiquidSizeText Is Nothing Then
                                newLiquidSizeText = Me._tubingSystem.SdoPage.Shapes.AddText(newPointL.X, newPointL.Y, Tube.textL, ReservedLayerKeys.PipeSizeText)
                                newCommentL = Me._tubingSystem.Comments.Add()
                                newCommentL.Shape = newLiquidSizeText
                                newCommentL.OwnerObject = Tube
                                newCommentL.Status = CommentStatusKeys.Tube_RenewalLiquid
                                newLiquidSizeText.Tag = newCommentL
                                Tube.LiquidSizeText = newCommentL
                            Else
                                newLiquidSizeText = Tube.LiquidSizeText.Shape
                                newLiquidSizeText.Pin = newPointL
                                newLiquidSizeText.Text = Tube.textL
                            End If

                            newLiquidSizeText.Width = newSizeText.Width
                            newLiquidSizeText.TextFontName = CommentGLFontName
                            newLiquidSizeText.TextFontHeight = CommentGLFontHeight
                            newLiquidSizeText.TextColor = If(Tube.liqNoMach, CommentGLFontColor, CommentFontColor)
                            newLiquidSizeText.MoveLocked = True

                            Select Case newSizeText.PinType
                                Case SdoShapePinTypes.LeftTop : newLiquidSizeText.PinType = SdoShapePinTypes.LeftTop
                                Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftBottom : newLiquidSizeText.PinType = SdoShapePinTypes.LeftBottom
                                Case SdoShapePinTypes.RightTop : newLiquidSizeText.PinType = SdoShapePinTypes.RightTop
                            End Select

                        End If

                    End If
                End If


                ' In renewal mode the gas, liquid and three-way discharge labels are made
                ' transparent and refreshed here, after every branch above has assigned them.
                If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                    newGaZSizeText.FillColor = Color.Transparent
                    newLiquidSizeText.FillColor = Color.Transparent
                    newGaZSizeText.Refresh()
                    newLiquidSizeText.Refresh()
                    If Is_3way AndAlso DischargePipSizeText IsNot Nothing Then
                        DischargePipSizeText.FillColor = Color.Transparent
                        DischargePipSizeText.Refresh()
                    End If
                End If

                ' The main label is refreshed once, after all of its text, font and pin changes in
                ' whichever branch ran.
                newSizeText.Refresh()

                '追加機能配管品番追加機能
                If Tube.RAPValveShape IsNot Nothing AndAlso Tube.RAPValveMaster IsNot Nothing Then
                    ' 配管の品番を追加配管品番として追加
                    Dim rm = ""
                    If Tube.RAPValveMaster.Count > 1 And Tube.RAPValveMaster.ReferKey1 <> 0 Then

                        Dim rap = FixedDatas.RAPValves(Tube.RAPValveMaster.ReferKey1)
                        rm = "<" & (rap.IndexOf + 1).ToString & ">x2"

                    Else

                        rm = "<" & (Tube.RAPValveMaster.IndexOf + 1).ToString & ">"

                    End If

                    Dim newpoint As New SdoPoint(Tube.RAPValveShape.Pin.X, Tube.RAPValveShape.Pin.Y)

                    If Me._tubingSystem.IsTubeOnPointDirectionVertical(Tube, Tube.RAPValveShape.Pin) Then
                        newpoint.X -= 5
                        newpoint.Y += 2
                    Else
                        newpoint.X += 25
                        newpoint.Y -= 15
                    End If
                    Dim newText = Me._tubingSystem.SdoPage.Shapes.AddText(newpoint.X, newpoint.Y, rm, ReservedLayerKeys.SizeErrorComment)

                    newText.PinType = SdoShapePinTypes.RightMiddle
                    newText.TextFontName = Me._root.RootRunArgs.InformationFontName
                    newText.TextFontHeight = CShort(Me._root.RootRunArgs.DebugTextBaseHeight)
                    newText.TextColor = Color.DarkGreen
                    newText.Refresh()

                End If

            End If
        Next

        ' After the tube labels, renewal mode pushes the system's size-error count and the oil and
        ' gas refreshes to the main window, so those displays follow this redraw.
        If Me._root.RenewalSupported = True Then
            If Me._tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                '管径別エラーをカウント
                Me._root.MainWindow.PipseDiamJudgeCountRefresh(Me._tubingSystem.TubingSizeErrorCount)
                Me._root.MainWindow.AddOilsRefresh()
                Me._root.MainWindow.AddFreezeGazRefresh()

            End If
        End If

        '制御機器アダプタ
        Dim ConstructionUnitOffsetAdopt As SdoPoint = Me._root.AppConfig.TextOffset(AppConfig.TextOffsetKeys.IndoorUnit_ModelName)
        ' Controller adaptors get a two-line "(n)" plus master text label, kept as an
        ' Adaptor_ModelNumber comment and placed at the indoor model-name offset on creation.
        For Each Adaptor As ControllerAdaptor In Me._tubingSystem.ControllerAdaptors
            If Adaptor.Shape IsNot Nothing AndAlso Adaptor.Master IsNot Nothing Then
                Dim UnitPoint As New SdoPoint(Adaptor.Shape.Pin.X, Adaptor.Shape.Pin.Y)
                Dim NameComment As Comment = Nothing

                For Each cmt As Comment In Me._tubingSystem.Comments
                    Select Case cmt.Status
                        Case CommentStatusKeys.Adaptor_ModelNumber
                            If cmt.OwnerObject Is Adaptor Then
                                NameComment = cmt
                            End If
                            If (NameComment IsNot Nothing) Then
                                Exit For
                            End If
                    End Select

                Next

                Dim ModelText = "(" & (Adaptor.IndexOf + 1).ToString & ")"
                ModelText += vbCrLf

                ModelText = ModelText & Adaptor.Master.Text
                Dim ModelText_AddMode As SdoTextShape = Nothing
                If NameComment Is Nothing Then
                    UnitPoint.X += ConstructionUnitOffsetAdopt.X
                    UnitPoint.Y += ConstructionUnitOffsetAdopt.Y
                    ModelText_AddMode = Me._tubingSystem.SdoPage.Shapes.AddText(UnitPoint.X, UnitPoint.Y, ModelText, ReservedLayerKeys.PipeNumberWarning)
                    ModelText_AddMode.PinType = SdoShapePinTypes.LeftBottom
                    ModelText_AddMode.TextFontName = Me._root.RootRunArgs.InformationFontName
                    ModelText_AddMode.TextFontHeight = CShort(Me._root.RootRunArgs.NormalTextBaseHeight)
                    NameComment = Me._tubingSystem.Comments.Add()
                    NameComment.Shape = ModelText_AddMode
                    NameComment.Status = CommentStatusKeys.Adaptor_ModelNumber
                    NameComment.OwnerObject = Adaptor
                    ModelText_AddMode.Tag = NameComment
                Else
                    ModelText_AddMode = NameComment.Shape
                    ModelText_AddMode.Text = ModelText
                End If
                ModelText_AddMode.Refresh()
            End If
        Next

        'コメント対象機器が無くなっていればコメントを削除する
        Dim is_remove As Boolean = False
        Dim commentIndex As Integer = 0
        ' The index moves forward only when nothing was removed, because removing a comment shifts
        ' the following ones down into the current index. A comment whose owner's Key is no longer
        ' in the matching collection loses both its shape and itself.
        Do While commentIndex <= Me._tubingSystem.Comments.Count - 1
            is_remove = False

            Dim cmt As Comment = Me._tubingSystem.Comments.ItemAt(commentIndex)
            If (cmt.OwnerObject IsNot Nothing) Then
                Select Case cmt.Status
                    ' The OU_Comment and IU_Comment statuses are never created in this method but
                    ' are still cleaned up here when their unit is gone.
                    Case CommentStatusKeys.OU_DrawingNo, CommentStatusKeys.OU_Comment, CommentStatusKeys.OU_ModelNumber
                        Dim ODU As OutdoorUnit = CType(cmt.OwnerObject, OutdoorUnit)
                        If (Not Me._tubingSystem.OutdoorUnits.Contains(ODU.Key)) Then
                            Me._tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            Me._tubingSystem.Comments.Remove(cmt)
                            is_remove = True
                        End If

                    Case CommentStatusKeys.IU_DrawingNo, CommentStatusKeys.IU_Comment, CommentStatusKeys.IU_RoomName,
                         CommentStatusKeys.IU_ModelNumber
                        Dim IDU As IndoorUnit = CType(cmt.OwnerObject, IndoorUnit)
                        If (Not Me._tubingSystem.IndoorUnits.Contains(IDU.Key)) Then
                            Me._tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            Me._tubingSystem.Comments.Remove(cmt)
                            is_remove = True
                        End If

                    Case CommentStatusKeys.SU_ModelNumber
                        Dim ICS As IceThermalStorageUnit = CType(cmt.OwnerObject, IceThermalStorageUnit)
                        If (Not Me._tubingSystem.IceThermalStorageUnits.Contains(ICS.Key)) Then
                            Me._tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            Me._tubingSystem.Comments.Remove(cmt)
                            is_remove = True
                        End If

                    Case CommentStatusKeys.Adaptor_ModelNumber
                        Dim CA As ControllerAdaptor = CType(cmt.OwnerObject, ControllerAdaptor)
                        If (Not Me._tubingSystem.ControllerAdaptors.Contains(CA.Key)) Then
                            Me._tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            Me._tubingSystem.Comments.Remove(cmt)
                            is_remove = True
                        End If

                    Case CommentStatusKeys.Br_Information
                        Dim br As Branch = CType(cmt.OwnerObject, Branch)
                        If (Not Me._tubingSystem.Branches.Contains(br.Key)) Then
                            Me._tubingSystem.SdoPage.Shapes.Remove(cmt.Shape, True)
                            Me._tubingSystem.Comments.Remove(cmt)
                            is_remove = True
                        End If
                End Select

            End If
            If Not is_remove Then commentIndex += 1

        Loop

        ' Removing a shape during For Each would disturb the enumeration, so each pass removes at
        ' most one orphaned text (a Comment tag with no owner on the pipe-size or
        ' drawing-information layers) and starts the scan again until a pass removes none.
        Do
            is_remove = False
            For Each sh In Me._tubingSystem.SdoPage.Shapes
                If sh.ShapeType = SdoShapeTypes.テキスト AndAlso (sh.LayerKey = ReservedLayerKeys.PipeSizeText OrElse sh.LayerKey = ReservedLayerKeys.DrawingInformation) Then
                    If TypeOf sh.Tag Is Comment AndAlso DirectCast(sh.Tag, Comment).OwnerObject Is Nothing Then
                        Me._tubingSystem.SdoPage.Shapes.Remove(sh, True)
                        is_remove = True
                        Exit For
                    End If
                End If
            Next
        Loop While is_remove

        ' Tube shapes whose Tube is no longer in Tubes are gathered first and removed afterwards,
        ' so the Shapes collection is not changed while it is being enumerated.
        Dim RemoveList As New List(Of SdoShape)
        For Each sh In Me._tubingSystem.SdoPage.Shapes
            If sh.LayerKey = ReservedLayerKeys.TubingPipe Then
                Dim tb = TryCast(sh.Tag, Tube)
                If tb IsNot Nothing Then
                    If Not Me._tubingSystem.Tubes.Contains(tb.Key) Then
                        RemoveList.Add(sh)
                    End If
                End If
            End If
        Next

        For Each sh In RemoveList
            Me._tubingSystem.SdoPage.Shapes.Remove(sh, True)
        Next

    End Sub

#End Region

End Class
