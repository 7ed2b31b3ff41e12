' Handles the mouse-down steps that build new shapes while the page is in an input action mode.
' ActionMouseDownInputShapeStart creates a temporary shape in _activeActionShapes at
' _actionMouseMoveLocation and sets _mouseDownShapeEditHandle and _mouseDownShape.
' ActionMouseDownInputShapeEnd later either turns that temporary shape into real shapes in _shapes
' or, for multi-click shapes, moves to the next step by changing the handle type. Each completed
' addition follows the same sequence: create an undo buffer, raise OnShapeAdding so a listener can
' cancel, record the layers and shapes the event reports, store the buffer and raise OnShapeAdded,
' or remove the new shapes if the addition was cancelled. Separate handlers cover region creation,
' text placement, connect and location function points, and paste.
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.IO
Imports System.Printing

Partial Public NotInheritable Class SdoPage
	Implements IDisposable

#Region "Frieldメンバ変数"

#End Region

#Region "入力操作関連定数変数"
#End Region

#Region "入力操作後処理関連"
	''' <summary>
	''' マウス移動完了後処理を行う
	''' </summary>
	''' <param name="e"></param>
	''' <returns>再描画必要性有</returns>
	Private Function ActionMouseDownInputShapeEnd(ByVal e As MouseEventArgs) As Boolean
		' Returned to the caller. It is set True only when the operation carries on with another
		' click: 折線 when the click did not land on a function point, or ポリライン, スプライン and 直角ポリライン
		' when the continue query says so.
		Dim activityNeedsDraw As Boolean = False
		Dim addedShapes As New SdoShapeList
		' When True, the shapes in addedShapes go through the adding, cancel and undo sequence,
		' and the temporary shape is discarded afterwards. Branches that only advance a
		' multi-click operation clear it so the temporary shape survives to the next click.
		Dim needCanceling As Boolean = True
		' Controls the final redraw and the OnShapeAddOperated event. Branches that add nothing
		' clear it.
		Dim needFinally As Boolean = True

		'追加する図形を決定
		'--------------------------------------
		Select Case _actionMode
			Case SdoActionModes.折線, SdoActionModes.単線
				'折線と単線は同じ操作で扱え、さらに、線分が一本しかないので、ここでまとめてしまう
				Dim actionLine As SdoShape = _activeActionShape
				' The line runs from the temporary shape's first vertex to the current mouse
				' location. It is added to _shapes straight away, so it must be removed again if
				' the adding event is cancelled.
				Dim line As SdoLineShape = _shapes.AddLine(actionLine.Vertexes.Item(0).X, actionLine.Vertexes.Item(0).Y, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, -1)
				'端点双方の接続情報を元に、線の端点2つの接続情報を初期化
				If Me.IsAutoLineTipConnection Then
					' New info objects are built from the existing ones, so the new line does not
					' share connection objects with the temporary shape or the search result.
					If actionLine.LineStartTipConnectionInfo IsNot Nothing Then
						line.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(actionLine.LineStartTipConnectionInfo)
					End If
					' The end connection comes from the function point found under the cursor
					' during mouse movement.
					If _actionMouseMovedFunctionPointFoundInfo IsNot Nothing Then
						line.LineEndTipConnectionInfo = New SdoLineTipConnectionInfo(_actionMouseMovedFunctionPointFoundInfo)
					End If
				End If
				line.Refresh()
				addedShapes.Add(line)

				actionLine = Nothing

				' In 折線 mode, a click away from any function point keeps chaining new segments. A
				' click on a function point ends the chain because the return value stays False.
				If _actionMode = SdoActionModes.折線 Then
					If _actionMouseMovedFunctionPointFoundInfo Is Nothing Then
						'連続操作有
						activityNeedsDraw = True
					End If
				End If

			Case SdoActionModes.円弧
				'円弧組を追加
				If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.終点 Then
					Dim actionArc As SdoShape = _activeActionShape
					actionArc.Vertexes.Item(1) = _actionMouseMoveLocation
					_mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.中心点
					actionArc = Nothing

					' Nothing was added on this intermediate click, so the cancel and undo block
					' and the redraw are skipped and the temporary arc is kept.
					needCanceling = False
					needFinally = False
				Else
					Dim pin As SdoPoint = _activeActionShape.Vertexes.Item(0)
					Dim pout As SdoPoint = _activeActionShape.Vertexes.Item(1)
					Dim point3 As SdoPoint = _actionMouseMoveLocation
					Dim center As New SdoPoint
					Dim radius As Double = 0
					' center and radius are read after this call as the circle through the start
					' point, the third click and the end point.
					Call SdoTools.GetCircleData(pin, point3, pout, center, radius)
					' Nearly collinear or coincident points give a radius below MinValueRadius.
					' Nothing is added and the final steps are skipped.
					If radius < SdoConstants.MinValueRadius Then
						'円弧を作成できないため、操作を終了
						needCanceling = False
						needFinally = False
					Else
						'始点と終点の方向を調整
						If SdoTools.CCW(pin, pout, point3) = 1 Then
							'CWの状態であれば、入れ替える
							Dim swap As SdoPoint = pin
							pin = pout
							pout = swap
						End If
						addedShapes.Add(_shapes.AddArc(center, radius, pin, pout, -1))
					End If
				End If


			' 円弧2 starts with the center at mouse down. A click with handle 始点 fixes the start
			' vertex and radius, and a click with handle 終点 fixes the end angle.
			Case SdoActionModes.円弧2
				'円弧(2014年追加）                         
				If _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.始点 Then
					Dim actionEdit As SdoShape = _activeActionShape
					Dim dis As Double = SdoTools.GetPointDistance(actionEdit.Center, _actionMouseMoveLocation)
					' A click exactly on the center gives a distance of 0. The handle then stays
					' at 始点, so the next click repeats this step.
					If dis > 0 Then
						actionEdit.Vertexes.Item(0) = _actionMouseMoveLocation
						actionEdit.Radius = dis
						_mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.終点
					End If
					actionEdit = Nothing

					needCanceling = False
					needFinally = False
				ElseIf _mouseDownShapeEditHandle.HandleType = SdoShapeEditHandleTypes.終点 Then
					'追加する円弧を決定
					Dim center As SdoPoint = _activeActionShape.Center
					Dim radius As Double = _activeActionShape.Radius
					Dim strAngle As Double = SdoTools.GetLineAngle(_activeActionShape.Center, _activeActionShape.Vertexes.Item(0))
					Dim endAngle As Double = SdoTools.GetLineAngle(_activeActionShape.Center, _actionMouseMoveLocation)
					' Both angles are rounded and normalised before the comparison. Equal values
					' would give an arc with no span, so nothing is added.
					If SdoMath.RepairRadians(SdoTools.RoundAngle(strAngle)) = SdoMath.RepairRadians(SdoTools.RoundAngle(endAngle)) Then
						needCanceling = False
						needFinally = False
					Else
						' When DrawArc2_isRightRotation is set, the start and end angles are
						' swapped, which reverses the direction of the arc.
						If DrawArc2_isRightRotation Then
							Dim sw As Double = strAngle
							strAngle = endAngle
							endAngle = sw
						End If
						addedShapes.Add(_shapes.AddArc(center, radius, strAngle, endAngle, -1))
					End If
				End If

			' The dragged rectangle is stored as four separate line shapes instead of one
			' rectangle shape.
			Case SdoActionModes.長方形の線分
				'長方形の線分
				Dim actionRect As SdoRectRegion = New SdoRectRegion(_activeActionShape.Pin, _actionMouseMoveLocation)
				'長方形の線分の場合、座標の向きを変更するとややこしい動作になるので、向きを統一する
				actionRect.Optimize()
				' The lines go (X1,Y2)→(X2,Y2)→(X2,Y1)→(X1,Y1)→(X1,Y2), each starting where the
				' previous one ends. With X1=0, Y1=0, X2=10, Y2=5 this gives (0,5)-(10,5),
				' (10,5)-(10,0), (10,0)-(0,0) and (0,0)-(0,5).
				addedShapes.Add(_shapes.AddLine(actionRect.X1, actionRect.Y2, actionRect.X2, actionRect.Y2, -1))
				addedShapes.Add(_shapes.AddLine(actionRect.X2, actionRect.Y2, actionRect.X2, actionRect.Y1, -1))
				addedShapes.Add(_shapes.AddLine(actionRect.X2, actionRect.Y1, actionRect.X1, actionRect.Y1, -1))
				addedShapes.Add(_shapes.AddLine(actionRect.X1, actionRect.Y1, actionRect.X1, actionRect.Y2, -1))

			Case SdoActionModes.円
				'円の追加
				Dim actionCenter As SdoPoint = _activeActionShape.Center
				' The radius is the distance from the mouse-down center to the release point. For
				' example, center (0,0) and mouse (3,4) give a radius of 5. A release on the
				' center point is not rejected here.
				Dim actionRadius As Double = SdoTools.GetPointDistance(actionCenter, _actionMouseMoveLocation)
				addedShapes.Add(_shapes.AddCircle(actionCenter, actionRadius, -1))

			Case SdoActionModes.長方形
				'長方形の追加
				'長方形の場合はそのままの方向で追加可能
				Dim pin As SdoPoint = _activeActionShape.Pin
				Dim pout As SdoPoint = _actionMouseMoveLocation
				' The two drag corners are passed in the order they were made, without
				' normalising.
				addedShapes.Add(_shapes.AddRectangle(pin, pout, -1))

			Case SdoActionModes.楕円
				'楕円の追加
				'楕円の場合はそのままの方向で追加可能
				Dim pin As SdoPoint = _activeActionShape.Pin
				Dim pout As SdoPoint = _actionMouseMoveLocation
				addedShapes.Add(_shapes.AddEllipse(pin, pout, -1))

			Case SdoActionModes.ポリライン, SdoActionModes.スプライン
				'スプライン／ポリライン
				'複数点の連続した操作によって構築される
				Dim activeLine As SdoShape = _activeActionShape
				' Each click appends the current mouse location as a new vertex of the temporary
				' shape.
				activeLine.Vertexes.Add(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y)
				' If the vertex list reports itself closed, the shape is flagged as closed before
				' it is refreshed.
				If activeLine.Vertexes.IsClosed Then
					activeLine.Closed = True
				End If
				activeLine.Refresh()
				activeLine = Nothing

				' The owner is asked whether to continue only when the click is not on a function
				' point. Landing on a function point always finishes the shape.
				If _actionMouseMovedFunctionPointFoundInfo Is Nothing Then
					Dim queryEventArgs As New SdoShapeQueryContinueInputEventArgs(_actionMouseMoveLocation)
					Me.OnShapeQueryContinueInput(queryEventArgs)
					' When the owner continues, needCanceling becomes False, so the temporary
					' shape survives and the caller receives True for the next click.
					If queryEventArgs.Continue Then
						'この場合、スコープオーナーの操作で、完了動作を行うためfalseを設定
						needCanceling = False
						'連続操作有
						activityNeedsDraw = True
					End If
				End If

				If needCanceling Then
					If Me.IsAutoLineTipConnection Then
						If _actionMouseMovedFunctionPointFoundInfo IsNot Nothing Then
							' An end connection is recorded only for shapes that count as
							' line-type.
							If SdoLineTipConnectionInfo.IsLineTypeShape(_activeActionShape) Then
								_activeActionShape.LineEndTipConnectionInfo = New SdoLineTipConnectionInfo(_actionMouseMovedFunctionPointFoundInfo)
							End If
						End If
					End If

					Dim poly As SdoShape = Nothing
					If _actionMode = SdoActionModes.ポリライン Then
						' A fresh polyline or spline is created in _shapes, and Import then takes
						' its content from the temporary shape.
						poly = _shapes.AddPolyline(-1)
					Else
						poly = _shapes.AddSpline(-1)
					End If

					If poly.Vertexes.IsClosed Then
						poly.Closed = True
					End If
					poly.Import(_activeActionShape)
					poly.Refresh()
					addedShapes.Add(poly)
				End If


			' 直角ポリライン has two construction methods, chosen by
			' IsClassicSdoRightAnglePolylineShapeDrawMode.
			Case SdoActionModes.直角ポリライン
				'直角ポリライン
				If IsClassicSdoRightAnglePolylineShapeDrawMode Then
					' In the classic method, the second point is always appended as is.
					If _activeActionShape.Vertexes.Count <= 1 Then
						_activeActionShape.Vertexes.Add(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y)
					Else
						' If the last segment is horizontal (its two vertices share Y) and the
						' click is on that same Y, the last vertex is moved instead of adding a
						' collinear one. For example, with vertices (0,0),(5,0), a click at (9,0)
						' turns the last vertex into (9,0). The ElseIf applies the same rule to
						' vertical segments using X.
						If (SdoPoint.IdenticalPointValue(_activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 1).Y, _activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 2).Y)) AndAlso (SdoPoint.IdenticalPointValue(_actionMouseMoveLocation.Y, _activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 1).Y)) Then
							'_actionShape.Vertexes.Removeを使用すると、なぜか反映が遅れ、
							'第1線分まで削除してしまうため、実行せず、代わりに値を再設定。
							_activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 1) = _actionMouseMoveLocation
						ElseIf (SdoPoint.IdenticalPointValue(_activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 1).X, _activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 2).X)) AndAlso (SdoPoint.IdenticalPointValue(_actionMouseMoveLocation.X, _activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 1).X)) Then
							'_actionShape.Vertexes.Removeを使用すると、なぜか反映が遅れ、
							'第1線分まで削除してしまうため、実行せず、代わりに値を再設定。
							_activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 1) = _actionMouseMoveLocation
						Else
							' A click that does not extend the last segment starts a new vertex.
							_activeActionShape.Vertexes.Add(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y)
						End If
					End If
				Else
					' The non-classic method joins the previous vertex to the click with a step
					' through their midpoint. For example, previous (0,0) and cursor (10,6) give
					' the midpoint (5,3).
					Dim prevps As SdoPoint = _activeActionShape.Vertexes.Item(_activeActionShape.Vertexes.Count - 1)
					Dim cursolps As SdoPoint = _actionMouseMoveLocation
					Dim trapezoidpoint As New SdoPoint((prevps.X + cursolps.X) / 2, (prevps.Y + cursolps.Y) / 2)
					Dim p1 As SdoPoint = trapezoidpoint
					Dim p2 As SdoPoint = trapezoidpoint
					' With XType, p1=(5,0) and p2=(5,6), so the path runs horizontal, vertical,
					' horizontal. Any other mode, including the None set at start, gives p1=(0,3)
					' and p2=(10,3), so it runs vertical, horizontal, vertical.
					If _rightAnglePolylineDrawModes = SdoRightAnglePolylineShape.DrawModes.XType Then
						p1.Y = prevps.Y
						p2.Y = cursolps.Y
					Else
						p1.X = prevps.X
						p2.X = cursolps.X
					End If
					' p1 and p2 coincide when the previous point and the cursor already share the
					' relevant coordinate. Then only the cursor point is added, which avoids
					' zero-length bends.
					If Not p1.Identical(p2) Then
						_activeActionShape.Vertexes.Add(p1)
						_activeActionShape.Vertexes.Add(p2)
					End If
					_activeActionShape.Vertexes.Add(cursolps)
				End If


				'複数点の連続した操作によって構築される
				If _activeActionShape.Vertexes.IsClosed Then
					_activeActionShape.Closed = True
				End If
				_activeActionShape.Refresh()

				' The same continue query as for ポリライン decides whether the shape stays open for
				' more clicks.
				If _actionMouseMovedFunctionPointFoundInfo Is Nothing Then
					Dim queryEventArgs As New SdoShapeQueryContinueInputEventArgs(_actionMouseMoveLocation)
					Me.OnShapeQueryContinueInput(queryEventArgs)
					If queryEventArgs.Continue Then
						'この場合、スコープオーナーの操作で、完了動作を行うためfalseを設定
						needCanceling = False
						'続ける
						activityNeedsDraw = True
					End If
				End If

				If needCanceling Then
					'端点情報が存在する場合、直線ならば終点接続情報を設定
					If Me.IsAutoLineTipConnection Then
						If SdoLineTipConnectionInfo.IsLineTypeShape(_activeActionShape) Then
							If _actionMouseMovedFunctionPointFoundInfo IsNot Nothing Then
								' Here the connection info is built from the found key and
								' function point index, not by copying the whole found-info
								' object.
								_activeActionShape.LineEndTipConnectionInfo = New SdoLineTipConnectionInfo(_actionMouseMovedFunctionPointFoundInfo.ConnectedShapeKey, _actionMouseMovedFunctionPointFoundInfo.ConnectedFunctionPointIndex)
							End If
						End If
					End If

					' The finished shape is created in _shapes and filled from the temporary
					' shape, as for ポリライン.
					Dim ln As SdoShape = _shapes.AddRightAnglePolylineShape(-1)
					ln.Import(_activeActionShape)
					ln.Refresh()
					addedShapes.Add(ln)
				End If

			Case SdoActionModes.図面間表示位置同期点
				' Only one 図面間表示位置同期点 may exist. A second attempt shows a message and adds
				' nothing.
				If Not _shapes.IsStartingPoint Then
					addedShapes.Add(_shapes.AddStartingPoint(_actionMouseMoveLocation, -1))
				Else
					MessageBox.Show("2つ以上の図面間表示位置同期点は設定できません。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					needCanceling = False
					needFinally = False
				End If
			Case SdoActionModes.点
				'点
				addedShapes.Add(_shapes.AddPoint(_actionMouseMoveLocation, -1))

			' 計測 only measures. It sets the end point, reports both endpoints through OnMeasured,
			' drops the temporary line and raises no add events.
			Case SdoActionModes.計測
				'計測・加工
				If _activeActionShape IsNot Nothing Then
					'連続はしない
					activityNeedsDraw = False
					_activeActionShape.Vertexes.Item(1) = _actionMouseMoveLocation
					Me.OnMeasured(New SdoMeasuredEventArgs(_activeActionShape.Vertexes.Item(0), _activeActionShape.Vertexes.Item(1)))
					'操作中の線分を削除
					_activeActionShape = Nothing
					needCanceling = False
					needFinally = False
				End If

				'計測操作の場合では、図面追加イベントは発生させない。
				'(伝搬する必要ないため）

			Case Else
				' Modes not listed add nothing and return False.
				activityNeedsDraw = False
				needCanceling = False
				needFinally = False
		End Select

		'入力した図形をキャンセルするか検討
		'--------------------------------------
		If needCanceling Then
			'入力する図形をUndoBufferに登録
			Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
			' The undo buffer is created before the adding event so listeners receive it. It is
			' stored in _undoBuffers only if the addition is not cancelled.
			Dim toBeAddedShapeEventArgs As New SdoCancelShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, addedShapes, _activeActionArgument)
			Me.OnShapeAdding(toBeAddedShapeEventArgs)

			If Not toBeAddedShapeEventArgs.Cancel Then
				'追加されるレイヤーをUndoに登録
				For Each newAddedLayer As SdoLayer In toBeAddedShapeEventArgs.LayerList
					' Layers reported in the event's LayerList are recorded as additions before
					' the shapes, so undo can account for layers that arrive with the new shapes.
					undoBuffer.AddLayer(SdoUndoActionTypes.Add, newAddedLayer)
				Next

				'追加される図形をUndoに登録
				For Each newAddedShape As SdoShape In toBeAddedShapeEventArgs.ShapeList
					' Shapes are taken from the event's ShapeList, not from addedShapes, so the
					' undo entry and OnShapeAdded follow the list the event reports.
					undoBuffer.AddShape(SdoUndoActionTypes.Add, newAddedShape.Key, False, False)
				Next
				_undoBuffers.Add(undoBuffer)

				Me.OnShapeAdded(New SdoShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, toBeAddedShapeEventArgs.ShapeList, _activeActionArgument))
			Else
				'キャンセルされた場合、すでに追加された図形を削除
				For Each shape As SdoShape In addedShapes
					' The new shapes were already inserted into _shapes, so a cancelled addition
					' removes each one by key.
					_shapes.Remove(shape.Key, True)
				Next
			End If

			' The temporary shape and its collection are cleared only here. Multi-click steps that
			' cleared needCanceling keep them for the next click.
			_activeActionShape = Nothing
			_activeActionShapes.Clear()
		End If

		If needFinally Then
			Me.Draw()
			Me.OnShapeAddOperated(EventArgs.Empty)
		End If

		'図面間表示位置同期点を置く操作は連続して行わない
		If _actionMode = SdoActionModes.図面間表示位置同期点 Then
			' After any attempt in this mode, the page switches back to 選択, so the point is never
			' placed in a series.
			Me.ActionMode = SdoActionModes.選択
		End If

		Return activityNeedsDraw
	End Function
#End Region

#Region "入力操作前処理関連"
	''' <summary>
	''' マウス移動開始処理を行う
	''' </summary>
	''' <param name="e"></param>
	Private Sub ActionMouseDownInputShapeStart(ByVal e As MouseEventArgs)
		' Each case builds its temporary shape in _activeActionShapes, not in _shapes, with every
		' point at the click location. ActionMouseDownInputShapeEnd later reads this shape and the
		' handle type set here.
		Select Case _actionMode
			Case SdoActionModes.折線, SdoActionModes.単線
				'折線と単線は同じ操作で扱え、さらに、線分が一本しかないので、ここでまとめてしまう
				_activeActionShape = _activeActionShapes.AddLine(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, -1)
				'端点情報が存在する場合、直線ならば始点接続情報を設定
				If Me.IsAutoLineTipConnection Then
					' When the click lands on a function point, that point becomes the start
					' connection of the line.
					If _actionMouseMovedFunctionPointFoundInfo IsNot Nothing Then
						_activeActionShape.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(_actionMouseMovedFunctionPointFoundInfo)
					End If
				End If
				'線分の端点2つの編集ハンドルをセットアップ
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.終点, _actionMouseMoveLocation)
				' _mouseDownShape and the 終点 handle identify the temporary line as the shape being
				' dragged.
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.円弧
				'円弧組を追加
				_activeActionShape = _activeActionShapes.AddArc(_actionMouseMoveLocation, 1, _actionMouseMoveLocation, _actionMouseMoveLocation, -1)
				'線分の端点2つの編集ハンドルをセットアップ
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.終点, _actionMouseMoveLocation)
				' Starting with handle 終点 is what tells ActionMouseDownInputShapeEnd that the
				' second click of 円弧 is still due.
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.円弧2
				'円弧(2014年追加）
				_activeActionShape = _activeActionShapes.AddArc(_actionMouseMoveLocation, 1, _actionMouseMoveLocation, _actionMouseMoveLocation, -1)
				'始点・終点の順で操作
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.始点, _actionMouseMoveLocation)
				' Starting with handle 始点 makes ActionMouseDownInputShapeEnd fix the start point
				' first and the end angle on the following click.
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.長方形の線分, SdoActionModes.長方形
				'長方形の線分でも、長方形操作でまるごと開始し、操作完了時に線分に変換する。
				_activeActionShape = _activeActionShapes.AddRectangle(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, -1)
				'線分の右下頂点ハンドル
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.右下, _actionMouseMoveLocation)
				' Both rectangle modes start as one rectangle. ActionMouseDownInputShapeEnd splits
				' it into lines for 長方形の線分.
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.円
				'円
				_activeActionShape = _activeActionShapes.AddCircle(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, 0, -1)
				'始点・終点の順で操作
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.始点, _actionMouseMoveLocation)
				' The circle starts with radius 0 at the click, and the release point later sets
				' the radius.
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.楕円
				'楕円
				_activeActionShape = _activeActionShapes.AddEllipse(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, -1)
				' The 右下 handle marks the opposite corner of the ellipse's bounding box as the
				' moving one.
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.右下, _actionMouseMoveLocation)
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.ポリライン
				'スプライン／ポリライン
				'複数点の連続した操作によって構築される
				_activeActionShape = _activeActionShapes.Add(SdoShapeTypes.ポリライン, -1, -1)
				' The vertex list is cleared after Add, so the shape starts with exactly one
				' vertex, the click point, whatever Add put there.
				_activeActionShape.Vertexes.Clear()
				_activeActionShape.Vertexes.Add(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y)
				'線分の端点2つの編集ハンドルをセットアップ
				'端点情報が存在する場合、直線ならば始点接続情報を設定
				If Me.IsAutoLineTipConnection Then
					If _actionMouseMovedFunctionPointFoundInfo IsNot Nothing Then
						_activeActionShape.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(_actionMouseMovedFunctionPointFoundInfo)
					End If
				End If

				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.始点, _actionMouseMoveLocation)
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.直角ポリライン
				'直角ポリライン
				'複数点の連続した操作によって構築される
				_activeActionShape = _activeActionShapes.Add(SdoShapeTypes.直角ポリライン, -1, -1)
				_activeActionShape.Vertexes.Clear()
				_activeActionShape.Vertexes.Add(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y)
				'線分の端点2つの編集ハンドルをセットアップ
				'端点情報が存在する場合、直線ならば始点接続情報を設定
				If Me.IsAutoLineTipConnection Then
					If _actionMouseMovedFunctionPointFoundInfo IsNot Nothing Then
						_activeActionShape.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(_actionMouseMovedFunctionPointFoundInfo)
					End If
				End If
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.始点, _actionMouseMoveLocation)
				_mouseDownShape = _activeActionShape
				' The draw mode is reset to None for each new 直角ポリライン, so the non-classic method
				' starts from the non-XType branch.
				_rightAnglePolylineDrawModes = SdoRightAnglePolylineShape.DrawModes.None

			Case SdoActionModes.スプライン
				'スプライン／ポリライン
				'複数点の連続した操作によって構築される
				_activeActionShape = _activeActionShapes.Add(SdoShapeTypes.スプライン, -1, -1)
				_activeActionShape.Vertexes.Clear()
				_activeActionShape.Vertexes.Add(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y)
				'線分の端点2つの編集ハンドルをセットアップ
				'端点情報が存在する場合、直線ならば始点接続情報を設定
				If Me.IsAutoLineTipConnection Then
					If _actionMouseMovedFunctionPointFoundInfo IsNot Nothing Then
						_activeActionShape.LineStartTipConnectionInfo = New SdoLineTipConnectionInfo(_actionMouseMovedFunctionPointFoundInfo)
					End If
				End If
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.始点, _actionMouseMoveLocation)
				_mouseDownShape = _activeActionShape

			Case SdoActionModes.図面間表示位置同期点
				'図面間表示位置同期点
			Case SdoActionModes.計測
				'計測・加工
				_activeActionShapes.Clear()
				' The collection was cleared just before, because ActionMouseDownInputShapeEnd
				' drops only _activeActionShape for 計測 and leaves the collection as it is.
				_activeActionShape = _activeActionShapes.AddLine(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, -1)
				'線分の端点2つの編集ハンドルをセットアップ
				_mouseDownShapeEditHandle = New SdoShapeEditHandle(SdoShapeEditHandleTypes.終点, _actionMouseMoveLocation)
				_mouseDownShape = _activeActionShape
		End Select
	End Sub
#End Region

#Region "入力操作用"
	''' <summary>
	''' マウスダウンイベント入力操作（領域作成）
	''' </summary>
	''' <param name="e">マウスイベント引数</param>
	Private Sub ActionMouseDownCreateRegion(ByVal e As MouseEventArgs)
		' Only the left button creates a region; the right button does nothing.
		If e.Button = Windows.Forms.MouseButtons.Left Then
			' Only shapes on these layers are searched when tracing the enclosing boundary.
			Dim layerkeys As Integer() = Me.ActiveRegionFindLayerKeys
			Dim externalPoints As SdoPointCollection = Nothing
			Dim internalPoints As SdoPointCollection() = Nothing
			Dim internalPointsDim As Int32 = 0
			Dim orderBackShape As SdoShape = Nothing
			Dim ex As SdoShapeActionExceptionEventArgs = Nothing

			' The boundary search can take time, so a wait cursor is shown. The previous cursor is
			' restored on every path further down.
			Dim oldCursor As Cursor = _windowPictureBox.Cursor
			_windowPictureBox.Cursor = Cursors.WaitCursor

			' A successful search yields the outer boundary, the inner boundaries with their
			' count, and a shape the new region must sit behind.
			If _shapes.CreateRegionVertexes(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, layerkeys, externalPoints, internalPoints, internalPointsDim, orderBackShape) Then
				' Shapes with an identical region are passed to the creating event. A cancel there
				' is reported as ExistRegion.
				Dim includedShapes As SdoShapeList = _shapes.GetEqualRegionShapeList(externalPoints, internalPoints, internalPointsDim)

				Dim regionCreatingEventArgs As New SdoRegionCreatingEventArgs(ShapeEventActionTypes.Input, includedShapes, _activeActionArgument, _mouseDownLocation)
				Me.OnShapeRegionCreating(regionCreatingEventArgs)
				If Not regionCreatingEventArgs.Cancel Then
					Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
					' The region is placed on the active layer.
					Dim regionShape As SdoShape = _shapes.AddRegion(externalPoints, internalPoints, internalPointsDim, Me.ActiveLayerKey)
					' Stacking the region behind orderBackShape keeps it from covering that shape.
					If orderBackShape IsNot Nothing Then
						_shapes.SetOrderBack(regionShape, orderBackShape)
					End If

					'既存図形がある場合には、領域追加動作と同じ
					'追加する図形を決定
					Dim shape As SdoShape = regionShape
					' From here the same adding, cancel and undo sequence as in
					' ActionMouseDownInputShapeEnd applies to the single region shape.
					Dim toBeAddedShapeEventArgs As New SdoCancelShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, shape, _activeActionArgument)
					Me.OnShapeAdding(toBeAddedShapeEventArgs)
					If Not toBeAddedShapeEventArgs.Cancel Then
						'追加されるレイヤーをUndoに登録
						For Each newAddedLayer As SdoLayer In toBeAddedShapeEventArgs.LayerList
							undoBuffer.AddLayer(SdoUndoActionTypes.Add, newAddedLayer)
						Next

						'追加される図形をUndoに登録
						For Each newAddedShape As SdoShape In toBeAddedShapeEventArgs.ShapeList
							undoBuffer.AddShape(SdoUndoActionTypes.Add, newAddedShape.Key, False, False)
						Next
						_undoBuffers.Add(undoBuffer)
						Me.OnShapeAdded(New SdoShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, regionShape, _activeActionArgument))
					Else
						_shapes.Remove(regionShape.Key, True)
					End If

					' The redraw happens whether the addition was kept or removed.
					Me.Draw()
				Else
					'领域作成エラーおよび領域作成抑止時
					ex = New SdoShapeActionExceptionEventArgs(SdoShapeActionExceptionTypes.ExistRegion)
				End If
			Else
				'領域作成エラーおよび領域作成抑止時
				ex = New SdoShapeActionExceptionEventArgs(SdoShapeActionExceptionTypes.NonCreateRegion)
			End If

			_windowPictureBox.Cursor = oldCursor

			' On either failure, the mouse-down state is released before the exception event, so
			' the failed click leaves no drag in progress.
			If ex IsNot Nothing Then
				'例外があれば、マウス操作中止
				Me.ReleaseMouseDown()
				Me.OnShapeActionException(ex)
			End If
		ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
		End If
	End Sub
#End Region

#Region "入力操作用"
	''' <summary>
	''' マウスダウンイベント入力操作（文字列）
	''' </summary>
	''' <param name="e">マウスイベント引数</param>
	Private Sub ActionMouseDownText(ByVal e As MouseEventArgs)
		If e.Button = Windows.Forms.MouseButtons.Left Then
			' The hit test uses a search rectangle with a pixel margin around the cursor.
			_mouseDownShape = _shapes.HitTest(CreateSearchRect(_actionMouseMoveLocation, SdoConstants.HitTestShapeMarginPixel))
			' Clicking on existing text selects only that text and raises a double-click for the
			' owner instead of adding a new text shape.
			If _mouseDownShape IsNot Nothing AndAlso _mouseDownShape.ShapeType = SdoShapeTypes.テキスト Then
				'もし同じ位置へ文字列置く操作の場合、文字列選択
				_selection.Clear()
				_mouseDownShape.Select()
				Me.Draw()
				Me.OnMouseDoubleClick(New SdoMouseEventArgs(e, _actionMouseMoveLocation))
			Else
				'文字列追加
				Dim textShape As SdoTextShape = _shapes.AddText(_actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, "", -1)

				' The empty text shape is created first so its font height can size the outline
				' shown next.
				_mouseDownShape = textShape

				'とりあえず長方形で範囲を表示
				Dim linePen As New Pen(Color.Black, 0)
				linePen.DashStyle = DashStyle.Dot
				' A dotted outline based on the font height is drawn on the front device and shown
				' at once, before the adding event runs.
				_frontDevice.DrawRectangle(linePen, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, _actionMouseMoveLocation.X + textShape.TextFontHeight * 10, _actionMouseMoveLocation.Y + textShape.TextFontHeight)
				' The pen is disposed right after drawing.
				linePen.Dispose()
				Me.RefreshWindowSurface()

				'入力する図形をUndoBufferに登録
				Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
				Dim toBeAddedShapeEventArgs As New SdoCancelShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, textShape, _activeActionArgument)
				Me.OnShapeAdding(toBeAddedShapeEventArgs)
				If Not toBeAddedShapeEventArgs.Cancel Then
					'追加されるレイヤーをUndoに登録
					For Each newAddedLayer As SdoLayer In toBeAddedShapeEventArgs.LayerList
						undoBuffer.AddLayer(SdoUndoActionTypes.Add, newAddedLayer)
					Next

					'追加される図形をUndoに登録
					For Each newAddedShape As SdoShape In toBeAddedShapeEventArgs.ShapeList
						undoBuffer.AddShape(SdoUndoActionTypes.Add, newAddedShape.Key, False, False)
					Next
					_undoBuffers.Add(undoBuffer)
					Me.OnShapeAdded(New SdoShapesEventArgs(ShapeEventActionTypes.Input, undoBuffer, textShape, _activeActionArgument))
				Else
					_shapes.Remove(textShape.Key, True)
				End If

				Me.Draw()
				Me.OnShapeAddOperated(EventArgs.Empty)

			End If
			' _mouseDownShape is cleared on both branches, so no drag follows this click.
			_mouseDownShape = Nothing
		ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
		End If
	End Sub
#End Region

#Region "入力操作用"
	''' <summary>
	''' マウスダウンイベント入力操作（接続点）
	''' </summary>
	''' <param name="e">マウスイベント引数</param>
	Private Sub ActionMouseDownConnectPoint(ByVal e As MouseEventArgs)
		Dim pageMouseMoveLocation As SdoPoint = _actionMouseMoveLocation
		' The handler works on the first selected shape, so a selection must exist.
		Dim shape As SdoShape = _selection.Item(0)
		Dim functionPointIndex As Int32 = 0
		Dim foundPoint As New SdoPoint(0, 0)
		Dim foundDistance As Double = 0
		' Looks for an existing connect point within the function-point margin of the cursor.
		' functionPointIndex is valid only when found is True.
		Dim found As Boolean = shape.SearchFunctionPoint(pageMouseMoveLocation, CreateSearchRect(_actionMouseMoveLocation, SdoConstants.HitTestFunctionPointMarginPixel), SdoFunctionPointTypes.ConnectPoint, False, False, functionPointIndex, foundPoint, foundDistance)

		If e.Button = Windows.Forms.MouseButtons.Left Then
			' A left click on an existing point records the shape and point index as the
			' mouse-down target.
			If found Then
				_mouseDownShape = shape
				_mouseDownShapeFunctionPointIndex = functionPointIndex
			Else
				'入力する図形をUndoBufferに登録
				Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
				' The shape is recorded as an Edit in a new undo buffer before its function points
				' change.
				undoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, True, False)
				_undoBuffers.Add(undoBuffer)

				shape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, 0, False, False, "")
				shape.Refresh()

				Me.Draw()
			End If
		ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
			' A right click on an existing point deletes it, and _actionModeContinue is set after
			' the deletion.
			If found Then
				'入力する図形をUndoBufferに登録
				Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
				undoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, True, False)
				_undoBuffers.Add(undoBuffer)

				shape.FunctionPoints.Remove(functionPointIndex)
				shape.Refresh()

				Me.Draw()
				_actionModeContinue = True
			Else
			End If
		End If

	End Sub
#End Region

#Region "入力操作用"
	''' <summary>
	''' マウスダウンイベント入力操作（位置点）
	''' </summary>
	''' <param name="e">マウスイベント引数</param>
	Private Sub ActionMouseDownLocationPoint(ByVal e As MouseEventArgs)
		Dim pageMouseMoveLocation As SdoPoint = _actionMouseMoveLocation
		Dim shape As SdoShape = _selection.Item(0)
		Dim functionPointIndex As Int32 = 0
		Dim foundPoint As New SdoPoint(0, 0)
		Dim foundDistance As Double = 0
		' Same search as for connect points, but limited to location points.
		Dim found As Boolean = shape.SearchFunctionPoint(pageMouseMoveLocation, CreateSearchRect(_actionMouseMoveLocation, SdoConstants.HitTestFunctionPointMarginPixel), SdoFunctionPointTypes.LocationPoint, False, False, functionPointIndex, foundPoint, foundDistance)

		If e.Button = Windows.Forms.MouseButtons.Left Then
			If found Then
				_mouseDownShape = shape
				_mouseDownShapeFunctionPointIndex = functionPointIndex
			Else
				'入力する図形をUndoBufferに登録
				Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
				undoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, True, False)
				_undoBuffers.Add(undoBuffer)

				' A shape keeps one location point: any existing one is removed before the new one
				' is added. A result of -1 means there was none.
				Dim oldFunctionPointIndex As Int32 = shape.FunctionPointFirstIndex(SdoFunctionPointTypes.LocationPoint)
				If 0 <= oldFunctionPointIndex Then
					shape.FunctionPoints.Remove(oldFunctionPointIndex)
				End If

				shape.FunctionPoints.Add(SdoFunctionPointTypes.LocationPoint, _actionMouseMoveLocation.X, _actionMouseMoveLocation.Y, 0, False, False, "")
				shape.Refresh()

				Me.Draw()
			End If
		ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
			If found Then
				'入力する図形をUndoBufferに登録
				Dim undoBuffer As SdoUndoBuffer = _undoBuffers.Create
				undoBuffer.AddShape(SdoUndoActionTypes.Edit, shape.Key, True, False)
				_undoBuffers.Add(undoBuffer)

				' A right click on a found location point removes it and records the edit for
				' undo, as for connect points.
				shape.FunctionPoints.Remove(functionPointIndex)
				shape.Refresh()

				Me.Draw()
				_actionModeContinue = True
			Else
			End If
		End If
	End Sub
#End Region

#Region "入力操作用"
	''' <summary>
	''' マウスダウンイベント入力操作（貼り付け）
	''' </summary>
	''' <param name="e">マウスイベント引数</param>
	Private Sub ActionMouseDownPaste(ByVal e As MouseEventArgs)
		If e.Button = Windows.Forms.MouseButtons.Left Then
			' A left click resets both paste repeat counts to 1.
			_pasteShapesCountX = 1
			_pasteShapesCountY = 1
		ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
		End If
	End Sub
#End Region

End Class
