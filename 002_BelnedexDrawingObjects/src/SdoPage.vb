' Declares the state one drawing page holds: change events, the back and front drawing devices and
' their draw arguments, paper, grid and zoom settings, operation and action modes, the mouse and
' selection state kept across a press, move and release, paste offset counters, layered view
' collections and a font cache. The class is marked Serializable, but nearly every instance field
' carries NonSerialized, so runtime serialization writes only _applicationID, _paperScale and
' _isDisposed. Everything else must be rebuilt after a page is restored. Shared fields such as
' ActionModeItems and the right-angle polyline draw mode exist once for all pages, so a change
' made through one page is seen by every other page.
Imports System.ComponentModel
Imports System.Reflection.Emit
Imports System.Security.Permissions

<Serializable>
Partial Public NotInheritable Class SdoPage : Implements IDisposable


#Region "常数和枚举"
    ''' <summary>
    ''' Being a public Const, the value is compiled into calling assemblies, so changing it means
    ''' rebuilding those callers and converting any stored xml or code that already holds -1.
    ''' </summary>
    Public Const NoneKey As Integer = -1 '主要用在xml和code中作为不进行关联的关键字
#End Region

#Region "事件"
    ''' <summary>
    ''' NonSerialized on an event applies to its hidden delegate field, so handlers attached to
    ''' these four events are never written out, and a restored page starts with no subscribers.
    ''' </summary>
    <NonSerialized> Public Event ActivePageStatusChanged As ActivePageStatusChangedEventHandler
    <NonSerialized> Public Event ZoomChanged As ZoomChangedEventHandler
    <NonSerialized> Public Event ActiveLayerChanged As ActiveLayerChangedEventHandler
    <NonSerialized> Public Event ActiveRegionFindLayersChanged As ActiveRegionFindLayersChangedEventHandler
#End Region

#Region "成员"

    '当在Page加载完数据、生成控件动态属性时，可将属性设置到Page，以便_root在加载的过程中，Page从缓存中赋值给其它的Page
    Private ReadOnly _applicationID As String

#Region "@Page Common Vars"


    '这个版本号用于序列化数据。 注意：RootName和RootNameSpace引起变化时，TempDataConverter会自动进行转换
    '       父窗体可订阅页的此版本号，当父窗体序列化出错时，可通过版本号进行对应的转换
    '       后期，考虑使用ReadXmlSerializable方式序列化，这样，每个版本可控制更细微的变化
    '           XmlSerializer只调用了ReadXml吗？用反编译工具分析一下，还有GetSchema，还有Serialize和IXmlSerializable中的GetSchema有啥关系，不同的Version出错时
    <NonSerialized> Private Shared ReadOnly _xmlDataVersion As New Version(1, 1, 0, 0)

    ''' <summary>
    ''' Shared and not ReadOnly: one value for every page in the process, and an assignment from any
    ''' page changes it for all. Shared fields are never part of an instance's serialized data,
    ''' whatever attribute they carry.
    ''' </summary>
    <NonSerialized> Private Shared _rightAnglePolylineDrawModes As SdoRightAnglePolylineShape.DrawModes = SdoRightAnglePolylineShape.DrawModes.None

    '由于ns中部分ActionMode需要记录状态到Page中，所以引用sdoPage.vb中的Static变量，只能随Page的变化而变化了
    <NonSerialized> Public Shared ReadOnly ActionModeItems As New SdoActionModeItemCollection

#End Region

#Region "@Dispose相关 - Enter/Exit Actived/Focused"

    '_root：不序列化，但要随父果实序列化，要不然Shape序列化要花很多精力
    <NonSerialized> Private _root As SdoRoot

    <NonSerialized> Private _windowPanel As WindowPanel 'Page所在的Window Panel
    ''' <summary>
    ''' A public mutable field rather than a property, so outside code can set it directly and no
    ''' change notification follows. It starts False.
    ''' </summary>
    <NonSerialized> Public WindowPictureBoxFocus As Boolean

    <NonSerialized> Private _windowCornerPanel As WindowCornerPanel 'Scrollbar所在的Window Panel

    ''' <summary>
    ''' Runtime formatters restore an object without running its constructor, so field initializers
    ''' such as this True do not run for a restored page. This field, like the other NonSerialized
    ''' fields with initializers, comes back as its type's default.
    ''' </summary>
    <NonSerialized> Private _windowScrollbarVisible As Boolean = True 'windowScrollBar的可视性       

    ''' <summary>
    ''' Public, so outside code may switch it on. It defaults to False.
    ''' </summary>
    <NonSerialized> Public InitializeMouseEventArgsOnContainerLostFocus As Boolean

    ''' <summary>
    ''' Not marked NonSerialized, so the disposed flag travels with serialized data, and a page
    ''' serialized after disposal is restored still flagged as disposed.
    ''' </summary>
    Private _isDisposed As Boolean

#End Region

#Region "@Draw Vars"
    <NonSerialized> Private _backDevice As SdoDevice '背景设备，用于画，但不显示
    <NonSerialized> Private _frontDevice As SdoDevice '前置设备，用于显示
    <NonSerialized> Private _isFrontDeviceActive As Boolean '前置设备是否可用
    ''' <summary>
    ''' Screen, selection and mouse-action drawing each keep their own argument object, so settings
    ''' changed for one kind of drawing do not leak into the others.
    ''' </summary>
    <NonSerialized> Private _screenDrawArgs As SdoShapeDrawArgs '当前屏幕的DrawArgs
    <NonSerialized> Private _shapeSelectionDrawArgs As SdoShapeSelectionDrawArgs
    <NonSerialized> Private _mouseActionDrawArgs As SdoMouseActionDrawArgs
    <NonSerialized> Private _lineWidthDraw As Boolean '用在meetEdge时，是否画线宽，以前位置不好，移到这儿
    <NonSerialized> Private _lineWidthEdgeDraw As Boolean '用在meetZoom时，是否画线宽
#End Region

#Region "@Paper Vars"

    ''' <summary>
    ''' A new page starts with the Unknown entry from SdoConstants.Papers. A page restored by a
    ''' runtime formatter gets Nothing instead, because the field is NonSerialized and its
    ''' initializer does not run.
    ''' </summary>
    <NonSerialized> Private _paper As SdoPaper = SdoConstants.Papers(SdoPaperKeys.Unknown)

    ''' <summary>
    ''' With no initializer the scale reads 0 until it is assigned. Unlike the paper fields around
    ''' it, it is serialized.
    ''' </summary>
    Private _paperScale As Double '相对于实体纸张的缩放率，一般来说，是1，但有时在打印图形时，可以指定

    <NonSerialized> Private _paperOrientation As SdoPaperOrientations
    ''' <summary>
    ''' Worked through the stated formula: a paper point (10, 20) with a margin of (5, 5) at zoom 2
    ''' lands on screen pixel (30, 50).
    ''' </summary>
    <NonSerialized> Private _paperMarginPixel As Point 'Page边距的屏幕像素Offset，屏幕坐标=(纸张坐标 + _paperMarginSize） * Zoom
    <NonSerialized> Private _paperOriginalSize As Size 'Page原始大小，与Page的Xml设置有关
    <NonSerialized> Private _paperVisible As Boolean
    <NonSerialized> Private _originVisible As Boolean
    <NonSerialized> Private _paperHeaderText As String
    <NonSerialized> Private _paperAnchor As AnchorStyles

#End Region

#Region "@Grid Vars"
    <NonSerialized> Private _gridVisible As Boolean
    ''' <summary>
    ''' The two intervals and the grid line width have no initializers, so they read 0 until
    ''' assigned, and the grid has no spacing before then.
    ''' </summary>
    <NonSerialized> Private _gridHorizonInterval As Double
    <NonSerialized> Private _gridVerticalInterval As Double
    <NonSerialized> Private _gridLineColor As Color
    <NonSerialized> Private _gridLineStyle As Drawing2D.DashStyle
    <NonSerialized> Private _gridLineWidth As Double

    <NonSerialized> Private _gridStartingPointType As GridStartingPointTypes
#End Region

#Region "@ZoomerVars"
    ' A new page starts below 100 percent (a zero zoom would make its first rescale infinite),
    ' so a caller's first SetZoom(100) takes effect and places the view on the paper.
    <NonSerialized> Private _zoom As Double = 1
#End Region

#Region "@Operation Mode Vars"
    <NonSerialized> Private _operationMode As SdoOperationModes
    ''' <summary>
    ''' Kept beside _operationMode so the previous mode is still available after _operationMode is
    ''' overwritten.
    ''' </summary>
    <NonSerialized> Private _prePperationMode As SdoOperationModes '变化之前的Operation Mode
    ''' <summary>
    ''' Separate from _operationMode, so the mode captured when the button went down stays fixed
    ''' even if _operationMode changes before the button is released.
    ''' </summary>
    <NonSerialized> Private _operationModeOfMouseDownTime As SdoOperationModes

    ''' <summary>operation mode发生改变事件</summary>
    <NonSerialized> Public Event OperationModeChange As OperationModeChangeEventHandler

#End Region

#Region "@Mouse Action Mode Vars 鼠标邮件作用时，需要记录的一些信息"

    ''' <summary>获取或设置 是否 处于Hand Scrolling Mode中，一般按下空格键松鼠标就可以出来</summary>
    <NonSerialized> Private _handScrolling As Boolean
    ''' <summary>获取是否处于区域放大中</summary>
    <NonSerialized> Private _areaZooming As Boolean
    ''' <summary>获取或设置 发生区域放大时的第一个点</summary>
    <NonSerialized> Private _areaZoomFirstLocation As SdoPoint

    ''' <summary>动作拥有的图形集合</summary>
    <NonSerialized> Private _activeActionShapes As SdoShapeCollection
    ''' <summary>动作拥有的图形</summary>
    <NonSerialized> Private _activeActionShape As SdoShape
    ''' <summary>动作拥有的参数</summary>
    <NonSerialized> Private _activeActionArgument As Object

    ''' <summary>是否处于Mouse down状态</summary>
    <NonSerialized> Private _mouseDownEventArgs As MouseEventArgs
    ''' <summary>Mouse Down事件时所在位置  原定义是最后一次MouseDown时的鼠标所在位置</summary>
    <NonSerialized> Private _mouseDownLocation As SdoPoint
    ''' <summary>Mouse down点上的图形，如果无，为null</summary>
    <NonSerialized> Private _mouseDownShape As SdoShape
    ''' <summary>发生贯穿选择时，mouse Up是否要释放选择</summary>
    <NonSerialized> Private _mouseDownShapeReleaseSelection As Boolean
    ''' <summary>Mouse down时，选择的Handle是</summary>
    <NonSerialized> Private _mouseDownShapeEditHandle As SdoShapeEditHandle
    ''' <summary>为选择而生成的HitTestShape</summary>
    <NonSerialized> Private _mouseDownHitTestRect As SdoRectRegion
    ''' <summary>落在HitTestRegion上的Shape的List</summary>
    <NonSerialized> Private _mouseDownHitShapeList As SdoShapeList
    ''' <summary>鼠标落在Shape中的Function Point上时，Function Point的Index</summary>
    <NonSerialized> Private _mouseDownShapeFunctionPointIndex As Integer

    ''' <summary>是否处于 Mouse move状态</summary>
    <NonSerialized> Private _mouseMoveEventArgs As MouseEventArgs
    ''' <summary>Mouse move通知时所在位置  原定义是最后一次MouseDown时的鼠标所在位置</summary>
    <NonSerialized> Private _mouseMoveLocation As SdoPoint

    ' Mouse Up  
    ''' <summary>Mouse Double Click刚发生过</summary>
    <NonSerialized> Private _mouseDoubleClicked As Boolean

#End Region


#Region "@Action Mode Vars 交互动作的相关设置"
    ''' <summary>获取Page的Action Mode, Command调用学会了,Install时操作即可</summary>
    <NonSerialized> Private _actionMode As SdoActionModes
    ''' <summary>是否可以更改Action mode, 画完一个图形后，不可以更改Action mode</summary>
    <NonSerialized> Private _actionModeEnabled As Boolean = True
    ''' <summary>进行Action Mode变更时的MouseDown时的Mode</summary>
    <NonSerialized> Private _actionModeOfMouseDownTime As SdoActionModes

    ''' <summary> 是否正在持续 测量模式，一般操作的开始</summary>
    <NonSerialized> Private _isActionModeContinue As Boolean
    ''' <summary> 是否持续创建测量模式。一般指多个点  </summary>
    <NonSerialized> Private _actionModeContinue As Boolean

    ''' <summary>Page内mouse被安下的鼠标按钮</summary>
    <NonSerialized> Private _actionMouseDownButton As MouseButtons
    ''' <summary>Page内mouse Down时鼠标的SdoPoint</summary>
    <NonSerialized> Private _actionMouseDownLocation As SdoPoint
    ''' <summary>Page内mouse Move时鼠标的SdoPoint</summary>
    <NonSerialized> Private _actionMouseMoveLocation As SdoPoint

    ' create Shape，为一个shape在Mouse Move时，临时创建一个Shape
    ''' Shape在Mouse move,只一个Shape时的Line Tip Connection info, Page Mouse move时，available info才会创建
    <NonSerialized> Private _actionMouseMoveLineTipConnectionInfoDic As New Dictionary(Of SdoShape, SdoLineTipConnectionInfo())

    ''' Page Mouse Down时，找到的当前位置的functionPointFoundInfo
    <NonSerialized> Private _actionMouseMovedFunctionPointFoundInfo As SdoLineTipConnectionInfo
    <NonSerialized> Private _actionMouseSaveCursor As Cursor

    ' Point Search
    <NonSerialized> Private _actionSearchPointEnabled As Boolean = True

    ' selection
    <NonSerialized> Private _actionSelectionMouseDownd As Boolean
    ''' <summary>
    ''' Holds a Cursor reference alongside the selection press flag.
    ''' </summary>
    <NonSerialized> Private _actionSelectionMouseDowndCursor As Cursor
    ''' <summary>
    ''' Moving and Moved are kept as two flags, so a drag that is under way can be told apart from
    ''' one that has already moved.
    ''' </summary>
    <NonSerialized> Private _actionSelectionMouseMoving As Boolean
    <NonSerialized> Private _actionSelectionMouseMoved As Boolean

#End Region


#Region "@Shape paste/duplicate Variables"

#Region "Old code before 20091208"

    ''' <summary>
    ''' The paste fields come in X and Y pairs so each axis keeps its own stretch flag, interval,
    ''' count and step, and pasting can advance along one axis independently of the other.
    ''' </summary>
    <NonSerialized> Private _pasteShapesPin As SdoPoint 'paste后的图形集合的中心点
    <NonSerialized> Private _pasteShapesExtensionOperationX As Boolean '' bounds是否进行拉伸
    <NonSerialized> Private _pasteShapesExtensionOperationY As Boolean

    ' 每个sdoPage自己生成拉伸信息   别人生成的，拿过来就用
    <NonSerialized> Private _pasteShapesIntervalX As Double 'shapes bounds间隔
    <NonSerialized> Private _pasteShapesIntervalY As Double

    ''' <summary>
    ''' Integer counters that start at 0 and are not serialized, so a restored page begins counting
    ''' pastes again from 0.
    ''' </summary>
    <NonSerialized> Private _pasteShapesCountX As Integer 'paste图形是第几个
    <NonSerialized> Private _pasteShapesCountY As Integer

    ''' <summary>
    ''' Offsets as Double, matching the Double intervals, so fractional steps in page units are kept
    ''' without rounding.
    ''' </summary>
    <NonSerialized> Private _pasteShapesStepX As Double 'paste图形要偏移量
    <NonSerialized> Private _pasteShapesStepY As Double

#End Region

#End Region

#Region "@Storage - Layers & Shapes Vars"

    '''<summary>Undo/Redo BufferList，主要还是保存的Shape Editing时的操作信息,当有Redo时，Undo的点是_undoBuffers.UndoPoint, Canel 都是 Cancel  </summary>
    <NonSerialized> Private _undoBuffers As SdoUndoBufferCollection

    ''' <summary>windowEnter后和windowLeave前的shapes和Layers,一般在Deactive时,只有lockShape可Locked</summary>
    <NonSerialized> Private _windowEnterFocus As Boolean

#End Region

#Region "@Page附加信息 - 包括Tag/Background/Active Layer Key/FindLayerKeyString等附加信息"

    ''' <summary>
    ''' Typed as Object so callers can attach any value. It is NonSerialized, so the attached value
    ''' is not carried through serialization.
    ''' </summary>
    <NonSerialized> Private _tag As Object

    '是用来当做背景的page，有Layer标志，方便Page Background颜色

    '''<summary>附加的BackgroundPage</summary>
    <NonSerialized> Private _backgroundPage As SdoPage

    '选择集
    <NonSerialized> Private _selection As SdoShapeSelection

#End Region


#Region "@为VIEW提供的数据 -添加shape时(被添加到shapes实例)，同时也需要添加到相应的viewLayer/shape"

#Region "Old code before Vew enhancement"
    '-----------------------------------------
    '_________在画时，artLayer取的是page的Shapes;显示时，是viewlayer
    'viw的shape数据，是直接加到相应的ShapeList中的; 在Layer函数中，时间自己维护viewLayer列表
    'Shape select时，如果发生region internal search,region下的shapect是Shapes，当显示时是ViewShapes的count
    '-----------------------------------------
#End Region


    '''<summary>设置view show之前的backlayer collection</summary>
    <NonSerialized> Private _viewBackLayers As SdoLayerCollection

    '''<summary>设置view show之前的back shape collection</summary>
    <NonSerialized> Private _viewBackShapes As SdoShapeCollection

    '''<summary>设置view show时的mid layer collection</summary>
    <NonSerialized> Private _viewMidLayers As SdoLayerCollection

    '''<summary>设置view show时的mid shape collection</summary>
    <NonSerialized> Private _viewMidShapes As SdoShapeCollection

    '''<summary>设置view show时的front layer collection</summary>
    <NonSerialized> Private _viewFrontLayers As SdoLayerCollection

    '''<summary>设置view show时的front shape collection</summary>
    <NonSerialized> Private _viewFrontShapes As SdoShapeCollection

#End Region

#Region "@SUB SUpController Relational Vars - 只是View用，但是View调用的"

#Region "@Link page - connect to other drawing page"
#End Region

#End Region

#Region "@Global Page Cache Vars"
    '''<summary>保存的Font，当Text/Rectangle/Ellipse/TextBox等使用同一个Font的时候，可以相互使用Font.</summary>
    <NonSerialized> Private _textFontCacheDic As Dictionary(Of String, Font)

#End Region


    ''' <summary>
    ''' The down, move and up slots share one delegate type, so a single selection handler fits any
    ''' phase. A slot left as Nothing holds no handler for that phase. Delegates are excluded from
    ''' serialization here like the events.
    ''' </summary>
    <NonSerialized> Private _activeActionMouseDownSelection As ActionMouseSelectionDelegate
    <NonSerialized> Private _activeActionMouseMoveSelection As ActionMouseSelectionDelegate
    <NonSerialized> Private _activeActionMouseUpSelection As ActionMouseSelectionDelegate

#Region "@ 一些Action注册时使用的变量 Arc2 "

#End Region

#Region "@ TableView 使用变量"

#End Region


#End Region


End Class
