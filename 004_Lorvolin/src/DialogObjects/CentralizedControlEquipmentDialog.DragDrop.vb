' Implements drag and drop between the dialog's three C1 trees. The class tree and the system tree
' act as sources, and the instance tree is where nodes land. Each ItemDrag handler starts
' DoDragDrop with the dragged C1TreeNode as the data. A drop on the instance tree first runs
' instanceC1TreeView_DragCheck, which allows or rejects the move by comparing the dragged node's
' type with the type of the node under the pointer. instanceC1TreeView_DragDrop then builds new
' nodes through AddNode and refreshes the results, numbers and warning comment. When a system or
' instance drag reports Move back, the source node is removed, so a system is not left in two
' places.
Imports Lorvolin.DocumentObjects
Imports System.Reflection
Imports Lorvolin.FixedDataObjects
Imports Belnedex.Collections
Imports C1.Win.TreeView
Imports Lorvolin.Utilities

Namespace DialogObjects
Partial Public Class CentralizedControlEquipmentDialog
	Inherits Form

	Private Sub RefreshNodeText([node] As C1TreeNode)
		' The node's Tag must hold a NodeInformation, otherwise the cast fails. Column 0 is
		' overwritten with that object's NodeText.
		Dim text As String = DirectCast([node].Tag, NodeInformation).NodeText
		[node].SetValue(text, 0)
	End Sub
	Private Sub classC1TreeView_ItemDrag(sender As [Object], e As C1TreeViewItemDragEventArgs) Handles classC1TreeView.ItemDrag
		Dim treeView As C1TreeView = DirectCast(sender, C1TreeView)
		Dim node As C1TreeNode = Nothing
		If e.Nodes.Length = 1 Then
			node = e.Nodes(0)
			' Initialize the drag and drop operation.
			node.Selected = True
			treeView.Focus()
			' In the class tree only leaf nodes can be dragged, with one exception: a PA node can
			' be dragged even when it has children.
			If node.Nodes.Count = 0 OrElse Me.GetNodeType(node) = CentralControllerNodeTypes.PA Then
				' The returned effect is ignored, so the class tree keeps its node after a
				' successful drop.
				treeView.DoDragDrop(node, DragDropEffects.All)
			End If
		End If
	End Sub

	Private Sub classC1TreeView_DrawOver(sender As [Object], e As DragEventArgs)
		e.Effect = DragDropEffects.None
	End Sub

	Private Sub classC1TreeView_DragDrop(sender As [Object], e As DragEventArgs) Handles classC1TreeView.DragDrop
	End Sub

	Private Sub systemC1TreeView_ItemDrag(sender As [Object], e As C1TreeViewItemDragEventArgs) Handles systemC1TreeView.ItemDrag
		Dim treeView As C1TreeView = DirectCast(sender, C1TreeView)
		Dim node As C1TreeNode = Nothing
		If e.Nodes.Length = 1 Then
			node = e.Nodes(0)
			' Initialize the drag and drop operation.
			node.Selected = True
			treeView.Focus()
			' In the system tree only 系統 nodes start a drag. Other node types are selected and
			' focused but not dragged.
			If Me.GetNodeType(node) = CentralControllerNodeTypes.系統 Then
				Dim effect As DragDropEffects = treeView.DoDragDrop(node, DragDropEffects.All)
				' Only a Move result removes the node from the system tree. A cancelled or
				' rejected drop leaves it in place.
				If (effect And DragDropEffects.Move) = DragDropEffects.Move Then
					treeView.Nodes.Remove(node)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Every drop onto the system tree itself is refused.
	''' </summary>
	Private Sub systemC1TreeView_DragOver(sender As [Object], e As DragEventArgs) Handles systemC1TreeView.DragOver
		e.Effect = DragDropEffects.None
	End Sub
	Private Sub instanceC1TreeView_ItemDrag(sender As [Object], e As C1TreeViewItemDragEventArgs) Handles instanceC1TreeView.ItemDrag
		Dim treeView As C1TreeView = DirectCast(sender, C1TreeView)
		Dim node As C1TreeNode = Nothing
		If e.Nodes.Length = 1 Then
			node = e.Nodes(0)
			' Initialize the drag and drop operation.
			node.Selected = True
			treeView.Focus()
			Dim currentType As CentralControllerNodeTypes = Me.GetNodeType(node)
			' Inside the instance tree only 系統 nodes can be dragged. The dragged node can be
			' dropped back onto this same tree.
			If currentType = CentralControllerNodeTypes.系統 Then
				Dim effect As DragDropEffects = treeView.DoDragDrop(node, DragDropEffects.All)
				If (effect And DragDropEffects.Move) = DragDropEffects.Move Then
					' RemoveTreeNode is used instead of treeView.Nodes.Remove because a 系統 node
					' here sits under a Link, SC or SeriparaIO node rather than at the tree root.
					Me.RemoveTreeNode(node)
				End If
			End If
		End If
	End Sub

	Private Function instanceC1TreeView_DragCheck(sender As [Object], e As DragEventArgs) As Boolean
		' This method is called once per drop from instanceC1TreeView_DragDrop. It returns True
		' when the drop is allowed, and otherwise shows a warning and returns False. The local
		' effect starts at None and is set to Move only by an allowing branch, so any case that is
		' not listed is rejected.
		Dim result As Boolean = True
		Dim effect As DragDropEffects = DragDropEffects.None
		If e.Data.GetDataPresent(GetType(C1TreeNode)) Then
			Dim tree As C1TreeView = DirectCast(sender, C1TreeView)
			Dim dragNode As C1TreeNode = DirectCast(e.Data.GetData(GetType(C1TreeNode)), C1TreeNode)
			Dim dragInformation As NodeInformation = Nothing
			' dragInformation stays Nothing when the dragged node carries no NodeInformation. The
			' PA_OP branch below dereferences it.
			If dragNode.Tag IsNot Nothing AndAlso TypeOf dragNode.Tag Is NodeInformation Then
				dragInformation = DirectCast(dragNode.Tag, NodeInformation)
			End If
			' e.X and e.Y are screen coordinates, so they are converted to client coordinates for
			' the hit test. targetNode is Nothing when the drop lands on empty space.
			Dim targetNode As C1TreeNode = tree.GetNodeAtPoint(tree.PointToClient(New Point(e.X, e.Y)))
			Dim targetNodeInformation As NodeInformation = Nothing
			If targetNode IsNot Nothing AndAlso TypeOf targetNode.Tag Is NodeInformation Then
				targetNodeInformation = DirectCast(targetNode.Tag, NodeInformation)
			End If

			Dim currentType As CentralControllerNodeTypes = Me.GetNodeType(dragNode)
			Select Case currentType
			' These types are accepted without looking at the target, so they may be dropped
			' anywhere, including empty space. DragDrop adds most of them at the root; SeriparaIO
			' goes into a remote station.
			Case CentralControllerNodeTypes.IC, CentralControllerNodeTypes.PA, CentralControllerNodeTypes.SC _
				, CentralControllerNodeTypes.ThirdParty, CentralControllerNodeTypes.EmergencyShutdown _
				, CentralControllerNodeTypes.CloudController, CentralControllerNodeTypes.SeriparaIO
				effect = DragDropEffects.Move
				Exit Select
			Case CentralControllerNodeTypes.PA_OP
				' This branch handles PA_OP. The software may only join a PA node, or sit beside
				' another PA_OP node, of the same category. Example: software with Category K
				' dropped on a PA whose PAIMSCategoryKey is K passes this stage, while a different
				' key leaves effect at None.
				Dim currentSoftware As FixedPAIMSSoftware = DirectCast(dragInformation.RelatedObject, FixedPAIMSSoftware)
				Dim targetType As CentralControllerNodeTypes
				If targetNode Is Nothing Then
					Exit Select
				End If
				targetType = Me.GetNodeType(targetNode)
				Select Case targetType
					Case CentralControllerNodeTypes.PA
						Dim targetP_AIMS As FixedP_AIMS = DirectCast(targetNodeInformation.RelatedObject, FixedP_AIMS)
						If currentSoftware.Category = targetP_AIMS.PAIMSCategoryKey Then
							effect = DragDropEffects.Move
						End If
						Exit Select
					Case CentralControllerNodeTypes.PA_OP
						Dim targetSoftware As FixedPAIMSSoftware = DirectCast(targetNodeInformation.RelatedObject, FixedPAIMSSoftware)
						If currentSoftware.Category = targetSoftware.Category Then
							effect = DragDropEffects.Move
						End If
						Exit Select
				End Select

				' The duplicate and BACnet checks run only after the category test has passed.
				If effect <> DragDropEffects.Move Then
					Exit Select
				End If

				' The direct children of the node returned by GetTopMostNode for the target are
				' scanned. A PA_OP child whose RelatedObject is the very same software object
				' (reference equality with Is) counts as a duplicate.
				Dim targetInstanceNode As C1TreeNode = Me.GetTopMostNode(targetNode, False)
				Dim DupulicatedSoftware As Boolean = False
				If targetInstanceNode IsNot Nothing Then
					For Each softwareNode As C1TreeNode In targetInstanceNode.Nodes
						If Me.GetNodeType(softwareNode) = CentralControllerNodeTypes.PA_OP Then
							If DirectCast((DirectCast(softwareNode.Tag, NodeInformation)).RelatedObject, FixedPAIMSSoftware) Is dragInformation.RelatedObject Then
								DupulicatedSoftware = True
								Exit For
							End If
						End If
					Next
				End If
				' A BACnet software is refused if any sibling software has CanUsedWithBACnet
				' False. A software without CanUsedWithBACnet is refused if any sibling is BACnet.
				' Example: dragging a BACnet module onto a PA that already holds a module with
				' CanUsedWithBACnet False sets DupulicatedSoftware and turns the effect back to
				' None.
				If DupulicatedSoftware = False Then
					If currentSoftware.IsBACnet Then
						If targetInstanceNode IsNot Nothing Then
							For Each softwareNode As C1TreeNode In targetInstanceNode.Nodes
								If Me.GetNodeType(softwareNode) = CentralControllerNodeTypes.PA_OP Then
									If Not DirectCast((DirectCast(softwareNode.Tag, NodeInformation)).RelatedObject, FixedPAIMSSoftware).CanUsedWithBACnet Then
										DupulicatedSoftware = True
										Exit For
									End If
								End If
							Next
						End If
					Else
						If Not currentSoftware.CanUsedWithBACnet Then
							For Each softwareNode As C1TreeNode In targetInstanceNode.Nodes
								If Me.GetNodeType(softwareNode) = CentralControllerNodeTypes.PA_OP Then
									If DirectCast((DirectCast(softwareNode.Tag, NodeInformation)).RelatedObject, FixedPAIMSSoftware).IsBACnet Then
										DupulicatedSoftware = True
										Exit For
									End If
								End If
							Next
						End If
					End If
				End If

				If DupulicatedSoftware Then
					effect = DragDropEffects.None
				End If
				Exit Select

			' CA needs a target node, and the target must be either IC or PA_Line.
			Case CentralControllerNodeTypes.CA
				If targetNode Is Nothing Then
					Exit Select
				End If

				Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
				If targetType = CentralControllerNodeTypes.IC OrElse targetType = CentralControllerNodeTypes.PA_Line Then
					effect = DragDropEffects.Move
				End If
				Exit Select

			' A 系統 node is accepted only on a Link node, on a SeriparaIO node, or on an SC node at
			' the tree root. The types listed in the first case are refused explicitly, and any
			' other target type also stays at None.
			Case CentralControllerNodeTypes.系統
				If targetNode Is Nothing Then
					Exit Select
				End If

				Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
				Select Case targetType
				Case CentralControllerNodeTypes.ThirdParty, CentralControllerNodeTypes.EmergencyShutdown, CentralControllerNodeTypes.CloudController, CentralControllerNodeTypes.LonWorkInterface, CentralControllerNodeTypes.PA_Line _
					, CentralControllerNodeTypes.系統, CentralControllerNodeTypes.ONOFFController, CentralControllerNodeTypes.ScheduleTimer, CentralControllerNodeTypes.BACnetAdaptor, CentralControllerNodeTypes.RemoteMonitoringAdaptor, CentralControllerNodeTypes.PulseMeter
					Exit Select
				Case CentralControllerNodeTypes.Link
					effect = DragDropEffects.Move
					Exit Select
				Case CentralControllerNodeTypes.SC
					' A non-Nothing parent means this SC is nested under another node, so the drop
					' is refused.
					If targetNode.ParentCollection.Parent IsNot Nothing Then
						Exit Select
					End If
					effect = DragDropEffects.Move
					Exit Select

				Case CentralControllerNodeTypes.SeriparaIO
					effect = DragDropEffects.Move
					Exit Select
				End Select
				Exit Select

			' PulseMeter must land on a Link node. The node that GetTopMostNode returns for that
			' Link must be IC, PA or CloudController.
			Case CentralControllerNodeTypes.PulseMeter
				If targetNode Is Nothing Then
					Exit Select
				End If

				Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
				If targetType <> CentralControllerNodeTypes.Link Then
					Exit Select
				End If
				Select Case Me.GetNodeType(Me.GetTopMostNode(targetNode, False))
				Case CentralControllerNodeTypes.IC, CentralControllerNodeTypes.PA, CentralControllerNodeTypes.CloudController
					effect = DragDropEffects.Move
					Exit Select
				End Select
				Exit Select

			' These adaptor types are accepted on container-like targets (SC, Link, SeriparaIO) or
			' on siblings of their own kind or 系統. DragDrop then inserts them as a child or beside
			' the target.
			Case CentralControllerNodeTypes.LonWorkInterface, CentralControllerNodeTypes.ONOFFController, CentralControllerNodeTypes.ScheduleTimer, CentralControllerNodeTypes.BACnetAdaptor, CentralControllerNodeTypes.RemoteMonitoringAdaptor
					If targetNode IsNot Nothing Then
						Select Case Me.GetNodeType(targetNode)
							Case CentralControllerNodeTypes.系統, CentralControllerNodeTypes.SC, CentralControllerNodeTypes.Link, CentralControllerNodeTypes.SeriparaIO, CentralControllerNodeTypes.LonWorkInterface, CentralControllerNodeTypes.ONOFFController, CentralControllerNodeTypes.ScheduleTimer, CentralControllerNodeTypes.BACnetAdaptor, CentralControllerNodeTypes.RemoteMonitoringAdaptor, CentralControllerNodeTypes.PulseMeter
								effect = DragDropEffects.Move
								Exit Select
						End Select
					End If
					Exit Select
			End Select
		End If
		' All rejections end here with a single message, taken from the TextManager entry
		' 画面_集中制御管理 with index 1.
		If effect = DragDropEffects.None Then
			MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.画面_集中制御管理, 1), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			result = False
		End If
		Return result
	End Function
	Private Sub instanceC1TreeView_DragDrop(sender As [Object], e As DragEventArgs) Handles instanceC1TreeView.DragDrop
		Dim added As Boolean = False
		' A refused drop returns before any node is built and without refreshing the warning
		' comment.
		If Not Me.instanceC1TreeView_DragCheck(sender, e) Then
			e.Effect = DragDropEffects.None
			Return
		End If

		If e.Data.GetDataPresent(GetType(C1.Win.TreeView.C1TreeNode)) Then
			Dim tree As C1TreeView = DirectCast(sender, C1TreeView)
			' Layout is suspended while several AddNode calls run and is resumed after the
			' refreshes below.
			tree.SuspendLayout()

			Dim dragNode As C1TreeNode = DirectCast(e.Data.GetData(GetType(C1TreeNode)), C1TreeNode)
			Dim dragInformation As NodeInformation = DirectCast(dragNode.Tag, NodeInformation)

			Dim targetNode As C1TreeNode = tree.GetNodeAtPoint(tree.PointToClient(New Point(e.X, e.Y)))

			Dim currentType As CentralControllerNodeTypes = Me.GetNodeType(dragNode)
			Select Case currentType
				Case CentralControllerNodeTypes.IC
					' Creates an IC node at the root with two Link children. The last AddNode
					' argument carries the link number 1 or 2.
					Dim moduleNode As C1TreeNode = Me.AddNode(tree.Nodes, CentralControllerNodeTypes.IC, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.IntelligentController, dragInformation.RelatedObject, -1, 0)
					For linkNumber As Integer = 1 To 2
						Me.AddNode(moduleNode.Nodes, CentralControllerNodeTypes.Link, "Link " + linkNumber.ToString(), CentralizedControlEquipmentDialog.ImageIndexes.Link, Nothing, -1, linkNumber)
					Next

					moduleNode.Expand(True)
					added = True
					Exit Select

				Case CentralControllerNodeTypes.PA
					Dim moduleNode As C1TreeNode = Me.AddNode(tree.Nodes, CentralControllerNodeTypes.PA, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.P_AIMS, dragInformation.RelatedObject, -1, 0)
					' A new PA node gets as its first child the basic software module that
					' FixedDatas looks up by the PA's category key. Its line nodes are added after
					' it by AddLineNodeToP_AIMS.
					Dim IC_AIMSSoftware As FixedPAIMSSoftware = FixedDatas.PAIMSSoftwares.GetBasicModule((DirectCast(dragInformation.RelatedObject, FixedP_AIMS)).PAIMSCategoryKey)
					Me.AddNode(moduleNode.Nodes, CentralControllerNodeTypes.PA_OP, IC_AIMSSoftware.Name + " [" + IC_AIMSSoftware.ModelNumber + "]", CentralizedControlEquipmentDialog.ImageIndexes.Softwares, IC_AIMSSoftware, -1, 0)
					AddLineNodeToP_AIMS(moduleNode)

					moduleNode.Expand(True)
					added = True
					Exit Select

				' The software becomes a child of a PA target, or a sibling of a PA_OP target.
				' CollectChildNodeOrder then runs on the owning node. added is set whenever a
				' target exists, and DragCheck has already limited the target to these two types.
				Case CentralControllerNodeTypes.PA_OP
					If targetNode IsNot Nothing Then
						Dim targetNodes As C1TreeNodeCollection = Nothing
						Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
						Select Case targetType
							Case CentralControllerNodeTypes.PA
								targetNodes = targetNode.Nodes
								Exit Select
							Case CentralControllerNodeTypes.PA_OP
								targetNodes = targetNode.ParentCollection
								Exit Select
						End Select

						If targetNodes IsNot Nothing Then
							Me.AddNode(targetNodes, CentralControllerNodeTypes.PA_OP, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.Softwares, dragInformation.RelatedObject, -1, 0)
							Me.CollectChildNodeOrder(targetNodes.Parent)
						End If
						added = True
					End If
					Exit Select

				Case CentralControllerNodeTypes.SeriparaIO
					' If target node is a Remote Station or a Remote Station side Seriapara IO module,
					' seriapara IO module is added to the target node.
					' in other case, seriapara IO module is added to newly created Remote Station.
					Dim targetRemoteStation As C1TreeNode = Nothing
					If targetNode IsNot Nothing Then
						Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
						Select Case targetType
							Case CentralControllerNodeTypes.SeriparaIO
								targetRemoteStation = targetNode.ParentCollection.Parent
								Exit Select
							Case CentralControllerNodeTypes.RemoteStation
								targetRemoteStation = targetNode
								Exit Select
						End Select
					End If
					If targetRemoteStation Is Nothing Then
						' With no remote station target, a new root node is made from the primary
						' RemoteStation controller and labelled "CategoryName [ModelNumber]".
						Dim fcc As FixedCentralControllerBase = FixedDatas.CentralControllers.GetPrimaryCentralController(CentralControllerTypes.RemoteStation)
						targetRemoteStation = Me.AddNode(tree.Nodes, CentralControllerNodeTypes.RemoteStation, fcc.CategoryName + " [" + fcc.ModelNumber + "]", CentralizedControlEquipmentDialog.ImageIndexes.RemoteStation, fcc, -1, 0)
						targetRemoteStation.Expand(True)
					End If

					Me.AddNode(targetRemoteStation.Nodes, CentralControllerNodeTypes.SeriparaIO, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.SeriparaIOUnit, dragInformation.RelatedObject, -1, 0)

					added = True
					Exit Select

				Case CentralControllerNodeTypes.ThirdParty
					Dim moduleNode As C1TreeNode = Me.AddNode(tree.Nodes, CentralControllerNodeTypes.ThirdParty, GetNodeText(DirectCast(dragInformation.RelatedObject, FixedCentralControllerBase)), CentralizedControlEquipmentDialog.ImageIndexes.ThirdPartyController, dragInformation.RelatedObject, -1, 0)
					' The number of Link children comes from the controller's SystemLimit.Links.
					' Example: Links = 3 gives Link 1, Link 2 and Link 3. When it is 0 or less,
					' the loop adds no links.
					Dim linkCount As Integer = (DirectCast(dragInformation.RelatedObject, Fixed3rdPartyController)).SystemLimit.Links
					For linkNumber As Integer = 1 To linkCount
						Me.AddNode(moduleNode.Nodes, CentralControllerNodeTypes.Link, "Link " + linkNumber.ToString(), CentralizedControlEquipmentDialog.ImageIndexes.Link, Nothing, -1, linkNumber)
					Next
					RefreshLinkNumber(moduleNode)

					moduleNode.Expand(True)
					added = True
					Exit Select

				Case CentralControllerNodeTypes.CloudController
					' CloudController is built like IC, with two numbered Link children, and then
					' RefreshLinkNumber runs on it.
					Dim moduleNode As C1TreeNode = Me.AddNode(tree.Nodes, CentralControllerNodeTypes.CloudController, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.CloudController, dragInformation.RelatedObject, -1, 0)
					For linkNumber As Integer = 1 To 2
						Me.AddNode(moduleNode.Nodes, CentralControllerNodeTypes.Link, "Link " + linkNumber.ToString(), CentralizedControlEquipmentDialog.ImageIndexes.Link, Nothing, -1, linkNumber)
					Next
					RefreshLinkNumber(moduleNode)

					moduleNode.Expand(True)
					added = True
					Exit Select

				Case CentralControllerNodeTypes.EmergencyShutdown
					Me.AddNode(tree.Nodes, CentralControllerNodeTypes.EmergencyShutdown, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.Emergency, dragInformation.RelatedObject, -1, 0)

					added = True
					Exit Select

				Case CentralControllerNodeTypes.SC
					Me.AddNode(tree.Nodes, CentralControllerNodeTypes.SC, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.SystemController, dragInformation.RelatedObject, -1, 0)

					added = True
					Exit Select

				Case CentralControllerNodeTypes.CA
					If targetNode IsNot Nothing Then
						Dim targetNodes As C1TreeNodeCollection = Nothing
						Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
						' The CA node goes under an IC or PA_Line target, which matches the check
						' in DragCheck.
						If targetType = CentralControllerNodeTypes.IC OrElse targetType = CentralControllerNodeTypes.PA_Line Then
							targetNodes = targetNode.Nodes
						End If

						If targetNodes IsNot Nothing Then
							Dim moduleNode As C1TreeNode = Me.AddNode(targetNodes, CentralControllerNodeTypes.CA, dragNode.GetValue(0).ToString(), CentralizedControlEquipmentDialog.ImageIndexes.CommunicationAdapter, dragInformation.RelatedObject, -1, 0)
							For linkNumber As Integer = 1 To 2
								' Unlike the IC branch, the link nodes are added with 0 as the
								' last argument. RefreshLinkNumber then runs on the new CA node.
								Me.AddNode(moduleNode.Nodes, CentralControllerNodeTypes.Link, "Link " + linkNumber.ToString(), CentralizedControlEquipmentDialog.ImageIndexes.Link, Nothing, -1, 0)
							Next
							RefreshLinkNumber(moduleNode)

							moduleNode.Expand(True)
							added = True
						End If
					End If
					Exit Select

				Case CentralControllerNodeTypes.系統
					If targetNode IsNot Nothing Then
						Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
						Select Case targetType
							Case CentralControllerNodeTypes.Link
								Dim draggedSystem As TubingSystem = DirectCast((DirectCast(dragNode.Tag, NodeInformation)).RelatedObject, TubingSystem)
								' AddSystemTreeNodes builds the system's subtree under the Link.
								' Whether system nodes expand follows the
								' expandSystemNodeToolStripButton toggle.
								AddSystemTreeNodes(Me.instanceC1TreeView, draggedSystem, targetNode.Nodes, Me.expandSystemNodeToolStripButton.Checked, False)
								targetNode.Expand(False)
								added = True
								Exit Select
							Case CentralControllerNodeTypes.SC
								' This repeats the DragCheck rule that only a root-level SC
								' accepts a system.
								If targetNode.ParentCollection.Parent Is Nothing Then
									Dim draggedSystem As TubingSystem = DirectCast((DirectCast(dragNode.Tag, NodeInformation)).RelatedObject, TubingSystem)
									AddSystemTreeNodes(Me.instanceC1TreeView, draggedSystem, targetNode.Nodes, Me.expandSystemNodeToolStripButton.Checked, False)
									targetNode.Expand(False)
									added = True
								End If
								Exit Select

							Case CentralControllerNodeTypes.SeriparaIO
								Dim draggedSystem As TubingSystem = DirectCast((DirectCast(dragNode.Tag, NodeInformation)).RelatedObject, TubingSystem)
								AddSystemTreeNodes(Me.instanceC1TreeView, draggedSystem, targetNode.Nodes, Me.expandSystemNodeToolStripButton.Checked, False)
								targetNode.Expand(False)
								added = True
								Exit Select

						End Select
					End If
					Exit Select

				Case CentralControllerNodeTypes.LonWorkInterface, CentralControllerNodeTypes.ONOFFController, CentralControllerNodeTypes.ScheduleTimer, CentralControllerNodeTypes.BACnetAdaptor, CentralControllerNodeTypes.RemoteMonitoringAdaptor, CentralControllerNodeTypes.PulseMeter
					If targetNode IsNot Nothing Then
						Dim targetNodes As C1TreeNodeCollection = Nothing
						Dim targetIndex As Integer = -1
						Dim targetType As CentralControllerNodeTypes = Me.GetNodeType(targetNode)
						Select Case targetType
							' Container targets receive the device as a child, and targetIndex
							' stays at -1.
							Case CentralControllerNodeTypes.SC, CentralControllerNodeTypes.Link, CentralControllerNodeTypes.SeriparaIO
								targetNodes = targetNode.Nodes
								Exit Select
							' Sibling-type targets put the device into the target's own
							' collection. The target's position is passed to AddNode instead of
							' the -1 used elsewhere.
							Case CentralControllerNodeTypes.系統, CentralControllerNodeTypes.LonWorkInterface, CentralControllerNodeTypes.ONOFFController, CentralControllerNodeTypes.ScheduleTimer, CentralControllerNodeTypes.BACnetAdaptor, CentralControllerNodeTypes.RemoteMonitoringAdaptor, CentralControllerNodeTypes.PulseMeter
								targetNodes = targetNode.ParentCollection
								targetIndex = Me.GetNodeIndex(targetNodes, targetNode)
								Exit Select
							Case CentralControllerNodeTypes.ThirdParty, CentralControllerNodeTypes.EmergencyShutdown, CentralControllerNodeTypes.CloudController, CentralControllerNodeTypes.PA_Line
								Exit Select
						End Select

						If targetNodes IsNot Nothing Then
							' The node type and the image index are both copied from the dragged
							' node, so one branch serves all six device types.
							Me.AddNode(targetNodes, Me.GetNodeType(dragNode), dragNode.GetValue(0).ToString(), CType(dragNode.Images(0), CentralizedControlEquipmentDialog.ImageIndexes), dragInformation.RelatedObject, targetIndex, 0)
							added = True
							targetNodes.Parent.Expand(False)
						End If
					End If
					Exit Select
			End Select

			' Even when DragCheck allowed the drop, a branch that built nothing reports None. Only
			' a real addition triggers PostRefreshResult and RefreshNumbers, in that order.
			If Not added Then
				e.Effect = DragDropEffects.None
			Else
				Me.PostRefreshResult()
				Me.RefreshNumbers()
			End If

			tree.ResumeLayout()
		Else
			' Data that is not a tree node changes nothing except the warning comment.
			RefreshWarningComment()
			Return
		End If

		RefreshWarningComment()
	End Sub

	''' <summary>
	''' Returns the zero-based position of node within nodes by reference comparison, or -1 if the
	''' node is absent. Example: for the collection [A, B, C] and node C, reIndex steps 0, 1, 2 and
	''' the method returns 2. An empty collection returns -1.
	''' </summary>
	Private Function GetNodeIndex(ByVal nodes As C1TreeNodeCollection, ByVal node As C1TreeNode) As Integer
		Dim found As Boolean = False
		Dim reIndex As Integer = -1
		For Each chkNode As C1TreeNode In nodes
			reIndex = reIndex + 1
			If chkNode Is node Then
				found = True
				Exit For
			End If
		Next
		If Not found Then
			Return -1
		End If
		Return reIndex
	End Function
End Class
End Namespace
