' Declares the notifications a page raises to its host (mouse, zoom, key, connect-point hits,
' resize, messages, measurement, progress, paper and scroll-bar changes, draw-argument setup) and
' keeps the window objects it listens to through WithEvents fields. Events and window fields are
' marked NonSerialized, so serializing a page stores the layer collection but not its handlers or
' on-screen controls.
Option Explicit On
Option Strict On

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Partial Public NotInheritable Class SdoPage
    Implements IDisposable


#Region "Fields"
    ''' <summary>マウスムーブを通知する</summary>
    <NonSerialized()> Public Event MouseMove As MouseMoveEventHandler
    ''' <summary>マウスアップを通知する</summary>
    <NonSerialized()> Public Event MouseUp As MouseUpEventHandler
    ''' <summary>マウスがコントロールに入った</summary>
    <NonSerialized()> Public Event MouseEnter As MouseEnterEventHandler
    ''' <summary>マウスがコントロールから出て行った</summary>
    <NonSerialized()> Public Event MouseLeave As MouseLeaveEventHandler
    ''' <summary>マウスのホイールによる拡大/縮少が行われたことを通知する</summary>
    <NonSerialized()> Public Event MouseZoom As MouseZoomEventHandler
    ''' <summary>描画オブジェクト単位で KeyDown の判定が出来る</summary>
    <NonSerialized()> Public Event PreviewKeyDown As PreviewKeyDownEventHandler
    ''' <summary>コネクトポイントへのフック</summary>
    <NonSerialized()> Public Event ConnectPointHited As ConnectPointHitedEventHandler
    ''' <summary>コネクトポイントに当たっていない時</summary>
    <NonSerialized()> Public Event ConnectPointNon As ConnectPointNonEventHandler
    ''' <summary>コントロールのサイズが変わった時</summary>
    <NonSerialized()> Public Event Resize As ResizeEventHandler
    ''' <summary>内部メッセージLog出力など</summary>
    <NonSerialized()> Public Event ShowMessage As ShowMessageEventHandler
    ''' <summary>単位座標系から実座標系への変換完了通知</summary>
    <NonSerialized()> Public Event Measured As MeasuredEventHandler
    ''' <summary>時間のかかる処理のPROGRESS情報</summary>
    <NonSerialized()> Public Event Progress As ProgressEventHandler
    ''' <summary>用紙情報の変更が行われた</summary>
    <NonSerialized()> Public Event PaperInfoChanged As PaperInfoChangedEventHandler
    ''' <summary>ScrollBar関連の設定が変わった</summary>
    <NonSerialized()> Public Event ScrollBarSettingChanged As ScrollBarSettingChangedEventHandler
    ''' <summary>DrawArgsの初期化通知 DrawArgsが幅や実座標を持ってDrawShapeに到達する前に幅や実座標を動的に変更するための通知</summary>
    <NonSerialized()> Public Event DrawArgsInitialized As DrawArgsInitializedEventHandler
#End Region

#Region "SdoPage Constructors"
    ''' <param name="root">このページのRootObjectであるSdoRoot</param>
    Public Sub New(ByVal root As SdoRoot)
        ' Chains to the two-argument constructor with a zero width and height, so both
        ' constructors share one initialization path.
        Me.New(root, New Size(0, 0))
    End Sub
#End Region

#Region "Privates"
    ''' <summary>
    ''' Because it is WithEvents, assigning a different control detaches the Handles-clause handlers
    ''' from the old one and attaches them to the new one.
    ''' </summary>
    <NonSerialized()> Private WithEvents _ownerContainer As Control
    <NonSerialized()> Private WithEvents _windowPictureBox As WindowPictureBox
    <NonSerialized()> Private WithEvents _windowVScrollBar As VScrollBar
    <NonSerialized()> Private WithEvents _windowHScrollBar As HScrollBar
    ''' <summary>
    ''' Excluded from serialization like the controls above, so a deserialized page has Nothing here
    ''' until a new timer is assigned.
    ''' </summary>
    <NonSerialized()> Private WithEvents _autoScrollTimer As Timer
    ''' <summary>
    ''' Unlike the window fields, this one is serialized with the page.
    ''' </summary>
    Private WithEvents _layers As SdoLayerCollection
#End Region
End Class
