' Rebuilds the annotation layer of a tubing system drawing from the current model. Each call first
' deletes every shape on the Information, TubingSize, Elevation, Debug and RefrigerantInformation
' layers of every floor page. It then walks the outdoor units, ice thermal storage units, indoor
' units, branches, header joints, HR boxes, valves, kits, tubes, up/downs and risers and draws
' their labels, warning icons and frames. Labels kept as Comment objects in _tubingSystem.Comments
' are found again by Status and OwnerObject and updated in place, so a label the user moved keeps
' its position unless it now overlaps its owner. Each such Comment and its text shape point at
' each other through Comment.Shape and the shape's Tag, and the closing passes use that link to
' delete comments and shapes whose owner has left the system. Every font height is scaled by one
' zoom ratio read at the start.
Option Strict On
Option Explicit On
Option Infer On

Imports Belnedex.DrawingObjects

Namespace DocumentObjects

    Partial Public Class TubingSystemDrawing_Drawing
        Inherits TubingSystemDrawing


        ''' <summary>
        ''' Order matters: the reserved layers are wiped before anything is drawn, the label loops
        ''' run next, and the orphan clean-up passes run last so they see every comment that was
        ''' created or reused above. Nothing is drawn or deleted when the edit event was cancelled
        ''' or when any floor lacks a page.
        ''' </summary>
        Public Overrides Sub RefreshInformationLayer(Optional sdoMode As PPGDSSdoWrapper.SdoWrapperActionModeKeys = PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
            ' Multiplier applied to every font height in this method. It stays 1 without an active
            ' document. With a capture ratio of 1.5, a base height of 120 becomes 180.
            Dim ZoomRatio As Single
            ZoomRatio = 1
            ' The ratio is read once here, so every label refreshed in this call uses the same
            ' scale.
            If _root.ActiveDocument IsNot Nothing Then
                ZoomRatio = _root.ActiveDocument.Properties.CaptureModeTextZoomRatio 'キャプチャモード中文字の拡大率
            End If

            ' When the tubing system reports the last edit event as cancelled, the whole refresh
            ' is skipped and the existing annotations stay exactly as they are.
            If Not _tubingSystem.AfterEditEventCancel Then
                ' This check runs before any deletion. A single floor without a page returns
                ' early, so the drawing is never left partly wiped.
                For Each Floor As Floor In _tubingSystem.FloorList.Values
                    If Floor.Page Is Nothing Then
                        '配管図のシートがなければ何もない
                        Return
                    End If
                Next

                ' One list of layer keys is handed to RemoveShapesByLayerKeys for each floor page.
                ' It is filled with the Information layer first, then cleared and refilled with
                ' the other four layers for a second pass.
                Dim Layers As New List(Of ReservedLayerKeys)
                Layers.Add(ReservedLayerKeys.Information)

                'インフォメーション図形の削除
                For Each Floor As Floor In _tubingSystem.FloorList.Values
                    'コンテンツレイヤのアイテムを削除
                    _root.MainWindow.SdoWrapper.RemoveShapesByLayerKeys(Floor.Page, Layers)
                Next

                ' Second wipe. Everything on these four layers is deleted on every floor. The
                ' elevation tags, warning icons and accessory numbers this method puts on the
                ' Elevation and RefrigerantInformation layers are therefore drawn again from
                ' scratch below, while Comment-tracked labels on other layers survive and are
                ' updated.
                Layers.Clear()
                Layers.Add(ReservedLayerKeys.TubingSize)
                Layers.Add(ReservedLayerKeys.Elevation)
                Layers.Add(ReservedLayerKeys.Debug)
                Layers.Add(ReservedLayerKeys.RefrigerantInformation)

                For Each Floor As Floor In _tubingSystem.FloorList.Values
                    'コンテンツレイヤのアイテムを削除
                    _root.MainWindow.SdoWrapper.RemoveShapesByLayerKeys(Floor.Page, Layers)
                Next


                '室外機枝番号無しの型名を求める（振分管の場合）
                Dim OutdoorUnitDivisionText As String
                ' Prefix stripped from unit model texts before display. It is empty when there is
                ' no outdoor unit division, the PAC prefix from the run arguments for PAC energy
                ' type, and the literal "SGP-" otherwise. With an empty prefix, StartsWith is true
                ' and Substring(0) returns the whole text, so the strip branches below leave texts
                ' unchanged.
                OutdoorUnitDivisionText = ""
                If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                    If _tubingSystem.OutdoorUnitDivision.Type = EnergyTypes.PAC Then
                        OutdoorUnitDivisionText = _root.RootRunArgs.StockNumberDefaultPrefix_PAC
                    Else
                        OutdoorUnitDivisionText = "SGP-"
                    End If
                End If

                ' DefaultOffset3.Y, multiplied by 10, sets where a new ice thermal storage label
                ' is placed. The pair is read here with outdoor-unit keys and re-read later with
                ' indoor-unit keys.
                Dim DefaultOffset3 As SdoPoint
                Dim DefaultOffset4 As SdoPoint
                DefaultOffset3 = _root.AppConfig(AppConfig.TextOffsetKeys.OutdoorUnit_ModelName_CaptureMode)
                DefaultOffset4 = _root.AppConfig(AppConfig.TextOffsetKeys.OutdoorUnit_DrawingNumber_CaptureMode)

                '室外機の設備管No.
                Dim oPage As SdoPage
                ' Shared by all the loops below. It is reassigned to the floor page of whichever
                ' object is being labelled, so every AddText and Remove call goes to that object's
                ' own sheet.
                oPage = Nothing
                Dim ou_no As Integer
                ' 1-based position of the current outdoor unit in enumeration order. It is
                ' incremented before the shape check, so units without shape or master still
                ' count, and the row staggering and the UX 1600 split follow list position rather
                ' than the number of labelled units.
                ou_no = 0

                Dim FirstflgOU As Boolean
                ' Lets the set model name head only one outdoor label. It is cleared inside the
                ' shape-and-master check, so the first unit that actually gets a label receives
                ' the header line.
                FirstflgOU = True
                For Each outUnit As OutdoorUnit In _tubingSystem.OutdoorUnits
                    ou_no = ou_no + 1
                    ' Labels are built only when the unit has both a drawn shape and a master
                    ' record. The red frame for an unconnected unit further down is tested
                    ' separately and needs only the shape.
                    If outUnit.Shape IsNot Nothing And outUnit.Master IsNot Nothing Then
                        oPage = outUnit.Floor.Page       '室外機マスターの表示されているシート

                        'コメントオブジェクト作成
                        Dim sdo As SdoPoint = New SdoPoint(outUnit.Shape.Pin.X, outUnit.Shape.Pin.Y)    '管径表示座標
                        ' comDrawing and com receive this unit's existing drawing-number and
                        ' model-number comments. When either stays Nothing after the scan, the
                        ' matching label is created instead of updated.
                        Dim comDrawing As Comment = Nothing
                        Dim com As Comment = Nothing
                        ' One pass over all comments finds both labels of this unit. Other
                        ' statuses and other owners are skipped with Continue For, comments
                        ' without a shape are ignored, and the scan stops as soon as both labels
                        ' are found.
                        For Each comItem As Comment In _tubingSystem.Comments
                            If comItem.Shape IsNot Nothing Then
                                Select Case comItem.Status
                                    Case CommentStatusKeys.OU_DrawingNo
                                        If Not comItem.OwnerObject Is outUnit Then
                                            Continue For
                                        End If
                                        comDrawing = comItem
                                    Case CommentStatusKeys.OU_ModelNumber
                                        If comItem.OwnerObject Is outUnit Then
                                            com = comItem
                                        End If
                                    Case Else
                                        Continue For
                                End Select
                            End If
                            If comDrawing IsNot Nothing And com IsNot Nothing Then
                                Exit For
                            End If
                        Next

                        '文字列の生成
                        Dim ouName As String
                        ' Text of the model label. It is built line by line: an optional header
                        ' line, then the laying number and the model text.
                        ouName = ""
                        ' Only the first labelled outdoor unit gets the set model name plus CRLF
                        ' as its first line, so a multi-unit system shows the set name once, above
                        ' the first unit.
                        If FirstflgOU Then
                            FirstflgOU = False
                            If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                ouName = _tubingSystem.SetOutdoorUnit.ModelName & vbCrLf
                            End If
                        End If


                        ' UX 1600 equipment overrides that header. The units are treated as two
                        ' halves, and each half's first unit gets a circled-number header.
                        If _tubingSystem.IsUXEquipment1600 Then
                            ' Count / 2 uses floating division. With 4 units it gives 2, so units
                            ' 1 and 3 get ① and ②. With 3 units it gives 2.5 + 1 = 3.5, which no
                            ' integer position equals, so only unit 1 gets a header. The header is
                            ' the set model name with "x 2" removed, followed by CRLF, and it
                            ' replaces the first-unit header set just above.
                            If ou_no = 1 OrElse ou_no = ((_tubingSystem.OutdoorUnits.Count / 2) + 1) Then
                                ouName = ""
                                If ou_no = 1 Then
                                    ouName = "①"
                                Else
                                    ouName = "②"
                                End If
                                ouName += (_tubingSystem.SetOutdoorUnit.ModelName.Replace("x 2", ""))
                                ouName += vbCrLf
                            End If
                        End If


                        '敷設番号
                        ouName += "(" & CType(outUnit.IndexOf + 1, Integer).ToString & ") "
                        ' The division prefix is stripped only when the master text is strictly
                        ' longer than the prefix and starts with it. With "SGP-", "SGP-ABC" is
                        ' appended as "ABC", while "SGP-" alone or "ABC" are appended unchanged.
                        If outUnit.Master.Text.Length > OutdoorUnitDivisionText.Length Then
                            If outUnit.Master.Text.StartsWith(OutdoorUnitDivisionText) Then
                                ouName = ouName & outUnit.Master.Text.Substring(OutdoorUnitDivisionText.Length)
                            Else
                                ouName = ouName & outUnit.Master.Text
                            End If
                        Else
                            ouName = ouName & outUnit.Master.Text
                        End If

                        ' Holds whichever text shape is being worked on. It is reused first for
                        ' the model label and then for the drawing-number label.
                        Dim ou_coment As SdoTextShape
                        ou_coment = Nothing

                        ' No model label exists yet, so a new one is created at the unit's pin X
                        ' and 50 past the Y2 edge of the unit's rectangle.
                        If com Is Nothing Then
                            '==========================================
                            '           新規追加
                            '==========================================
                            sdo.Y = outUnit.Shape.RectRegion.Y2 + 50

                            ' AddText is called without a layer key here. Because of that, this
                            ' label is not on any of the layers wiped at the start, and it
                            ' survives between refreshes as a tracked comment.
                            ou_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, ouName)


                            ' A label wider than 200 is shifted in X by half of the excess. For
                            ' example, a width of 300 moves the pin 50. PinType is only set to
                            ' CenterTop after this, so the shift is applied to the point AddText
                            ' used.
                            If ou_coment.Width > 200 Then
                                sdo.X += (ou_coment.Width - 200) / 2
                                ou_coment.Pin = sdo
                            End If

                            '室外機の場合は２段にする
                            If _tubingSystem.OutdoorUnits.Count > 1 Then
                                ' With more than one outdoor unit, odd positions are offset in Y
                                ' by one base text height plus 10 and even positions stay put, so
                                ' labels of neighbouring units alternate between two rows instead
                                ' of overlapping. With a base height of 120, odd labels sit 130
                                ' further along Y than even ones.
                                If ou_no Mod 2 = 1 Then
                                    sdo.Y = sdo.Y + _root.RootRunArgs.Drawing_InformationTextBaseHeight + 10
                                Else
                                    sdo.Y = sdo.Y
                                End If
                                ou_coment.Pin = sdo
                            End If

                            ou_coment.PinType = SdoShapePinTypes.CenterTop
                            ou_coment.TextFontName = _root.RootRunArgs.InformationFontName

                            ' Registers the new label as a Comment with status OU_ModelNumber and
                            ' this unit as owner, and links shape and comment both ways through
                            ' Shape and Tag. The next refresh finds the label through that status
                            ' and owner, and the orphan pass at the end removes it through the
                            ' same link once the unit is gone.
                            com = _tubingSystem.Comments.Add()
                            com.Floor = outUnit.Floor
                            com.Shape = ou_coment
                            com.Status = CommentStatusKeys.OU_ModelNumber
                            com.OwnerObject = outUnit
                            ou_coment.Tag = com
                        Else
                            '==========================================
                            '           更新
                            '==========================================
                            ou_coment = com.Shape
                            ' An existing label only gets its text replaced, so a position chosen
                            ' by the user is kept.
                            ou_coment.Text = ouName
                            ' The label is moved back to the default spot only when its region
                            ' intersects the unit's region, that is, when RegionAnd returns a
                            ' non-empty array of regions.
                            If SdoTools.RegionAnd(outUnit.Shape.GetRegion(), ou_coment.GetRegion()).Length > 0 Then
                                ou_coment.Pin = New SdoPoint(outUnit.Shape.Pin.X, outUnit.Shape.RectRegion.Y2 + 50)
                            End If
                        End If
                        ' Font height is applied on both the create and update paths, so a changed
                        ' capture zoom ratio also reaches labels that were kept.
                        ou_coment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio
                        ou_coment.Refresh()


                        ' The drawing-number label exists only while the unit has a non-empty
                        ' drawing number. It is created 50 past the rectangle's X2 edge at the
                        ' pin's Y, pinned at its left-middle, and on update it is moved back there
                        ' only when it overlaps the unit.
                        If outUnit.DrawingNumber.Length > 0 Then
                            ' The new label is registered with status OU_DrawingNo, so the comment
                            ' scan above finds it on the next refresh.
                            If comDrawing Is Nothing Then
                                sdo = New SdoPoint(outUnit.Shape.RectRegion.X2, outUnit.Shape.Pin.Y)
                                sdo.X = sdo.X + 50
                                ou_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, outUnit.DrawingNumber)
                                ou_coment.PinType = SdoShapePinTypes.LeftMiddle
                                comDrawing = _tubingSystem.Comments.Add()
                                comDrawing.Floor = outUnit.Floor
                                comDrawing.Shape = ou_coment
                                comDrawing.Status = CommentStatusKeys.OU_DrawingNo
                                comDrawing.OwnerObject = outUnit
                                ou_coment.Tag = comDrawing
                                ou_coment.TextFontName = _root.RootRunArgs.InformationFontName
                            Else
                                ' The existing label is reused, and its text follows the current
                                ' drawing number.
                                ou_coment = comDrawing.Shape
                                ou_coment.Text = outUnit.DrawingNumber
                                If SdoTools.RegionAnd(outUnit.Shape.GetRegion(), ou_coment.GetRegion()).Length > 0 Then
                                    ou_coment.Pin = New SdoPoint(outUnit.Shape.RectRegion.X2 + 50, outUnit.Shape.Pin.Y)
                                End If
                            End If

                            ' Same zoom-scaled base height as the model label, so the two labels
                            ' of a unit always share one size.
                            ou_coment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio

                            ou_coment.Refresh()
                        ElseIf comDrawing IsNot Nothing Then
                            ' The drawing number has been cleared while its label still exists.
                            ' The label is removed from both the page and the comment list, so
                            ' neither a stray shape nor a dangling comment remains.
                            oPage.Shapes.Remove(comDrawing.Shape, True)
                            _tubingSystem.Comments.Remove(comDrawing)
                        End If

                    End If

                    ' A unit with no outgoing items gets a red frame 50 larger than its rectangle
                    ' on every side. The frame is on the Information layer, so it is wiped and
                    ' redrawn on each refresh and disappears once the unit is connected. This
                    ' check runs even when the unit has no master.
                    If outUnit.OutItems.Count = 0 AndAlso outUnit.Shape IsNot Nothing Then
                        Dim st_second As SdoPoint = New SdoPoint(outUnit.Shape.RectRegion.X1 - 50, outUnit.Shape.RectRegion.Y2 + 50)
                        Dim ed_second As SdoPoint = New SdoPoint(outUnit.Shape.RectRegion.X2 + 50, outUnit.Shape.RectRegion.Y1 - 50)
                        Dim rectangle1 As SdoRectangleShape
                        rectangle1 = outUnit.Floor.Page.Shapes.AddRectangle(st_second, ed_second, ReservedLayerKeys.Information)
                        rectangle1.LineColor = Color.Red
                        rectangle1.LinePrintWidth.Items.Clear()
                        rectangle1.LineWidth = 50
                        rectangle1.Refresh()
                    End If
                Next


                '冷却水槽の設備管No.と型式
                For Each IceThermalStorageUnit As IceThermalStorageUnit In _tubingSystem.IceThermalStorageUnits
                    ' Ice thermal storage units follow the outdoor pattern with a single
                    ' model-number label, status SU_ModelNumber, and no drawing number. The same
                    ' division prefix is stripped from their model text.
                    If IceThermalStorageUnit.Shape IsNot Nothing And IceThermalStorageUnit.Master IsNot Nothing Then
                        ' The sheet that shows this unit. The new label goes onto it.
                        oPage = IceThermalStorageUnit.Floor.Page       '冷却水槽マスターの表示されているシート

                        'コメントオブジェクト作成
                        Dim sdo As SdoPoint = New SdoPoint(IceThermalStorageUnit.Shape.Pin.X, IceThermalStorageUnit.Shape.Pin.Y)    '管径表示座標
                        ' Receives the first SU_ModelNumber comment owned by this unit. If none is
                        ' found, the label is created below.
                        Dim com As Comment = Nothing
                        ' The scan stops at the first match. Comments with any other status are
                        ' skipped.
                        For Each comItem As Comment In _tubingSystem.Comments
                            Select Case comItem.Status
                                Case CommentStatusKeys.SU_ModelNumber
                                    If comItem.OwnerObject Is IceThermalStorageUnit Then
                                        com = comItem
                                    End If
                                Case Else
                                    Continue For
                            End Select
                            If com IsNot Nothing Then
                                Exit For
                            End If
                        Next

                        '文字列の生成
                        Dim ouName As String = "(" & CType(IceThermalStorageUnit.IndexOf + 1, Integer).ToString & ") "
                        ' Same stripping rule as for outdoor units, applied after the "(n) "
                        ' laying number. For example, IndexOf 0 with master text "SGP-ABC" gives
                        ' "(1) ABC".
                        If IceThermalStorageUnit.Master.Text.Length > OutdoorUnitDivisionText.Length Then
                            If IceThermalStorageUnit.Master.Text.StartsWith(OutdoorUnitDivisionText) Then
                                ouName = ouName & IceThermalStorageUnit.Master.Text.Substring(OutdoorUnitDivisionText.Length)
                            Else
                                ouName = ouName & IceThermalStorageUnit.Master.Text
                            End If
                        Else
                            ouName = ouName & IceThermalStorageUnit.Master.Text
                        End If

                        Dim ou_coment As SdoTextShape
                        ou_coment = Nothing

                        ' New label: placed DefaultOffset3.Y × 10 from the unit pin along Y and
                        ' pinned at its left-top. An offset Y of -15 moves it by -150.
                        If com Is Nothing Then
                            '==========================================
                            '           新規追加
                            '==========================================
                            sdo.Y = sdo.Y + DefaultOffset3.Y * 10
                            ' The label is on no wiped layer, so it is kept between refreshes as a
                            ' tracked comment.
                            ou_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, ouName)
                            ou_coment.PinType = SdoShapePinTypes.LeftTop
                            ou_coment.TextFontName = _root.RootRunArgs.InformationFontName

                            com = _tubingSystem.Comments.Add()
                            com.Floor = IceThermalStorageUnit.Floor
                            com.Shape = ou_coment
                            com.Status = CommentStatusKeys.SU_ModelNumber
                            com.OwnerObject = IceThermalStorageUnit
                            ou_coment.Tag = com
                        Else
                            '==========================================
                            '           更新
                            '==========================================
                            ou_coment = com.Shape
                            ' Existing label: only its text is replaced. Unlike the outdoor and
                            ' indoor labels, there is no overlap test, so it is never moved back.
                            ou_coment.Text = ouName
                        End If
                        ' The font height is reapplied on both paths so a zoom change reaches kept
                        ' labels as well.
                        ou_coment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio
                        ou_coment.Refresh()
                    End If

                    ' Red frame for an ice storage unit with no outgoing items. It uses the same
                    ' geometry and layer as the outdoor-unit frame.
                    If IceThermalStorageUnit.OutItems.Count = 0 AndAlso IceThermalStorageUnit.Shape IsNot Nothing Then
                        Dim st_second As SdoPoint = New SdoPoint(IceThermalStorageUnit.Shape.RectRegion.X1 - 50, IceThermalStorageUnit.Shape.RectRegion.Y2 + 50)
                        Dim ed_second As SdoPoint = New SdoPoint(IceThermalStorageUnit.Shape.RectRegion.X2 + 50, IceThermalStorageUnit.Shape.RectRegion.Y1 - 50)
                        Dim rectangle1 As SdoRectangleShape
                        rectangle1 = IceThermalStorageUnit.Floor.Page.Shapes.AddRectangle(st_second, ed_second, ReservedLayerKeys.Information)
                        rectangle1.LineColor = Color.Red
                        rectangle1.LinePrintWidth.Items.Clear()
                        rectangle1.LineWidth = 50
                        rectangle1.Refresh()
                    End If
                Next


                '室内機の設備No，室名，型式名
                DefaultOffset3 = _root.AppConfig(AppConfig.TextOffsetKeys.IndoorUnit_ModelName_CaptureMode)
                ' The offset pair is re-read with indoor-unit keys before the indoor loop.
                DefaultOffset4 = _root.AppConfig(AppConfig.TextOffsetKeys.IndoorUnit_DrawingNumber_CaptureMode)

                Dim numbers() As Char
                ' Characters whose first occurrence marks where a domestic indoor model name is
                ' split into two lines.
                numbers = {"-"c, "0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}


                ' For each indoor unit, this loop draws a model label, an elevation tag, room-name
                ' and drawing-number labels and a frame for extension units. It also adds a red
                ' frame when nothing feeds the unit and a warning icon when its height does not
                ' match.
                For Each inUnit As IndoorUnit In _tubingSystem.IndoorUnits
                    ' The text labels, elevation tag and extension frame need both shape and
                    ' master. The red frame and the height warning below are decided outside this
                    ' check.
                    If inUnit.Shape IsNot Nothing And inUnit.Master IsNot Nothing Then
                        oPage = inUnit.Floor.Page       '室内機マスターの表示されているシート

                        'コメントオブジェクト作成
                        Dim sdo As SdoPoint = New SdoPoint(inUnit.Shape.Pin.X, inUnit.Shape.Pin.Y)    '管径表示座標
                        Dim comDrawing As Comment = Nothing
                        Dim comRoom As Comment = Nothing
                        Dim comModel As Comment = Nothing
                        ' Finds up to three existing labels of this unit (room name, drawing
                        ' number, model number) in one pass. Other statuses and owners are
                        ' skipped, and the scan exits early once all three are found.
                        For Each comItem As Comment In _tubingSystem.Comments
                            If comItem.Shape IsNot Nothing Then
                                Select Case comItem.Status
                                    Case CommentStatusKeys.IU_RoomName
                                        If Not comItem.OwnerObject Is inUnit Then
                                            Continue For
                                        End If
                                        comRoom = comItem
                                    Case CommentStatusKeys.IU_DrawingNo
                                        If Not comItem.OwnerObject Is inUnit Then
                                            Continue For
                                        End If
                                        comDrawing = comItem
                                    Case CommentStatusKeys.IU_ModelNumber
                                        If comItem.OwnerObject Is inUnit Then
                                            comModel = comItem
                                        End If
                                    Case Else
                                        Continue For
                                End Select
                            End If
                            ' Early exit only when all three labels are found. Otherwise the whole
                            ' comment list is scanned.
                            If comDrawing IsNot Nothing And comRoom IsNot Nothing And comModel IsNot Nothing Then
                                Exit For
                            End If
                        Next

                        '文字列の生成
                        Dim iuName As String = "(" & CType(inUnit.IndexOf + 1, Integer).ToString & ")"

                        ' Position of the first hyphen or digit in the model text, or -1 when
                        ' there is none. It is used by the 国内 line-split rule below.
                        Dim i As Integer = inUnit.Master.Text.IndexOfAny(numbers)

                        ' A model text that carries the division prefix is shown with the prefix
                        ' removed, on one line after the "(n)" number. Any other text is split
                        ' according to the application mode.
                        If inUnit.Master.Text.Length > OutdoorUnitDivisionText.Length Then
                            If inUnit.Master.Text.StartsWith(OutdoorUnitDivisionText) Then
                                iuName = iuName & vbCrLf
                                iuName = iuName & inUnit.Master.Text.Substring(OutdoorUnitDivisionText.Length)
                            Else
                                '海外の場合は型名をそのまま改行して表示する
                                Select Case _root.ApplicationMode
                                    ' In 国内 mode the text is split at the first hyphen or digit,
                                    ' but only when that character is neither the first nor the
                                    ' last. "AB-12" gives i = 2 and becomes "AB" and "-12" on two
                                    ' lines. "ABC1" gives i = 3, equal to Length − 1, and stays
                                    ' whole. "123" gives i = 0 and also stays whole. A text with
                                    ' no such character gives i = -1 and stays whole.
                                    Case Root.ApplicationModeKeys.国内

                                        '「EXX11」「YYK123」等となっている場合は その間で改行を入れる
                                        If (i > 0) And (i < inUnit.Master.Text.Length - 1) Then
                                            iuName = iuName & inUnit.Master.Text.Substring(0, i) & vbCrLf
                                            iuName = iuName & inUnit.Master.Text.Substring(i)
                                        Else
                                            iuName = iuName & vbCrLf
                                            iuName = iuName & inUnit.Master.Text
                                        End If


                                    ' In 海外版 mode the model text always goes whole on the line
                                    ' after the number. Any other mode value leaves only the "(n)"
                                    ' number.
                                    Case Root.ApplicationModeKeys.海外版
                                        iuName = iuName & vbCrLf
                                        iuName = iuName & inUnit.Master.Text
                                End Select
                            End If
                        Else

                            '海外の場合は型名をそのまま改行して表示する
                            Select Case _root.ApplicationMode
                                ' Text not longer than the prefix: the same 国内 and 海外版 rules as
                                ' just above apply to the unchanged master text.
                                Case Root.ApplicationModeKeys.国内

                                    '「EXX11」「YYK123」等となっている場合は その間で改行を入れる
                                    If (i > 0) And (i < inUnit.Master.Text.Length - 1) Then
                                        iuName = iuName & inUnit.Master.Text.Substring(0, i) & vbCrLf
                                        iuName = iuName & inUnit.Master.Text.Substring(i)
                                    Else
                                        iuName = iuName & vbCrLf
                                        iuName = iuName & inUnit.Master.Text
                                    End If

                                Case Root.ApplicationModeKeys.海外版
                                    iuName = iuName & vbCrLf
                                    iuName = iuName & inUnit.Master.Text
                            End Select

                        End If
                        ' Reused in turn for the model, room-name and drawing-number labels of
                        ' this unit.
                        Dim iu_coment As SdoTextShape
                        iu_coment = Nothing

                        ' New model label: its point is 100 back along X from the unit pin and 50
                        ' past the rectangle's Y2 edge, pinned at its right-top, so the text ends
                        ' just short of the unit's centre line. The overlap reset below returns
                        ' the label to the same point.
                        If comModel Is Nothing Then
                            '==========================================
                            '           新規追加
                            '==========================================
                            sdo.X = sdo.X - 100
                            sdo.Y = inUnit.Shape.RectRegion.Y2 + 50

                            ' No layer key is passed, so the label is not removed by the wipe at
                            ' the start and is tracked through its comment instead.
                            iu_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, iuName)
                            iu_coment.PinType = SdoShapePinTypes.RightTop
                            iu_coment.TextFontName = _root.RootRunArgs.InformationFontName

                            comModel = _tubingSystem.Comments.Add()
                            comModel.Floor = inUnit.Floor
                            comModel.Shape = iu_coment
                            comModel.Status = CommentStatusKeys.IU_ModelNumber
                            comModel.OwnerObject = inUnit
                            iu_coment.Tag = comModel
                        Else
                            '==========================================
                            '           更新
                            '==========================================
                            iu_coment = comModel.Shape
                            ' Existing label: the text is refreshed and the position kept unless
                            ' the label intersects the unit's region.
                            iu_coment.Text = iuName
                            If SdoTools.RegionAnd(inUnit.Shape.GetRegion(), iu_coment.GetRegion()).Length > 0 Then
                                iu_coment.Pin = New SdoPoint(inUnit.Shape.Pin.X - 100, inUnit.Shape.RectRegion.Y2 + 50)
                            End If
                        End If
                        ' Font height scaled by zoom on both paths.
                        iu_coment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio
                        iu_coment.Refresh()

                        'スラブ高さ
                        Dim data1 As String = "[" & inUnit.Elevation.ToString("0.0") & "]"
                        '高さ(天高）を表示する図面サイズ拡張処理
                        Dim elevationText As SdoTextShape = oPage.Shapes.AddText(inUnit.Shape.Pin.X, inUnit.Shape.Pin.Y - 30, data1, ReservedLayerKeys.Elevation)
                        ' The slab-height tag, e.g. Elevation 2.46 shown as "[2.5]" with format
                        ' 0.0, is created fresh on every refresh 30 below the pin on the Elevation
                        ' layer, which the wipe at the start cleared. Its height comes from
                        ' InfomationTextBaseHeight, while the unit labels use
                        ' Drawing_InformationTextBaseHeight.
                        elevationText.TextFontName = _root.RootRunArgs.InformationFontName
                        elevationText.TextFontHeight = _root.RootRunArgs.InfomationTextBaseHeight * ZoomRatio
                        ' Filled with the paper colour, so whatever lies behind the tag does not
                        ' show through its text.
                        elevationText.FillColor = SpgDrawingConfig.PaperColor
                        elevationText.TextColor = Color.DarkMagenta
                        elevationText.PinType = SdoShapePinTypes.LeftBottom
                        elevationText.ZOrder(0)
                        elevationText.Refresh()

                        '室名が存在していて，室名設定コメントもない場合は追加・存在していて変更が必要な場合は移動・逆の場合は削除
                        If inUnit.RoomName.Length > 0 Then
                            ' Room-name label: created 50 past the rectangle's X2 edge at the
                            ' pin's Y and pinned at its left-middle. It is tracked with status
                            ' IU_RoomName.
                            If comRoom Is Nothing Then
                                sdo = inUnit.Shape.Pin
                                sdo.X = inUnit.Shape.RectRegion.X2 + 50
                                ' Created without a layer key, like the model label, so it
                                ' survives refreshes and is found again by the scan above.
                                iu_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, inUnit.RoomName)
                                iu_coment.PinType = SdoShapePinTypes.LeftMiddle
                                comRoom = _tubingSystem.Comments.Add()
                                comRoom.Floor = inUnit.Floor
                                comRoom.Shape = iu_coment
                                comRoom.Status = CommentStatusKeys.IU_RoomName
                                comRoom.OwnerObject = inUnit
                                iu_coment.Tag = comRoom
                                iu_coment.TextFontName = _root.RootRunArgs.InformationFontName
                            Else
                                iu_coment = comRoom.Shape
                                iu_coment.Text = inUnit.RoomName
                                ' A kept room label is moved back to its default spot only when it
                                ' overlaps the unit.
                                If SdoTools.RegionAnd(inUnit.Shape.GetRegion(), iu_coment.GetRegion()).Length > 0 Then
                                    iu_coment.Pin = New SdoPoint(inUnit.Shape.RectRegion.X2 + 50, inUnit.Shape.Pin.Y)
                                End If
                            End If

                            ' Applied on both paths, so the room name follows zoom changes.
                            iu_coment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio

                            iu_coment.Refresh()
                        ElseIf comRoom IsNot Nothing Then
                            ' The room name has been cleared. The old label is removed from the
                            ' page and the comment list.
                            oPage.Shapes.Remove(comRoom.Shape, True)
                            _tubingSystem.Comments.Remove(comRoom)
                        End If

                        '図面番号が存在していて，図面番号設定コメントもない場合は追加・存在していて変更が必要な場合は移動・逆の場合は削除
                        If inUnit.DrawingNumber.Length > 0 Then
                            ' Drawing-number label: same X as the room name but one base text
                            ' height further along −Y, so it sits on the line next to the room
                            ' name. With a base height of 120 and pin Y 1000, it is placed at Y
                            ' 880.
                            If comDrawing Is Nothing Then
                                sdo = inUnit.Shape.Pin
                                sdo.X = inUnit.Shape.RectRegion.X2 + 50
                                ' The same −Y offset is used by the overlap reset below, so a
                                ' reset label lands in the same row.
                                sdo.Y = sdo.Y - _root.RootRunArgs.Drawing_InformationTextBaseHeight
                                iu_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, inUnit.DrawingNumber)
                                iu_coment.PinType = SdoShapePinTypes.LeftMiddle
                                comDrawing = _tubingSystem.Comments.Add()
                                comDrawing.Floor = inUnit.Floor
                                comDrawing.Shape = iu_coment
                                comDrawing.Status = CommentStatusKeys.IU_DrawingNo
                                comDrawing.OwnerObject = inUnit
                                iu_coment.Tag = comDrawing
                                iu_coment.TextFontName = _root.RootRunArgs.InformationFontName
                            Else
                                iu_coment = comDrawing.Shape
                                iu_coment.Text = inUnit.DrawingNumber
                                ' As for the room name, a kept label is only moved back when it
                                ' intersects the unit.
                                If SdoTools.RegionAnd(inUnit.Shape.GetRegion(), iu_coment.GetRegion()).Length > 0 Then
                                    iu_coment.Pin = New SdoPoint(inUnit.Shape.RectRegion.X2 + 50, inUnit.Shape.Pin.Y - _root.RootRunArgs.Drawing_InformationTextBaseHeight)
                                End If
                            End If
                            iu_coment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio

                            iu_coment.Refresh()
                        ElseIf comDrawing IsNot Nothing Then
                            ' Removes the label when the unit no longer has a drawing number.
                            oPage.Shapes.Remove(comDrawing.Shape, True)
                            _tubingSystem.Comments.Remove(comDrawing)
                        End If

                        ' Extension units get a dashed black frame exactly on their rectangle. The
                        ' frame is assigned to the Information layer after creation, so the next
                        ' refresh wipes and redraws it.
                        If inUnit.Extension Then
                            If Not inUnit.Shape Is Nothing Then
                                ' Rectangle spans X1..X2 and Y1..Y2 of the unit. The -1 layer
                                ' argument is replaced on the next line.
                                Dim ext1 As SdoRectangleShape = oPage.Shapes.AddRectangle(inUnit.Shape.RectRegion.X1, inUnit.Shape.RectRegion.Y1, inUnit.Shape.RectRegion.X2, inUnit.Shape.RectRegion.Y2, -1)
                                ext1.LayerKey = ReservedLayerKeys.Information
                                ext1.LineStyle = Drawing.Drawing2D.DashStyle.Dash
                                ext1.LineColor = Color.Black
                                ext1.Refresh()
                            End If
                        End If
                    End If

                    ' An indoor unit with no incoming items gets the same red frame as unconnected
                    ' outdoor units, 50 outside its rectangle on the Information layer.
                    If inUnit.InItems.Count = 0 AndAlso inUnit.Shape IsNot Nothing Then
                        Dim st_second As SdoPoint = New SdoPoint(inUnit.Shape.RectRegion.X1 - 50, inUnit.Shape.RectRegion.Y2 + 50)
                        Dim ed_second As SdoPoint = New SdoPoint(inUnit.Shape.RectRegion.X2 + 50, inUnit.Shape.RectRegion.Y1 - 50)
                        Dim rectangle1 As SdoRectangleShape
                        rectangle1 = inUnit.Floor.Page.Shapes.AddRectangle(st_second, ed_second, ReservedLayerKeys.Information)
                        rectangle1.LineColor = Color.Red
                        rectangle1.LinePrintWidth.Items.Clear()
                        rectangle1.LineWidth = 50
                        rectangle1.Refresh()
                    End If

                    '高さに不具合（アップダウンしている部分に接続している）がある場合はマークする
                    If inUnit.HeightState = HeightStateKeys.HeightNoMatch Then
                        ' Height-mismatch marker: an exclamation icon, 200 × 200, placed at the
                        ' pin plus half the shape's width and height, on the
                        ' RefrigerantInformation layer, so it is redrawn or dropped on every
                        ' refresh.
                        Dim centerPlace As SdoPoint = New SdoPoint()
                        centerPlace.X = inUnit.Shape.Pin.X + inUnit.Shape.Width / 2
                        centerPlace.Y = inUnit.Shape.Pin.Y + inUnit.Shape.Height / 2
                        Dim image As SdoImageShape
                        ' The icon is added to the floor page of the unit itself. It needs
                        ' inUnit.Shape for its position.
                        image = inUnit.Floor.Page.Shapes.AddImage(centerPlace, New SdoSize(200, 200), Global.Lorvolin.Properties.Resources.exclamation, ReservedLayerKeys.RefrigerantInformation)
                        Dim tag As String
                        ' Tag text is a title and a message joined by "|". Detail lines are
                        ' appended after a CRLF when a tube feeds the unit.
                        tag = _root.TextManager.GetText(TextResourceKeys.全般, 41) & "|"
                        tag += _root.TextManager.GetText(TextResourceKeys.全般, 42)

                        Dim inTube As Tube
                        Dim value As String
                        ' With at least one incoming item, the first one is read as a Tube. Its
                        ' details are the unit's height above floor and the tube's size text and
                        ' height, each formatted to two decimals.
                        If inUnit.InItems.Count > 0 Then
                            inTube = CType(inUnit.InItems(0), Tube)

                            tag += vbCrLf
                            tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 4), (inUnit.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                            ' A feeding tube without a size text contributes an empty size value
                            ' instead of failing.
                            value = If(inTube.SizeText Is Nothing, "", inTube.SizeText.Shape.Text)
                            tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 1), (value), (inTube.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                        End If

                        ' The whole message travels in the icon's Tag. Any code that shows it
                        ' reads the Tag.
                        image.Tag = tag
                        image.Refresh()
                    End If
                Next


                '分岐の寸法文字列
                For Each brItem As Branch In _tubingSystem.Branches
                    ' Branch labels are Comment-tracked with status Br_Information on the
                    ' BranchInfomation layer. They are created once and afterwards only their text
                    ' and font height are refreshed.
                    If brItem.Shape IsNot Nothing And brItem.Master IsNot Nothing Then
                        oPage = brItem.Floor.Page       '分岐マスターの表示されているシート

                        'コメントオブジェクト作成
                        Dim brComment As Comment = Nothing
                        ' Finds this branch's existing label. Exit For leaves the comment loop as
                        ' soon as the owned comment is found.
                        For Each comItem As Comment In _tubingSystem.Comments
                            Select Case comItem.Status
                                Case CommentStatusKeys.Br_Information
                                    If comItem.OwnerObject Is brItem Then
                                        brComment = comItem
                                        Exit For
                                    End If
                            End Select
                        Next

                        Dim NodeString As String
                        ' Start point is the branch pin offset in Y by the drawing debug text
                        ' height. Further offsets are applied below when a label is first created.
                        Dim sdo As New SdoPoint(brItem.Shape.Pin.X, brItem.Shape.Pin.Y + _root.RootRunArgs.Drawing_DebugTextBaseHeight)
                        NodeString = ""

                        ' AccessoriesDisplayMode picks the label text. Code gives "[n]" from the
                        ' master's IndexOf + 1, for example "[4]" for IndexOf 3. Model gives
                        ' "[model name]". Hide and any other mode leave the text empty, so the
                        ' label stays but shows nothing.
                        Select Case _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                            Case TextDisplayModes.Code
                                NodeString = "[" & Convert.ToString(brItem.Master.IndexOf + 1) & "]"
                            Case TextDisplayModes.Model
                                NodeString = "[" & brItem.Master.ModelName.ToString & "]"
                            Case TextDisplayModes.Hide
                        End Select

                        ' First time for this branch: the label is created, registered and
                        ' positioned. Later refreshes only touch text and height, so a moved label
                        ' stays where it was put.
                        If brComment Is Nothing Then
                            Dim branch_coment As SdoTextShape

                            ' The label goes on the BranchInfomation layer, which is not among the
                            ' layers wiped at the start. The shape-level clean-up pass at the end
                            ' does check this layer.
                            branch_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, NodeString, ReservedLayerKeys.BranchInfomation)
                            brComment = _tubingSystem.Comments.Add()
                            brComment.Shape = branch_coment
                            brComment.Status = CommentStatusKeys.Br_Information
                            brComment.Floor = brItem.Floor
                            brComment.OwnerObject = brItem
                            branch_coment.Tag = brComment
                            ' Keeps new labels clear of the left paper edge. When pin X minus 300
                            ' is negative, the label goes 50 to the right, pinned at its left-top.
                            ' Otherwise it goes 50 to the left, pinned at its right-top. For
                            ' example, X = 200 gives a label at 250 with LeftTop, and X = 800
                            ' gives 750 with RightTop.
                            If (sdo.X - 300) < 0 Then
                                sdo.X += 50
                                branch_coment.PinType = SdoShapePinTypes.LeftTop
                            Else
                                sdo.X -= 50
                                branch_coment.PinType = SdoShapePinTypes.RightTop
                            End If
                            ' Both cases also add 50 to Y before the pin is set.
                            sdo.Y += 50
                            branch_coment.Pin = sdo
                            branch_coment.TextFontName = _root.RootRunArgs.InformationFontName
                            ' Height is (DebugTextBaseHeight − 5) × 10 × zoom. A base of 20 at
                            ' zoom 1 gives 150.
                            branch_coment.TextFontHeight = (_root.RootRunArgs.DebugTextBaseHeight - 5) * 10 * ZoomRatio
                            branch_coment.TextColor = Color.DarkGreen
                            branch_coment.Refresh()
                        Else
                            ' Existing label: no position change. Only height and text follow the
                            ' current settings.
                            Dim branch_coment As SdoTextShape
                            branch_coment = brComment.Shape
                            branch_coment.TextFontHeight = (_root.RootRunArgs.DebugTextBaseHeight - 5) * 10 * ZoomRatio
                            branch_coment.Text = NodeString
                            branch_coment.Refresh()
                        End If

                        '高さに不具合（アップダウンしている部分に接続している）がある場合はマークする
                        If brItem.HeightState = HeightStateKeys.HeightNoMatch Then
                            ' Branch height-mismatch icon at one third of the shape's width and
                            ' height from the pin, smaller in offset than the indoor-unit icon.
                            Dim centerPlace As SdoPoint = New SdoPoint()
                            centerPlace.X = brItem.Shape.Pin.X + brItem.Shape.Width / 3
                            centerPlace.Y = brItem.Shape.Pin.Y + brItem.Shape.Height / 3
                            Dim image As SdoImageShape
                            image = brItem.Floor.Page.Shapes.AddImage(centerPlace, New SdoSize(200, 200), Global.Lorvolin.Properties.Resources.exclamation, ReservedLayerKeys.RefrigerantInformation)
                            Dim tag As String
                            ' Title and message of the branch warning, joined by "|".
                            tag = _root.TextManager.GetText(TextResourceKeys.全般, 39) & "|"
                            tag += _root.TextManager.GetText(TextResourceKeys.全般, 30)

                            ' Two or more incoming items: the first two incoming tubes are listed
                            ' as "1" and "2" under message text 1, and the first outgoing tube as
                            ' "1" under message text 2. Each entry shows the tube's size text, or
                            ' an empty value when it has none, and its height to two decimals.
                            If brItem.InItems.Count > 1 Then
                                Dim gasTube As Tube = CType(brItem.InItems(0), Tube)
                                Dim liquidTube As Tube = CType(brItem.InItems(1), Tube)
                                Dim dischargeTube As Tube = CType(brItem.OutItems(0), Tube)
                                Dim value As String

                                tag += vbCrLf
                                value = If(gasTube.SizeText Is Nothing, "", gasTube.SizeText.Shape.Text)
                                tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 1), ("1 " + value), (gasTube.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                                value = If(liquidTube.SizeText Is Nothing, "", liquidTube.SizeText.Shape.Text)
                                tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 1), ("2 " + value), (liquidTube.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                                value = If(dischargeTube.SizeText Is Nothing, "", dischargeTube.SizeText.Shape.Text)
                                tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 2), ("1 " + value), (dischargeTube.HeightAboveFloor.ToString("0.00")))
                            ElseIf brItem.OutItems.Count > 1 AndAlso brItem.InItems.Count > 0 Then
                                ' Otherwise, with two or more outgoing items and at least one
                                ' incoming item, the roles swap. The single incoming tube is
                                ' listed under message text 1, and the first two outgoing tubes
                                ' under message text 2. With fewer connections the tag holds only
                                ' the title and message.
                                Dim gasTube As Tube = CType(brItem.OutItems(0), Tube)
                                Dim liquidTube As Tube = CType(brItem.OutItems(1), Tube)
                                Dim dischargeTube As Tube = CType(brItem.InItems(0), Tube)
                                Dim value As String

                                tag += vbCrLf
                                value = If(dischargeTube.SizeText Is Nothing, "", dischargeTube.SizeText.Shape.Text)
                                tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 1), ("1 " + value), (dischargeTube.HeightAboveFloor.ToString("0.00"))) + vbCrLf

                                value = If(gasTube.SizeText Is Nothing, "", gasTube.SizeText.Shape.Text)
                                tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 2), ("1 " + value), (gasTube.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                                value = If(liquidTube.SizeText Is Nothing, "", liquidTube.SizeText.Shape.Text)
                                tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 2), ("2 " + value), (liquidTube.HeightAboveFloor.ToString("0.00")))
                            End If

                            image.Tag = tag
                            image.Refresh()
                        End If
                    End If
                Next


                ' Header joints get a "[n]" number, n being the master's IndexOf + 1, on the
                ' RefrigerantInformation layer. These labels are not Comment-tracked, so they are
                ' rebuilt from scratch after the wipe on every refresh.
                For Each joint As HeaderJoint In _tubingSystem.HeaderJoints
                    If joint.Shape IsNot Nothing And joint.Master IsNot Nothing Then
                        oPage = joint.Floor.Page       'ヘッダマスターの表示されているシート

                        ' The label point is 100 in X and 150 in Y away from the joint pin, and
                        ' the text is pinned at its left-middle.
                        Dim sdoCenter As New SdoPoint(joint.Shape.Pin.X, joint.Shape.Pin.Y)
                        sdoCenter.X = sdoCenter.X + 100
                        sdoCenter.Y = sdoCenter.Y + 150

                        Dim str As String
                        ' For example, IndexOf 0 gives "[1]".
                        str = "[" & Convert.ToString(joint.Master.IndexOf + 1) & "]"

                        Dim coment As SdoTextShape
                        ' Placed on the layer cleared at the start, which is why the joint labels
                        ' are added again on every call.
                        coment = oPage.Shapes.AddText(sdoCenter.X, sdoCenter.Y, str, ReservedLayerKeys.RefrigerantInformation)
                        coment.PinType = SdoShapePinTypes.LeftMiddle
                        coment.TextFontName = _root.RootRunArgs.InformationFontName
                        coment.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight * 10 * ZoomRatio
                        coment.TextColor = Color.DarkGreen 'デバッグコメントの色

                        coment.Refresh()
                    End If

                Next

                ' HR box labels are drawn only when the root reports HR box support. Each box gets
                ' a "<n>" number and, when its master's SetFlag is set, a between-box tube label.
                If _root.HRBoxSupported Then
                    For Each hrBoxItem As HRBox In _tubingSystem.HRBoxes
                        If hrBoxItem.Shape IsNot Nothing And hrBoxItem.Master IsNot Nothing Then
                            oPage = hrBoxItem.Floor.Page       'HRBOXマスターの表示されているシート
                            ' The number is placed half the shape's width back from the pin in X.
                            Dim sdoCenter As New SdoPoint(hrBoxItem.Shape.Pin.X, hrBoxItem.Shape.Pin.Y)
                            sdoCenter.X = sdoCenter.X - hrBoxItem.Shape.Width / 2
                            ' AllUp and HalfUpLeft boxes get their number 150 along −Y. Every
                            ' other direction puts it 200 along +Y.
                            If hrBoxItem.Direction = HRBoxDirectionKeys.AllUp OrElse hrBoxItem.Direction = HRBoxDirectionKeys.HalfUpLeft Then
                                sdoCenter.Y = sdoCenter.Y - 150
                            Else
                                sdoCenter.Y = sdoCenter.Y + 200
                            End If

                            Dim str As String
                            ' Angle brackets set HR box numbers apart from the square-bracketed
                            ' branch and joint numbers, e.g. "<2>".
                            str = "<" & Convert.ToString(hrBoxItem.Master.IndexOf + 1) & ">"

                            Dim coment As SdoTextShape
                            coment = oPage.Shapes.AddText(sdoCenter.X, sdoCenter.Y, str, ReservedLayerKeys.RefrigerantInformation)
                            coment.PinType = SdoShapePinTypes.LeftMiddle
                            coment.TextFontName = _root.RootRunArgs.InformationFontName
                            coment.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight * 10 * ZoomRatio
                            coment.TextColor = Color.DarkGreen 'デバッグコメントの色
                            coment.Refresh()

                            ' SetFlag: the label also names the tube size for the run between
                            ' boxes. That size is chosen from the capacity of the indoor units
                            ' downstream of this box.
                            If hrBoxItem.Master.SetFlag Then
                                'セットフラグがTRUEの場合、HRボックス間管情報を表示する
                                Dim BoxedPair As FixedDataObjects.FixedTube = Nothing
                                ' Sum of downstream indoor capacities. It selects a row of the
                                ' branch-to-compound size table below.
                                Dim BranchCapacity As Double = 0
                                Dim BottomConnectedIndoorUnitList As New List(Of IndoorUnit)
                                Dim found As Boolean

                                ' Function points 6 to 9 of the box shape are examined. For each
                                ' one, the outgoing tube that has a vertex exactly at that point
                                ' contributes the indoor units found below it.
                                For i As Integer = 6 To 9
                                    found = False

                                    ' Location of the current function point. A tube counts as
                                    ' attached when one of its vertexes equals this location.
                                    Dim function_pos As SdoFunctionPoint = hrBoxItem.Shape.FunctionPoints(i)

                                    ' Only Tube items among the box's outgoing items are tested.
                                    ' Anything else is passed over.
                                    For Each Out As Object In hrBoxItem.OutItems
                                        If TypeOf (Out) Is Tube Then
                                            With DirectCast(Out, Tube)
                                                For Each pos As SdoPoint In .Shape.Vertexes.Item
                                                    ' Exact equality of points: a tube whose vertex is
                                                    ' off by any amount is not counted for this point.
                                                    If pos.Equals(function_pos.Location) Then
                                                        ' GetBottomConnectedIndoorUnits lists the indoor
                                                        ' units reached through this tube. A unit reachable
                                                        ' from several points is added only once, so its
                                                        ' capacity is not counted twice.
                                                        For Each IDU As IndoorUnit In Me._tubingSystem.Connection.GetBottomConnectedIndoorUnits(Out)
                                                            If Not BottomConnectedIndoorUnitList.Contains(IDU) Then BottomConnectedIndoorUnitList.Add(IDU)
                                                        Next
                                                        ' Marks the point as resolved so the outer loop
                                                        ' stops testing further tubes for it.
                                                        found = True
                                                        Exit For
                                                    End If
                                                Next
                                            End With
                                        End If
                                        ' Only the first attached tube per function point is used.
                                        If found Then
                                            Exit For
                                        End If
                                    Next
                                Next

                                ' BranchCapacity is the sum of
                                ' GetBottomConnectedIndoorUnitsCapacity over the collected units.
                                ' What that call returns for one unit is decided outside this
                                ' method.
                                For Each IDU As IndoorUnit In BottomConnectedIndoorUnitList
                                    BranchCapacity += Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(IDU)
                                Next

                                ' Table key taken from the outdoor unit division. Without a
                                ' division it stays 0 and no row is searched, so the label shows
                                ' "?".
                                Dim RefnetJointTubingTableKey As Integer = 0
                                Dim SuitableBranchTubingItem As FixedDataObjects.FixedTubeSizeTableItem = Nothing

                                ' The search below needs the division's tubing table key. Without
                                ' a division, SuitableBranchTubingItem stays Nothing.
                                If Me._tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                                    RefnetJointTubingTableKey = Me._tubingSystem.OutdoorUnitDivision.TubingTableKey

                                    ' Set once a row with the matching key and a positive 3-way
                                    ' gas size is seen. After that, the first row with a different
                                    ' key ends the scan, so only the first run of matching rows in
                                    ' enumeration order is considered.
                                    Dim exactFound As Boolean = False

                                    ' Within that run, the selected row is the last one whose
                                    ' Capacity is not above BranchCapacity, or the first row when
                                    ' even it exceeds BranchCapacity. With capacities 100, 200,
                                    ' 300 in that order: a BranchCapacity of 250 selects 200; 50
                                    ' selects 100, because the first row is taken and the second
                                    ' one exits; 400 runs to the end and selects 300.
                                    For Each BranchTubingItem As FixedDataObjects.FixedTubeSizeTableItem In FixedDataObjects.FixedDatas.TubeSizeTable_BranchToCompound.Values
                                        If BranchTubingItem.TableKey = RefnetJointTubingTableKey Then
                                            If BranchTubingItem.GasPipeSize3Way > 0 Then
                                                exactFound = True

                                                ' A row whose capacity exceeds the demand ends the
                                                ' scan only when a row was already chosen. The first
                                                ' row is still taken so there is always a candidate.
                                                If BranchCapacity < BranchTubingItem.Capacity Then
                                                    If SuitableBranchTubingItem IsNot Nothing Then Exit For
                                                    SuitableBranchTubingItem = BranchTubingItem
                                                Else
                                                    SuitableBranchTubingItem = BranchTubingItem
                                                End If
                                            End If
                                        ElseIf exactFound Then
                                            ' Leaves the table once the matching rows are behind,
                                            ' relying on rows with one key being adjacent in
                                            ' enumeration order.
                                            Exit For
                                        End If
                                    Next
                                End If

                                Dim TubeString As String = ""

                                ' A tube set is looked up only when the chosen row's gas, liquid
                                ' and discharge 3-way sizes are all positive. Otherwise BoxedPair
                                ' stays Nothing.
                                If SuitableBranchTubingItem IsNot Nothing Then
                                    With SuitableBranchTubingItem
                                        If .GasPipeSize3Way > 0 And .LiquidPipeSize3Way > 0 And .DischargePipeSize3Way > 0 Then BoxedPair = FixedDataObjects.FixedDatas.Tubes.Find(.GasPipeSize3Way, .LiquidPipeSize3Way, .DischargePipeSize3Way)
                                    End With
                                End If

                                ' The found FixedTube supplies its display text and is disposed
                                ' right after. Without a row or a tube the label text starts with
                                ' "?".
                                If BoxedPair IsNot Nothing Then
                                    TubeString = BoxedPair.Text
                                    BoxedPair.Dispose()
                                Else
                                    TubeString = "?"
                                End If

                                ' The configured between-box length is appended in brackets, e.g.
                                ' "?:[5]" when no tube was found and the length is 5.
                                TubeString += (":[" & _tubingSystem.HRBoxBetweenLength.ToString & "]")

                                Dim basePoint As SdoPoint = hrBoxItem.Shape.Pin
                                Dim basePoint2 As SdoPoint = hrBoxItem.Shape.Pin

                                Dim hrbox_coment As SdoTextShape
                                ' Placed 50 along +Y from the box pin and pinned at its centre-top
                                ' on the RefrigerantInformation layer, so it is rebuilt on every
                                ' refresh.
                                hrbox_coment = oPage.Shapes.AddText(hrBoxItem.Shape.Pin.X, hrBoxItem.Shape.Pin.Y + 50, TubeString, ReservedLayerKeys.RefrigerantInformation)
                                hrbox_coment.PinType = SdoShapePinTypes.CenterTop
                                hrbox_coment.TextFontName = _root.RootRunArgs.InformationFontName
                                hrbox_coment.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight * 10 * ZoomRatio
                                hrbox_coment.TextColor = SpgDrawingConfig.RenewalText_Blue 'デバッグコメントの色
                                hrbox_coment.Refresh()
                            End If
                        End If
                    Next
                End If
                '電磁弁の寸法文字列
                For Each valve As SolenoidValve In _tubingSystem.SolenoidValves
                    ' Solenoid valves get a number label on the RefrigerantInformation layer,
                    ' rebuilt on every refresh. Its position depends on the direction of the tube
                    ' the valve sits on.
                    If valve.Shape IsNot Nothing And valve.Master IsNot Nothing Then
                        oPage = valve.Floor.Page       '電磁弁マスターの表示されているシート

                        Dim sdo As SdoPoint = New SdoPoint(valve.Shape.Pin.X, valve.Shape.Pin.Y)    '管径表示座標

                        ' The tube checked is the first incoming item if it is a Tube, otherwise
                        ' the first outgoing item if that one is. When the tube's first two
                        ' vertexes share a Y, its first segment is horizontal and the label goes
                        ' 150 along +Y. Otherwise it goes 50 back in X and 50 along +Y.
                        If valve.InItems.Count > 0 AndAlso TypeOf valve.InItems(0) Is Tube Then
                            Dim itemtube As Tube
                            itemtube = DirectCast(valve.InItems(0), Tube)
                            If itemtube.Shape.Vertexes.Item(0).Y = itemtube.Shape.Vertexes.Item(1).Y Then
                                sdo.Y = sdo.Y + 150
                            Else
                                sdo.X = sdo.X - 50
                                sdo.Y = sdo.Y + 50
                            End If
                        ElseIf valve.OutItems.Count > 0 AndAlso TypeOf valve.OutItems(0) Is Tube Then
                            Dim itemtube As Tube
                            itemtube = DirectCast(valve.OutItems(0), Tube)
                            If itemtube.Shape.Vertexes.Item(0).Y = itemtube.Shape.Vertexes.Item(1).Y Then
                                sdo.Y = sdo.Y + 150
                            Else
                                sdo.X = sdo.X - 50
                                sdo.Y = sdo.Y + 50
                            End If
                        Else
                            ' With no tube on either side, the label is only moved 50 back in X.
                            sdo.X = sdo.X - 50
                        End If

                        Dim str As String
                        str = ""

                        ' A master with Count above 1 and a non-zero ReferKey1 stands for a paired
                        ' valve. Its label comes from the referenced fixed solenoid valve with
                        ' "x2" appended, e.g. "<3>x2".
                        If valve.Master.Count > 1 AndAlso valve.Master.ReferKey1 <> 0 Then
                            Dim sv As FixedDataObjects.FixedSolenoidValve
                            sv = FixedDataObjects.FixedDatas.SolenoidValves(valve.Master.ReferKey1)
                            Select Case _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                                Case TextDisplayModes.Hide
                                Case TextDisplayModes.Code
                                    str = "<" & Convert.ToString(sv.IndexOf + 1) & ">x2"
                                Case TextDisplayModes.Model
                                    str = "<" & sv.ModelName.ToString & ">x2"
                                Case TextDisplayModes.Size
                            End Select
                            ' Jumps past the single-valve Select so the paired text is not
                            ' overwritten. Hide and Size leave the text empty in both paths.
                            GoTo SKIP_SV_
                        End If

                        ' Single valve: Code gives "<n>" from the master's IndexOf + 1, Model
                        ' gives "<model name>". Hide and Size leave str empty.
                        Select Case _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                            Case TextDisplayModes.Code
                                str = "<" & Convert.ToString(valve.Master.IndexOf + 1) & ">"
                            Case TextDisplayModes.Model
                                str = "<" & valve.Master.ModelName.ToString & ">"
                            Case TextDisplayModes.Hide
                            Case TextDisplayModes.Size
                        End Select

' Both paths meet here. A label shape is created even when str is empty.
SKIP_SV_:
                        Dim solenoidvalve_comment As SdoTextShape
                        ' Pinned at its right-middle, so the text ends at the computed point and
                        ' extends back along X.
                        solenoidvalve_comment = oPage.Shapes.AddText(sdo.X, sdo.Y, str, ReservedLayerKeys.RefrigerantInformation)
                        solenoidvalve_comment.PinType = SdoShapePinTypes.RightMiddle
                        solenoidvalve_comment.TextFontName = _root.RootRunArgs.InformationFontName
                        solenoidvalve_comment.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight * 10 * ZoomRatio
                        solenoidvalve_comment.TextColor = Color.DarkGreen
                        solenoidvalve_comment.Refresh()
                    End If
                Next


                ' Safety shutoff valve kits are labelled only in 国内 mode, in the same way as
                ' solenoid valves but with larger offsets.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                    '遮断弁キットの寸法文字列
                    For Each valveKit As SafetyShutoffValveKit In _tubingSystem.SafetyShutoffValveKits
                        ' As with valves, both shape and master are needed before anything is
                        ' drawn.
                        If valveKit.Shape IsNot Nothing And valveKit.Master IsNot Nothing Then
                            oPage = valveKit.Floor.Page       '遮断弁キットマスターの表示されているシート

                            Dim sdo As SdoPoint = New SdoPoint(valveKit.Shape.Pin.X, valveKit.Shape.Pin.Y)    '管径表示座標

                            ' Horizontal first segment: the label goes 200 along +Y. Otherwise it
                            ' goes 150 back in X and 150 along +Y. With no adjacent tube it only
                            ' goes 150 back in X.
                            If valveKit.InItems.Count > 0 AndAlso TypeOf valveKit.InItems(0) Is Tube Then
                                Dim itemtube As Tube
                                itemtube = DirectCast(valveKit.InItems(0), Tube)
                                If itemtube.Shape.Vertexes.Item(0).Y = itemtube.Shape.Vertexes.Item(1).Y Then
                                    sdo.Y = sdo.Y + 200
                                Else
                                    sdo.X = sdo.X - 150
                                    sdo.Y = sdo.Y + 150
                                End If
                            ElseIf valveKit.OutItems.Count > 0 AndAlso TypeOf valveKit.OutItems(0) Is Tube Then
                                Dim itemtube As Tube
                                itemtube = DirectCast(valveKit.OutItems(0), Tube)
                                If itemtube.Shape.Vertexes.Item(0).Y = itemtube.Shape.Vertexes.Item(1).Y Then
                                    sdo.Y = sdo.Y + 200
                                Else
                                    sdo.X = sdo.X - 150
                                    sdo.Y = sdo.Y + 150
                                End If
                            Else
                                sdo.X = sdo.X - 150
                            End If

                            Dim str As String
                            str = ""


                            ' A paired kit (Count above 1 with a non-zero ReferKey1) takes its
                            ' number or model name from the referenced fixed kit and appends "x2".
                            If valveKit.Master.Count > 1 AndAlso valveKit.Master.ReferKey1 <> 0 Then
                                Dim ssvk As FixedDataObjects.FixedSafetyShutoffValveKit
                                ssvk = FixedDataObjects.FixedDatas.SafetyShutoffValveKits(valveKit.Master.ReferKey1)
                                Select Case _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                                    Case TextDisplayModes.Hide
                                    Case TextDisplayModes.Code
                                        str = "<" & Convert.ToString(ssvk.IndexOf + 1) & ">x2"
                                    Case TextDisplayModes.Model
                                        str = "<" & ssvk.ModelName.ToString & ">x2"
                                    Case TextDisplayModes.Size
                                End Select
                                ' Skips the single-kit Select so the paired text survives.
                                GoTo SKIP_SSVK_
                            End If

                            Select Case _tubingSystem.OwnerCollection.Document.Properties.AccessoriesDisplayMode
                                Case TextDisplayModes.Code
                                    str = "<" & Convert.ToString(valveKit.Master.IndexOf + 1) & ">"
                                Case TextDisplayModes.Model
                                    str = "<" & valveKit.Master.ModelName.ToString & ">"
                                Case TextDisplayModes.Hide
                                Case TextDisplayModes.Size
                            End Select

SKIP_SSVK_:
                            Dim safetyshutoffvalvekit_comment As SdoTextShape
                            safetyshutoffvalvekit_comment = oPage.Shapes.AddText(sdo.X, sdo.Y, str, ReservedLayerKeys.RefrigerantInformation)
                            safetyshutoffvalvekit_comment.PinType = SdoShapePinTypes.RightMiddle
                            safetyshutoffvalvekit_comment.TextFontName = _root.RootRunArgs.InformationFontName
                            safetyshutoffvalvekit_comment.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight * 10 * ZoomRatio
                            safetyshutoffvalvekit_comment.TextColor = Color.DarkGreen
                            safetyshutoffvalvekit_comment.Refresh()
                        End If
                    Next
                End If


                ' Cleanless piping kits are also labelled only in 国内 mode, always with the "[n]"
                ' master number regardless of AccessoriesDisplayMode.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    For Each pipingKit As CleanlessPipingKit In _tubingSystem.CleanlessPipingKits

                        ' Needs both shape and master, like the other accessories.
                        If pipingKit.Shape IsNot Nothing And pipingKit.Master IsNot Nothing Then
                            oPage = pipingKit.Floor.Page       'クリーンレス配管キットマスターの表示されているシート

                            Dim sdo As SdoPoint = New SdoPoint(pipingKit.Shape.Pin.X, pipingKit.Shape.Pin.Y)    '管径表示座標

                            Dim str As String
                            str = "[" & Convert.ToString(pipingKit.Master.IndexOf + 1) & "]"

                            Dim cleanlesspipingkit_coment As SdoTextShape
                            cleanlesspipingkit_coment = oPage.Shapes.AddText(sdo.X, sdo.Y, str, ReservedLayerKeys.RefrigerantInformation)

                            ' The label is created at the kit pin and then moved 250 back in X and
                            ' 200 along −Y, pinned at its left-top.
                            sdo.X -= 250
                            sdo.Y -= 200

                            cleanlesspipingkit_coment.PinType = SdoShapePinTypes.LeftTop
                            cleanlesspipingkit_coment.Pin = sdo
                            cleanlesspipingkit_coment.TextFontName = _root.RootRunArgs.InformationFontName
                            cleanlesspipingkit_coment.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight * 10 * ZoomRatio
                            cleanlesspipingkit_coment.TextColor = Color.DarkGreen
                            cleanlesspipingkit_coment.Refresh()
                        End If
                    Next
                End If


                ''管径コメント更新時の数字コメント
                Dim IsRenewal3Way As Boolean
                ' True only in リニューアル mode with a division that is 3-way. It selects the stacked
                ' four-text layout for tube labels below.
                IsRenewal3Way = _tubingSystem.OperationMode = OperationModeKeys.リニューアル AndAlso _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.Is3way
                '高さ(天高）を表示する図面サイズ拡張処理
                Dim normalFontName As String = _root.RootRunArgs.InformationFontName
                ' Default tube-label font height: (InfomationTextBaseHeight − 5) × 10 × zoom. A
                ' base of 20 at zoom 1 gives 150.
                Dim normalFontHeight As Single = (_root.RootRunArgs.InfomationTextBaseHeight - 5) * 10 * ZoomRatio
                ' Default label colour. It can be replaced by the colour of an existing size text
                ' in the scan below.
                Dim normalFontColor As Color = SpgDrawingConfig.RenewalText_Blue
                Dim renewalFontName As String = SpgDrawingConfig.RenewalFontName
                Dim renewalFontHeight As Single
                ' Renewal texts use 150 × zoom. For example, a zoom of 1.2 gives 180.
                renewalFontHeight = If(IsRenewal3Way, 150 * ZoomRatio, 150 * ZoomRatio)
                Dim gazcolor As Color = SpgDrawingConfig.RenewalText_Red
                ' Adopts the font of the first existing tube size text whose font name or height
                ' differs from the defaults, so new labels match labels already on the drawing.
                ' Tubes whose text matches the defaults are passed over.
                For Each tb As Tube In _tubingSystem.Tubes
                    If tb.SizeText IsNot Nothing AndAlso tb.SizeText.Shape IsNot Nothing Then
                        Dim text As SdoTextShape
                        text = tb.SizeText.Shape
                        If Not text.TextFontName = normalFontName Or Not text.TextFontHeight = normalFontHeight Then
                            normalFontName = text.TextFontName
                            normalFontHeight = text.TextFontHeight
                            ' In a mode other than 通常, or when the text already has the default
                            ' colour, only font name and height are adopted. Otherwise the text's
                            ' colour is adopted as well. Either way the scan ends at this tube.
                            If Not _tubingSystem.OperationMode = OperationModeKeys.通常 OrElse text.TextColor = normalFontColor Then
                                Exit For
                            End If
                            normalFontColor = text.TextColor
                            Exit For
                        End If
                    End If
                Next

                ' Tube labels: every tube with non-zero length, a shape and a floor gets a
                ' length/size text. In リニューアル mode it also gets gas and liquid texts (plus
                ' discharge for 3-way), all tracked through the tube's own comment references.
                For Each tb As Tube In _tubingSystem.Tubes
                    If Not tb.IsZeroLength AndAlso tb.Shape IsNot Nothing AndAlso tb.Floor IsNot Nothing Then
                        Dim lineDir As LineDirectionKeys
                        Dim lineAngle As Double
                        Dim lineHalf As SdoPoint
                        ' Labels of this tube go to its own floor page.
                        oPage = tb.Floor.Page
                        ' Midpoint of the polyline. lineDir and lineAngle are passed in and read
                        ' afterwards to choose the label placement.
                        lineHalf = _root.MainWindow.SdoWrapper.GetSdoPolylineHalfPoint(tb.Shape, lineDir, lineAngle)
                        Dim LineDegree As Double
                        ' Folds the angle to a half-turn in degrees, so opposite directions are
                        ' treated alike. For example, 225 becomes 45 and 90 stays 90.
                        LineDegree = SdoMath.Degrees(lineAngle) Mod 180


                        Dim text As SdoTextShape
                        Dim tubeText As String
                        Dim gazText As SdoTextShape
                        Dim dischargeText As SdoTextShape
                        Dim liquidText As SdoTextShape
                        Dim gazPos As New SdoPoint
                        Dim dischargePos As New SdoPoint
                        Dim liquidPos As New SdoPoint
                        Dim lengthPos As New SdoPoint
                        Dim sizeComment As Comment
                        Dim comment2 As Comment
                        Dim comment3 As Comment
                        Dim comment4 As Comment

                        ' Reset per tube so the renewal block after the placement code sees
                        ' Nothing for texts not produced for this tube.
                        text = Nothing
                        tubeText = ""
                        gazText = Nothing
                        dischargeText = Nothing
                        liquidText = Nothing


                        '管径文字生成
                        lengthPos = lineHalf
                        ' Bracketed length shown after the pipe text. It stays empty when length
                        ' display is hidden or the length is not positive.
                        Dim LengthString As String
                        LengthString = ""
                        ' For example, a length of 12.5 gives "[12.50]".
                        If _tubingSystem.OwnerCollection.Document.Properties.PipeLengthDisplayMode <> TextDisplayModes.Hide AndAlso tb.Length > 0 Then
                            LengthString = "[" & tb.Length.ToString("0.00") & "]"
                        End If

                        ' PipeDisplayMode picks the main text. Hide shows only the length. Code
                        ' shows the master text, or "?" without a master, plus the length. Size
                        ' shows the pipe diameters with localised prefixes joined by "/". In
                        ' リニューアル mode, Code and Size show only the length. Any other mode leaves
                        ' the text empty.
                        Select Case _tubingSystem.OwnerCollection.Document.Properties.PipeDisplayMode
                            Case TextDisplayModes.Hide
                                tubeText = LengthString
                            Case TextDisplayModes.Code
                                If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                    tubeText = LengthString
                                Else
                                    tubeText = If(tb.Master IsNot Nothing, tb.Master.Text, "?")
                                    ' The colon is inserted only when both parts exist, e.g. "X"
                                    ' and "[12.50]" give "X:[12.50]". With the length hidden the
                                    ' result is just "X".
                                    If tubeText.Length > 0 AndAlso LengthString.Length > 0 Then
                                        tubeText = tubeText & ":"
                                    End If
                                    tubeText = tubeText & LengthString
                                End If
                            Case TextDisplayModes.Size
                                If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                    tubeText = LengthString
                                Else
                                    ' A 3-way tube lists gas, discharge and liquid sizes in that
                                    ' order. Other tubes list gas and liquid. Each size follows
                                    ' its prefix text from the text resources.
                                    If tb.Type = TubeTypes._3Way Then
                                        If tb.Master IsNot Nothing Then
                                            'FixedTubeSizeQuery 管径の表示順
                                            Dim GazPipeDiam As String = (_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 25)) & CType(tb.Master.GasPipeSize, String)
                                            Dim DischargePipeDiam As String = (_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 26)) & CType(tb.Master.DischargePipeSize, String)
                                            Dim LiquidPipeDiam As String = (_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 27)) & CType(tb.Master.LiquidPipeSize, String)
                                            tubeText = (GazPipeDiam & "/" & DischargePipeDiam & "/" & LiquidPipeDiam)
                                        Else
                                            tubeText = "?"
                                        End If
                                    Else
                                        If tb.Master IsNot Nothing Then
                                            Dim GazPipeDiam As String = (_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 25)) & CType(tb.Master.GasPipeSize, String)
                                            Dim LiquidPipeDiam As String = (_root.TextManager.GetText(TextResourceKeys.画面_メインウィンドウ, TestResourceOffsetKeys.Other, 27)) & CType(tb.Master.LiquidPipeSize, String)
                                            tubeText = GazPipeDiam & "/" & LiquidPipeDiam
                                        Else
                                            tubeText = "?"
                                        End If
                                    End If
                                    ' Same colon rule as in Code mode.
                                    If tubeText.Length > 0 AndAlso LengthString.Length > 0 Then
                                        tubeText = tubeText & ":"
                                    End If
                                    tubeText = tubeText & LengthString
                                End If

                        End Select

                        If _tubingSystem.OperationMode = OperationModeKeys.リニューアル AndAlso Not IsRenewal3Way Then
                            tubeText = tubeText & vbCrLf & vbCrLf & vbCrLf ''現時点では更新文字が3行表示されてしまうので、無理やり詰める
                        End If


                        ' Resetting happens before tb.SizeText is tested below, so whatever
                        ' ClearPipeSizeTexts leaves in the tube's references decides between the
                        ' create and update branches. The flag is cleared so the reset runs once.
                        If tb.SizeTextResetFlg = True Then
                            ClearPipeSizeTexts(tb, False)
                            tb.SizeTextResetFlg = False
                        End If


                        ' The direct-input marker is prepended after the text is built. Outside 国内
                        ' mode "[12.50]" becomes "*[12.50]".
                        If tb.IsDirectInput Then
                            'かっこを消した後で文字表示位置オフセットに「◇」値が値が含まれるため、
                            '表示した文字列の始めに「◇」は付けずに、後から付けるようにする
                            tubeText = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "◇", "*") & tubeText
                        End If

                        ' Renewal 3-way layout: a movable length text with gas, discharge and
                        ' liquid texts stacked below it at one renewal font height each. The
                        ' stacked texts are locked against moving and their widths match the
                        ' length text.
                        If IsRenewal3Way Then
                            '文字を冷媒2行の下に持っていく処理
                            '冷媒が空の時にはリニューアル枝番下に表示
                            If tb.SizeText Is Nothing Then
                                '新規作成
                                Dim Tubepintype As SdoShapePinTypes = SdoShapePinTypes.LeftTop

                                '管径が縦表示か横表示かでPINTYPEを変換
                                Dim _PINTYPEcheck As Boolean = False
                                ' Horizontal line: a main tube's text goes 30 along −Y. A branch
                                ' tube's text goes 100 × 3.75 = 375 (3-way) or 100 × 2.5 = 250
                                ' along +Y to leave room for the stacked lines. Both are moved 200
                                ' back in X.
                                If lineDir = LineDirectionKeys.Horizontal Then

                                    If tb.IsMainTube Then
                                        '本管の場合
                                        lengthPos.Y = lengthPos.Y - 30
                                    Else
                                        lengthPos.Y = lengthPos.Y + (100 * If(tb.Type = TubeTypes._3Way, 3.75, 2.5))
                                    End If
                                    lengthPos.X = lengthPos.X - 200

                                ElseIf lineDir = LineDirectionKeys.Vertical Then

                                    ' Vertical line within 75 of the paper's right edge: the
                                    ' offset shrinks to 40 back in X and 20 along +Y so the text
                                    ' stays on the paper.
                                    If lineHalf.X + 75 > oPage.PaperWorldSize.Width Then
                                        '配管が用紙端ギリギリにある時には管径オフセット縮める

                                        lengthPos.X = lengthPos.X - 40
                                        lengthPos.Y = lengthPos.Y + 20
                                    Else

                                        ' Vertical tubes connected to an outdoor unit get a larger
                                        ' offset, 300 in X and 275 in Y. Others get 50 and 100.
                                        If tb.IsConnectOutdoorUnit Then
                                            lengthPos.X = lengthPos.X + 300
                                            lengthPos.Y = lengthPos.Y + 275
                                        Else
                                            lengthPos.X = lengthPos.X + 50
                                            lengthPos.Y = lengthPos.Y + 100
                                        End If
                                    End If

                                Else
                                    ' Slanted line: no offset here. The text is repositioned after
                                    ' creation from LineDegree.
                                    _PINTYPEcheck = True
                                End If

                                ' The length text goes on the TubingLength layer. That layer is
                                ' not wiped at the start, and the clean-up pass at the end removes
                                ' its texts once their comment has no owner.
                                text = oPage.Shapes.AddText(lengthPos.X, lengthPos.Y, tubeText, ReservedLayerKeys.TubingLength)
                                text.PinType = Tubepintype
                                text.TextFontName = normalFontName
                                text.FillColor = SpgDrawingConfig.PaperColor
                                text.TextFontHeight = renewalFontHeight
                                text.TextColor = normalFontColor

                                ' The tube keeps its length-text comment in tb.SizeText. The next
                                ' refresh uses that reference to take the update branch instead of
                                ' creating a duplicate.
                                sizeComment = _tubingSystem.Comments.Add()
                                sizeComment.Floor = tb.Floor
                                sizeComment.Shape = text
                                sizeComment.OwnerObject = tb
                                sizeComment.Status = CommentStatusKeys.Tube_LengthText
                                text.Tag = sizeComment
                                tb.SizeText = sizeComment

                                text.PinType = SdoShapePinTypes.LeftTop

                                If _PINTYPEcheck = True Then

                                    ' Slanted tube. Within 45° of horizontal (below 45 or above
                                    ' 135), the text goes 30 along +Y from the midpoint, pinned
                                    ' right-top for angles below 45 and left-top otherwise.
                                    ' Otherwise it goes 50 along X and is pinned left-bottom below
                                    ' 90° and left-top from 90°. For example, 30° gives RightTop,
                                    ' 60° gives LeftBottom and 120° gives LeftTop.
                                    If (LineDegree < 45 OrElse LineDegree > 135) Then
                                        '横か縦に 傾いていない場合

                                        If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                            lineHalf.X -= 140
                                        End If
                                        text.Pin = New SdoPoint(lineHalf.X, lineHalf.Y + 30)
                                        If LineDegree < 45 Then
                                            text.PinType = SdoShapePinTypes.RightTop '上に移動する
                                        Else
                                            text.PinType = SdoShapePinTypes.LeftTop

                                        End If

                                    Else
                                        ' IsRenewal3Way already implies リニューアル mode, so inside
                                        ' this branch the 140 back in X and the 80 along +Y are
                                        ' always applied.
                                        If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                            lineHalf.Y += 80
                                        End If
                                        text.Pin = New SdoPoint(lineHalf.X + 50, lineHalf.Y)
                                        If LineDegree < 90 Then
                                            text.PinType = SdoShapePinTypes.LeftBottom
                                        Else
                                            text.PinType = SdoShapePinTypes.LeftTop
                                        End If
                                    End If
                                End If

                                ' Each stacked text sits one renewal font height below the
                                ' previous one. With height 150 and the length text at Y 1000: gas
                                ' at 850, discharge at 700 and liquid at 550 for a 3-way tube, or
                                ' liquid at 700 otherwise.
                                gazPos = New SdoPoint(text.Pin.X, text.Pin.Y - renewalFontHeight)
                                gazText = oPage.Shapes.AddText(gazPos.X, gazPos.Y, tb.textG, ReservedLayerKeys.TubingLength)
                                gazText.PinType = SdoShapePinTypes.LeftTop
                                ' Width is copied from the length text so the stacked lines align
                                ' with it.
                                gazText.Width = text.Width
                                gazText.TextFontName = renewalFontName
                                gazText.TextFontHeight = renewalFontHeight
                                gazText.TextColor = If(tb.gazNoMach, gazcolor, normalFontColor)
                                ' Stacked texts are locked against moving. They are repositioned
                                ' from the length text's pin on every refresh instead.
                                gazText.MoveLocked = True

                                ' The gas text is tracked in tb.GazSizeText with status
                                ' Tube_RenewalGaz, so a later refresh reuses it.
                                comment2 = _tubingSystem.Comments.Add()
                                comment2.Floor = tb.Floor
                                comment2.Shape = gazText
                                comment2.OwnerObject = tb
                                comment2.Status = CommentStatusKeys.Tube_RenewalGaz
                                gazText.Tag = comment2
                                tb.GazSizeText = comment2

                                '3WAY管の場合、ガスの下の点から discharge tubeの点数分さげる
                                If tb.Type = TubeTypes._3Way Then
                                    ' Discharge line for 3-way tubes only, one font height below
                                    ' the gas line. It is tracked in tb.DischargeText.
                                    dischargePos = New SdoPoint(text.Pin.X, gazPos.Y - renewalFontHeight)
                                    dischargeText = oPage.Shapes.AddText(dischargePos.X, dischargePos.Y, tb.textD, ReservedLayerKeys.TubingLength)
                                    dischargeText.PinType = SdoShapePinTypes.LeftTop
                                    dischargeText.Width = text.Width
                                    dischargeText.TextFontName = renewalFontName
                                    dischargeText.TextFontHeight = renewalFontHeight
                                    dischargeText.TextColor = If(tb.disNoMatch, gazcolor, normalFontColor)
                                    dischargeText.MoveLocked = True

                                    comment3 = _tubingSystem.Comments.Add()
                                    comment3.Floor = tb.Floor
                                    comment3.Shape = dischargeText
                                    comment3.OwnerObject = tb
                                    comment3.Status = CommentStatusKeys.Tube_RenewalDischarge
                                    dischargeText.Tag = comment3
                                    tb.DischargeText = comment3
                                End If

                                ' The liquid line follows the discharge line for 3-way tubes and
                                ' the gas line otherwise. dischargePos is only set in the 3-way
                                ' case.
                                If tb.Type = TubeTypes._3Way Then
                                    'dischargeの下に液管を表示
                                    liquidPos = New SdoPoint(text.Pin.X, dischargePos.Y - renewalFontHeight)
                                Else
                                    'gazの下の点から liquidの点数分さげる
                                    liquidPos = New SdoPoint(text.Pin.X, gazPos.Y - renewalFontHeight)
                                End If
                                liquidText = oPage.Shapes.AddText(liquidPos.X, liquidPos.Y, tb.textL, ReservedLayerKeys.TubingLength)
                                liquidText.PinType = SdoShapePinTypes.LeftTop
                                liquidText.Width = text.Width
                                liquidText.TextFontName = renewalFontName
                                liquidText.TextFontHeight = renewalFontHeight
                                liquidText.TextColor = If(tb.liqNoMach, gazcolor, normalFontColor)
                                liquidText.MoveLocked = True

                                comment4 = _tubingSystem.Comments.Add()
                                comment4.Floor = tb.Floor
                                comment4.Shape = liquidText
                                comment4.OwnerObject = tb
                                comment4.Status = CommentStatusKeys.Tube_RenewalLiquid
                                liquidText.Tag = comment4
                                tb.LiquidSizeText = comment4
                                '既に存在している場合

                            Else

                                ' Existing length text: the status is reset to Tube_LengthText and
                                ' font, colour, text and fill are reapplied. MoveLocked is cleared
                                ' so the user can drag it, and the stacked lines follow it on
                                ' every refresh because they are re-pinned from its current pin.
                                tb.SizeText.Status = CommentStatusKeys.Tube_LengthText

                                text = tb.SizeText.Shape
                                text.TextFontName = renewalFontName
                                text.TextFontHeight = renewalFontHeight
                                text.TextColor = normalFontColor
                                text.Text = tubeText
                                text.FillColor = SpgDrawingConfig.PaperColor
                                text.MoveLocked = False '動かせるようにする
                                text.PinType = SdoShapePinTypes.LeftTop

                                ' The gas line is recomputed from wherever the length text now is.
                                gazPos = New SdoPoint(text.Pin.X, text.Pin.Y - renewalFontHeight)
                                ' A missing gas comment, or one without a shape, is recreated.
                                ' Otherwise the existing text is moved under the length text and
                                ' given the current gas value.
                                If tb.GazSizeText Is Nothing OrElse tb.GazSizeText.Shape Is Nothing Then
                                    gazText = oPage.Shapes.AddText(gazPos.X, gazPos.Y, tb.textG, ReservedLayerKeys.TubingLength)
                                    comment2 = _tubingSystem.Comments.Add()
                                    comment2.Floor = tb.Floor
                                    comment2.Shape = gazText
                                    comment2.OwnerObject = tb
                                    comment2.Status = CommentStatusKeys.Tube_RenewalGaz
                                    gazText.Tag = comment2
                                    tb.GazSizeText = comment2
                                Else
                                    gazText = tb.GazSizeText.Shape
                                    gazText.Pin = gazPos
                                    gazText.Text = tb.textG
                                End If

                                gazText.Width = text.Width
                                gazText.TextFontName = renewalFontName
                                gazText.TextFontHeight = renewalFontHeight
                                gazText.TextColor = If(tb.gazNoMach, gazcolor, normalFontColor)
                                gazText.MoveLocked = True
                                gazText.PinType = SdoShapePinTypes.LeftTop

                                ' 3-way tube: the discharge line is created or moved one font
                                ' height below the gas line.
                                If tb.Type = TubeTypes._3Way Then
                                    dischargePos = New SdoPoint(text.Pin.X, gazPos.Y - renewalFontHeight)
                                    If tb.DischargeText Is Nothing OrElse tb.DischargeText.Shape Is Nothing Then
                                        dischargeText = oPage.Shapes.AddText(dischargePos.X, dischargePos.Y, tb.textD, ReservedLayerKeys.TubingLength)
                                        comment3 = _tubingSystem.Comments.Add()
                                        comment3.Floor = tb.Floor
                                        comment3.Shape = dischargeText
                                        comment3.OwnerObject = tb
                                        comment3.Status = CommentStatusKeys.Tube_RenewalDischarge
                                        dischargeText.Tag = comment3
                                        tb.DischargeText = comment3
                                    Else
                                        dischargeText = tb.DischargeText.Shape
                                        dischargeText.Pin = dischargePos
                                        dischargeText.Text = tb.textD
                                    End If

                                    dischargeText.Width = text.Width
                                    dischargeText.TextFontName = renewalFontName
                                    dischargeText.TextFontHeight = renewalFontHeight
                                    dischargeText.TextColor = If(tb.disNoMatch, gazcolor, normalFontColor)
                                    dischargeText.MoveLocked = True
                                    dischargeText.PinType = SdoShapePinTypes.LeftTop
                                Else
                                    ' Not 3-way any more: an existing discharge text is removed
                                    ' from its own floor page and from the comment list, and the
                                    ' tube's reference is cleared. The liquid line then moves up
                                    ' under the gas line.
                                    If tb.DischargeText IsNot Nothing Then
                                        tb.DischargeText.Floor.Page.Shapes.Remove(tb.DischargeText.Shape, True)
                                        _tubingSystem.Comments.Remove(tb.DischargeText)
                                        tb.DischargeText = Nothing
                                    End If
                                End If

                                ' Liquid position depends on whether a discharge line sits between
                                ' it and the gas line.
                                If tb.Type = TubeTypes._3Way Then
                                    'dischargetextがあるから discharge tubeの点数ぶんの下の位置に液管を表示
                                    liquidPos = New SdoPoint(text.Pin.X, dischargePos.Y - renewalFontHeight)
                                Else
                                    liquidPos = New SdoPoint(text.Pin.X, gazPos.Y - renewalFontHeight)
                                End If
                                ' As with gas, a missing liquid comment or shape is recreated.
                                ' Otherwise the existing one is re-pinned and its text refreshed.
                                If tb.LiquidSizeText Is Nothing OrElse tb.LiquidSizeText.Shape Is Nothing Then
                                    liquidText = oPage.Shapes.AddText(liquidPos.X, liquidPos.Y, tb.textL, ReservedLayerKeys.TubingLength)
                                    comment4 = _tubingSystem.Comments.Add()
                                    comment4.Floor = tb.Floor
                                    comment4.Shape = liquidText
                                    comment4.OwnerObject = tb
                                    comment4.Status = CommentStatusKeys.Tube_RenewalLiquid
                                    liquidText.Tag = comment4
                                    tb.LiquidSizeText = comment4
                                Else
                                    liquidText = tb.LiquidSizeText.Shape
                                    liquidText.Pin = liquidPos
                                    liquidText.Text = tb.textL
                                End If
                                liquidText.Width = text.Width
                                liquidText.TextFontName = renewalFontName
                                liquidText.TextFontHeight = renewalFontHeight
                                liquidText.TextColor = If(tb.liqNoMach, gazcolor, normalFontColor)
                                liquidText.MoveLocked = True
                                liquidText.PinType = SdoShapePinTypes.LeftTop

                            End If
                        Else
                            'パイプの長さの文字列

                            Dim gazCenterFlg As Boolean 'パイプの真ん中に持ってくるためのフラグ
                            ' gazCenterFlg places the label near the indoor-unit end of a
                            ' single-unit UX4 system's tube. gazCenterFlgkNo1 reduces the vertical
                            ' renewal offset for outdoor-connected tubes.
                            Dim gazCenterFlgkNo1 As Boolean 'パイプの真ん中に持ってくるためのフラグ

                            gazCenterFlg = False
                            gazCenterFlgkNo1 = False

                            ' Both flags can be set only in 国内 mode. In any other mode they stay
                            ' False.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                If _tubingSystem.OutdoorUnitDivision IsNot Nothing Then
                                    ' gazCenterFlg needs all of the following: a division, exactly
                                    ' one indoor unit, a UX4 equipment group (either key), this
                                    ' tube's single outgoing item being an indoor unit, and a set
                                    ' outdoor unit whose UnitSize is 850, 1120 or 1400.
                                    If _tubingSystem.IndoorUnits.Count = 1 Then
                                        If _tubingSystem.GroupKey = OutdoorUnitGroupKeys.PAC_UX4_設備用 OrElse
                                            _tubingSystem.GroupKey = OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                                            If tb.OutItems.Count = 1 Then
                                                If TypeOf tb.OutItems(0) Is IndoorUnit Then
                                                    If _tubingSystem.SetOutdoorUnit IsNot Nothing Then
                                                        'e-/4W/O(850)x1 
                                                        'e-/4WY(1120)x1
                                                        'E-/6WY(1400)x1
                                                        'e-/8W(1600)x2
                                                        'e-/8WY(1600)x1
                                                        Select Case _tubingSystem.SetOutdoorUnit.UnitSize
                                                            ' Any other unit size leaves the flag False.
                                                            Case 850, 1120, 1400
                                                                gazCenterFlg = True
                                                            Case Else
                                                        End Select
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' In the renewal UX4 group with more than one outdoor unit, tubes
                                ' connected to an outdoor unit get the reduced offset. The renewal
                                ' vertical shift is then 80 − 70 = 10 instead of 80.
                                If _tubingSystem.GroupKey = OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル Then
                                    If _tubingSystem.OutdoorUnits.Count > 1 AndAlso tb.IsConnectOutdoorUnit Then
                                        gazCenterFlgkNo1 = True
                                    End If

                                End If
                            End If

                            ' Non-3-way path, first creation: the length text starts at the line
                            ' midpoint and is then moved according to the flags and the line
                            ' direction.
                            If tb.SizeText Is Nothing Then
                                text = oPage.Shapes.AddText(lineHalf.X, lineHalf.Y, tubeText, ReservedLayerKeys.TubingLength)
                                ' Renewal texts use the renewal font and height. Otherwise the
                                ' defaults adopted from existing labels are used.
                                text.TextFontName = If(_tubingSystem.OperationMode = OperationModeKeys.リニューアル, renewalFontName, normalFontName)
                                text.FillColor = SpgDrawingConfig.PaperColor
                                text.TextFontHeight = If(_tubingSystem.OperationMode = OperationModeKeys.リニューアル, renewalFontHeight, normalFontHeight)
                                text.TextColor = normalFontColor

                                ' gazCenterFlg: the label is placed next to the tube vertex
                                ' nearest the indoor unit instead of at the midpoint.
                                If gazCenterFlg = True Then
                                    Dim iduout As IndoorUnit
                                    iduout = DirectCast(tb.OutItems(0), IndoorUnit)

                                    '温水などの変則サイズで機器と管の接触幅が太くなっている場合を考慮する
                                    If iduout.Shape.FunctionPoints.Count = 2 Then
                                        ' Only indoor shapes with exactly two function points are
                                        ' handled. With any other count the text stays at the
                                        ' midpoint.
                                        Dim iduoutflg As Boolean
                                        Dim point1 As SdoPoint = iduout.Shape.FunctionPoints(0).Location
                                        Dim point2 As SdoPoint = iduout.Shape.FunctionPoints(1).Location
                                        Dim idu_point As SdoPoint = New SdoPoint(0, 0)
                                        Dim ibuout_point As SdoPoint
                                        iduoutflg = False

                                        '機器とどっちがつながっているのかを調べる
                                        If tb.Shape.Vertexes.Contains(point1, True) Then
                                            ' The tube touches the unit at point1. The label goes
                                            ' to the left when point1 is the left one of the two
                                            ' points.
                                            idu_point = point1
                                            '機器の中心より点が右側にある時には左側にくるようにする
                                            iduoutflg = point1.X < point2.X
                                        ElseIf tb.Shape.Vertexes.Contains(point2, True) Then
                                            ' The tube touches the unit at point2. The label goes
                                            ' to the left when point2 is the left one.
                                            idu_point = point2
                                            '機器の中心より点が右側にある時には左側にくるようにする
                                            iduoutflg = point1.X > point2.X
                                        End If
                                        ' The anchor is the vertex next to the end at the unit:
                                        ' the second vertex, or the second-to-last when the last
                                        ' vertex is the unit's point. For a tube [A, B, C] whose
                                        ' end C touches the unit, the anchor is B.
                                        ibuout_point = tb.Shape.Vertexes.Item(1)
                                        ' If neither function point touched the tube, idu_point
                                        ' stays (0,0) and the second vertex is used.
                                        If tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1).Identical(idu_point) Then
                                            ibuout_point = tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 2)
                                        End If
                                        '機器の中心より点が右側にある時には左側にくるようにする
                                        If iduoutflg = True Then
                                            ' Left placement: 50 back in X from the anchor, pinned
                                            ' at right-bottom and right-aligned, so the text ends
                                            ' 50 before the vertex. The other case mirrors this
                                            ' with +50, left-bottom and left alignment.
                                            ibuout_point.X = ibuout_point.X - 50
                                            text.Pin = ibuout_point
                                            text.PinType = SdoShapePinTypes.RightBottom
                                            text.TextHAligin = SdoTextHAlignTypes.右揃え
                                        Else
                                            ibuout_point.X = ibuout_point.X + 50
                                            text.Pin = ibuout_point
                                            text.PinType = SdoShapePinTypes.LeftBottom
                                            text.TextHAligin = SdoTextHAlignTypes.左揃え
                                        End If
                                    End If

                                ElseIf lineDir = LineDirectionKeys.Horizontal Then
                                    ' Horizontal main tube: pinned at centre-bottom, 30 along −Y
                                    ' from the midpoint.
                                    If tb.IsMainTube Then
                                        '本管の場合
                                        text.Pin = New SdoPoint(lineHalf.X, lineHalf.Y - 30)
                                        text.PinType = SdoShapePinTypes.CenterBottom
                                    Else
                                        ' In リニューアル mode the text is moved 140 back in X before
                                        ' the +30 Y placement.
                                        If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                            lineHalf.X -= 140
                                        End If
                                        text.Pin = New SdoPoint(lineHalf.X, lineHalf.Y + 30)
                                        ' Y grows upward: a top pin 30 above the line hangs the label across it (over the branch points
                                        ' of a short tube, which RefreshBranch then takes for joints); it stands on the pin, clear of the
                                        ' line, as the label of a tube feeding an indoor unit does after its lift below.
                                        text.PinType = If(tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is IndoorUnit, SdoShapePinTypes.CenterTop, SdoShapePinTypes.CenterBottom)
                                    End If
                                ElseIf lineDir = LineDirectionKeys.Vertical Then
                                    ' Vertical line within 75 of the paper edge: the text is
                                    ' placed its own width plus 75 back in X from the line, so it
                                    ' reads to the left. The width comes from the shape just
                                    ' created, and the paper width from the tubing system's page.
                                    If lineHalf.X + 75 > _tubingSystem.SdoPage.PaperWorldSize.Width Then
                                        '配管が用紙端ギリギリにある時には管径オフセット縮める
                                        If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                            lineHalf.Y += 20
                                        End If
                                        text.Pin = New SdoPoint(lineHalf.X - text.Width - 75, lineHalf.Y)
                                    Else


                                        ' Renewal vertical labels move 80 along +Y, or only 10
                                        ' when gazCenterFlgkNo1 is set.
                                        If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                            lineHalf.Y += 80
                                            If gazCenterFlgkNo1 = True Then
                                                lineHalf.Y -= 70
                                            End If
                                        End If

                                        text.Pin = New SdoPoint(lineHalf.X + 50, lineHalf.Y)
                                    End If
                                    ' All vertical placements share the left-middle pin.
                                    text.PinType = SdoShapePinTypes.LeftMiddle
                                ElseIf (LineDegree < 45 OrElse LineDegree > 135) Then
                                    '横か縦に 傾いていない場合
                                    If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                        ' Slanted near-horizontal line: the same rule as in the
                                        ' 3-way path, 30 along +Y, RightTop below 45° and LeftTop
                                        ' above 135°.
                                        lineHalf.X -= 140
                                    End If
                                    text.Pin = New SdoPoint(lineHalf.X, lineHalf.Y + 30)
                                    If LineDegree < 45 Then
                                        text.PinType = SdoShapePinTypes.RightTop '上に移動する
                                    Else
                                        text.PinType = SdoShapePinTypes.LeftTop

                                    End If

                                Else
                                    ' Slanted near-vertical line: 50 along X and pinned left-top,
                                    ' with the same renewal Y shift as vertical lines.
                                    If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                        lineHalf.Y += 80
                                        If gazCenterFlgkNo1 = True Then
                                            lineHalf.Y -= 70
                                        End If
                                    End If

                                    text.Pin = New SdoPoint(lineHalf.X + 50, lineHalf.Y)
                                    text.PinType = SdoShapePinTypes.LeftTop
                                End If
                                ' Texts of tubes feeding an indoor unit are moved further along +Y
                                ' by the drawing debug text height, whichever placement was used
                                ' above.
                                If tb.OutItems.Count > 0 AndAlso TypeOf tb.OutItems(0) Is IndoorUnit Then
                                    text.Pin = New SdoPoint(text.Pin.X, text.Pin.Y + _root.RootRunArgs.Drawing_DebugTextBaseHeight)
                                End If

                                ' Registers the new length text with status Tube_LengthText and
                                ' stores it in tb.SizeText so later refreshes take the update
                                ' branch.
                                sizeComment = _tubingSystem.Comments.Add()
                                sizeComment.Floor = tb.Floor
                                sizeComment.Shape = text
                                sizeComment.OwnerObject = tb
                                sizeComment.Status = CommentStatusKeys.Tube_LengthText
                                text.Tag = sizeComment
                                tb.SizeText = sizeComment
                                'リニューアル時
                                If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then

                                    '冷媒の表示をパイプの左側に表示させる
                                    If gazCenterFlg = True Then
                                        ' Renewal gas and liquid lines hang off the length text.
                                        ' With font height 150 and the text pin at Y 1000: for
                                        ' gazCenterFlg, gas is at 850 and liquid at 700; for a
                                        ' horizontal branch tube, gas is at 1150 and liquid at
                                        ' 1000, on the pin; otherwise the position depends on the
                                        ' pin type.
                                        gazPos = New SdoPoint(text.Pin.X, text.Pin.Y - renewalFontHeight)
                                    ElseIf lineDir = LineDirectionKeys.Horizontal AndAlso tb.IsMainTube = False Then
                                        gazPos = New SdoPoint(text.Pin.X, text.Pin.Y + renewalFontHeight)
                                    Else
                                        ' By pin type: bottom pins put gas at 850; left-middle
                                        ' puts it at 925, half a height off; top pins put it at
                                        ' 1150. Any other pin type keeps the 850 default. Liquid
                                        ' then goes one height below gas.
                                        Dim tmpgazPos_Y As Double = text.Pin.Y - renewalFontHeight
                                        Select Case text.PinType
                                            Case SdoShapePinTypes.LeftBottom,
                                                 SdoShapePinTypes.RightBottom
                                                tmpgazPos_Y = text.Pin.Y - renewalFontHeight
                                            Case SdoShapePinTypes.LeftMiddle
                                                tmpgazPos_Y = text.Pin.Y - renewalFontHeight / 2
                                            Case SdoShapePinTypes.LeftTop,
                                                 SdoShapePinTypes.RightTop
                                                tmpgazPos_Y = text.Pin.Y + renewalFontHeight
                                            Case Else
                                        End Select
                                        gazPos = New SdoPoint(text.Pin.X, tmpgazPos_Y)
                                    End If

                                    ' Gas text: created and registered when the tube has no gas
                                    ' comment yet, otherwise moved and re-texted.
                                    If tb.GazSizeText Is Nothing Then
                                        gazText = oPage.Shapes.AddText(gazPos.X, gazPos.Y, tb.textG, ReservedLayerKeys.TubingLength)
                                        comment2 = _tubingSystem.Comments.Add()
                                        comment2.Floor = tb.Floor
                                        comment2.Shape = gazText
                                        comment2.OwnerObject = tb
                                        comment2.Status = CommentStatusKeys.Tube_RenewalGaz
                                        gazText.Tag = comment2
                                        tb.GazSizeText = comment2
                                    Else
                                        gazText = tb.GazSizeText.Shape
                                        gazText.Pin = gazPos
                                        gazText.Text = tb.textG
                                    End If

                                    ' Width, font and lock match the 3-way stacked lines.
                                    gazText.Width = text.Width
                                    gazText.TextFontName = renewalFontName
                                    gazText.TextFontHeight = renewalFontHeight
                                    gazText.TextColor = If(tb.gazNoMach, gazcolor, normalFontColor)
                                    gazText.MoveLocked = True
                                    ' Gas pin type mirrors the length text: left-middle becomes
                                    ' left-top, left-bottom and right-bottom are copied, and any
                                    ' other type is copied as is.
                                    Select Case text.PinType
                                        Case SdoShapePinTypes.LeftBottom
                                            gazText.PinType = SdoShapePinTypes.LeftBottom
                                        Case SdoShapePinTypes.LeftMiddle,
                                             SdoShapePinTypes.LeftTop
                                            gazText.PinType = SdoShapePinTypes.LeftTop
                                        Case SdoShapePinTypes.RightBottom
                                            gazText.PinType = SdoShapePinTypes.RightBottom
                                        Case Else
                                            gazText.PinType = text.PinType
                                    End Select

                                    '配管の左下，真ん中に持ってくる
                                    If gazCenterFlg = True Then
                                        ' gazCenterFlg: liquid sits two font heights below the
                                        ' length text's pin.
                                        liquidPos = New SdoPoint(text.Pin.X, text.Pin.Y - (renewalFontHeight * 2))
                                    ElseIf lineDir = LineDirectionKeys.Horizontal AndAlso tb.IsMainTube = False Then
                                        ' Horizontal branch tube: liquid sits at the length text's
                                        ' pin, with the gas line above it.
                                        liquidPos = New SdoPoint(text.Pin.X, text.Pin.Y)
                                    Else
                                        ' Other cases: liquid one font height below gas.
                                        liquidPos = New SdoPoint(gazPos.X, gazPos.Y - renewalFontHeight)
                                    End If

                                    ' The liquid text is created and registered only when the tube
                                    ' has none yet.
                                    If tb.LiquidSizeText Is Nothing Then
                                        liquidText = oPage.Shapes.AddText(liquidPos.X, liquidPos.Y, tb.textL, ReservedLayerKeys.TubingLength)
                                        comment4 = _tubingSystem.Comments.Add()
                                        comment4.Floor = tb.Floor
                                        comment4.Shape = liquidText
                                        comment4.OwnerObject = tb
                                        comment4.Status = CommentStatusKeys.Tube_RenewalLiquid
                                        liquidText.Tag = comment4
                                        tb.LiquidSizeText = comment4
                                    Else
                                        liquidText = tb.LiquidSizeText.Shape
                                        liquidText.Pin = liquidPos
                                        liquidText.Text = tb.textL
                                    End If

                                    liquidText.Width = text.Width
                                    liquidText.TextFontName = renewalFontName
                                    liquidText.TextFontHeight = renewalFontHeight
                                    liquidText.TextColor = If(tb.liqNoMach, gazcolor, normalFontColor)
                                    liquidText.MoveLocked = True
                                    ' Liquid pin type follows the same mapping as the gas pin
                                    ' type.
                                    Select Case text.PinType
                                        Case SdoShapePinTypes.LeftBottom
                                            liquidText.PinType = SdoShapePinTypes.LeftBottom
                                            Exit Select
                                        Case SdoShapePinTypes.LeftMiddle,
                                             SdoShapePinTypes.LeftTop
                                            liquidText.PinType = SdoShapePinTypes.LeftTop
                                            Exit Select
                                        Case SdoShapePinTypes.RightBottom
                                            liquidText.PinType = SdoShapePinTypes.RightBottom
                                            Exit Select
                                        Case Else
                                            liquidText.PinType = text.PinType
                                    End Select

                                End If

                            Else

                                ' Existing non-3-way length text: status, font, height, colour and
                                ' text are reapplied while its position is kept.
                                tb.SizeText.Status = CommentStatusKeys.Tube_LengthText
                                text = tb.SizeText.Shape
                                text.TextFontName = If(_tubingSystem.OperationMode = OperationModeKeys.リニューアル, renewalFontName, normalFontName)
                                text.TextFontHeight = If(_tubingSystem.OperationMode = OperationModeKeys.リニューアル, renewalFontHeight, normalFontHeight)
                                text.TextColor = normalFontColor
                                text.Text = tubeText

                                ' A zero-length tube's text gets a transparent fill, so nothing
                                ' behind it is covered. Other texts are filled with paper colour.
                                If tb.Length = 0 Then
                                    text.FillColor = Color.Transparent
                                Else
                                    text.FillColor = SpgDrawingConfig.PaperColor
                                End If

                                ' Outside リニューアル mode, unless gazCenterFlg is set,
                                ' ClearPipeSizeTexts is called with True for this tube before
                                ' continuing.
                                If _tubingSystem.OperationMode <> OperationModeKeys.リニューアル AndAlso gazCenterFlg = False Then
                                    ClearPipeSizeTexts(tb, True)
                                End If

                                ' Renewal update: gas and liquid lines are repositioned from the
                                ' length text's current pin with the same rules as on creation, so
                                ' they follow a text the user moved.
                                If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                                    'リニューアル時
                                    If gazCenterFlg = True Then
                                        ' Same gas placement cases as on creation: gazCenterFlg,
                                        ' horizontal branch tube, then by pin type.
                                        gazPos = New SdoPoint(text.Pin.X, text.Pin.Y - renewalFontHeight)
                                    ElseIf lineDir = LineDirectionKeys.Horizontal AndAlso tb.IsMainTube = False Then
                                        gazPos = New SdoPoint(text.Pin.X, text.Pin.Y + renewalFontHeight)
                                    Else
                                        Dim tmpgazPos_Y As Double = text.Pin.Y - renewalFontHeight
                                        Select Case text.PinType
                                            Case SdoShapePinTypes.LeftBottom,
                                                 SdoShapePinTypes.RightBottom
                                                tmpgazPos_Y = text.Pin.Y - renewalFontHeight
                                            Case SdoShapePinTypes.LeftMiddle
                                                tmpgazPos_Y = text.Pin.Y - renewalFontHeight / 2
                                            Case SdoShapePinTypes.LeftTop,
                                                 SdoShapePinTypes.RightTop
                                                tmpgazPos_Y = text.Pin.Y + renewalFontHeight
                                            Case Else
                                        End Select
                                        gazPos = New SdoPoint(text.Pin.X, tmpgazPos_Y)
                                    End If

                                    ' Gas comment is created when missing, otherwise reused and
                                    ' moved.
                                    If tb.GazSizeText Is Nothing Then
                                        gazText = oPage.Shapes.AddText(gazPos.X, gazPos.Y, tb.textG, ReservedLayerKeys.TubingLength)
                                        comment2 = _tubingSystem.Comments.Add()
                                        comment2.Floor = tb.Floor
                                        comment2.Shape = gazText
                                        comment2.OwnerObject = tb
                                        comment2.Status = CommentStatusKeys.Tube_RenewalGaz
                                        gazText.Tag = comment2
                                        tb.GazSizeText = comment2
                                    Else
                                        gazText = tb.GazSizeText.Shape
                                        gazText.Pin = gazPos
                                        gazText.Text = tb.textG
                                    End If

                                    gazText.Width = text.Width
                                    gazText.TextFontName = renewalFontName
                                    gazText.TextFontHeight = renewalFontHeight
                                    gazText.TextColor = If(tb.gazNoMach, gazcolor, normalFontColor)
                                    gazText.MoveLocked = True
                                    ' Here, pin types other than the three listed leave the gas
                                    ' text's current pin type unchanged.
                                    Select Case text.PinType
                                        Case SdoShapePinTypes.LeftBottom
                                            gazText.PinType = SdoShapePinTypes.LeftBottom
                                            Exit Select
                                        Case SdoShapePinTypes.LeftMiddle, SdoShapePinTypes.LeftTop
                                            gazText.PinType = SdoShapePinTypes.LeftTop
                                            Exit Select
                                        Case SdoShapePinTypes.RightBottom
                                            gazText.PinType = SdoShapePinTypes.RightBottom
                                            Exit Select
                                        Case Else
                                    End Select

                                    '配管の左下，真ん中に持ってくる
                                    If gazCenterFlg = True Then
                                        ' Liquid placement uses the same three cases as on
                                        ' creation.
                                        liquidPos = New SdoPoint(text.Pin.X, text.Pin.Y - (renewalFontHeight * 2))
                                    ElseIf lineDir = LineDirectionKeys.Horizontal AndAlso tb.IsMainTube = False Then
                                        liquidPos = New SdoPoint(text.Pin.X, text.Pin.Y)
                                    Else
                                        liquidPos = New SdoPoint(gazPos.X, gazPos.Y - renewalFontHeight)
                                    End If

                                    ' Liquid comment is created when missing, otherwise reused and
                                    ' moved.
                                    If tb.LiquidSizeText Is Nothing Then
                                        liquidText = oPage.Shapes.AddText(liquidPos.X, liquidPos.Y, tb.textL, ReservedLayerKeys.TubingLength)
                                        comment4 = _tubingSystem.Comments.Add()
                                        comment4.Floor = tb.Floor
                                        comment4.Shape = liquidText
                                        comment4.OwnerObject = tb
                                        comment4.Status = CommentStatusKeys.Tube_RenewalLiquid
                                        liquidText.Tag = comment4
                                        tb.LiquidSizeText = comment4
                                    Else
                                        liquidText = tb.LiquidSizeText.Shape
                                        liquidText.Pin = liquidPos
                                        liquidText.Text = tb.textL
                                    End If


                                    liquidText.Width = text.Width
                                    liquidText.TextFontName = renewalFontName
                                    liquidText.TextFontHeight = renewalFontHeight
                                    liquidText.TextColor = If(tb.liqNoMach, gazcolor, normalFontColor)
                                    liquidText.MoveLocked = True
                                    ' As for gas, other pin types leave the liquid text's pin type
                                    ' unchanged.
                                    Select Case text.PinType
                                        Case SdoShapePinTypes.LeftBottom
                                            liquidText.PinType = SdoShapePinTypes.LeftBottom
                                            Exit Select
                                        Case SdoShapePinTypes.LeftMiddle,
                                             SdoShapePinTypes.LeftTop
                                            liquidText.PinType = SdoShapePinTypes.LeftTop
                                            Exit Select
                                        Case SdoShapePinTypes.RightBottom
                                            liquidText.PinType = SdoShapePinTypes.RightBottom
                                            Exit Select
                                        Case Else
                                    End Select
                                End If

                            End If

                        End If

                        If _tubingSystem.OperationMode = OperationModeKeys.リニューアル Then
                            'ガス，液冷媒の塗りつぶしをしない・・・塗りつぶしてしまうと管が消えてしまう
                            gazText.FillColor = Color.Transparent
                            ' Refreshes both coloured lines after their fill change.
                            liquidText.FillColor = Color.Transparent
                            gazText.Refresh()
                            liquidText.Refresh()
                            ' The discharge line exists only in the 3-way layout and only for
                            ' 3-way tubes, hence the extra checks.
                            If IsRenewal3Way Then
                                If dischargeText IsNot Nothing Then
                                    dischargeText.FillColor = Color.Transparent
                                    dischargeText.Refresh()
                                End If
                            End If
                        End If


                        ' The length text is refreshed last, after all the property changes above.
                        text.Refresh()

                        ' RAP valve on a tube: the label is "<n>" from the valve master, or
                        ' "<n>x2" from the referenced fixed RAP valve when the master's Count is
                        ' above 1 and ReferKey1 is non-zero.
                        If tb.RAPValveShape IsNot Nothing AndAlso tb.RAPValveMaster IsNot Nothing Then
                            ' For example, a referenced item with IndexOf 1 gives "<2>x2".
                            If tb.RAPValveMaster.Count > 1 And tb.RAPValveMaster.ReferKey1 <> 0 Then
                                Dim item As FixedDataObjects.FixedRAPValve
                                item = FixedDataObjects.FixedDatas.RAPValves(tb.RAPValveMaster.ReferKey1)
                                tubeText = "<" & Convert.ToString(item.IndexOf + 1) & ">x2"
                            Else
                                tubeText = "<" & Convert.ToString(tb.RAPValveMaster.IndexOf + 1) & ">"
                            End If

                            ' Position is taken from the valve shape's pin, replacing the tube
                            ' midpoint used above.
                            lineHalf = New SdoPoint(tb.RAPValveShape.Pin.X, tb.RAPValveShape.Pin.Y)
                            ' On a vertical part of the tube the label goes 50 back in X and 20
                            ' along +Y. Otherwise it goes 250 along X and 150 along −Y. It is
                            ' pinned at its right-middle either way.
                            If _tubingSystem.IsTubeOnPointDirectionVertical(tb, tb.RAPValveShape.Pin) Then
                                lineHalf.X = lineHalf.X - 50
                                lineHalf.Y = lineHalf.Y + 20
                            Else
                                lineHalf.X = lineHalf.X + 250
                                lineHalf.Y = lineHalf.Y - 150
                            End If
                            ' Placed on the RefrigerantInformation layer, so it is rebuilt after
                            ' the wipe on every refresh.
                            text = oPage.Shapes.AddText(lineHalf.X, lineHalf.Y, tubeText, ReservedLayerKeys.RefrigerantInformation)

                            text.PinType = SdoShapePinTypes.RightMiddle
                            text.TextFontName = _root.RootRunArgs.InformationFontName
                            text.TextFontHeight = _root.RootRunArgs.DebugTextBaseHeight * 10 * ZoomRatio
                            text.TextColor = Color.DarkGreen
                            text.Refresh()
                        End If
                    End If
                Next


                '更新の場合のみ
                Dim tmeflg As Boolean
                ' tmeflg is True in リニューアル mode.
                tmeflg = _tubingSystem.OperationMode = OperationModeKeys.リニューアル
                ' After the tube texts are up to date, renewal mode refreshes the main window's
                ' diameter-judgement count from TubingSizeErrorCount and its oil and
                ' refrigerant-gas figures. The same three calls run later for the 海外版 PAC_2WAY_MS3
                ' case.
                If _root.RenewalSupported AndAlso tmeflg Then
                    _root.MainWindow.PipseDiamJudgeCountRefresh(Me._tubingSystem.TubingSizeErrorCount)
                    _root.MainWindow.AddOilsRefresh()

                    _root.MainWindow.AddFreezeGazRefresh()

                End If


                '上下分岐
                For Each udItem As UpDown In _tubingSystem.UpDowns
                    ' Up/down points get a Comment-tracked label with status Ud_Information on the
                    ' TubingLength layer.
                    If udItem.Floor IsNot Nothing AndAlso udItem.Shape IsNot Nothing Then
                        oPage = udItem.Floor.Page
                        Dim sdo As New SdoPoint(udItem.Shape.Pin)
                        ' Label point is 180 along +Y from the up/down pin.
                        sdo.Offset(0, 180)

                        ' Finds this up/down's existing label. The scan exits once it is found.
                        Dim com As Comment = Nothing
                        For Each comItem As Comment In _tubingSystem.Comments
                            If comItem.Shape IsNot Nothing Then
                                Select Case comItem.Status
                                    Case CommentStatusKeys.Ud_Information
                                        If comItem.OwnerObject Is udItem Then
                                            com = comItem
                                        End If
                                End Select
                            End If
                            If com IsNot Nothing Then
                                Exit For
                            End If
                        Next

                        ' With a reducer, the label lists the reducer and both tube sides. Without
                        ' one it shows only the height difference.
                        If udItem.HasReducer Then
                            Dim updownText As String
                            Dim oduText As String
                            Dim iduText As String
                            ' ↑ for a 立上り type and ↓ for anything else. The arrow starts the first
                            ' line.
                            updownText = If(udItem.UpDownType = UpDownTypeKeys.立上り, "↑", "↓")
                            oduText = "?"
                            iduText = "?"
                            ' The outdoor side text comes from the first incoming tube's master
                            ' and the indoor side text from the first outgoing tube's master. Each
                            ' stays "?" when missing.
                            If udItem.InItems.Count > 0 AndAlso TypeOf udItem.InItems(0) Is Tube Then
                                Dim tmptube As Tube
                                tmptube = DirectCast(udItem.InItems(0), Tube)
                                If tmptube.Master IsNot Nothing Then
                                    oduText = tmptube.Master.Text
                                End If
                            End If
                            If udItem.OutItems.Count > 0 AndAlso TypeOf udItem.OutItems(0) Is Tube Then
                                Dim tmptube As Tube
                                tmptube = DirectCast(udItem.OutItems(0), Tube)
                                If tmptube.Master IsNot Nothing Then
                                    iduText = tmptube.Master.Text
                                End If
                            End If

                            ' Three lines: arrow plus heading, then the outdoor side and its
                            ' upstream length, then the indoor side and its downstream length. In
                            ' English, for example, "To ODU - X:[3.00]".
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                updownText = updownText & "立上り・立下り内のレデューサー" & vbCrLf
                                updownText = updownText & "室外機側 - " & oduText & ":[" & udItem.UpStreamLength.ToString("0.00") & "]" & vbCrLf
                                updownText = updownText & "室内機側 - " & iduText & ":[" & udItem.DownStreamLength.ToString("0.00") & "]"
                            Else
                                updownText = updownText & "Reducer in updown segment" & vbCrLf
                                updownText = updownText & "To ODU - " & oduText & ":[" & udItem.UpStreamLength.ToString("0.00") & "]" & vbCrLf
                                updownText = updownText & "To IDU - " & iduText & ":[" & udItem.DownStreamLength.ToString("0.00") & "]"
                            End If

                            Dim updownComment As SdoTextShape = Nothing

                            ' New label: pinned at its centre-top, bold navy text on a filled
                            ' background, registered as a comment so it is updated rather than
                            ' duplicated later.
                            If com Is Nothing Then
                                updownComment = oPage.Shapes.AddText(sdo.X, sdo.Y, updownText, ReservedLayerKeys.TubingLength)
                                updownComment.PinType = SdoShapePinTypes.CenterTop
                                updownComment.TextFontName = _root.RootRunArgs.InformationFontName
                                updownComment.TextFontBold = True
                                updownComment.TextColor = Color.Navy
                                updownComment.FillDraw = True
                                ' Paper colour at alpha 220 of 255 makes the fill nearly opaque,
                                ' so the text stays readable over tube lines.
                                updownComment.FillColor = Color.FromArgb(220, oPage.EnvironmentColors.Paper)
                                com = _tubingSystem.Comments.Add()
                                com.Floor = udItem.Floor
                                com.Shape = updownComment
                                com.Status = CommentStatusKeys.Ud_Information
                                com.OwnerObject = udItem
                                updownComment.Tag = com
                            Else
                                updownComment = com.Shape
                                updownComment.Text = updownText
                                ' A kept label that overlaps the up/down shape is moved to 100
                                ' back in X and 50 past the shape's Y2 edge. This is not the point
                                ' used at creation.
                                If SdoTools.RegionAnd(udItem.Shape.GetRegion(), updownComment.GetRegion()).Length > 0 Then
                                    updownComment.Pin = New SdoPoint(udItem.Shape.Pin.X - 100, udItem.Shape.RectRegion.Y2 + 50)
                                End If
                            End If
                            ' Height is reapplied on both paths.
                            updownComment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio
                            updownComment.Refresh()

                            'レデューサーマークの表示
                            Dim pos As SdoPoint = udItem.Shape.Pin
                            ' The reducer mark is an image placed 75 along X and 75 along −Y from
                            ' the pin.
                            pos.Offset(75, -75)

                            Dim image As SdoImageShape
                            ' The image is 300 × 300 on the Information layer, so it is redrawn
                            ' every refresh and vanishes once the reducer is gone.
                            image = oPage.Shapes.AddImage(pos, _root.ImageManager.GetImage("reducer_left"), ReservedLayerKeys.Information)
                            image.PinType = SdoShapePinTypes.LeftBottom
                            image.Width = 300
                            image.Height = 300
                            image.Refresh()
                            image.ZOrder(0)

                        Else
                            ' Without a reducer, the label is just the arrow and the absolute
                            ' height difference.
                            Dim updownText As String
                            updownText = If(udItem.UpDownType = UpDownTypeKeys.立上り, "↑", "↓")
                            ' For example, an UpDownHeight of −2.5 on a 立下り gives "↓2.50m".
                            updownText += Math.Abs(udItem.UpDownHeight).ToString("0.00") + "m"

                            Dim updownComment As SdoTextShape = Nothing
                            ' Created and updated with the same rules as the reducer label. Both
                            ' share the Ud_Information status, so switching between the two cases
                            ' reuses one comment.
                            If com Is Nothing Then
                                updownComment = oPage.Shapes.AddText(sdo.X, sdo.Y, updownText, ReservedLayerKeys.TubingLength)
                                updownComment.PinType = SdoShapePinTypes.CenterTop
                                updownComment.TextFontName = _root.RootRunArgs.InformationFontName
                                updownComment.TextFontBold = True
                                updownComment.TextColor = Color.Navy
                                updownComment.FillDraw = True
                                updownComment.FillColor = Color.FromArgb(220, oPage.EnvironmentColors.Paper)
                                com = _tubingSystem.Comments.Add()
                                com.Floor = udItem.Floor
                                com.Shape = updownComment
                                com.Status = CommentStatusKeys.Ud_Information
                                com.OwnerObject = udItem
                                updownComment.Tag = com
                            Else
                                updownComment = com.Shape
                                updownComment.Text = updownText
                                If SdoTools.RegionAnd(udItem.Shape.GetRegion(), updownComment.GetRegion()).Length > 0 Then
                                    updownComment.Pin = New SdoPoint(udItem.Shape.Pin.X - 100, udItem.Shape.RectRegion.Y2 + 50)
                                End If
                            End If
                            updownComment.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio
                            updownComment.Refresh()
                        End If
                    End If
                Next

                '立上り線，立下り線の長さ
                For Each Riser As Riser In _tubingSystem.Risers
                    ' Risers get a Comment-tracked label with status Riser_Information on the
                    ' TubingLength layer.
                    If Riser.Floor IsNot Nothing AndAlso Riser.Shape IsNot Nothing Then
                        oPage = Riser.Floor.Page

                        Dim sdo As New SdoPoint(Riser.Shape.Pin)
                        ' The label point is 180 back in X and 180 along +Y from the riser pin,
                        ' pinned at its right-top.
                        sdo.Offset(-180, 180)
                        ' When the riser asks for its text to be reset, ClearRiserSizeText runs
                        ' before the comment scan, so that scan sees whatever is left afterwards.
                        ' The flag is then cleared.
                        If Riser.SizeTextResetFlg = True Then
                            ClearRiserSizeText(Riser)
                            Riser.SizeTextResetFlg = False
                        End If

                        ' Finds this riser's existing label. The scan exits once it is found.
                        Dim com As Comment = Nothing
                        For Each comItem As Comment In _tubingSystem.Comments
                            If comItem.Shape IsNot Nothing Then
                                Select Case comItem.Status
                                    Case CommentStatusKeys.Riser_Information
                                        If comItem.OwnerObject Is Riser Then
                                            com = comItem
                                        End If
                                End Select
                            End If
                            If com IsNot Nothing Then
                                Exit For
                            End If
                        Next

                        ' Name plus target floor, e.g. a name "R1" to a floor "2F" gives "R1" CRLF
                        ' "to 2F". If ConnectedFloor is Nothing, the ?. operator yields Nothing,
                        ' which & concatenates as empty, leaving "to " alone.
                        Dim keepText As String = Riser.RiserName & vbCrLf & "to " & Riser.ConnectedFloor?.FloorName
                        ' Risers in the 中間階 state show only their name.
                        If Riser.State = RiserStateKeys.中間階 Then
                            keepText = Riser.RiserName
                        End If

                        ' Reducer case: the label uses the reducer layout, and a reducer image is
                        ' added.
                        If Riser.HasReducer Then
                            ' Inside risers add a reducer heading and two lines with the upstream
                            ' tube and length and the downstream tube and length. Other risers
                            ' keep just the name lines.
                            If Riser.IsInsideRiser Then
                                Dim oduText As String = "?"
                                If Riser.InItems.Count = 1 AndAlso TypeOf Riser.InItems(0) Is Tube Then
                                    Dim tmptube As Tube
                                    tmptube = DirectCast(Riser.InItems(0), Tube)
                                    If tmptube.Master IsNot Nothing Then
                                        oduText = tmptube.Master.Text
                                    End If
                                End If

                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    keepText = keepText & vbCrLf & "縦管内のレデューサー"
                                    keepText = keepText & vbCrLf & "室外機側 - " & oduText & ":[" & Riser.UpStreamLength.ToString("0.00") & "]"
                                Else
                                    keepText = keepText & vbCrLf & "Reducer in vertical pipe"
                                    keepText = keepText & vbCrLf & "To ODU - " & oduText & ":[" & Riser.UpStreamLength.ToString("0.00") & "]"
                                End If

                                ' The indoor-side tube text is read from the first outgoing item
                                ' of the connected riser, not of this riser.
                                oduText = "?"
                                If Riser.ConnectedRiser.OutItems.Count > 0 AndAlso TypeOf Riser.ConnectedRiser.OutItems(0) Is Tube Then
                                    Dim tmptube As Tube
                                    tmptube = DirectCast(Riser.ConnectedRiser.OutItems(0), Tube)
                                    If tmptube.Master IsNot Nothing Then
                                        oduText = tmptube.Master.Text
                                    End If
                                End If
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    keepText = keepText & vbCrLf & "室内機側 - " & oduText & ":[" & Riser.DownStreamLength.ToString("0.00") & "]"
                                Else
                                    keepText = keepText & vbCrLf & "To IDU - " & oduText & ":[" & Riser.DownStreamLength.ToString("0.00") & "]"
                                End If
                            End If

                            Dim reducerInfotext As SdoTextShape = Nothing
                            ' New label with the same style as up/down labels. It is registered so
                            ' later refreshes update it in place.
                            If com Is Nothing Then
                                reducerInfotext = oPage.Shapes.AddText(sdo.X, sdo.Y, keepText, ReservedLayerKeys.TubingLength)
                                reducerInfotext.PinType = SdoShapePinTypes.RightTop
                                reducerInfotext.TextFontName = _root.RootRunArgs.InformationFontName
                                reducerInfotext.TextFontBold = True
                                reducerInfotext.TextColor = Color.Navy
                                reducerInfotext.FillDraw = True
                                reducerInfotext.FillColor = Color.FromArgb(220, oPage.EnvironmentColors.Paper)

                                com = _tubingSystem.Comments.Add()
                                com.Floor = Riser.Floor
                                com.Shape = reducerInfotext
                                com.Status = CommentStatusKeys.Riser_Information
                                com.OwnerObject = Riser
                                reducerInfotext.Tag = com
                            Else
                                reducerInfotext = com.Shape
                                reducerInfotext.Text = keepText
                                ' A kept label overlapping the riser is moved to 100 back in X and
                                ' 50 past the shape's Y2 edge.
                                If SdoTools.RegionAnd(Riser.Shape.GetRegion(), reducerInfotext.GetRegion()).Length > 0 Then
                                    reducerInfotext.Pin = New SdoPoint(Riser.Shape.Pin.X - 100, Riser.Shape.RectRegion.Y2 + 50)
                                End If
                            End If
                            reducerInfotext.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio
                            reducerInfotext.Refresh()

                            'レデューサーマークの表示
                            Dim Pon As SdoPoint = Riser.Shape.Pin
                            ' Reducer image 75 along X and 75 along −Y from the riser pin, on the
                            ' Information layer like the up/down mark.
                            Pon.Offset(75, -75)

                            Dim image As SdoImageShape
                            image = oPage.Shapes.AddImage(Pon, _root.ImageManager.GetImage("reducer_left"), ReservedLayerKeys.Information)
                            image.PinType = SdoShapePinTypes.LeftBottom
                            image.Width = 300
                            image.Height = 300
                            image.Refresh()
                            image.ZOrder(0)
                        Else
                            ' No reducer: an inside riser with a positive between-riser height
                            ' gets one extra line, "tube text:[height]", e.g. "X:[3.20]". A height
                            ' of zero or less adds nothing.
                            If Riser.IsInsideRiser Then
                                Dim jougeText As String = "?"
                                If Riser.InItems.Count = 1 AndAlso TypeOf Riser.InItems(0) Is Tube Then
                                    Dim tmptube As Tube
                                    tmptube = DirectCast(Riser.InItems(0), Tube)
                                    If tmptube.Master IsNot Nothing Then
                                        jougeText = tmptube.Master.Text
                                    End If
                                End If

                                ' Height between this riser and its counterpart, as reported by
                                ' the riser.
                                Dim betweenHeight As Double = Riser.GetBetweenRiserHeight
                                If betweenHeight > 0 Then
                                    keepText = keepText & vbCrLf & jougeText & ":[" & betweenHeight.ToString("0.00") & "]"
                                End If
                            End If

                            Dim commont As SdoTextShape = Nothing
                            ' The label is created or updated like the reducer label and shares
                            ' its status, so the riser keeps one comment in both cases.
                            If com Is Nothing Then
                                commont = oPage.Shapes.AddText(sdo.X, sdo.Y, keepText, ReservedLayerKeys.TubingLength)
                                commont.PinType = SdoShapePinTypes.RightTop
                                commont.TextFontName = _root.RootRunArgs.InformationFontName
                                commont.TextFontBold = True
                                commont.TextColor = Color.Navy
                                commont.FillDraw = True
                                commont.FillColor = Color.FromArgb(220, oPage.EnvironmentColors.Paper)
                                com = _tubingSystem.Comments.Add()
                                com.Floor = Riser.Floor
                                com.Shape = commont
                                com.Status = CommentStatusKeys.Riser_Information
                                com.OwnerObject = Riser
                                commont.Tag = com
                            Else
                                commont = com.Shape
                                commont.Text = keepText
                                If SdoTools.RegionAnd(Riser.Shape.GetRegion(), commont.GetRegion()).Length > 0 Then
                                    commont.Pin = New SdoPoint(Riser.Shape.Pin.X - 100, Riser.Shape.RectRegion.Y2 + 50)
                                End If
                            End If
                            commont.TextFontHeight = _root.RootRunArgs.Drawing_InformationTextBaseHeight * ZoomRatio
                            commont.Refresh()
                        End If

                        ' Riser height-mismatch icon at one third of the shape's width and height
                        ' from the pin. It is rebuilt on each refresh on the
                        ' RefrigerantInformation layer.
                        If Riser.HeightState = HeightStateKeys.HeightNoMatch Then
                            Dim centerPlace As SdoPoint = New SdoPoint()
                            centerPlace.X = Riser.Shape.Pin.X + Riser.Shape.Width / 3
                            centerPlace.Y = Riser.Shape.Pin.Y + Riser.Shape.Height / 3
                            Dim image As SdoImageShape
                            image = Riser.Floor.Page.Shapes.AddImage(centerPlace, New SdoSize(200, 200), Global.Lorvolin.Properties.Resources.exclamation, ReservedLayerKeys.RefrigerantInformation)
                            Dim tag As String
                            tag = _root.TextManager.GetText(TextResourceKeys.全般, 40) & "|"
                            tag += _root.TextManager.GetText(TextResourceKeys.全般, 30)

                            ' Inside risers report their first incoming tube under message text 1.
                            ' Other risers report their first outgoing tube, numbered "1", under
                            ' message text 2. Both report the riser's own height above floor
                            ' first.
                            If Riser.IsInsideRiser Then
                                If Riser.InItems.Count > 0 AndAlso TypeOf Riser.InItems(0) Is Tube Then
                                    Dim riserTube As Tube = CType(Riser.InItems(0), Tube)
                                    Dim value As String

                                    tag += vbCrLf
                                    tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 3), (Riser.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                                    value = If(riserTube.SizeText Is Nothing, "", riserTube.SizeText.Shape.Text)
                                    tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 1), (value), (riserTube.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                                End If
                            Else
                                If Riser.OutItems.Count > 0 AndAlso TypeOf Riser.OutItems(0) Is Tube Then
                                    Dim riserTube As Tube = CType(Riser.OutItems(0), Tube)
                                    Dim value As String

                                    tag += vbCrLf
                                    tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 3), (Riser.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                                    value = If(riserTube.SizeText Is Nothing, "", riserTube.SizeText.Shape.Text)
                                    tag += _root.TextManager.GetFormattedText(_root.TextManager.GetTextID(TextResourceKeys.MSG_インフォメーション, TestResourceOffsetKeys.Base, 2), ("1 " + value), (riserTube.HeightAboveFloor.ToString("0.00"))) + vbCrLf
                                End If
                            End If

                            ' The full warning text is stored in the icon's Tag.
                            image.Tag = tag
                            image.Refresh()
                        End If
                    End If
                Next


                ' In 海外版 mode with a PAC_2WAY_MS3 division, the same main window figures as in
                ' renewal mode are refreshed.
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso _tubingSystem.OutdoorUnitDivision IsNot Nothing AndAlso _tubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_2WAY_MS3 Then
                    _root.MainWindow.PipseDiamJudgeCountRefresh(Me._tubingSystem.TubingSizeErrorCount)
                    _root.MainWindow.AddOilsRefresh()

                    _root.MainWindow.AddFreezeGazRefresh()
                End If

                ' Set when a comment is removed in this step, so the index is not advanced.
                Dim flg As Boolean
                flg = False
                Dim itno As Integer
                itno = 0
                ' Orphan-comment pass: a comment whose owner is no longer in its collection,
                ' checked by Key, has its shape removed from the page and is dropped from the
                ' list.
                Do While itno <= _tubingSystem.Comments.Count - 1
                    flg = False
                    Dim cmt As Comment
                    cmt = _tubingSystem.Comments.ItemAt(itno)


                    ' Comments without an owner or floor are skipped here. Text shapes of
                    ' owner-less comments on the TubingLength and BranchInfomation layers are
                    ' dealt with by the next pass.
                    If cmt.OwnerObject IsNot Nothing AndAlso cmt.Floor IsNot Nothing Then
                        oPage = cmt.Floor.Page
                        ' Only the unit, riser, branch and up/down statuses are checked. Tube
                        ' comments are not handled in this pass.
                        Select Case cmt.Status
                            ' All three outdoor-unit statuses are validated against the outdoor
                            ' unit collection.
                            Case CommentStatusKeys.OU_Comment, CommentStatusKeys.OU_DrawingNo, CommentStatusKeys.OU_ModelNumber
                                Dim ownerOutdoor As OutdoorUnit
                                ownerOutdoor = DirectCast(cmt.OwnerObject, OutdoorUnit)
                                ' Containment is tested by Key, so an owner object that was
                                ' replaced by a new object with the same key keeps its comment.
                                If Not _tubingSystem.OutdoorUnits.Contains(ownerOutdoor.Key) Then
                                    oPage.Shapes.Remove(cmt.Shape, True)
                                    _tubingSystem.Comments.Remove(cmt)
                                    flg = True
                                End If
                            Case CommentStatusKeys.IU_Comment, CommentStatusKeys.IU_DrawingNo, CommentStatusKeys.IU_RoomName, CommentStatusKeys.IU_ModelNumber
                                Dim ownerIndoor As IndoorUnit
                                ownerIndoor = DirectCast(cmt.OwnerObject, IndoorUnit)
                                If Not _tubingSystem.IndoorUnits.Contains(ownerIndoor.Key) Then
                                    oPage.Shapes.Remove(cmt.Shape, True)
                                    _tubingSystem.Comments.Remove(cmt)
                                    flg = True
                                End If
                            Case CommentStatusKeys.SU_ModelNumber
                                Dim IceThermalStorageUnit As IceThermalStorageUnit
                                IceThermalStorageUnit = DirectCast(cmt.OwnerObject, IceThermalStorageUnit)
                                If Not _tubingSystem.IceThermalStorageUnits.Contains(IceThermalStorageUnit.Key) Then
                                    oPage.Shapes.Remove(cmt.Shape, True)
                                    _tubingSystem.Comments.Remove(cmt)
                                    flg = True
                                End If
                            Case CommentStatusKeys.Riser_Information
                                Dim Riser As Riser
                                Riser = DirectCast(cmt.OwnerObject, Riser)
                                If Not _tubingSystem.Risers.Contains(Riser.Key) Then
                                    oPage.Shapes.Remove(cmt.Shape, True)
                                    _tubingSystem.Comments.Remove(cmt)
                                    flg = True
                                End If
                            Case CommentStatusKeys.Br_Information
                                Dim Branch As Branch
                                Branch = DirectCast(cmt.OwnerObject, Branch)
                                If Not _tubingSystem.Branches.Contains(Branch.Key) Then
                                    oPage.Shapes.Remove(cmt.Shape, True)
                                    _tubingSystem.Comments.Remove(cmt)
                                    flg = True
                                End If
                            Case CommentStatusKeys.Ud_Information
                                Dim UpDown As UpDown
                                UpDown = DirectCast(cmt.OwnerObject, UpDown)
                                If Not _tubingSystem.UpDowns.Contains(UpDown.Key) Then
                                    oPage.Shapes.Remove(cmt.Shape, True)
                                    _tubingSystem.Comments.Remove(cmt)
                                    flg = True
                                End If
                        End Select
                    End If
                    ' The index only advances when nothing was removed. Removing shifts the next
                    ' comment into the current index, and advancing then would skip it.
                    If Not flg Then
                        itno = itno + 1
                    End If
                Loop

                ' Deletes text shapes on the TubingLength and BranchInfomation layers whose Tag is
                ' a Comment without an owner. After each removal the whole scan restarts, because
                ' the page's shape collection was changed while it was being enumerated.
                Do
                    flg = False
                    ' Each restart scans every floor page from the beginning, so the loop ends
                    ' only after a full scan removes nothing.
                    For Each floorItem As Floor In _tubingSystem.FloorList.Values
                        For Each sdoDrawOBJ As SdoShape In floorItem.Page.Shapes
                            ' Only text shapes are considered, so images and rectangles on these
                            ' layers are never removed here.
                            If sdoDrawOBJ.ShapeType = SdoShapeTypes.テキスト Then
                                If sdoDrawOBJ.LayerKey = ReservedLayerKeys.TubingLength _
                               OrElse sdoDrawOBJ.LayerKey = ReservedLayerKeys.BranchInfomation Then
                                    ' Texts whose Tag is not a Comment are left alone.
                                    If TypeOf sdoDrawOBJ.Tag Is Comment Then
                                        ' Only the shape is removed. The Comment entry itself is
                                        ' not taken out of the list by this pass.
                                        If DirectCast(sdoDrawOBJ.Tag, Comment).OwnerObject Is Nothing Then
                                            floorItem.Page.Shapes.Remove(sdoDrawOBJ, True)
                                            flg = True
                                        End If
                                    End If
                                End If
                            End If
                            ' Leaves the inner loop right after a removal so the changed
                            ' collection is not enumerated further.
                            If flg Then
                                Exit For
                            End If
                        Next
                        ' Leaves the floor loop as well, letting the Do loop restart the scan.
                        If flg Then
                            Exit For
                        End If
                    Next
                Loop While flg


                ' KeepUp-layer shapes tagged with a tube that no longer exists in the system are
                ' collected per floor and removed after that floor's enumeration.
                Dim delitems As New List(Of SdoShape)
                For Each floorItem As Floor In _tubingSystem.FloorList.Values
                    delitems.Clear()
                    For Each sdoDrawOBJ As SdoShape In floorItem.Page.Shapes
                        ' Only shapes on the KeepUp layer are examined.
                        If sdoDrawOBJ.LayerKey = ReservedLayerKeys.KeepUp Then
                            Dim ownerTube As Tube
                            ' TryCast leaves ownerTube Nothing for any other tag, and those shapes
                            ' are kept.
                            ownerTube = TryCast(sdoDrawOBJ.Tag, Tube)
                            If ownerTube IsNot Nothing Then
                                ' As in the comment pass, the tube's presence is checked by Key.
                                If Not _tubingSystem.Tubes.Contains(ownerTube.Key) Then
                                    delitems.Add(sdoDrawOBJ)
                                End If
                            End If
                        End If
                    Next
                    ' Removal happens after enumerating the page's shapes, so the collection is
                    ' not changed while it is being walked.
                    For Each delitem As SdoShape In delitems
                        floorItem.Page.Shapes.Remove(delitem, True)
                    Next
                Next

            End If
        End Sub

    End Class

End Namespace
