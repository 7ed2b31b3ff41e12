Option Strict On
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows
Imports System.Windows.Point
Imports Belnedex.StructOperators

Partial Public NotInheritable Class SdoPage
    Implements IDisposable

    ''' <summary>
    ''' 操作種類が変更された時に発生します。
    ''' </summary>
    Public Event ActionModeChanged As ActionModeChangedEventHandler

    ''' <summary>
    ''' ウィンドウのクライアント部分にフォーカスが移動するときに発生します。
    ''' </summary>
    Public Event WindowClientGotFocus As WindowClientGotFocusEventHandler

    ''' <summary>
    ''' ウィンドウのクライアント部分からフォーカスが移動するときに発生します。
    ''' </summary>
    Public Event WindowClientLostFocus As WindowClientLostFocusEventHandler

    ''' <summary>
    ''' ユーザーの操作によってSDOが追加される前に発生します。
    ''' </summary>
    Public Event ShapeAdding As ShapeAddingEventHandler

    ''' <summary>
    ''' ユーザーの操作によってSDOが追加された後に発生します。
    ''' </summary>
    Public Event ShapeAdded As ShapeAddedEventHandler

    ''' <summary>
    ''' ユーザーの操作によってSDOが追加された後、様々な追加操作を行います。
    ''' </summary>
    Public Event ShapeAddOperated As ShapeAddOperatedEventHandler

    ''' <summary>
    ''' ユーザーの操作によってSDOが削除される前に発生します。
    ''' </summary>
    Public Event ShapeDeleting As ShapeDeletingEventHandler

    ''' <summary>
    ''' ユーザーの操作によってSDOが削除された後に発生します。
    ''' </summary>
    Public Event ShapeDeleted As ShapeDeletedEventHandler

    ''' <summary>
    ''' ユーザーの操作によってSDOが移動する前に発生します。
    ''' </summary>
    Public Event ShapeMoving As ShapeMovingEventHandler

    ''' <summary>
    ''' ユーザーの操作によってSDOが移動した後に発生します。
    ''' </summary>
    Public Event ShapeMoved As ShapeMovedEventHandler

    ''' <summary>
    ''' UndoBufferに変更が加えられた場合に発生します。
    ''' </summary>
    Public Event UndoBufferAdded As UndoBufferAddedEventHandler

    ''' <summary>
    ''' SDOが変形するときにDrawing描画する際に発生します。
    ''' </summary>
    Public Event ShapeEditHandleMovingDraw As ShapeEditHandleMovingDrawEventHandler

    ''' <summary>
    ''' SDOが変形するときに発生します。
    ''' </summary>
    Public Event ShapeEditHandleMoving As ShapeEditHandleMovingEventHandler

    ''' <summary>
    ''' SDOが変形した後に発生します。
    ''' </summary>
    Public Event ShapeEditHandleMoved As ShapeEditHandleMovedEventHandler

    ''' <summary>
    ''' SDOが復元される直前に発生します。
    ''' </summary>
    Public Event ShapeRestoring As ShapeRestoringEventHandler

    ''' <summary>
    ''' 図形が選択された時発生します。
    ''' </summary>
    Public Event ShapeSelected As ShapeSelectedEventHandler

    ''' <summary>
    ''' Raised during a point search on a shape. RaiseEvent calls the attached handlers one at a
    ''' time, in the order they were added, and does nothing when none are attached.
    ''' </summary>
    Public Event ShapePointSearching As ShapePointSearchingEventHandler

    ''' <summary>
    ''' ShapeQueryContinueInputeメソッドを実行する際に発生します。
    ''' </summary>
    Public Event ShapeQueryContinueInput As ShapeQueryContinueInputEventHandler

    ''' <summary>
    ''' 図形の頂点を編集している時に発生します。
    ''' </summary>
    Public Event ShapeVertexEditing As ShapeVertexEditingEventHandler

    ''' <summary>
    ''' Handlers run on the thread that raises this event, and the raising code waits for them
    ''' to return before it continues. An exception thrown by a handler passes back into the
    ''' raising code.
    ''' </summary>
    Public Event ShapeRegionCreating As ShapeRegionCreatingEventHandler

    ''' <summary>
    ''' Shape操作中に例外が発生したときに発生します。
    ''' </summary>
    Public Event ShapeActionException As ShapeActionExceptionEventHandler


    ''' <summary>
    ''' SDO Page でマウスのダブルクリックが行われた場合に発生します。
    ''' </summary>
    ''' <param name="sender">イベント ソース。</param>
    ''' <param name="e">イベント データを格納している <see cref="System.Windows.Forms.MouseEventArgs" />。</param>
    Public Event MouseDoubleClick As MouseDoubleClickEventHandler

    ''' <summary>
    ''' SDO Page 内でマウスボタンが押されたときに発生します。
    ''' </summary>
    ''' <param name="sender">イベント ソース。</param>
    ''' <param name="e">イベント データを格納している <see cref="System.Windows.Forms.MouseEventArgs" />。</param>
    Public Event MouseDown As MouseDownEventHandler

End Class
