' Builds and keeps in step three tree views in the centralized control equipment dialog: a palette
' of available controllers (classC1TreeView), a list of selectable tubing systems
' (systemC1TreeView), and the arrangement tree (instanceC1TreeView) that is stored in the
' document's Controllers collection. Every node carries a NodeInformation in its Tag, which holds
' the node type and related object and is read by GetNodeType, SaveData and LoadData. LoadData
' rebuilds the arrangement tree recursively from saved CentralizedControllerNode objects, takes
' each loaded system out of the selection tree, prunes systems that are no longer in the document,
' and then renumbers. It also posts a window message so that RefreshResult runs later from
' WndProc. SaveData flattens the arrangement tree depth-first and rewrites the controller
' collection, linking children to parents by the keys assigned during that walk.
Imports C1.Win.TreeView
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace DialogObjects
Partial Public Class CentralizedControlEquipmentDialog
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region "Constants"
#End Region

#Region "Variables"
#End Region


#Region "方法"



#Region "編成ツリーの初期化"
    ''' <summary>
    ''' 編成ツリーの初期化
    ''' </summary>
    Private Sub InitializeEquipmentTree()
        ' Layout is suspended while nodes are added in bulk and resumed at the end of the method,
        ' so the matching ResumeLayout must stay on every path.
        classC1TreeView.SuspendLayout()

        '各コントローラーを増やす
        Dim first As Boolean = True
        ' Shared parent for all third-party controllers. It is created when the first third-party
        ' entry appears and takes that entry's category name.
        Dim firstController As C1.Win.TreeView.C1TreeNode = Nothing
        For Each controller As FixedCentralControllerBase In FixedDatas.CentralControllers
            ' Hidden controllers get no node in the palette at all.
            If controller.HideFlag Then
                Continue For
            End If

            Dim nodeType As CentralControllerNodeTypes = GetNodeKeyFromCentralControllerCategoryKey(controller.CategoryKey)
            Dim nodeInfo As New NodeInformation(nodeType)
            nodeInfo.RelatedObject = controller
            ' True only for the third-party category. Those controllers are grouped under one root
            ' instead of each getting its own root node.
            If controller.CategoryKey = CentralControllerTypes.ThirdPartyExternalController = True Then
                'サードパーティコントローラーの場合
                If firstController Is Nothing Then
                    ' The group root gets a NodeInformation with the node type only and no
                    ' RelatedObject, so code reading the root's Tag finds no controller there.
                    Dim rootInfo As New NodeInformation(nodeInfo.NodeType)
                    firstController = classC1TreeView.Nodes.Add(controller.CategoryName)
                    firstController.Tag = rootInfo

                    firstController.Images.Add(GetImageIndex(nodeType))
                    firstController.Expand()
                End If

                ' Third-party children are labelled by model number alone, because the category
                ' name is already shown on the group root.
                Dim thirdPartyNode As C1.Win.TreeView.C1TreeNode = firstController.Nodes.Add(controller.ModelNumber)

                thirdPartyNode.Tag = nodeInfo
                thirdPartyNode.Images.Add(GetImageIndex(nodeType))
            Else
                'サードパーティコントローラー以外
                Dim ctrlNode As C1.Win.TreeView.C1TreeNode = classC1TreeView.Nodes.Add(GetNodeText(controller))

                ' The Tag links the palette node back to its controller definition through
                ' RelatedObject.
                ctrlNode.Tag = nodeInfo
                ctrlNode.Images.Add(GetImageIndex(nodeType))

                ' Only P_AIMS controllers get child nodes. Every other category stays a leaf node.
                Select Case controller.CategoryKey
                    Case CentralControllerTypes.P_AIMS
                        Dim pams As FixedP_AIMS = DirectCast(controller, FixedP_AIMS)
                        ' A software entry is listed only if its category equals the controller's
                        ' PAIMSCategoryKey and its key appears in AvailableSoftwareKeys. Failing
                        ' either test skips it.
                        For Each software As FixedPAIMSSoftware In FixedDatas.PAIMSSoftwares
                            If software.Category <> pams.PAIMSCategoryKey Then
                                Continue For
                            End If

                            If pams.AvailableSoftwareKeys.Contains(software.Key) = False Then
                                Continue For
                            End If

                            ' The label has no space before the bracket, unlike GetNodeText. For
                            ' example, name "Energy" with model "E1" gives "Energy[E1]".
                            Dim node As C1.Win.TreeView.C1TreeNode = ctrlNode.Nodes.Add(software.Name & "[" & software.ModelNumber & "]")
                            node.Images.Add(ImageIndexes.Softwares)
                            Dim nodeInfo2 As New NodeInformation(CentralControllerNodeTypes.PA_OP)
                            nodeInfo2.RelatedObject = software
                            node.Tag = nodeInfo2
                        Next
                        If first Then
                            first = False
                            ctrlNode.Expand()
                        End If


                End Select
            End If
        Next

        classC1TreeView.ResumeLayout()
    End Sub


    ''' <summary>
    ''' ノードテキストを取得する
    ''' </summary>
    ''' <param name="controller"></param>
    ''' <returns></returns>
    Private Function GetNodeText(controller As FixedCentralControllerBase) As String
        ' ProductName is preferred and CategoryName is used when it is empty. The model number is
        ' then appended, except for P_AIMS. For example, an empty ProductName, CategoryName
        ' "Adapter" and model "AB-1" give "Adapter [AB-1]".
        Dim ret As String = ""
        If controller.ProductName.Length > 0 Then
            ret = controller.ProductName
        Else
            ret = controller.CategoryName
        End If
        If controller.CategoryKey <> CentralControllerTypes.P_AIMS AndAlso controller.ModelNumber.Length > 0 Then
            ret = ret & " [" & controller.ModelNumber & "]"
        End If
        Return ret
    End Function

#End Region

#Region "TubingSystemのツリーを追加"

    ''' <summary>
    ''' システム選択ツリーの初期化
    ''' </summary>
    Private Sub InitializeSystemTree()
        systemC1TreeView.SuspendLayout()

        ' Only systems in drawing mode 系統図 that have at least one outdoor unit are offered for
        ' selection.
        For Each ts As TubingSystem In _document.TubingSystems
            If ts.DrawingMode <> DrawingModeKeys.系統図 Then
                Continue For
            End If
            If ts.OutdoorUnits.Count = 0 Then
                Continue For
            End If

            AddSystemTreeNodes(systemC1TreeView, ts, systemC1TreeView.Nodes)
        Next

        systemC1TreeView.ResumeLayout()
    End Sub

#End Region

#Region "データの保存"
    ''' <summary>
    ''' データの保存
    ''' </summary>
    ''' <param name="controllers"></param>
    Private Sub SaveData(Optional controllers As CentralizedControllerNodes = Nothing)
        ' When no target collection is passed, the document's own Controllers collection is
        ' overwritten.
        Dim ctrls As CentralizedControllerNodes = controllers
        If ctrls Is Nothing Then
            ctrls = _document.Controllers
        End If

        ' The walk is depth-first and pre-order, so every parent is saved before its children. The
        ' parent lookup in nodeKeys below relies on that order.
        Dim nodes As New List(Of C1TreeNode)
        For Each node As C1TreeNode In instanceC1TreeView.Nodes
            nodes.AddRange(GetAllChldNodes(node))
        Next

        Dim nodeKeys As New Dictionary(Of C1TreeNode, Integer)
        ' Keys start at 1. Each next key is one more than the key Add actually returned, so the
        ' sequence follows whatever the collection assigns.
        Dim key As Integer = 1

        ' The collection is cleared and rebuilt entirely from the tree, so saved entries with no
        ' node in the tree are dropped.
        ctrls.Clear()

        For Each node As C1TreeNode In nodes
            Dim ninfo As NodeInformation = node.Tag

            Dim ctrl As CentralizedControllerNode = ctrls.Add(key)
            key = ctrl.Key + 1
            ctrl.NodeText = ninfo.NodeText
            ctrl.Type = GetNodeType(node)
            ctrl.Number = ninfo.Number
            ctrl.RelatedObject = ninfo.RelatedObject

            ' Root nodes have no parent, so ctrl.Parent stays Nothing. For example, root A saved
            ' with key 1 and its child B with key 2 give B.Parent = the item at key 1.
            If node.ParentCollection.Parent IsNot Nothing Then
                If nodeKeys.ContainsKey(node.ParentCollection.Parent) Then
                    ctrl.Parent = ctrl.OwnerCollection.Item(nodeKeys.Item(node.ParentCollection.Parent))
                End If
            End If
            nodeKeys.Add(node, ctrl.Key)
        Next

        ' Childs lists are filled in a second pass, once every Parent has been set. They follow
        ' the collection's enumeration order.
        For Each ctrl As CentralizedControllerNode In ctrls
            If ctrl.Parent Is Nothing Then
                Continue For
            End If

            ctrl.Parent.Childs.Add(ctrl)
        Next
    End Sub

#End Region

#Region "データの読み込み"
    ''' <summary>
    ''' データの読み込み
    ''' </summary>
    Private Sub LoadData()
        ' Recursion starts only from root entries, and LoadChildNodes reaches the rest through
        ' Childs.
        For Each ctrl As CentralizedControllerNode In _document.Controllers
            If ctrl.Parent Is Nothing Then
                LoadChildNodes(ctrl, instanceC1TreeView.Nodes)
            End If
        Next

        Dim removeTreeNodes As New List(Of C1.Win.TreeView.C1TreeNode)

        ' GetAllChldNodes includes the node itself, so root nodes are checked here as well.
        For Each node As C1TreeNode In instanceC1TreeView.Nodes
            For Each child As C1TreeNode In GetAllChldNodes(node)
                ' System nodes follow the expand toggle on the toolbar. A system whose key matches
                ' no tubing system in the document is marked for removal.
                If GetNodeType(child) = CentralControllerNodeTypes.系統 Then
                    If expandSystemNodeToolStripButton.Checked = True Then
                        child.Expand()
                    Else
                        child.Collapse()
                    End If

                    Dim ts As TubingSystem = DirectCast(DirectCast(child.Tag, NodeInformation).RelatedObject, TubingSystem)
                    Dim key As Integer = ts.Key
                    Dim exist As Boolean = False
                    For Each ts1 As TubingSystem In _document.TubingSystems
                        If ts1.Key = key Then
                            exist = True
                            Exit For
                        End If
                    Next

                    If exist = False Then
                        removeTreeNodes.Add(child)
                    End If
                ElseIf child.HasChildren Then
                    child.Expand()
                End If
            Next
        Next

        ' Removal happens after the walk so that the tree is not changed while it is being
        ' enumerated.
        For Each node As C1.Win.TreeView.C1TreeNode In removeTreeNodes
            RemoveTreeNode(node)
        Next
        ' Renumbering runs after stale systems are removed, so numbers are not given to nodes that
        ' are about to go away.
        RefreshNumbers()
        PostRefreshResult()

        If instanceC1TreeView.Nodes.Count > 0 Then
            instanceC1TreeView.Nodes.Item(0).Selected = True
        End If

        RefreshEnabledState()
    End Sub

    ''' <summary>
    ''' A saved system entry is rebuilt by AddSystemTreeNodes rather than from its saved Childs, and
    ''' a system entry whose RelatedObject is Nothing adds no node. Every other type adds one node
    ''' and then recurses into its saved children.
    ''' </summary>
    Private Sub LoadChildNodes(parentCtrl As CentralizedControllerNode, nodes As C1TreeNodeCollection)
        If parentCtrl.Type = CentralControllerNodeTypes.系統 Then
            Dim ts As TubingSystem = DirectCast(parentCtrl.RelatedObject, TubingSystem)
            If ts IsNot Nothing Then
                AddSystemTreeNodes(instanceC1TreeView, ts, nodes)
                Dim existNode As C1.Win.TreeView.C1TreeNode = Nothing
                ' The matching node in the selection tree is found by object identity (Is), not by
                ' key, and is then removed from that tree.
                For Each node As C1.Win.TreeView.C1TreeNode In systemC1TreeView.Nodes
                    If GetNodeType(node) = CentralControllerNodeTypes.系統 Then
                        If DirectCast(DirectCast(node.Tag, NodeInformation).RelatedObject, TubingSystem) Is ts Then
                            existNode = node
                            Exit For
                        End If
                    End If
                Next
                If existNode IsNot Nothing Then
                    RemoveTreeNode(existNode)
                    Exit Sub
                End If
            End If
        Else
            ' The new node becomes the parent collection for this entry's saved children in the
            ' recursive calls below.
            Dim node1 As C1TreeNode = AddNode(nodes, parentCtrl.Type, parentCtrl.NodeText, GetImageIndex(parentCtrl.Type), parentCtrl.RelatedObject, -1, 0)
            For Each ctrl As CentralizedControllerNode In parentCtrl.Childs
                LoadChildNodes(ctrl, node1.Nodes)
            Next
        End If
    End Sub

    Private Function GetImageIndex(nodeType As CentralControllerNodeTypes) As ImageIndexes
        ' Any node type not listed below falls back to the Other image.
        Dim ret As ImageIndexes = ImageIndexes.Other
        Select Case nodeType
            Case CentralControllerNodeTypes.系統
                ret = ImageIndexes.OutdoorUnit
            Case CentralControllerNodeTypes.室内機
                ret = ImageIndexes.IndoorUnit
            Case CentralControllerNodeTypes.室内機_リモコン類
                ret = ImageIndexes.RemoteControllers
            Case CentralControllerNodeTypes.IC
                ret = ImageIndexes.IntelligentController
            Case CentralControllerNodeTypes.CA
                ret = ImageIndexes.CommunicationAdapter
            Case CentralControllerNodeTypes.PA
                ret = ImageIndexes.P_AIMS
            Case CentralControllerNodeTypes.PA_OP
                ret = ImageIndexes.Softwares
            Case CentralControllerNodeTypes.SC
                ret = ImageIndexes.SystemController
            Case CentralControllerNodeTypes.Link
                ret = ImageIndexes.Link
            Case CentralControllerNodeTypes.ThirdParty
                ret = ImageIndexes.ThirdPartyController
            Case CentralControllerNodeTypes.EmergencyShutdown
                ret = ImageIndexes.Emergency
            Case CentralControllerNodeTypes.CloudController
                ret = ImageIndexes.CloudController
            Case CentralControllerNodeTypes.SeriparaIO
                ret = ImageIndexes.SeriparaIOUnit
            Case CentralControllerNodeTypes.LonWorkInterface
                ret = ImageIndexes.LonWorkInterface
            Case CentralControllerNodeTypes.ONOFFController
                ret = ImageIndexes.ONOFFController
            Case CentralControllerNodeTypes.ScheduleTimer
                ret = ImageIndexes.ScheduleTimer
            Case CentralControllerNodeTypes.PA_Line
                ret = ImageIndexes.PA_Line
            Case CentralControllerNodeTypes.BACnetAdaptor
                ret = ImageIndexes.BACnetAdaptor
            Case CentralControllerNodeTypes.RemoteMonitoringAdaptor
                ret = ImageIndexes.RemoteMonitoringAdaptor
            Case CentralControllerNodeTypes.PulseMeter
                ret = ImageIndexes.PulseMeter
            Case CentralControllerNodeTypes.RemoteStation
                ret = ImageIndexes.RemoteStation
            Case CentralControllerNodeTypes.ControllerAdaptor
                ret = ImageIndexes.ControllerAdaptor
        End Select
        Return ret
    End Function
#End Region

#Region "編成情報の再計算の結果を受け取る"
    ''' <summary>
    ''' 編成情報の再計算の結果を受け取る
    ''' </summary>
    Private Sub PostRefreshResult()
        ' PostMessage only queues the message, so RefreshResult runs after the current handler
        ' returns to the message loop, not during this call.
        PostMessage(Me.Handle, WM_REFRESH_RESULT, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The custom message is handled here and not passed to the base class. All other messages go
    ''' through MyBase.WndProc unchanged.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Select Case m.Msg
            Case WM_REFRESH_RESULT
                RefreshResult()
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub
#End Region

#Region "Tubing Systemツリーノードの追加"
    ''' <summary>
    ''' Tubing Systemツリーノードの追加
    ''' </summary>
    ''' <param name="tv"></param>
    ''' <param name="ts"></param>
    ''' <param name="nodes"></param>
    ''' <param name="expand"></param>
    ''' <param name="addIndoorUnits">室内ユニットも追加する場合は、True。既定値はFalse。</param>
    Private Sub AddSystemTreeNodes(tv As C1.Win.TreeView.C1TreeView, ts As TubingSystem, nodes As C1TreeNodeCollection, Optional expand As Boolean = False, Optional addIndoorUnits As Boolean = False)
        ' Passing False means "use the toolbar toggle", so a caller cannot force a collapse while
        ' the toggle is checked.
        If expand = False Then
            expand = expandSystemNodeToolStripButton.Checked
        End If

        Dim txt As String = ts.SystemName
        ' The outdoor unit division is appended only when outdoor units exist. Otherwise the label
        ' is the bare system name.
        If ts.OutdoorUnits.Count > 0 Then
            txt = txt & " (" & ts.OutdoorUnitDivision.Text & ")"
        End If
        Dim snode As C1TreeNode = AddNode(nodes, CentralControllerNodeTypes.系統, txt, ImageIndexes.OutdoorUnit, ts, -1, 0)

        If addIndoorUnits = True Then
            '室内機
            For Each iu As IndoorUnit In ts.IndoorUnits
                ' The number shown is IndexOf plus one. A unit at index 0 with 5 kW cooling
                ' capacity reads "Indoor Unit 1 (5.0 kW " followed by its master division text.
                Dim txt1 As String = "Indoor Unit " & (iu.IndexOf + 1).ToString + " ("
                txt1 = txt1 & iu.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房).ToString("0.0") + " kW "
                txt1 = txt1 & iu.MasterDivision.Text & ")"
                AddNode(snode.Nodes, CentralControllerNodeTypes.室内機, txt1, ImageIndexes.IndoorUnit, iu, -1, 0)
            Next

            'コントローラーアダプター
            For Each iu As ControllerAdaptor In ts.ControllerAdaptors
                ' Controller adaptors are numbered the same way and labelled with the master's
                ' category name and model number in brackets.
                Dim txt1 As String = "Controller Adaptor " & (iu.IndexOf + 1).ToString + " ("
                txt1 = txt1 & iu.Master.CategoryName & " [" & iu.Master.ModelNumber & "])"
                AddNode(snode.Nodes, CentralControllerNodeTypes.ControllerAdaptor, txt1, ImageIndexes.ControllerAdaptor, iu, -1, 0)
            Next
        End If

        If expand = True Then
            snode.Expand()
        Else
            snode.Collapse()
        End If
    End Sub

#End Region

#Region "コントローラーノード種別の取得"
    ''' <summary>
    ''' コントローラーノード種別の取得
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Private Function GetNodeType(node As C1.Win.TreeView.C1TreeNode) As CentralControllerNodeTypes
        ' Returns None when the Tag is missing or is not a NodeInformation, so callers can test
        ' untagged nodes without casting.
        Dim ret As CentralControllerNodeTypes = CentralControllerNodeTypes.None
        If node.Tag IsNot Nothing AndAlso TypeOf (node.Tag) Is NodeInformation Then
            ret = DirectCast(node.Tag, NodeInformation).NodeType
        End If
        Return ret
    End Function
#End Region

#Region "USB LINK Systemの数を取得する"
    ''' <summary>
    ''' USB LINK Systemの数を取得する
    ''' </summary>
    ''' <param name="node"></param>
    Private Function GetNumberOfUsedLinkSystem(node As C1.Win.TreeView.C1TreeNode) As Integer
        ' Counts Link nodes across the whole subtree, including the given node itself.
        Dim ret As Integer = 0
        For Each child As C1.Win.TreeView.C1TreeNode In GetAllChldNodes(node)
            If child.Tag IsNot Nothing AndAlso TypeOf (child.Tag) Is NodeInformation Then
                If GetNodeType(child) = CentralControllerNodeTypes.Link Then
                    ret = ret + 1
                End If
            End If
        Next
        Return ret
    End Function
#End Region

#Region "すべてのノードの取得"
    ''' <summary>
    ''' すべてのノードの取得
    ''' </summary>
    ''' <param name="node"></param>
    ''' <returns></returns>
    Private Function GetAllChldNodes(node As C1TreeNode, Optional parentAdd As Boolean = True) As List(Of C1.Win.TreeView.C1TreeNode)
        ' The order is depth-first pre-order. parentAdd affects only the top call, because
        ' recursive calls use the default True, so all descendants are always returned.
        Dim ret As New List(Of C1.Win.TreeView.C1TreeNode)
        If parentAdd = True Then
            ret.Add(node)
        End If
        If node IsNot Nothing AndAlso node.HasChildren Then
            For Each node1 As C1TreeNode In node.Nodes
                ret.AddRange(GetAllChldNodes(node1))
            Next
        End If
        Return ret
    End Function
#End Region

#Region "番号の再振り"
    ''' <summary>
    ''' Numbers are reassigned from the parents down, inside BeginUpdate and EndUpdate so that the
    ''' tree redraws once.
    ''' </summary>
    Private Sub RefreshNumbers()
        instanceC1TreeView.BeginUpdate()

        ' _trasedNodes records which nodes have already been numbered in this pass, so it must be
        ' cleared before every refresh.
        _trasedNodes.Clear()

        '親から順番に振る
        Dim ordedTreeNodes As New List(Of C1TreeNode)


        For Each node As C1TreeNode In instanceC1TreeView.Nodes
            ' The root is numbered first. It appears again as the first item of its own subtree
            ' list, where it is numbered again unless _trasedNodes already holds it.
            UpdateUnitNumber(node)

            For Each node1 As C1TreeNode In GetAllChldNodes(node)
                ' A node already recorded is skipped, so after being recorded each node is updated
                ' at most once per refresh.
                If _trasedNodes.Contains(node1) Then
                    Continue For
                End If

                UpdateUnitNumber(node1)
                If _trasedNodes.Contains(node1) = False Then
                    _trasedNodes.Add(node1)
                End If
            Next
        Next

        instanceC1TreeView.EndUpdate()
    End Sub
#End Region

#End Region

End Class
End Namespace
