' Supplies the helper types and event handlers for a dialog that edits a tree of
' centralized-control equipment in instanceC1TreeView, next to a tree of tubing systems in
' systemC1TreeView. Each equipment node's Tag holds a NodeInformation, whose CheckResult carries
' counts, limits and error messages. ResultCustomNodeContentPresenter renders that result as a
' two-row cell: colored counts on top and an error list below. Toolbar buttons, context-menu items
' and key presses all run through RefreshEnabledState to decide which edits are allowed. The click
' handlers change the tree, then call renumbering and PostRefreshResult. OK calls
' SaveData(Nothing), while preview passes SaveData a fresh CentralizedControllerNodes.
Option Strict Off
Option Explicit On

Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports C1.Win.TreeView
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Runtime.InteropServices


Namespace DialogObjects
Partial Public Class CentralizedControlEquipmentDialog
    Inherits System.Windows.Forms.Form

    'Root

    Private Enum ImageIndexes
        ''' <summary>
        ''' None is -1 so it lies outside the zero-based range; the other members run contiguously
        ''' from 0 to 22 and are used as image positions for node kinds.
        ''' </summary>
        None = -1
        OutdoorUnit = 0
        IndoorUnit = 1
        RemoteControllers = 2
        P_AIMS = 3
        Softwares = 4
        IntelligentController = 5
        SystemController = 6
        CommunicationAdapter = 7
        SeriparaIOUnit = 8
        LonWorkInterface = 9
        ONOFFController = 10
        ScheduleTimer = 11
        CloudController = 12
        Emergency = 13
        Link = 14
        PA_Line = 15
        Other = 16
        ThirdPartyController = 17
        BACnetAdaptor = 18
        RemoteMonitoringAdaptor = 19
        PulseMeter = 20
        RemoteStation = 21
        ControllerAdaptor = 22
    End Enum

    ''' <summary>
    ''' Scans FixedDatas.CentralControllers in order and returns the first entry whose CategoryKey
    ''' equals the requested type. If none matches it returns Nothing, so callers must handle a
    ''' missing controller.
    ''' </summary>
    Private Overloads Function GetPrimaryController(ByVal controllerType As CentralControllerTypes) As FixedCentralControllerBase
        Dim controller As FixedCentralControllerBase = Nothing
        For Each foundController As FixedCentralControllerBase In FixedDatas.CentralControllers
            If foundController.CategoryKey = controllerType Then
                controller = foundController
                Exit For
            End If
        Next
        Return controller
    End Function


    ''' <summary>
    ''' Acts only in 海外版 mode; in any other mode the label text is left untouched, not cleared. Only
    ''' the top-level nodes of instanceC1TreeView are checked for an SC node, not their descendants.
    ''' </summary>
    Private Sub RefreshWarningComment()
        If _root.ApplicationMode <> Root.ApplicationModeKeys.海外版 Then Return

        Dim isSCAvailable As Boolean = False
        For Each node As C1TreeNode In instanceC1TreeView.Nodes
            If GetNodeType(node) = CentralControllerNodeTypes.SC Then
                isSCAvailable = True
                Exit For
            End If
        Next

        If isSCAvailable Then
            ' The resource text uses "|" as its line separator, and each one is replaced with
            ' vbCrLf so the label wraps onto separate lines.
            WarningMessageLabel.Text = _root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 20).Replace("|", vbCrLf)
        Else
            WarningMessageLabel.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Holds one node's counts against their limits, plus any error messages. Clear resets the
    ''' type, the counts and the errors but not the Max or Recommended fields, so limits survive a
    ''' recount. A limit of 0 is treated by the presenter as no limit, because red is applied only
    ''' when the maximum is positive.
    ''' </summary>
    Private Class CheckResult
        Public Enum ResultTypes
            ''' <summary>
            ''' None is -1 and System starts at 1, so Line, Link and TubingSystem take 2, 3 and 4 by
            ''' implicit increment.
            ''' </summary>
            None = -1
            System = 1
            Line
            Link
            TubingSystem
        End Enum
        Public NumberOfOutdoorUnits As Integer = 0
        Public NumberOfIndoorUnits As Integer = 0
        Public NumberOfControllers As Integer = 0
        Public NumberOfCommunicationAdaptors As Integer = 0
        Public MaxNumberOfOutdoorUnits As Integer = 0
        Public MaxNumberOfIndoorUnits As Integer = 0
        Public MaxNumberOfControllers As Integer = 0
        Public MaxNumberOfCommunicationAdaptors As Integer = 0
        Public RecommendedNumberOfIndoorUnits As Integer = 0
        Public NumberOfPulseMeters As Integer = 0
        Public MaxNumberOfPulseMeters As Integer = 0
        Public ResultType As ResultTypes = ResultTypes.None

        ''' <summary>
        ''' HasError is derived only from this list, so adding a message is what flags the node as
        ''' failing.
        ''' </summary>
        Public Errors As New List(Of String)

        Public ReadOnly Property HasError As Boolean
            Get
                Return Errors.Count > 0
            End Get
        End Property

        Public Sub Clear()
            ResultType = ResultTypes.None
            NumberOfOutdoorUnits = 0
            NumberOfIndoorUnits = 0
            NumberOfControllers = 0
            NumberOfPulseMeters = 0
            NumberOfCommunicationAdaptors = 0
            Errors.Clear()
        End Sub
    End Class

    ''' <summary>
    ''' Stored in C1TreeNode.Tag. RelatedObject is typed Object and cast by handlers according to
    ''' NodeType: a TubingSystem for 系統 nodes and a FixedPAIMSSoftware check for PA_OP nodes. Each
    ''' instance creates its own CheckResult.
    ''' </summary>
    Private Class NodeInformation
        Public NodeType As CentralControllerNodeTypes = CentralControllerNodeTypes.None
        Public NodeText As String = ""
        Public Number As Integer = 0
        Public RelatedObject As Object = Nothing
        Public Result As New CheckResult
        Public Sub New(ByVal typeValue As CentralControllerNodeTypes)
            NodeType = typeValue
        End Sub
    End Class

    ''' <summary>
    ''' Draws a node as a two-row grid. Row 0 is a RowPanel with the name and a bracketed summary of
    ''' counts; row 1 holds the error text. The elements are created once and reused, and SetValue
    ''' rewrites their text and colors on each call.
    ''' </summary>
    Private Class ResultCustomNodeContentPresenter
        Inherits CustomContentPresenter

        ''' <summary>
        ''' Each TextElement gets its own Style instance, so changing ForeColor on one count does
        ''' not recolor the other elements.
        ''' </summary>
        Private _name As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _startBlacket As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _ouCount As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _ouMark As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _iuCount As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _iuMark As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _ccCount As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _ccMark As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}
        Private _endBlacket As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}

        Private _errorText As New C1.Framework.TextElement With {.Style = New C1.Framework.Style}

        ''' <summary>
        ''' Far vertical alignment places the children at the bottom of the row, so texts of
        ''' different heights share a baseline area.
        ''' </summary>
        Private _rp As New C1.Framework.RowPanel With {.Style = New C1.Framework.Style With {.VerticalAlignment = C1.Framework.Alignment.Far}}
        Private _rpError As New C1.Framework.RowPanel With {.Style = New C1.Framework.Style With {.VerticalAlignment = C1.Framework.Alignment.Far}}

        Private _gp As New C1.Framework.GridPanel
        Public Sub New()
            MyBase.New()
            ' Rows must exist before Item(0, 0) and Item(1, 0) are assigned, which is why each
            ' Rows.Add precedes its cell assignment.
            _gp.Rows.Add()
            _rp.Children.Add(_name)
            _rp.Children.Add(_startBlacket)
            _rp.Children.Add(_ouCount)
            _rp.Children.Add(_ouMark)
            _rp.Children.Add(_iuCount)
            _rp.Children.Add(_iuMark)
            _rp.Children.Add(_ccCount)
            _rp.Children.Add(_ccMark)
            _rp.Children.Add(_endBlacket)
            _gp.Item(0, 0).Element = _rp

            _gp.Rows.Add()
            _rpError.Children.Add(_errorText)
            _gp.Item(1, 0).Element = _rpError
        End Sub

        ''' <summary>
        ''' Appends only the first error message to the name. The tree's ApplyNodeCellToolTipText
        ''' handler builds a tooltip that lists every error instead.
        ''' </summary>
        Public Overrides ReadOnly Property ToolTipText As String
            Get
                Dim nodeText As String = _name.Text
                Dim ni As NodeInformation = CType(Node.Tag, NodeInformation)
                If ni.Result.HasError Then
                    nodeText &= vbCrLf & ni.Result.Errors(0)
                End If
                Return nodeText
            End Get
        End Property

        ''' <summary>
        ''' The passed value is ignored; everything is read from Node.Tag and Node.GetValue(0).
        ''' </summary>
        Public Overrides Sub SetValue(ByVal value As Object)

            ' Nodes without a NodeInformation show only their column-0 value, and the error row is
            ' hidden.
            If Node.Tag Is Nothing OrElse Not (TypeOf Node.Tag Is NodeInformation) Then
                _name.Text = Node.GetValue(0).ToString
                _gp.Rows(1).Visible = False
                Me.Child = _gp
                Return
            End If

            Dim info As NodeInformation = DirectCast(Node.Tag, NodeInformation)
            Select Case info.NodeType
                ' These node types get the bracketed count summary; all other types fall to Case
                ' Else and show just their value.
                Case CentralControllerNodeTypes.系統 _
                    , CentralControllerNodeTypes.IC _
                    , CentralControllerNodeTypes.CA _
                    , CentralControllerNodeTypes.PA _
                    , CentralControllerNodeTypes.SC _
                    , CentralControllerNodeTypes.Link _
                    , CentralControllerNodeTypes.ThirdParty _
                    , CentralControllerNodeTypes.CloudController _
                    , CentralControllerNodeTypes.SeriparaIO _
                    , CentralControllerNodeTypes.PA_Line _
                    , CentralControllerNodeTypes.RemoteStation

                    _name.Text = info.NodeText
                    _startBlacket.Text = " [ "
                    _ouCount.Text = info.Result.NumberOfOutdoorUnits.ToString
                    ' Red appears only when a positive maximum is exceeded. For example, max 50
                    ' with 51 units is red, but with max 0 any count stays black.
                    If info.Result.MaxNumberOfOutdoorUnits > 0 AndAlso info.Result.NumberOfOutdoorUnits > info.Result.MaxNumberOfOutdoorUnits Then
                        _ouCount.Style.ForeColor = Color.Red
                    Else
                        _ouCount.Style.ForeColor = Color.Black
                    End If
                    ' The labels follow PpgGlobalModule.ApplicationMode, while the warning and
                    ' delete messages elsewhere read _root.ApplicationMode.
                    If PpgGlobalModule.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        _ouMark.Text = " ODU "
                    Else
                        _ouMark.Text = " 室外機 "
                    End If
                    _iuCount.Text = info.Result.NumberOfIndoorUnits.ToString
                    ' When a recommended value is set there are three levels. With recommended 32
                    ' and max 64, a count of 30 is black, 40 is magenta and 70 is red. Without a
                    ' recommended value only red or black is used.
                    If info.Result.RecommendedNumberOfIndoorUnits > 0 Then
                        If info.Result.MaxNumberOfIndoorUnits > 0 AndAlso info.Result.NumberOfIndoorUnits > info.Result.MaxNumberOfIndoorUnits Then
                            _iuCount.Style.ForeColor = Color.Red
                        ElseIf info.Result.NumberOfIndoorUnits > info.Result.RecommendedNumberOfIndoorUnits Then
                            _iuCount.Style.ForeColor = Color.Magenta
                        Else
                            _iuCount.Style.ForeColor = Color.Black
                        End If
                    Else
                        If info.Result.MaxNumberOfIndoorUnits > 0 AndAlso info.Result.NumberOfIndoorUnits > info.Result.MaxNumberOfIndoorUnits Then
                            _iuCount.Style.ForeColor = Color.Red
                        Else
                            _iuCount.Style.ForeColor = Color.Black
                        End If
                    End If
                    If PpgGlobalModule.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                        _iuMark.Text = " IDU "
                    Else
                        _iuMark.Text = " 室内機 "
                    End If
                    ' The controller count and its mark are set for every listed type except 系統.
                    If info.NodeType <> CentralControllerNodeTypes.系統 Then
                        _ccCount.Text = info.Result.NumberOfControllers.ToString
                        If info.Result.MaxNumberOfControllers > 0 AndAlso info.Result.NumberOfControllers > info.Result.MaxNumberOfControllers Then
                            _ccCount.Style.ForeColor = Color.Red
                        Else
                            _ccCount.Style.ForeColor = Color.Black
                        End If
                        If PpgGlobalModule.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            _ccMark.Text = " CCD "
                        Else
                            _ccMark.Text = " 制御機器 "
                        End If
                    End If
                    _endBlacket.Text = " ]"
                    ' The error row is shown only when errors exist. Each message gets a "・"
                    ' prefix and a line break between them, so two errors display as two bulleted
                    ' lines.
                    If info.Result.HasError Then
                        _gp.Rows(1).Visible = True
                        Dim errorText As String = ""
                        For Each e As String In info.Result.Errors
                            If errorText <> "" Then
                                errorText &= vbCrLf
                            End If
                            errorText &= "・" & e
                        Next
                        _errorText.Text = errorText
                        _errorText.Style.ForeColor = Color.Red
                    Else
                        _errorText.Text = ""
                        _errorText.Style.ForeColor = Color.Black
                        _gp.Rows(1).Visible = False
                    End If
                ' Unlisted node types show their column-0 value with no counts and no error row.
                Case Else
                    _name.Text = Node.GetValue(0).ToString
                    _gp.Rows(1).Visible = False
            End Select
            Me.Child = _gp
        End Sub
        Public Overrides Sub SetFormat(ByVal format As String)
            ' 値の表示書式は考慮する必要なし
        End Sub
    End Class

#Region "InitializeForm"
    ''' <summary>
    ''' Runs only outside design mode and only for resizable border styles. It restores the saved
    ''' size, then centres the form on the main window with integer division. For example, a main
    ''' window at X 100 and width 1200 with a dialog of width 800 gives X = 100 + 400 \ 2 = 300.
    ''' </summary>
    Public Sub InitializeForm()
        If Not Me.DesignMode Then
            If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                Me.Location = New System.Drawing.Point(_root.MainWindow.Location.X + (_root.MainWindow.Width - Me.Size.Width) \ 2,
                    _root.MainWindow.Location.Y + (_root.MainWindow.Height - Me.Size.Height) \ 2)
                ' Runs after the centred location has been assigned, so it acts on that position
                ' rather than the default.
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub
#End Region

#Region "Form Events"
    ''' <summary>
    ''' Outside design mode, resets the main window's cursor to the default once this dialog has
    ''' loaded.
    ''' </summary>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.DesignMode Then
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Uses the same border-style test as InitializeForm, so bounds are saved only for forms whose
    ''' size is later restored.
    ''' </summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Saves before setting DialogResult, and hides rather than closing so the form instance
    ''' remains available to its owner.
    ''' </summary>
    Private Sub _okButton_Click(sender As Object, e As EventArgs) Handles _okButton.Click
        SaveData(Nothing)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Skips SaveData, so edits made in the trees are not written.
    ''' </summary>
    Private Sub _cancelButton_Click(sender As Object, e As EventArgs) Handles _cancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub instanceC1TreeView_SelectionChanged(sender As Object, e As C1TreeViewEventArgs) Handles instanceC1TreeView.SelectionChanged
        RefreshEnabledState()
    End Sub

    ''' <summary>
    ''' Only the right button opens the menu. The click point is converted to screen coordinates,
    ''' and the menu's Opening handler refreshes which items are enabled.
    ''' </summary>
    Private Sub instanceC1TreeView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles instanceC1TreeView.MouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            popupContextMenuStrip.Show(instanceC1TreeView.PointToScreen(e.Location))
        End If
    End Sub

    ''' <summary>
    ''' Only Up, Down and Delete are handled; other keys return before any state refresh. The state
    ''' is refreshed first so that each button's Enabled flag matches the current selection before
    ''' PerformClick. Up and Down move nodes only with Ctrl held; plain arrows just refresh.
    ''' </summary>
    Private Sub instanceC1TreeView_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles instanceC1TreeView.PreviewKeyDown
        Select Case e.KeyCode
            Case Keys.Up, Keys.Down, Keys.Delete
            Case Else
                Return
        End Select
        RefreshEnabledState()
        If e.KeyCode = Keys.Delete Then
            If deleteToolStripButton.Enabled Then
                deleteToolStripButton.PerformClick()
            End If
        ElseIf e.Control Then
            Dim button As ToolStripButton = If(e.KeyCode = Keys.Up, moveUpToolStripButton, moveDownToolStripButton)
            If button.Enabled Then
                button.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Joins every error message with line breaks and no bullet. When there are no errors, the
    ''' event's ToolTipText is left as it was supplied.
    ''' </summary>
    Private Sub instanceC1TreeView_ApplyNodeCellToolTipText(sender As Object, e As C1TreeViewToolTipTextEventArgs) Handles instanceC1TreeView.ApplyNodeCellToolTipText
        If e.Node.Tag IsNot Nothing AndAlso TypeOf e.Node.Tag Is NodeInformation Then
            Dim info As NodeInformation = DirectCast(e.Node.Tag, NodeInformation)
            If info.Result.Errors.Count > 0 Then
                Dim errorText As String = ""
                For Each e2 As String In info.Result.Errors
                    If errorText.Length > 0 Then
                        errorText &= vbCrLf
                    End If
                    errorText &= e2
                Next
                e.ToolTipText = errorText
            End If
        End If
    End Sub

    Private Sub popupContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles popupContextMenuStrip.Opening
        RefreshEnabledState()
    End Sub

    ''' <summary>
    ''' Shared by the menu item and the toolbar button. A selected PA_Line is resolved to its
    ''' parent, and only a PA node gets a new line, followed by line renumbering and
    ''' PostRefreshResult.
    ''' </summary>
    Private Sub addNewLineToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles addNewLineToolStripMenuItem.Click, addLineToolStripButton.Click
        If instanceC1TreeView.SelectedNodes.Length > 0 Then
            Dim node As C1TreeNode = instanceC1TreeView.SelectedNodes(0)
            If GetNodeType(node) = CentralControllerNodeTypes.PA_Line Then
                node = node.ParentCollection.Parent
            End If
            If GetNodeType(node) = CentralControllerNodeTypes.PA Then
                AddLineNodeToP_AIMS(node)
                RefreshLineNumber(node)
                PostRefreshResult()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Derives the delete and add-line permissions from the first selected node, then mirrors them
    ''' onto the paired menu items and refreshes the move buttons. With nothing selected, everything
    ''' is disabled.
    ''' </summary>
    Private Sub RefreshEnabledState()
        Dim addLineEnabled As Boolean = False
        Dim deleteEnabled As Boolean = False
        With instanceC1TreeView
            Dim selectNode As C1TreeNode = If(.SelectedNodes.Length > 0, .SelectedNodes(0), Nothing)
            If selectNode IsNot Nothing Then
                Select Case GetNodeType(selectNode)
                    ' Link nodes leave both delete and add-line disabled.
                    Case CentralControllerNodeTypes.Link
                    ' A CA node may be deleted only while its parent keeps more CA nodes than the
                    ' minimum, which is 1 in general and 0 under an IC. One CA under an IC gives 1
                    ' > 0, so delete is enabled; one CA elsewhere gives 1 > 1, so it is disabled.
                    Case CentralControllerNodeTypes.CA
                        Dim defaultValue As Integer = 1
                        If GetNodeType(selectNode.ParentCollection.Parent) = CentralControllerNodeTypes.IC Then
                            defaultValue = 0
                        End If
                        If GetNodeTypeCount(selectNode.ParentCollection.Parent, CentralControllerNodeTypes.CA) > defaultValue Then
                            deleteEnabled = True
                        End If
                    Case CentralControllerNodeTypes.室内機
                        deleteEnabled = False
                    ' The line count is always taken from the PA node. Adding is allowed below 8
                    ' lines, so at 8 the add button is disabled. A PA node can always be deleted,
                    ' but a line only while more than one exists.
                    Case CentralControllerNodeTypes.PA, CentralControllerNodeTypes.PA_Line
                        Dim node As C1TreeNode = selectNode
                        If GetNodeType(selectNode) = CentralControllerNodeTypes.PA_Line Then
                            node = selectNode.ParentCollection.Parent
                        End If
                        Dim nodeCount As Integer = GetLineCount(node)
                        If nodeCount < 8 Then
                            addLineEnabled = True
                        End If
                        If GetNodeType(selectNode) = CentralControllerNodeTypes.PA OrElse nodeCount > 1 Then
                            deleteEnabled = True
                        End If
                    ' Delete is enabled here for these types, but deleteToolStripMenuItem_Click
                    ' applies its own checks; for example, it refuses PA_OP basic software.
                    Case CentralControllerNodeTypes.PA_OP _
                        , CentralControllerNodeTypes.SC
                        deleteEnabled = True
                    Case Else
                        deleteEnabled = True
                End Select
            End If
        End With
        deleteToolStripButton.Enabled = deleteEnabled
        deleteToolStripMenuItem.Enabled = deleteToolStripButton.Enabled
        addLineToolStripButton.Enabled = addLineEnabled
        addNewLineToolStripMenuItem.Enabled = addLineToolStripButton.Enabled
        RefreshUpDownButtonState()
    End Sub

    ''' <summary>
    ''' CA, PA_Line, Link and 室内機 nodes never move. Other nodes move within their sibling
    ''' collection: the first can only go down, the last only up, and middle nodes both ways. A
    ''' single sibling can move neither way.
    ''' </summary>
    Private Sub RefreshUpDownButtonState()
        Dim moveUpEnabled As Boolean = False
        Dim moveDownEnabled As Boolean = False
        If instanceC1TreeView.SelectedNodes.Length > 0 Then
            Dim node As C1TreeNode = instanceC1TreeView.SelectedNodes(0)
            Select Case GetNodeType(node)
                Case CentralControllerNodeTypes.CA, CentralControllerNodeTypes.PA_Line, CentralControllerNodeTypes.Link, CentralControllerNodeTypes.室内機
                Case Else
                    If node.ParentCollection IsNot Nothing Then
                        Dim nodes As C1TreeNodeCollection = node.ParentCollection
                        Dim nodeIndex As Integer = GetNodeIndex(nodes, node)
                        If nodeIndex = 0 Then
                            If nodes.Count > 1 Then
                                moveDownEnabled = True
                            End If
                        ElseIf nodeIndex = nodes.Count - 1 Then
                            If nodes.Count > 1 Then
                                moveUpEnabled = True
                            End If
                        ElseIf nodes.Count > 1 Then
                            moveUpEnabled = True
                            moveDownEnabled = True
                        End If
                    End If
            End Select
        End If
        moveUpToolStripButton.Enabled = moveUpEnabled
        moveDownToolStripButton.Enabled = moveDownEnabled
        moveUpToolStripMenuItem.Enabled = moveUpEnabled
        moveDownToolStripMenuItem.Enabled = moveDownEnabled
    End Sub

    ''' <summary>
    ''' Decides per node type whether the selected node can be removed. It may widen the target to
    ''' the parent, and it gathers tubing systems to put back into the system tree afterwards.
    ''' </summary>
    Private Sub deleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles deleteToolStripButton.Click, deleteToolStripMenuItem.Click
        If instanceC1TreeView.SelectedNodes.Length > 0 Then
            Dim node As C1TreeNode = instanceC1TreeView.SelectedNodes(0)
            Dim tubingSystems As New List(Of TubingSystem) 'System以下を削除しようとしたときにseriara以下にSystemが配置されていれば再度表示する
            Dim canDelete As Boolean = False
            Dim isDeletedLine As Boolean = False
            Dim deletedLineRootNode As C1TreeNode = Nothing
            Dim nodeInfo As NodeInformation = DirectCast(node.Tag, NodeInformation)
            Select Case GetNodeType(node)
                ' A line is deletable only while its PA has more than one line. The PA is
                ' remembered so its remaining lines can be renumbered after removal.
                Case CentralControllerNodeTypes.PA_Line
                    If GetLineCount(node.ParentCollection.Parent) > 1 Then
                        canDelete = True
                        isDeletedLine = True
                        deletedLineRootNode = node.ParentCollection.Parent
                    End If
                Case CentralControllerNodeTypes.PA_OP
                    ' Only PA_OP nodes whose RelatedObject is a FixedPAIMSSoftware that is not
                    ' IsBasicSoftware can be deleted.
                    If TypeOf nodeInfo.RelatedObject Is FixedPAIMSSoftware AndAlso Not DirectCast(nodeInfo.RelatedObject, FixedPAIMSSoftware).IsBasicSoftware Then
                        canDelete = True
                    End If
                Case CentralControllerNodeTypes.CA
                    canDelete = True
                Case CentralControllerNodeTypes.系統
                    canDelete = True
                    ' The node's TubingSystem is recorded before removal so it can be re-added to
                    ' systemC1TreeView below.
                    tubingSystems.Add(DirectCast(DirectCast(node.Tag, NodeInformation).RelatedObject, TubingSystem))
                Case CentralControllerNodeTypes.SeriparaIO
                    ' When this is the only SeriparaIO under its parent, the parent is removed
                    ' instead. With two SeriparaIO nodes, only the selected one goes.
                    If GetNodeTypeCount(node.ParentCollection.Parent, CentralControllerNodeTypes.SeriparaIO) = 1 Then
                        node = node.ParentCollection.Parent
                    End If
                    canDelete = True
                ' Link nodes are never deleted and fall through to the warning message.
                Case CentralControllerNodeTypes.Link
                Case Else
                    canDelete = True
            End Select
            If canDelete Then
                ' Receives the list while the subtree still exists, before RemoveTreeNode discards
                ' it.
                AddListConnnectedTubingSystems(node, tubingSystems)
                RemoveTreeNode(node)
                If isDeletedLine Then
                    ' Line renumbering runs before RefreshNumbers and PostRefreshResult, so later
                    ' steps see the updated line numbers.
                    RefreshLineNumber(deletedLineRootNode)
                End If
                RefreshNumbers()
                PostRefreshResult()
            Else
                ' The message language follows _root.ApplicationMode: 国内 gets the Japanese text,
                ' and any other mode gets English.
                Dim message As String = nodeInfo.NodeText & vbCrLf & vbCrLf & If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "この項目は削除できません。", "This item cannot be deleted.")
                MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' The list is non-empty only after a successful deletion, because every case that adds
            ' to it also sets canDelete.
            If tubingSystems.Count > 0 Then
                For Each ts As TubingSystem In tubingSystems
                    AddSystemTreeNodes(systemC1TreeView, ts, systemC1TreeView.Nodes, False, False)
                Next
            End If
        End If
        ' Runs after every delete request, even with no selection, since a removed SC node changes
        ' whether the warning is shown.
        RefreshWarningComment()
    End Sub

    Private Sub expandSystemNodeToolStripButton_Click(sender As Object, e As EventArgs) Handles expandSystemNodeToolStripButton.Click
        ExpandSystemTree(expandSystemNodeToolStripButton.Checked)
    End Sub

    ''' <summary>
    ''' The direction comes from the sender, which is up for the up button or menu item and down
    ''' otherwise. Bounds depend on RefreshUpDownButtonState having disabled out-of-range moves. The
    ''' moved node is reselected at its new index, then numbers and button states are refreshed.
    ''' </summary>
    Private Sub moveToolStripButton_Click(sender As Object, e As EventArgs) Handles moveUpToolStripButton.Click, moveDownToolStripButton.Click, moveUpToolStripMenuItem.Click, moveDownToolStripMenuItem.Click
        If instanceC1TreeView.SelectedNodes.Length > 0 Then
            Dim node As C1TreeNode = instanceC1TreeView.SelectedNodes(0)
            Dim index As Integer = GetNodeIndex(node.ParentCollection, node)
            Dim newIndex As Integer = If(sender Is moveUpToolStripButton Or sender Is moveUpToolStripMenuItem, index - 1, index + 1)
            node.ParentCollection.Move(index, newIndex)
            node.ParentCollection.Item(newIndex).Selected = True
            RefreshNumbers()
            RefreshEnabledState()
        End If
    End Sub

    ''' <summary>
    ''' Passes a fresh CentralizedControllerNodes to SaveData, where OK passes Nothing. The Using
    ''' block disposes the preview dialog once it closes.
    ''' </summary>
    Private Sub _previewButton_Click(sender As Object, e As EventArgs) Handles _previewButton.Click
        Dim nodes As New CentralizedControllerNodes(Nothing)
        SaveData(nodes)

        Using dia As New CentralControlDiagramPreviewDiagram(_root, nodes)
            dia.ShowDialog(Me)
        End Using
    End Sub
#End Region

#Region "DesignModeに対応するため記載"
#End Region


End Class
End Namespace
