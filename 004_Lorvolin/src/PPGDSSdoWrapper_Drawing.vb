' Sets up drawing pages and line shapes for the tubing and wiring input modes, and tidies line
' shapes after an edit, working on the page, system and input mode inherited from PPGDSSdoWrapper.
' CollectPolygonShapes is the main routine. It first splits refrigerant polylines at valve pins.
' It then repeatedly splits polylines at endpoints lying on other polylines and joins pairs that
' meet end to end. Last, it drops repeated and axis-collinear vertices. CombineSdoPolyline does
' the joining: it rebuilds the first shape's vertices, merges Tube data, then calls
' RemoveLineWithConnectedObjects on the second shape before deleting it, so its model object and
' texts leave the active system. Undo entries go to one buffer chosen at the start, unless
' undoCancel is set.
Option Strict Off
Option Explicit On

Imports C1.Win.C1Command
Imports System.Drawing
Imports Lorvolin.SystemSetting
Imports System.Collections.Generic
Imports Lorvolin.FromToValue
Imports System.Linq
Imports Lorvolin.DocumentObjects
Imports Lorvolin.SDO_Relation

Partial Public Class PPGDSSdoWrapper_Drawing : Inherits PPGDSSdoWrapper

    ''' <summary>
    ''' Backing field for ShowSizeUpMessage, False until set; in this file only the property reads
    ''' or writes it.
    ''' </summary>
    Protected _showSizeUpMessage As Boolean = False

    Public Sub New(ByVal root As Root)
        MyBase.New(root)
    End Sub

#Region " Initialize SdoPage, SdoShape "

    ''' <summary>
    ''' Sets a landscape A4 page at scale 100 with the paper hidden and the origin shown. Colours
    ''' are assigned before RefreshEnvironmentColors so the refresh picks them up.
    ''' OnPaperInfoChanged then announces the paper change before the layers are built.
    ''' </summary>
    Public Overrides Sub InitializeSdoPage(ByVal sdoPage As Belnedex.DrawingObjects.SdoPage)
        sdoPage.PaperOrientation = Belnedex.DrawingObjects.SdoPaperOrientations.Landscape
        sdoPage.PaperKey = Belnedex.DrawingObjects.SdoPaperKeys.A4
        sdoPage.PaperScale = 100.0
        sdoPage.PaperVisible = False
        sdoPage.OriginVisible = True

        sdoPage.EnvironmentColors.Background = Color.White
        sdoPage.EnvironmentColors.PaperBorder = Color.Empty
        ' The paper takes the background colour (white) and the border is Color.Empty, so the
        ' paper area cannot be told apart from the background.
        sdoPage.EnvironmentColors.Paper = sdoPage.EnvironmentColors.Background
        sdoPage.RefreshEnvironmentColors()

        sdoPage.OnPaperInfoChanged(EventArgs.Empty)
        InitializeLayers(sdoPage)
    End Sub

#End Region

#Region " Initialize SdoPage, SdoShape "

    ''' <summary>
    ''' Overridden with an empty body, so a call to RefreshDrawArea on this wrapper does nothing for
    ''' any page argument, including Nothing.
    ''' </summary>
    Public Overrides Sub RefreshDrawArea(Optional ByVal page As Belnedex.DrawingObjects.SdoPage = Nothing)
    End Sub

    Public Property ShowSizeUpMessage() As Boolean
        Get
            Return _showSizeUpMessage
        End Get
        Set(ByVal Value As Boolean)
            _showSizeUpMessage = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Empty override: pages set up through this wrapper get no background initialisation.
    ''' </summary>
    Protected Overrides Sub InitializeSdoPageBackGround(ByVal page As Belnedex.DrawingObjects.SdoPage)
        'DWG取り込み時は未処理とする
    End Sub

    ''' <summary>
    ''' Resolves the input mode first: None means use the wrapper's current _inputMode.
    ''' LinePrintWidth items are cleared in every mode, but layer, style, width and colour are set
    ''' only for 冷媒配管 and 冷媒配管_フリー; other modes keep their previous values. optionData 0 picks the
    ''' 2way colour and any other value, e.g. 1 or -1, picks the 3way colour. The shape is refreshed
    ''' at the end in every case.
    ''' </summary>
    Public Overrides Sub InitializeSpgSdoPolylineShape(ByVal shape As Belnedex.DrawingObjects.SdoShape,
                                  Optional ByVal inputMode As PpgGlobalModule.InputModeTypes = PpgGlobalModule.InputModeTypes.None,
                                  Optional ByVal optionData As Integer = 0)
        'レイヤの設定
        Dim polyline As Belnedex.DrawingObjects.SdoPolylineShape = shape
        If inputMode = PpgGlobalModule.InputModeTypes.None Then
            inputMode = _inputMode
        End If
        'ポリライン共通設定
        shape.LinePrintWidth.Items.Clear()

        Select Case inputMode
            Case PpgGlobalModule.InputModeTypes.冷媒配管, PpgGlobalModule.InputModeTypes.冷媒配管_フリー
                shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing
                shape.LineStyle = Drawing2D.DashStyle.Solid
                shape.LineWidth = 100.0
                If optionData = 0 Then
                    shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                Else
                    shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way
                End If
                shape.VertexCornerType = Belnedex.DrawingObjects.SdoVertexCornerTypes.なし
        End Select
        shape.Refresh()
    End Sub

    ''' <summary>
    ''' Same mode fallback and colour rule as the polyline version. Here, though, the refrigerant
    ''' line gets 角 corners with radius 100 instead of なし.
    ''' </summary>
    Public Overrides Sub InitializeSpgSdoLineShape(ByVal shape As Belnedex.DrawingObjects.SdoShape,
                                Optional ByVal inputMode As PpgGlobalModule.InputModeTypes = PpgGlobalModule.InputModeTypes.None,
                                Optional ByVal optionData As Integer = 0)
        'レイヤの設定
        Dim polyline As Belnedex.DrawingObjects.SdoLineShape = shape
        If inputMode = PpgGlobalModule.InputModeTypes.None Then
            inputMode = _inputMode
        End If
        'ポリライン共通設定
        shape.LinePrintWidth.Items.Clear()

        Select Case inputMode
            Case PpgGlobalModule.InputModeTypes.冷媒配管, PpgGlobalModule.InputModeTypes.冷媒配管_フリー
                shape.LayerKey = PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing
                shape.LineStyle = Drawing2D.DashStyle.Solid
                shape.LineWidth = 100.0
                If optionData = 0 Then
                    shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_2way
                Else
                    shape.LineColor = PpgGlobalModule.SpgDrawingConfig.RefrigerantTube_3way
                End If
                shape.VertexCornerRadius = 100.0
                shape.VertexCornerType = Belnedex.DrawingObjects.SdoVertexCornerTypes.角
        End Select

    End Sub
    ''' <summary>
    ''' Deletes text shapes on the TubingLength layer whose Tag is a Comment with no OwnerObject.
    ''' Matches are collected first and removed in a second loop, so the Shapes collection is not
    ''' changed while the For Each runs over it. Removal affects only the active page's shapes.
    ''' </summary>
    Public Sub CleanGarbageTubeLengthComment()
        Dim shapeList As New List(Of Belnedex.DrawingObjects.SdoShape)
        For Each sdoShape As Belnedex.DrawingObjects.SdoShape In _sdoActivePage.Shapes
            If sdoShape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.テキスト AndAlso sdoShape.LayerKey = PpgGlobalModule.ReservedLayerKeys.TubingLength AndAlso TypeOf sdoShape.Tag Is Comment Then
                If CType(sdoShape.Tag, Comment).OwnerObject Is Nothing Then
                    shapeList.Add(sdoShape)
                End If
            End If
        Next
        For i As Integer = 0 To shapeList.Count - 1
            _sdoActivePage.Shapes.Remove(shapeList(i), True)
        Next

    End Sub

    ''' <summary>
    ''' Appends, without clearing, the points that the cross-removal step in CollectPolygonShapes
    ''' must not split or join at. An image shape contributes its Pin, or its TopMost shape's Pin
    ''' when its ParentShapeKey is not -1 and that parent key is in the same collection. A group
    ''' shape contributes the location of each LocationPoint function point. Contains checks keep
    ''' each point only once.
    ''' </summary>
    Private Sub GetUnitShapeFunctionPointList(ByVal shapes As Belnedex.DrawingObjects.SdoShapeCollection,
                                           ByVal list As List(Of Belnedex.DrawingObjects.SdoPoint))
        For Each sdoShape As Belnedex.DrawingObjects.SdoShape In shapes
            Select Case sdoShape.ShapeType
                Case Belnedex.DrawingObjects.SdoShapeTypes.イメージ
                    Dim buffer As Belnedex.DrawingObjects.SdoShape = sdoShape
                    If sdoShape.ParentShapeKey <> -1 AndAlso shapes.Contains(sdoShape.ParentShapeKey) Then
                        buffer = sdoShape.TopMost()
                    End If
                    If buffer IsNot Nothing AndAlso Not list.Contains((buffer.Pin)) Then
                        list.Add(buffer.Pin)
                    End If
                Case Belnedex.DrawingObjects.SdoShapeTypes.グループ
                    For Each subShape As Belnedex.DrawingObjects.SdoFunctionPoint In sdoShape.FunctionPoints
                        If subShape.Type = Belnedex.DrawingObjects.SdoFunctionPointTypes.LocationPoint AndAlso _
                            subShape.Type = Belnedex.DrawingObjects.SdoFunctionPointTypes.LocationPoint AndAlso _
                            Not list.Contains(subShape.Location) Then
                            list.Add(subShape.Location)
                        End If
                    Next
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Runs three phases on the given shapes: valve splits (refrigerant modes only), split and join
    ''' at endpoints until stable, then vertex cleanup. Each split or join restarts its scan from
    ''' the beginning, because the shapes collection has changed underneath the For Each.
    ''' </summary>
    Public Overrides Sub CollectPolygonShapes(shapes As Belnedex.DrawingObjects.SdoShapeCollection, layerKey As PpgGlobalModule.ReservedLayerKeys,
                                     Optional undoBuffer As Belnedex.DrawingObjects.SdoUndoBuffer = Nothing, Optional Floor As Lorvolin.DocumentObjects.Floor = Nothing, Optional undoCancel As Boolean = False)
        Dim undo As Belnedex.DrawingObjects.SdoUndoBuffer = Nothing
        ' Uses the caller's undo buffer, else the active one of the shapes' page, else a new one. From here on, undo
        ' is never Nothing.
        If undoBuffer IsNot Nothing Then
            undo = undoBuffer
        Else
            undo = shapes.Page.UndoBuffers.ActiveItem
        End If
        If undo Is Nothing Then
            undo = shapes.Page.UndoBuffers.Add()
        End If

        Dim recursiveFlag As Boolean = False
        ' CheckFloor is used only to decide which valves, reducers, UpDowns and kits count as
        ' present at a join point; it defaults to the active floor.
        Dim CheckFloor As Lorvolin.DocumentObjects.Floor = Floor
        If CheckFloor Is Nothing Then
            CheckFloor = _activeSystem.ActiveFloor
        End If
        Dim LineList As New List(Of Belnedex.DrawingObjects.SdoPoint)                  '配管作成時はユニットセルの点は無視する

        GetUnitShapeFunctionPointList(shapes, LineList)                             '[UpDown,CitySupply,OutdoorCenter,電磁弁,安全ｼｬｯﾄｵﾌﾊﾞﾙﾌﾞ無視リスト]ユニットシェイプのピンポイント（キャビネットシェイプの点含む)は無視の配管作成時ユニットの点は無視するため。

        ' Phase one: for each Accessories group whose object type is 電磁弁 or 安全しゃ断弁キット, the first
        ' RefrigerantTubing polyline for which PointOnSdoPolyline returns a non-negative value
        ' with flg left False is split at the valve pin. betweenFlg is True only for 安全しゃ断弁キット.
        If _inputMode = PpgGlobalModule.InputModeTypes.冷媒配管 OrElse _inputMode = PpgGlobalModule.InputModeTypes.冷媒配管_フリー Then
            Do
                recursiveFlag = False
                Dim removeTubeShapeList As New List(Of Belnedex.DrawingObjects.SdoShape)
                For Each sdoShape As Belnedex.DrawingObjects.SdoShape In shapes
                    If sdoShape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.グループ AndAlso sdoShape.LayerKey = PpgGlobalModule.ReservedLayerKeys.Accessories Then
                        Dim valveType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(sdoShape.Tag)
                        If valveType = PpgGlobalModule.ObjectTypeKeys.電磁弁 OrElse valveType = PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット Then
                            Dim valvePin As Belnedex.DrawingObjects.SdoPoint = sdoShape.Pin
                            For Each targetShape As Belnedex.DrawingObjects.SdoShape In shapes
                                If targetShape.ShapeType = Belnedex.DrawingObjects.SdoShapeTypes.ポリライン AndAlso targetShape.LayerKey = PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing Then
                                    Dim flg As Boolean = False
                                    ' Polylines with fewer than two vertices cannot be tested
                                    ' against the pin. They are queued once and removed after the
                                    ' scan.
                                    If targetShape.Vertexes.Count < 2 Then
                                        If Not removeTubeShapeList.Contains(targetShape) Then
                                            removeTubeShapeList.Add(targetShape)
                                        End If
                                    Else
                                        If PointOnSdoPolyline(valvePin, targetShape, flg) >= 0 AndAlso Not flg Then
                                            Dim betweenFlg As Boolean = (valveType = PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット)
                                            recursiveFlag = SplitSdoPolyline(shapes, targetShape, valvePin, undo, undoCancel, betweenFlg)
                                            ' Stops the search for this valve after the first
                                            ' matching polyline, whether or not the split
                                            ' succeeded; recursiveFlag carries SplitSdoPolyline's
                                            ' result.
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                    ' A successful split ends the scan, and the Do loop starts a fresh pass over
                    ' the changed collection.
                    If recursiveFlag Then Exit For
                Next
                Dim sdoShp As Belnedex.DrawingObjects.SdoShape
                ' Queued short polylines leave both the system's Tubes and the active page on
                ' every pass, including a pass that is about to restart.
                For Each sdoShp In removeTubeShapeList
                    _activeSystem.Tubes.Remove(sdoShp.Tag)
                    _sdoActivePage.Shapes.Remove(sdoShp, True)
                Next
            Loop While (recursiveFlag)
        End If

        '＋字消し
        Do
            ' Phase two: each polyline or 直角ポリライン on layerKey is checked at its first vertex (i =
            ' 0) and last vertex (i = 1) against every other polyline on the same layer.
            recursiveFlag = False
            For Each sdoShape As Belnedex.DrawingObjects.SdoShape In shapes
                If sdoShape.LayerKey = layerKey Then
                    Select Case sdoShape.ShapeType
                        Case Belnedex.DrawingObjects.SdoShapeTypes.ポリライン,
                             Belnedex.DrawingObjects.SdoShapeTypes.直角ポリライン
                            For i As Integer = 0 To 1
                                Dim targetShape As Belnedex.DrawingObjects.SdoShape = Nothing    '共通点を持つShape
                                Dim linkedPointCount As Integer = 0
                                Dim linkFlg As Boolean = False
                                ' Reads vertex 0 and vertex Count - 1, so each shape checked needs
                                ' at least one vertex.
                                Dim linkPoint As Belnedex.DrawingObjects.SdoPoint = If(i = 0,
                                                                                 sdoShape.Vertexes.Item(0),
                                                                                 sdoShape.Vertexes.Item(sdoShape.Vertexes.Count - 1))
                                For Each sdoShape3rd As Belnedex.DrawingObjects.SdoShape In shapes
                                    If sdoShape3rd IsNot sdoShape AndAlso sdoShape3rd.LayerKey = layerKey Then
                                        Select Case sdoShape3rd.ShapeType
                                            Case Belnedex.DrawingObjects.SdoShapeTypes.ポリライン,
                                                 Belnedex.DrawingObjects.SdoShapeTypes.直角ポリライン
                                                'ユニットの図形リストに含まれない点を渡された場合のみ結合処理を行う
                                                'a = ユニット内の配管同士の結合
                                                'b = mdlEditLine.コンバイン:結合点がユニット内の配管かつ，配管分割後の点が他の配管を跨ぐ場合の結合
                                                'c = 冷媒配管，操作配線，電源配線の結合
                                                If Not LineList.Contains(linkPoint) Then
                                                    If PointOnSdoPolyline(linkPoint, sdoShape3rd, linkFlg) >= 0 Then
                                                        ' When linkFlg stays False and the split succeeds,
                                                        ' the Tube on the split shape loses its valve and
                                                        ' kit connections and its size-up index. Its Floor
                                                        ' is taken from sdoShape, the line whose endpoint
                                                        ' caused the split, not from the line that was
                                                        ' split.
                                                        If Not linkFlg AndAlso SplitSdoPolyline(shapes, sdoShape3rd, linkPoint, undo, undoCancel) Then
                                                            If TypeOf sdoShape3rd.Tag Is Tube Then
                                                                With CType(sdoShape3rd.Tag, Tube)
                                                                    .RAPValveConnected = False
                                                                    .BallValveConnected = False
                                                                    .EEEValveConnected = False
                                                                    .SizeUpIndex = 0
                                                                    .CleanlessPipingKitConnected = False
                                                                    .Floor = GetTubeInstalledFloor(sdoShape)
                                                                End With
                                                            End If
                                                            recursiveFlag = True
                                                            Exit For
                                                        ElseIf linkPoint.Identical(sdoShape3rd.Vertexes.Item(0)) _
                                                            Or linkPoint.Identical(sdoShape3rd.Vertexes.Item(sdoShape3rd.Vertexes.Count - 1)) Then
                                                            linkedPointCount += 1
                                                            targetShape = sdoShape3rd
                                                        End If
                                                    End If
                                                End If
                                        End Select
                                    End If
                                Next
                                If recursiveFlag Then Exit For
                                ' A join is tried only when exactly one other line ends at this
                                ' point. For example, three tubes ending at one point give a count
                                ' of 2 and are left as a junction.
                                If linkedPointCount = 1 Then
                                    '点が一致する最も前面にあるIzumi.DrawingObjects.SdoShapeを操作対象とする
                                    If _inputMode = PpgGlobalModule.InputModeTypes.冷媒配管 OrElse _inputMode = PpgGlobalModule.InputModeTypes.冷媒配管_フリー Then
                                        '2013/03/03 シェイプを跨っている＋字を消す処理において、ソレノイドとシェイプの点が一致する場合、
                                        '結合処理をスルーする。
                                        Dim isContainValve As Boolean = False
                                        For Each valve As SolenoidValve In _activeSystem.SolenoidValves
                                            If valve.Floor Is CheckFloor AndAlso PpgGlobalModule.EqualPoint(valve.Shape.Pin, linkPoint) Then
                                                isContainValve = True
                                                Exit For
                                            End If
                                        Next
                                        If isContainValve = False Then
                                            '減径器とシェイプの点が一致する場合、結合処理をスルーする。（フロアターミナル:該当フロア）
                                            For Each reducerItem As Reducer In _activeSystem.Reducers
                                                If reducerItem.Floor Is CheckFloor AndAlso PpgGlobalModule.EqualPoint(reducerItem.Shape.Pin, linkPoint) Then
                                                    isContainValve = True
                                                    Exit For
                                                End If
                                            Next
                                            If isContainValve = False Then
                                                '上下分岐とシェイプの点が一致する場合、結合処理をスルーする。（上下分岐）
                                                For Each upDownItem As UpDown In _activeSystem.UpDowns
                                                    If upDownItem.Floor Is CheckFloor AndAlso EqualPoint(upDownItem.Shape.Pin, linkPoint) Then
                                                        isContainValve = True
                                                        Exit For
                                                    End If
                                                Next

                                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 _
                                                    AndAlso isContainValve = False Then
                                                    '安全ｼｬｯﾄｵﾌﾊﾞﾙﾌﾞキットとシェイプの点が一致する場合、結合処理をスルーする。
                                                    For Each skit As SafetyShutoffValveKit In _activeSystem.SafetyShutoffValveKits
                                                        If skit.Floor Is CheckFloor AndAlso PpgGlobalModule.EqualPoint(skit.Shape.Pin, linkPoint) Then
                                                            isContainValve = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If

                                        ' Continue For resumes the innermost For, the i loop, so
                                        ' the other endpoint of sdoShape is still examined.
                                        If isContainValve Then Continue For
                                        If CombineSdoPolyline(shapes, sdoShape, targetShape, undo, undoCancel) Then
                                            recursiveFlag = True
                                            Exit For
                                        End If
                                    ElseIf _inputMode = PpgGlobalModule.InputModeTypes.操作配線 Then
                                        ' In 操作配線 mode a join needs the end segment of both lines
                                        ' at the shared point to be vertical or horizontal. For
                                        ' example, a segment from (0,0) to (10,5) has neither X
                                        ' nor Y equal, so flg becomes False and no join is made.
                                        Dim flg As Boolean = True
                                        Dim linkLine As New List(Of Belnedex.DrawingObjects.SdoShape)
                                        linkLine.Add(sdoShape)
                                        linkLine.Add(targetShape)
                                        For Each newSdoLine As Belnedex.DrawingObjects.SdoShape In linkLine
                                            ' The segment tested is the first one when linkPoint
                                            ' is the line's vertex 0, otherwise the last one.
                                            ' Either way the line needs at least two vertices.
                                            If linkPoint.Identical(newSdoLine.Vertexes.Item(0)) Then
                                                If Not (newSdoLine.Vertexes.Item(0).X = newSdoLine.Vertexes.Item(1).X) And Not (newSdoLine.Vertexes.Item(0).Y = newSdoLine.Vertexes.Item(1).Y) Then
                                                    flg = False
                                                    Exit For
                                                End If
                                            Else
                                                If Not (newSdoLine.Vertexes.Item(newSdoLine.Vertexes.Count - 1).X = newSdoLine.Vertexes.Item(newSdoLine.Vertexes.Count - 2).X) And Not (newSdoLine.Vertexes.Item(newSdoLine.Vertexes.Count - 1).Y = newSdoLine.Vertexes.Item(newSdoLine.Vertexes.Count - 2).Y) Then
                                                    flg = False
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If flg AndAlso CombineSdoPolyline(shapes, sdoShape, targetShape, undo, undoCancel) Then
                                            recursiveFlag = True
                                            Exit For
                                        End If
                                    ElseIf _inputMode = PpgGlobalModule.InputModeTypes.電源配線 Then
                                        ' In 電源配線 mode the single partner is joined with no
                                        ' further checks. In any other mode nothing is joined.
                                        If CombineSdoPolyline(shapes, sdoShape, targetShape, undo, undoCancel) Then
                                            recursiveFlag = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            ' After any split or join the whole scan restarts, because the
                            ' collection and vertex lists it was reading have changed.
                            If recursiveFlag Then Exit For
                    End Select
                End If
            Next
        Loop While (recursiveFlag)

        '＝字消し
        For Each sdoShape As Belnedex.DrawingObjects.SdoShape In shapes
            ' Phase three walks each polyline on layerKey from index 1. Vertex i is removed if it
            ' equals vertex i - 1, or if it has a successor and i - 1, i, i + 1 share X or share
            ' Y. After a removal i is not advanced, so the vertex that moved into slot i is tested
            ' again.
            If sdoShape.LayerKey = layerKey Then
                Select Case sdoShape.ShapeType
                    Case Belnedex.DrawingObjects.SdoShapeTypes.ポリライン,
                         Belnedex.DrawingObjects.SdoShapeTypes.直角ポリライン
                        Dim i As Integer = 1
                        ' Example: (0,0),(5,0),(10,0),(10,5). At i = 1 the Y values 0,0,0 match,
                        ' so (5,0) is removed. At i = 1 again, (0,0),(10,0),(10,5) share neither X
                        ' nor Y, so i becomes 2. At i = 2 there is no successor, so i becomes 3
                        ' and the loop ends.
                        Do While i <= (sdoShape.Vertexes.Count - 1)
                            If i <= (sdoShape.Vertexes.Count - 1) AndAlso
                                sdoShape.Vertexes.Item(i).Equals(sdoShape.Vertexes.Item(i - 1)) Then
                                ' Each removed vertex records its own Edit undo entry before the
                                ' change, unless undoCancel is set. The Tube is then flagged so
                                ' its size text is reset.
                                If Not undoCancel Then undo.AddShape(Belnedex.DrawingObjects.SdoUndoActionTypes.Edit, sdoShape.Key)
                                sdoShape.Vertexes.Remove(i)
                                sdoShape.Refresh()
                                If TypeOf sdoShape.Tag Is Tube Then
                                    CType(sdoShape.Tag, Tube).SizeTextResetFlg = True
                                End If
                                recursiveFlag = True
                            ElseIf i + 1 <= (sdoShape.Vertexes.Count - 1) AndAlso
                                ((sdoShape.Vertexes.Item(i - 1).X = sdoShape.Vertexes.Item(i).X) And (sdoShape.Vertexes.Item(i).X = sdoShape.Vertexes.Item(i + 1).X) _
                                    Or (sdoShape.Vertexes.Item(i - 1).Y = sdoShape.Vertexes.Item(i).Y) And (sdoShape.Vertexes.Item(i).Y = sdoShape.Vertexes.Item(i + 1).Y)) Then
                                If Not undoCancel Then undo.AddShape(Belnedex.DrawingObjects.SdoUndoActionTypes.Edit, sdoShape.Key)
                                sdoShape.Vertexes.Remove(i)
                                sdoShape.Refresh()
                                If TypeOf sdoShape.Tag Is Tube Then
                                    CType(sdoShape.Tag, Tube).SizeTextResetFlg = True
                                End If
                                recursiveFlag = True
                            Else
                                i += 1
                            End If
                        Loop
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Joins shape2 onto shape1 at a shared endpoint and returns False with no changes when no
    ''' endpoint of shape1 is identical to an endpoint of shape2. shape1 is reordered so the shared
    ''' point comes last, then shape2's remaining vertices are appended from the shared end outward.
    ''' Example: shape1 (0,0)-(5,0) and shape2 (0,5)-(0,0). The shared point (0,0) is shape1's first
    ''' vertex, so shape1 becomes (5,0),(0,0); (0,5) is then added from shape2, giving
    ''' (5,0),(0,0),(0,5).
    ''' </summary>
    Public Overrides Function CombineSdoPolyline(shapes As Belnedex.DrawingObjects.SdoShapeCollection, shape1 As Belnedex.DrawingObjects.SdoShape, shape2 As Belnedex.DrawingObjects.SdoShape, undo As Belnedex.DrawingObjects.SdoUndoBuffer, Optional undoCancel As Boolean = False) As Boolean
        Dim aftList As New Belnedex.DrawingObjects.SdoPointCollection(shape1.Vertexes)       '結合後の全点リスト
        Dim begin1 As Integer
        Dim end1 As Integer
        Dim step1 As Integer = 1
        ' If shape1's last vertex is shared, the order is kept. Otherwise, if its first vertex is
        ' shared, the vertices are written back in reverse.
        If (aftList.Item(aftList.Count - 1).Identical(shape2.Vertexes.Item(0)) _
                Or aftList.Item(aftList.Count - 1).Identical(shape2.Vertexes.Item(shape2.Vertexes.Count - 1))) Then
            begin1 = 0
            end1 = aftList.Count - 1
            step1 = 1
        ElseIf (aftList.Item(0).Identical(shape2.Vertexes.Item(0)) _
                Or aftList.Item(0).Identical(shape2.Vertexes.Item(shape2.Vertexes.Count - 1))) Then
            begin1 = aftList.Count - 1
            end1 = 0
            step1 = -1
        Else
            Return False
        End If
        If Not undoCancel Then undo.AddShape(Belnedex.DrawingObjects.SdoUndoActionTypes.Edit, shape1.Key)
        shape1.Vertexes.Clear()
        For i As Integer = begin1 To end1 Step step1
            shape1.Vertexes.Add(aftList.Item(i))
        Next
        Dim begin2 As Integer
        Dim end2 As Integer
        ' When shape2 starts at a shared point it is read forward from index 1; otherwise it is
        ' read backward from Count - 2. Either way the shared vertex is not added twice. step1 is
        ' reused for this second loop.
        If (shape2.Vertexes.Item(0).Identical(aftList.Item(0))) Or (shape2.Vertexes.Item(0).Identical(aftList.Item(aftList.Count - 1))) Then
            begin2 = 1
            end2 = shape2.Vertexes.Count - 1
            step1 = 1
        Else
            begin2 = shape2.Vertexes.Count - 2
            end2 = 0
            step1 = -1
        End If
        For i As Integer = begin2 To end2 Step step1
            shape1.Vertexes.Add(shape2.Vertexes.Item(i))
        Next
        shape1.Refresh()

        If TypeOf shape1.Tag Is Tube Then
            CType(shape1.Tag, Tube).SizeTextResetFlg = True
        End If

        ' Only when both shapes carry a Tube are lengths summed into the first Tube and its
        ' size-up state reconciled.
        If TypeOf shape1.Tag Is Tube AndAlso TypeOf shape2.Tag Is Tube Then
            '２本の配管が結合された場合、配管長を結合
            Dim shapeTube1 As Tube = CType(shape1.Tag, Tube)
            Dim shapeTube2 As Tube = CType(shape2.Tag, Tube)


            shapeTube1.Length += shapeTube2.Length
            ' If tube1 was sized up by DeltaL and tube2 by Main50, tube1 keeps tube2's length as
            ' SizeUpedByMain50Length and is marked DoubleAddReducer. If tube1 was sized up by
            ' DeltaL but tube2 was not sized up by Main50, nothing more changes here.
            If shapeTube1.SizeUpedByDeltaL = True Then
                If shapeTube2.SizeUpedByMain50 = True Then
                    shapeTube1.SizeUpedByMain50Length = shapeTube2.Length
                    shapeTube1.DoubleAddReducer = True
                    If _activeSystem.Connection.GetTubeConnectObject(shapeTube2, InOutKeys.下流) = ObjectTypeKeys.分岐菅 Then
                    End If
                End If


            ElseIf shapeTube1.SizeUpedByMain50 = True OrElse shapeTube2.SizeUpedByMain50 = True Then
                ' If either tube was sized up by Main50 and tube1 was not sized up by DeltaL,
                ' Main50Swap records tube2's flag. When neither case applies, both size-up indexes
                ' return to 0.
                shapeTube1.Main50Swap = shapeTube2.SizeUpedByMain50
            Else
                shapeTube1.SizeUpIndex = 0
                shapeTube2.SizeUpIndex = 0
            End If
            shapeTube1.SizeTextResetFlg = True
            shapeTube1.RefreshLength()
        End If

        ' The Delete undo entry is recorded before anything is removed. The model-side cleanup
        ' then runs while shape2 is still in the collection, and only afterwards is the shape
        ' deleted.
        If Not undoCancel Then undo.AddShape(Belnedex.DrawingObjects.SdoUndoActionTypes.Delete, shape2.Key)
        RemoveLineWithConnectedObjects(shape2)
        shapes.Remove(shape2, True)
        Return True
    End Function

    ''' <summary>
    ''' Removes the model object behind a line shape from the active system, choosing by the object
    ''' type of its Tag; a shape without a Tag is ignored. Each removal is guarded by a Contains
    ''' check, so a second call for the same shape removes nothing further.
    ''' </summary>
    Public Overrides Sub RemoveLineWithConnectedObjects(ByVal shape As Belnedex.DrawingObjects.SdoShape)
        If shape.Tag Is Nothing Then Return
        Select Case PpgGlobalModule.GetObjectType(shape.Tag)
            Case PpgGlobalModule.ObjectTypeKeys.配管
                ' A tube also takes with it its size, gas size, liquid size and discharge texts:
                ' each is removed from its own floor's page and from the system's Comments.
                Dim targetTube As Tube = shape.Tag
                If _activeSystem.Tubes.Contains(targetTube.Key) Then _activeSystem.Tubes.Remove(targetTube.Key)

                '異なるオブジェクトから呼び出されているため
                '「tubeをリスト内から探知し、（tubeコセクションに含まれているか）存在したら処理を複数回実行する」を回避する。
                If targetTube.SizeText IsNot Nothing Then
                    If _activeSystem.Comments.Contains(targetTube.SizeText.Key) Then
                        ' Text shapes are removed from the page of the tube's own Floor, which is
                        ' not necessarily the active page.
                        If targetTube.Floor.Page.Shapes.Contains(targetTube.SizeText.Shape) Then targetTube.Floor.Page.Shapes.Remove(targetTube.SizeText.Shape, True)
                        _activeSystem.Comments.Remove(targetTube.SizeText.Key)
                    End If
                End If
                If targetTube.GazSizeText IsNot Nothing Then
                    If _activeSystem.Comments.Contains(targetTube.GazSizeText.Key) Then
                        If targetTube.Floor.Page.Shapes.Contains(targetTube.GazSizeText.Shape) Then targetTube.Floor.Page.Shapes.Remove(targetTube.GazSizeText.Shape, True)
                        _activeSystem.Comments.Remove(targetTube.GazSizeText.Key)
                    End If
                End If
                If targetTube.LiquidSizeText IsNot Nothing Then
                    If _activeSystem.Comments.Contains(targetTube.LiquidSizeText.Key) Then
                        If targetTube.Floor.Page.Shapes.Contains(targetTube.LiquidSizeText.Shape) Then targetTube.Floor.Page.Shapes.Remove(targetTube.LiquidSizeText.Shape, True)
                        _activeSystem.Comments.Remove(targetTube.LiquidSizeText.Key)
                    End If
                End If
                If targetTube.DischargeText IsNot Nothing Then
                    If _activeSystem.Comments.Contains(targetTube.DischargeText.Key) Then
                        If targetTube.Floor.Page.Shapes.Contains(targetTube.DischargeText.Shape) Then targetTube.Floor.Page.Shapes.Remove(targetTube.DischargeText.Shape, True)
                        _activeSystem.Comments.Remove(targetTube.DischargeText.Key)
                    End If
                End If
            Case PpgGlobalModule.ObjectTypeKeys.操作配線
                Dim targetWire As ControlWire = shape.Tag
                If _activeSystem.ControlWires.Contains(targetWire.Key) = True Then _activeSystem.ControlWires.Remove(targetWire.Key)
            Case PpgGlobalModule.ObjectTypeKeys.リンク配線
                Dim targetLink As LinkSystem = shape.Tag
                ' Removing a link system renumbers the document's link systems. In 海外版 mode,
                ' system addresses are also recomputed.
                If _activeSystem.LinkSystems.Contains(targetLink.Key) = True Then
                    _activeSystem.LinkSystems.Remove(targetLink.Key)
                    '関連番号再設定
                    _root.ActiveDocument.RefreshLinkSystemNumbers()
                    If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        '海外のみアドレス再設定
                        _root.ActiveDocument.RefreshSystemAddress()
                    End If
                End If
            Case PpgGlobalModule.ObjectTypeKeys.電源配線
                ' When power wiring is not supported, the power wire object is left in the system.
                If _root.PowerWiringSupported Then
                    Dim targetPowerWire As PowerWire = shape.Tag
                    If _activeSystem.PowerWires.Contains(targetPowerWire.Key) Then _activeSystem.PowerWires.Remove(targetPowerWire.Key)
                End If
        End Select

    End Sub

End Class
