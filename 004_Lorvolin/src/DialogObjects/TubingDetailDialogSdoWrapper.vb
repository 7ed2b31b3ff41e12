' Builds and drives the drawing page of the tubing detail dialog. It creates a page, lays a fixed
' background grid sized from BlockCount, and turns page events into the wrapper's own events.
' InitializeSdoPageBackGround overrides the base background step, and setting BlockCount redraws
' through RefreshDrawArea. Right clicks become ShowPopupMenu requests, zoom changes are passed on,
' and searched points are snapped to the 10-unit step of the fine grid.
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Namespace DialogObjects
	Friend Class TubingDetailDialogSdoWrapper
        Inherits SdoWrapperBase

		Public Sub New(ByVal root As Root)
            MyBase.New(root)
		End Sub

        Public Delegate Sub ShapeSelectedEventHandler(ByVal shape As SdoShape)
        Public Event ShapeSelected As ShapeSelectedEventHandler
        Public Delegate Sub ShowPopupMenuEventHandler(ByVal point As Point)
        Public Event ShowPopupMenu As ShowPopupMenuEventHandler
        Public Delegate Sub SystemPastedEventHandler(ByVal point As SdoPoint)
        Public Event SystemPasted As SystemPastedEventHandler
        Public Delegate Sub SystemRemovedEventHandler()
        Public Event SystemRemoved As SystemRemovedEventHandler
        Public Delegate Sub ZoomChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Public Event ZoomChanged As ZoomChangedEventHandler

        ''' <summary>
        ''' Number of 200-unit blocks along each side of the page, so the default 10 gives a 2000 by
        ''' 2000 page.
        ''' </summary>
        Private _blockCount As Integer = 10
        Public Property BlockCount() As Integer
            Get
                Return _blockCount
            End Get
            Set(ByVal value As Integer)
                _blockCount = value
                RefreshDrawArea(Nothing)
                Return
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds the background. The page is sized to BlockCount blocks each way and old Grid
        ''' shapes are removed. Then optional center lines, major lines and minor lines are added,
        ''' all locked against moving.
        ''' </summary>
        Protected Overloads Overrides Sub InitializeSdoPageBackGround(ByVal page As SdoPage)
            Dim rowCount As Integer = BlockCount
            Dim columnCount As Integer = BlockCount
            Dim line As SdoLineShape = Nothing
            Dim tubingSys As TubingSystem = Nothing

            Dim width As Double = 200 * rowCount
            Dim height As Double = 200 * columnCount

            page.PaperOriginalSize = New Size(CInt(width), CInt(height))
            '描画している背景領域を初期化する
            RemoveShapesByLayerKey(page, ReservedLayerKeys.Grid)

            ' Each added line takes the next key, counting up from Integer.MinValue, so background
            ' shapes in one rebuild get distinct keys.
            Dim primaryKey As Integer = Integer.MinValue
            ' Center lines are drawn only when a center color is set; an Empty color skips them.
            If SpgDrawingConfig.PageCenterColor <> System.Drawing.Color.Empty Then
                'ページ中央セント線を描画する
                For i As Integer = 0 To 1
                    line = page.Shapes.Add(SdoShapeTypes.線分, primaryKey, -1) '[Add]メソッドで図形を追加する。
                    If (i = 0 And Not tubingSys Is Nothing) Then
                        tubingSys.LastGridShape = line
                    End If
                    With line
                        .LayerKey = ReservedLayerKeys.Grid
                        .Closed = False
                        .LineColor = SpgDrawingConfig.PageCenterColor
                        .Vertexes.Clear()           'コンテナは初期状態にクリアがされている。初期状態が不明なため、あえてクリアしている。
                        If i = 0 Then
                            .Vertexes.Add(New SdoPoint(width / 2, 0.0#))
                            .Vertexes.Add(New SdoPoint(width / 2, height))
                        Else
                            .Vertexes.Add(New SdoPoint(0.0#, height / 2))
                            .Vertexes.Add(New SdoPoint(width, height / 2))
                        End If
                        .MoveLocked = True      '移動を許可しない。
                        .ZOrder(1)
                        .Refresh()              '図形の状態を更新する。
                    End With
                    primaryKey = primaryKey + 1
                Next
            End If
            ' Pass j = 0 draws major lines every 200 units in GridColor and pass j = 1 draws minor
            ' lines every 10 units in GridLightColor. Inside each pass, i = 0 gives vertical lines
            ' and i = 1 gives horizontal ones.
            For j As Integer = 0 To 1
                Dim pitch As Integer = If(j = 0, 200, 10)
                For i As Integer = 0 To 1
                    Dim length As Double = If(i = 0, width, height)
                    ' The end value is included, so lines fall on both page edges; a 2000-unit
                    ' side gets 11 major positions, 0 to 2000.
                    For width2 As Double = 0.0# To length Step pitch
                        ' Minor positions on a multiple of 200 are skipped so they do not overlay
                        ' a major line: 201 positions from 0 to 2000 minus 11 leaves 190.
                        If (j = 0 Or (j = 1 And (width2 Mod 200.0#) > 0.0#)) Then
                            line = page.Shapes.Add(SdoShapeTypes.線分, primaryKey, -1) '[Add]メソッドで図形を追加する。
                            With line
                                .LayerKey = ReservedLayerKeys.Grid
                                .Closed = False
                                .LineColor = If(j = 0, SpgDrawingConfig.GridColor, SpgDrawingConfig.GridLightColor)
                                .Vertexes.Clear()           'コンテナは初期状態にクリアがされている。初期状態が不明なため、あえてクリアしている。
                                If i = 0 Then
                                    .Vertexes.Add(New SdoPoint(width2, 0.0#))
                                    .Vertexes.Add(New SdoPoint(width2, height))
                                Else
                                    .Vertexes.Add(New SdoPoint(0.0#, width2))
                                    .Vertexes.Add(New SdoPoint(width, width2))
                                End If
                                .MoveLocked = True      '移動を許可しない。
                                .ZOrder(1)
                                .Refresh()              '図形の状態を更新する。
                            End With
                            primaryKey = primaryKey + 1
                        End If
                    Next width2
                Next i
            Next j
        End Sub

        ''' <summary>
        ''' Creates a page on _sdo bound to the given control. It turns off undo recording, runs the
        ''' base initialization, hides function points on every layer and returns the page.
        ''' </summary>
        Public Function AddSdoPage(ByVal container As Control) As SdoPage
            Dim curPage As SdoPage = Nothing
            curPage = New SdoPage(_sdo)
            curPage.Tag = Nothing
            curPage.OwnerContainer = container
            curPage.UndoBuffers.Enabled = False

            InitializeSdoPage(curPage)

            For Each Layer As SdoLayer In curPage.Layers
                Layer.FunctionPointsVisible = False
            Next
            Return curPage
        End Function

        Private Sub _sdoActivePage_MouseDown(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoMouseEventArgs) Handles _sdoActivePage.MouseDown
            Select Case e.Button
                Case Windows.Forms.MouseButtons.Right
                    ' The menu is asked for only when the page is idle and the left button is not
                    ' also held, so a right click mid-drag does nothing.
                    If (_sdoActivePage.OperationMode = SdoOperationModes.None And _sdoActivePage.ActionMode = SdoActionModes.None) AndAlso (Control.MouseButtons And Windows.Forms.MouseButtons.Left) = Windows.Forms.MouseButtons.None Then
                        RaiseEvent ShowPopupMenu(e.Location)
                    End If
                Case Else
            End Select
        End Sub

        Private Sub _sdoActivePage_ShapePointSearching(ByVal sender As Object, ByVal e As Belnedex.DrawingObjects.SdoPointSearchingEventArgs) Handles _sdoActivePage.ShapePointSearching
            ' Snaps to the 10-unit minor grid; Math.Round rounds halves to even, so 123.4 gives
            ' 120, 125 gives 120 and 135 gives 140.
            e.SearchFoundPointDatas.FoundPoint.X = System.Math.Round(e.SearchFoundPointDatas.FoundPoint.X / 10.0#) * 10.0#
            e.SearchFoundPointDatas.FoundPoint.Y = System.Math.Round(e.SearchFoundPointDatas.FoundPoint.Y / 10.0#) * 10.0#
        End Sub

        Private Sub _sdoActivePage_ZoomChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _sdoActivePage.ZoomChanged
            ' Passes the page's own sender and arguments on unchanged.
            RaiseEvent ZoomChanged(sender, e)
        End Sub
    End Class
End Namespace
