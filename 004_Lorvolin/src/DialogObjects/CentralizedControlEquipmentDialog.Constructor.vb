' Sets up the centralized control management dialog: it stores the Root and Document, builds the
' designer controls, and fills every caption, header, help text and menu label from TextManager
' using sub-indices of one resource key. The constructor's order matters: the shared ImageList is
' built before the equipment and system trees are initialized, and LoadData runs only after both
' trees exist. The warning label is then set by application mode. Two private functions convert
' between the controller category enum and the tree node type enum in both directions, and each
' falls back to None for values it does not map.
Imports System.Windows.Forms.DragEventArgs
Imports Belnedex.Utilities
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.BL
Imports C1.Win.TreeView
Imports Lorvolin.Win.FlexGrid
Imports C1.Win.Tools
Imports C1.Win.FlexGrid

Namespace DialogObjects
Partial Public Class CentralizedControlEquipmentDialog
    Inherits System.Windows.Forms.Form

#Region "Fields and Properties"
    'ROOT
    'DOCUMENT
    'Images
    Private _scCount As Integer = 0

    ''' <summary>
    ''' Created at declaration so the list is never Nothing; it starts empty.
    ''' </summary>
    Private _trasedNodes As List(Of C1TreeNode) = New List(Of C1TreeNode)

#End Region

#Region "Constructor and Initialize"
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root">項目情報設定ダイアログのRoot情報</param>
    ''' <param name="doc">項目情報設定ダイアログのDocument情報</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal root As Root, ByVal doc As Document)
        'ROOT
        _root = root

        'DOCUMENT
        _document = doc

        'Constructor
        InitializeComponent()
        ' Runs after InitializeComponent because the instance tree's first column only exists once
        ' the designer code has built it; that column's node content is then drawn by
        ' ResultCustomNodeContentPresenter.
        instanceC1TreeView.Columns(0).CustomContentPresenter =
            New ResultCustomNodeContentPresenter()

        'Text設定
        Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理)

        '言語切替
        root.TextManager.InitializeWindow(Me)

        'Initialize
        _root.TextManager.InitializeControl(mainToolStrip)
        ' InitializeForm runs before the header texts below are set, so these header texts are the
        ' ones left on the columns when it returns.
        InitializeForm()
        ' Sub-indices 2, 3 and 4 of the same resource key label the class, instance and system
        ' trees in that order.
        classC1TreeView.Columns(0).HeaderText = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 2)
        instanceC1TreeView.Columns(0).HeaderText = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 3)
        systemC1TreeView.Columns(0).HeaderText = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 4)
        ' The help text joins sub-indices 7 through 11 with vbNewLine, giving five lines with no
        ' trailing line break.
        howToUseTextBox.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 7) & _
                               vbNewLine & _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 8) & _
                               vbNewLine & _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 9) & _
                               vbNewLine & _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 10) & _
                               vbNewLine & _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 11)
        ' The handlers are attached in the constructor, so this_Load runs when the form is first
        ' shown, after all the setup here is done.
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        ' Tooltips are enabled only on the instance tree; the class and system trees keep their
        ' designer setting.
        Me.instanceC1TreeView.ShowToolTips = True

        'ContextMenu
        deleteToolStripMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 16)
        ' Context menu captions use sub-indices 16 to 19, in the order delete, add line, move up,
        ' move down.
        addNewLineToolStripMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 17)
        moveUpToolStripMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 18)
        moveDownToolStripMenuItem.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 19)
        ' The image list must be assigned before the trees are filled, because all three trees
        ' share the list that InitializeImageList assigns.
        InitializeImageList()
        InitializeEquipmentTree()
        InitializeSystemTree()
        ' The expand-system-node button and its separator are hidden here, whatever the designer
        ' set.
        expandSystemNodeToolStripButton.Visible = False
        expandSystemNodeToolStripSeparator.Visible = False
        ' LoadData runs last among the setup steps, once the image list and both trees are
        ' initialized.
        LoadData()

        ' Only the domestic and overseas modes are handled; any other mode leaves the label with
        ' its designer text.
        Select Case _root.ApplicationMode
            Case Root.ApplicationModeKeys.国内
                WarningMessageLabel.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 20)
            Case Root.ApplicationModeKeys.海外版
                ' The overseas mode shows no warning, so the label is cleared to an empty string.
                WarningMessageLabel.Text = ""
        End Select



    End Sub

    ''' <summary>
    ''' Initialize ImageList
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeImageList()
        ' Each Add appends at the next index, so the order of these lines fixes the image indices:
        ' the outdoor unit image is 0, the indoor unit 1, the remote controller 2, and so on up to
        ' the controller adaptor at 22. Inserting or reordering a line shifts every later index.
        _imageList = New ImageList()
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_outdoorunit_pac)
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_indoorunit)
        _imageList.Images.Add(Lorvolin.Properties.Resources.remote_controller)
        _imageList.Images.Add(Lorvolin.Properties.Resources.p_aims)
        _imageList.Images.Add(Lorvolin.Properties.Resources.software)
        _imageList.Images.Add(Lorvolin.Properties.Resources.intelligent_controller)
        _imageList.Images.Add(Lorvolin.Properties.Resources.system_controller)
        _imageList.Images.Add(Lorvolin.Properties.Resources.communication_adaptor)
        _imageList.Images.Add(Lorvolin.Properties.Resources.seripara_io)
        _imageList.Images.Add(Lorvolin.Properties.Resources.lonworks_interface)
        _imageList.Images.Add(Lorvolin.Properties.Resources.onoff_controller)
        _imageList.Images.Add(Lorvolin.Properties.Resources.schedule_timer)
        _imageList.Images.Add(Lorvolin.Properties.Resources.cloud)
        _imageList.Images.Add(Lorvolin.Properties.Resources.emergency_shutdown)
        _imageList.Images.Add(Lorvolin.Properties.Resources.link)
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_drawline)
        _imageList.Images.Add(Lorvolin.Properties.Resources.Document)
        _imageList.Images.Add(Lorvolin.Properties.Resources._3rdparty_controller)
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_bacnet_adaptor)
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_remote_monitoring_adaptor)
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_pulse_meter)
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_remote_station)
        _imageList.Images.Add(Lorvolin.Properties.Resources.toolbox_controller_adaptor)

        ' The same ImageList instance is given to all three trees, so one image index shows the
        ' same picture in every tree.
        classC1TreeView.ImageList = _imageList
        instanceC1TreeView.ImageList = _imageList
        systemC1TreeView.ImageList = _imageList
    End Sub

    ''' <summary>
    ''' Maps 15 controller categories to their tree node types, for example
    ''' ThirdPartyExternalController to ThirdParty and SeriParaIOUnit to SeriparaIO. Any category
    ''' not listed, including None, leaves the initial value, so the result is None.
    ''' </summary>
    Private Function GetNodeKeyFromCentralControllerCategoryKey(ByVal categoryKey As CentralControllerTypes) As CentralControllerNodeTypes
        Dim nodeKey As CentralControllerNodeTypes = CentralControllerNodeTypes.None
        Select Case categoryKey
            Case CentralControllerTypes.P_AIMS
                nodeKey = CentralControllerNodeTypes.PA
            Case CentralControllerTypes.IntelligentController
                nodeKey = CentralControllerNodeTypes.IC
            Case CentralControllerTypes.SystemController
                nodeKey = CentralControllerNodeTypes.SC
            Case CentralControllerTypes.CommunicationAdaptor
                nodeKey = CentralControllerNodeTypes.CA
            Case CentralControllerTypes.CloudController
                nodeKey = CentralControllerNodeTypes.CloudController
            Case CentralControllerTypes.EmergencyShutdown
                nodeKey = CentralControllerNodeTypes.EmergencyShutdown
            Case CentralControllerTypes.LonWorkInterface
                nodeKey = CentralControllerNodeTypes.LonWorkInterface
            Case CentralControllerTypes.ThirdPartyExternalController
                nodeKey = CentralControllerNodeTypes.ThirdParty
            Case CentralControllerTypes.ScheduleTimer
                nodeKey = CentralControllerNodeTypes.ScheduleTimer
            Case CentralControllerTypes.OnOffController
                nodeKey = CentralControllerNodeTypes.ONOFFController
            Case CentralControllerTypes.SeriParaIOUnit
                nodeKey = CentralControllerNodeTypes.SeriparaIO
            Case CentralControllerTypes.BACnetAdaptor
                nodeKey = CentralControllerNodeTypes.BACnetAdaptor
            Case CentralControllerTypes.RemoteMonitoringAdaptor
                nodeKey = CentralControllerNodeTypes.RemoteMonitoringAdaptor
            Case CentralControllerTypes.PulseMeter
                nodeKey = CentralControllerNodeTypes.PulseMeter
            Case CentralControllerTypes.RemoteStation
                nodeKey = CentralControllerNodeTypes.RemoteStation
        End Select
        ' A single return at the end gives the mapped node type, or None when no case matched.
        Return nodeKey
    End Function

    ''' <summary>
    ''' Inverse of GetNodeKeyFromCentralControllerCategoryKey: both switches cover the same 15
    ''' pairs, so a round trip returns the original value for each listed type. A new controller
    ''' type must be added to both functions, or it turns into None on the way back.
    ''' </summary>
    Private Function GetCentralControllerCategoryKeyFromNodeKey(ByVal nodeTypeKey As CentralControllerNodeTypes) As CentralControllerTypes
        Dim categoryKey As CentralControllerTypes = CentralControllerTypes.None
        Select Case nodeTypeKey
            Case CentralControllerNodeTypes.PA
                categoryKey = CentralControllerTypes.P_AIMS
            Case CentralControllerNodeTypes.IC
                categoryKey = CentralControllerTypes.IntelligentController
            Case CentralControllerNodeTypes.SC
                categoryKey = CentralControllerTypes.SystemController
            Case CentralControllerNodeTypes.CA
                categoryKey = CentralControllerTypes.CommunicationAdaptor
            Case CentralControllerNodeTypes.CloudController
                categoryKey = CentralControllerTypes.CloudController
            Case CentralControllerNodeTypes.EmergencyShutdown
                categoryKey = CentralControllerTypes.EmergencyShutdown
            Case CentralControllerNodeTypes.LonWorkInterface
                categoryKey = CentralControllerTypes.LonWorkInterface
            Case CentralControllerNodeTypes.ThirdParty
                categoryKey = CentralControllerTypes.ThirdPartyExternalController
            Case CentralControllerNodeTypes.ScheduleTimer
                categoryKey = CentralControllerTypes.ScheduleTimer
            Case CentralControllerNodeTypes.ONOFFController
                categoryKey = CentralControllerTypes.OnOffController
            Case CentralControllerNodeTypes.SeriparaIO
                categoryKey = CentralControllerTypes.SeriParaIOUnit
            Case CentralControllerNodeTypes.BACnetAdaptor
                categoryKey = CentralControllerTypes.BACnetAdaptor
            Case CentralControllerNodeTypes.RemoteMonitoringAdaptor
                categoryKey = CentralControllerTypes.RemoteMonitoringAdaptor
            Case CentralControllerNodeTypes.PulseMeter
                categoryKey = CentralControllerTypes.PulseMeter
            Case CentralControllerNodeTypes.RemoteStation
                categoryKey = CentralControllerTypes.RemoteStation
        End Select
        ' Returns None for any node type without a matching case, such as None itself.
        Return categoryKey
    End Function

#End Region

End Class
End Namespace
