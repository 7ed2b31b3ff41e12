' Keeps the labels, numbering, child order and error and annotation state of the
' centralized-control equipment tree views in step with their contents. Each tree node carries a
' NodeInformation in its Tag, created by AddNode, holding its type, text, number and related
' object. UpdateUnitNumber and the refresh helpers rebuild that text and push it onto the node
' with SetValue. UpdateUnitNumber also records each relabeled node in _trasedNodes. RefreshResult
' walks the instance tree after per-node results are recomputed, to publish a document-level error
' and the annotation label.
Imports C1.Win.C1List
Imports C1.Win.C1SuperTooltip
Imports C1.Win.TreeView
Imports C1.Win.C1Command
Imports C1.C1Excel
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace DialogObjects
Partial Public Class CentralizedControlEquipmentDialog
    Inherits System.Windows.Forms.Form


#Region "Locals"
    ''' <summary>
    ''' Relabels every node in the selected node's numbering group so that indexes stay consecutive.
    ''' The group depends on the type: top-level nodes of the same model, CAs under one parent,
    ''' Links under a CA's parent or within one collection, or same-type devices under one parent.
    ''' Number is set only when the group has more than one member, so a lone node keeps whatever
    ''' Number it already had.
    ''' </summary>
    Private Function UpdateUnitNumber(ByVal node As C1TreeNode) As Boolean
        Dim updated As Boolean = False
        Dim controllerType As Lorvolin.DocumentObjects.CentralControllerNodeTypes = GetNodeType(node)

        ' Used only by the Link branch, which starts counting at 3 when the root of the tree is an
        ' IC.
        Dim topmostNode As C1TreeNode = GetTopMostNode(node)

        Select Case controllerType
            Case Lorvolin.DocumentObjects.CentralControllerNodeTypes.IC, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.PA, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.SC, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.ThirdParty, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.EmergencyShutdown, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.CloudController
                'Count quantity for selected node
                '同一品番の機器の数を数える
                Dim applicationCount As Integer = 0
                Dim applicationQty As FixedCentralControllerBase = CType(CType(node.Tag, NodeInformation).RelatedObject, FixedCentralControllerBase)
                ' The first pass only counts top-level nodes of the same type and model, because
                ' the "(n)" index is added only when that count is above one. For example, with
                ' two PA nodes of model X and one of model Y, selecting an X node gives a count of
                ' 2.
                For Each applicationNode As C1TreeNode In instanceC1TreeView.Nodes
                    If GetNodeType(applicationNode) = controllerType Then
                        Dim applicationInfo As NodeInformation = CType(applicationNode.Tag, NodeInformation)
                        If applicationInfo.RelatedObject IsNot Nothing AndAlso DirectCast(applicationInfo.RelatedObject, FixedCentralControllerBase).ModelNumber = applicationQty.ModelNumber Then
                            applicationCount += 1
                        End If
                    End If
                Next
                ' The second pass numbers the matching nodes in tree order. In the example above,
                ' the two X nodes become "... (1) [X]" and "... (2) [X]".
                Dim unitNumber As Integer = 1
                For Each applicationNode As C1TreeNode In instanceC1TreeView.Nodes
                    If GetNodeType(applicationNode) = controllerType Then
                        Dim applicationInfo As NodeInformation = CType(applicationNode.Tag, NodeInformation)
                        If applicationInfo.RelatedObject IsNot Nothing Then
                            Dim application As FixedCentralControllerBase = CType(applicationInfo.RelatedObject, FixedCentralControllerBase)
                            If application.ModelNumber = applicationQty.ModelNumber Then
                                ' The label is rebuilt from the category name every time rather
                                ' than edited, so repeated calls do not stack suffixes.
                                applicationInfo.NodeText = FixedDatas.CentralControllerCategories(GetCentralControllerCategoryKeyFromNodeKey(controllerType))

                                If applicationCount > 1 Then
                                    applicationInfo.NodeText &= " (" & unitNumber.ToString & ")"
                                    applicationInfo.Number = unitNumber
                                End If
                                ' In this branch the bracketed model is appended only when it is
                                ' non-empty. The CA and device branches append the brackets
                                ' unconditionally.
                                If application.ModelNumber <> "" Then
                                    applicationInfo.NodeText &= " [" & application.ModelNumber & "]"
                                End If
                                applicationNode.SetValue(applicationInfo.NodeText)
                                ' The Contains check keeps each relabeled node in _trasedNodes
                                ' only once across repeated calls.
                                If Not _trasedNodes.Contains(applicationNode) Then _trasedNodes.Add(applicationNode)
                                unitNumber += 1
                            End If
                        End If
                    End If
                Next
            Case Lorvolin.DocumentObjects.CentralControllerNodeTypes.CA
                'Count quantity for selected node
                Dim topMostCANode As C1TreeNode = node.ParentCollection.Parent
                Dim allChildNodes As List(Of C1TreeNode) = GetAllChldNodes(topMostCANode, True)
                Dim caCount As Integer = 0
                For Each node1 As C1TreeNode In allChildNodes
                    If GetNodeType(node1) = CentralControllerNodeTypes.CA Then
                        caCount += 1
                    End If
                Next
                Dim caNumber As Integer = 1
                For Each CANode As C1TreeNode In allChildNodes
                    If GetNodeType(CANode) = CentralControllerNodeTypes.CA Then
                        Dim nInfo As NodeInformation = CType(CANode.Tag, NodeInformation)
                        nInfo.NodeText = FixedDatas.CentralControllerCategories(CentralControllerTypes.CommunicationAdaptor)
                        If caCount > 1 Then
                            nInfo.NodeText = nInfo.NodeText & " (" & caNumber.ToString & ")"
                            nInfo.Number = caNumber
                        End If
                        Dim adaptor As FixedCentralControllerBase = CType(nInfo.RelatedObject, FixedCentralControllerBase)
                        ' The brackets are appended even when the adaptor's model number is empty.
                        nInfo.NodeText = nInfo.NodeText & " [" & adaptor.ModelNumber & "]"
                        CANode.SetValue(nInfo.NodeText)

                        caNumber += 1
                        If Not _trasedNodes.Contains(CANode) Then _trasedNodes.Add(CANode)
                    End If
                Next
            Case Lorvolin.DocumentObjects.CentralControllerNodeTypes.Link
                ' Links under a CA are numbered across the whole subtree of that CA's parent. This
                ' means the links of a second adaptor continue the count from the first adaptor.
                If GetNodeType(node.ParentCollection.Parent) = Lorvolin.DocumentObjects.CentralControllerNodeTypes.CA Then
                    Dim caNode As C1TreeNode = node.ParentCollection.Parent.ParentCollection.Parent
                    Dim allChl As List(Of C1TreeNode) = GetAllChldNodes(caNode, True)
                    Dim linkNumber As Integer = 1
                    ' Under an IC root the count starts at 3. For example, two CAs with two links
                    ' each become Link 3 to Link 6, or Link 1 to Link 4 under any other root.
                    If GetNodeType(topmostNode) = Lorvolin.DocumentObjects.CentralControllerNodeTypes.IC Then
                        linkNumber += 2
                    End If
                    For Each chlNode As C1TreeNode In allChl
                        ' The second condition skips Link nodes in that subtree whose parent is
                        ' not a CA.
                        If GetNodeType(chlNode) = Lorvolin.DocumentObjects.CentralControllerNodeTypes.Link AndAlso _
                            GetNodeType(chlNode.ParentCollection.Parent) = Lorvolin.DocumentObjects.CentralControllerNodeTypes.CA Then
                            Dim nInfo As NodeInformation = CType(chlNode.Tag, NodeInformation)
                            nInfo.NodeText = "Link " & linkNumber.ToString
                            nInfo.Number = linkNumber
                            chlNode.SetValue(nInfo.NodeText)

                            linkNumber += 1
                            If Not _trasedNodes.Contains(chlNode) Then _trasedNodes.Add(chlNode)
                        End If
                    Next
                Else
                    ' Links that do not sit under a CA are numbered 1, 2, ... among their direct
                    ' siblings only.
                    Dim number As Integer = 1
                    For Each LINode As C1TreeNode In node.ParentCollection
                        If GetNodeType(LINode) = Lorvolin.DocumentObjects.CentralControllerNodeTypes.Link Then
                            Dim nInfo As NodeInformation = CType(LINode.Tag, NodeInformation)
                            nInfo.NodeText = "Link " & number.ToString
                            nInfo.Number = number
                            LINode.SetValue(nInfo.NodeText)

                            number += 1
                            If Not _trasedNodes.Contains(LINode) Then _trasedNodes.Add(LINode)
                        End If
                    Next
                End If
            Case Lorvolin.DocumentObjects.CentralControllerNodeTypes.SeriparaIO, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.LonWorkInterface, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.ONOFFController, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.ScheduleTimer, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.BACnetAdaptor, _
                Lorvolin.DocumentObjects.CentralControllerNodeTypes.RemoteMonitoringAdaptor
                ' The group is every same-type node that GetAllChldNodes returns for the selected
                ' node's parent.
                Dim parentNode As C1TreeNode = node.ParentCollection.Parent
                Dim all As List(Of C1TreeNode) = GetAllChldNodes(parentNode, True)
                Dim count As Integer = 0
                For Each chlNode As C1TreeNode In all
                    If GetNodeType(chlNode) = controllerType Then
                        count += 1
                    End If
                Next
                Dim number As Integer = 1
                For Each chlNode As C1TreeNode In all
                    If GetNodeType(chlNode) = controllerType Then
                        Dim nInfo As NodeInformation = CType(chlNode.Tag, NodeInformation)
                        nInfo.NodeText = FixedDatas.CentralControllerCategories(GetCentralControllerCategoryKeyFromNodeKey(controllerType))

                        If count > 1 Then
                            nInfo.NodeText = nInfo.NodeText & " (" & number.ToString & ")"
                            nInfo.Number = number
                        End If
                        Dim thirdParty As FixedCentralControllerBase = CType(nInfo.RelatedObject, FixedCentralControllerBase)
                        nInfo.NodeText = nInfo.NodeText & " [" & thirdParty.ModelNumber & "]"
                        chlNode.SetValue(nInfo.NodeText)
                        If Not _trasedNodes.Contains(chlNode) Then _trasedNodes.Add(chlNode)
                        number += 1
                    End If
                Next
        End Select

        Return updated
    End Function
    ''' <summary>
    ''' Creates a child node and tags it with a NodeInformation carrying the type, text, number and
    ''' related object, which other methods read back through Tag. The node is first added at the
    ''' end. When insertIndex is zero or more, Insert is then called with that node and index. No
    ''' image is attached when imageIndex is negative.
    ''' </summary>
    Private Function AddNode(ByVal nodes As C1TreeNodeCollection, ByVal nodeType As CentralControllerNodeTypes, ByVal nodeText As String, Optional ByVal imageIndex As ImageIndexes = ImageIndexes.None, Optional ByVal relatedObject As Object = Nothing, Optional ByVal insertIndex As Integer = -1, Optional ByVal number As Integer = 0) As C1TreeNode
        Dim newNode As C1TreeNode = nodes.Add(nodeText)

        If (insertIndex >= 0) Then
            nodes.Insert(insertIndex, newNode)
        End If

        Dim nInfo As NodeInformation = New NodeInformation(nodeType)
        nInfo.NodeText = nodeText
        nInfo.Number = number
        nInfo.RelatedObject = relatedObject
        newNode.Tag = nInfo
        If imageIndex >= 0 Then
            newNode.Images.Add(imageIndex)
        End If

        Return newNode
    End Function

    ''' <summary>
    ''' Reorders the direct children so that childless nodes come before nodes that have children.
    ''' The relative order inside each group is preserved.
    ''' </summary>
    Private Sub CollectChildNodeOrder(ByVal node As C1TreeNode)
        Dim updated As Boolean = False
        Do
            updated = False
            ' Each backward pass moves a childless node one place up whenever it directly follows
            ' a node with children. Passes repeat until one makes no move. For example, [A+, b,
            ' C+, d] becomes [b, A+, d, C+] and then [b, d, A+, C+], where + marks a node with
            ' children.
            For i As Integer = node.Nodes.Count - 1 To 0 Step -1
                If Not node.Nodes(i).HasChildren Then
                    Dim j As Integer = i - 1
                    While j >= 0
                        If Not node.Nodes(j).HasChildren Then
                            'Next sibling
                            Exit While
                        Else
                            node.Nodes.Move(i, j)
                            updated = True
                            Exit While
                        End If
                    End While
                End If
            Next
        Loop While updated
    End Sub
    ''' <summary>
    ''' Counts PA_Line nodes among those GetAllChldNodes returns, skipping any node without a
    ''' NodeInformation tag. AddLineNodeToP_AIMS labels a new line with this count plus one.
    ''' </summary>
    Private Function GetLineCount(node As C1.Win.TreeView.C1TreeNode) As Integer
        Dim result As Integer = 0
        'Get total number of Lines in P_AIMS
        For Each LineNode As C1.Win.TreeView.C1TreeNode In GetAllChldNodes(node, True)
            If LineNode IsNot Nothing AndAlso LineNode.Tag IsNot Nothing AndAlso TypeOf (LineNode.Tag) Is NodeInformation Then

                If GetNodeType(LineNode) = Lorvolin.DocumentObjects.CentralControllerNodeTypes.PA_Line Then
                    result += 1
                End If
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Counts direct children only, not deeper descendants.
    ''' </summary>
    Private Function GetNodeTypeCount(ByVal parentNode As C1TreeNode, ByVal targetType As CentralControllerNodeTypes) As Integer
        Dim result As Integer = 0
        For Each childNode As C1TreeNode In parentNode.Nodes
            If GetNodeType(childNode) = targetType Then
                result += 1
            End If
        Next
        Return result
    End Function
    ''' <summary>
    ''' Climbs recursively to the root-level node, which is the one whose parent collection has no
    ''' Parent. With findLineNode set, it instead stops at the first ancestor that is a PA_Line and
    ''' returns that ancestor. A node that is itself a PA_Line is not returned unless it sits at the
    ''' root.
    ''' </summary>
    Private Function GetTopMostNode(ByVal currentNode As C1TreeNode, Optional ByVal findLineNode As Boolean = False) As C1TreeNode
        Dim topmostNode As C1TreeNode = Nothing
        If currentNode.ParentCollection IsNot Nothing AndAlso currentNode.ParentCollection.Parent Is Nothing Then
            topmostNode = currentNode
        ElseIf findLineNode AndAlso currentNode.ParentCollection IsNot Nothing AndAlso currentNode.ParentCollection.Parent IsNot Nothing AndAlso GetNodeType(currentNode.ParentCollection.Parent) = CentralControllerNodeTypes.PA_Line Then
            topmostNode = currentNode.ParentCollection.Parent
        Else
            topmostNode = GetTopMostNode(currentNode.ParentCollection.Parent, findLineNode)
        End If
        Return topmostNode
    End Function
    Private Sub RefreshLinkNumber(ByVal currentNode As C1TreeNode)
    End Sub
    Private Sub AddLineNodeToP_AIMS(ByVal node As C1TreeNode)
        ' The new line gets a CA built from the primary CommunicationAdaptor controller and two
        ' links labelled Link 1 and Link 2. The IC offset is applied only when UpdateUnitNumber
        ' renumbers CA-parented links.
        Dim lineNode As C1TreeNode = AddNode(node.Nodes, CentralControllerNodeTypes.PA_Line, "Line " & (GetLineCount(node) + 1).ToString, ImageIndexes.PA_Line)
        Dim ca As FixedDataObjects.FixedCommunicationAdaptor = CType(GetPrimaryController(CentralControllerTypes.CommunicationAdaptor), FixedDataObjects.FixedCommunicationAdaptor)
        Dim caNode As C1TreeNode = AddNode(lineNode.Nodes, CentralControllerNodeTypes.CA, ca.CategoryName, ImageIndexes.CommunicationAdapter, ca)
        For i As Integer = 1 To 2
            AddNode(caNode.Nodes, CentralControllerNodeTypes.Link, "Link " & i.ToString, ImageIndexes.Link)
        Next
        node.Expand(False)
    End Sub
    Private Sub RefreshLineNumber(ByVal paNode As C1TreeNode)
        If GetNodeType(paNode) = CentralControllerNodeTypes.PA Then
            Dim countNumber As Integer = 1
            For Each paLine As C1TreeNode In GetAllChldNodes(paNode, True)
                If GetNodeType(paLine) = CentralControllerNodeTypes.PA_Line Then
                    paLine.SetValue("Line " & countNumber.ToString)
                    countNumber += 1
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Removes nodes one per scan and leaves the For Each right after each removal, because
    ''' changing a List while enumerating it throws. The While loop then restarts the scan. Nodes
    ''' whose Remove returns False stay in the list and are tried again.
    ''' </summary>
    Private Sub RemoveTreeNode(ByVal node As C1TreeNode)
        Dim allChlNodeList As List(Of C1TreeNode) = GetAllChldNodes(node, True)

        While allChlNodeList.Count > 0
            For Each chlNode As C1.Win.TreeView.C1TreeNode In allChlNodeList
                If chlNode.ParentCollection.Remove(chlNode) Then
                    allChlNodeList.Remove(chlNode)
                    Exit For
                End If

            Next
        End While
    End Sub
    ''' <summary>
    ''' Adds the TubingSystem of each 系統 node under the given node to the caller's list, skipping
    ''' systems already present. Calling it for several nodes with one list therefore builds a set
    ''' of distinct systems.
    ''' </summary>
    Private Sub AddListConnnectedTubingSystems(ByVal node As C1TreeNode, ByVal list As List(Of TubingSystem))
        For Each subNode As C1TreeNode In GetAllChldNodes(node, True)
            If GetNodeType(subNode) = Lorvolin.DocumentObjects.CentralControllerNodeTypes.系統 Then
                Dim nInfo As NodeInformation = CType(subNode.Tag, NodeInformation)
                If nInfo.RelatedObject IsNot Nothing AndAlso TypeOf (nInfo.RelatedObject) Is TubingSystem AndAlso Not list.Contains(CType(nInfo.RelatedObject, TubingSystem)) Then
                    list.Add(CType(nInfo.RelatedObject, TubingSystem))
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' In the system tree only root-level 系統 nodes are toggled, while in the instance tree 系統 nodes
    ''' at any depth are. The Finally block resumes layout on both views even if expanding throws.
    ''' </summary>
    Private Sub ExpandSystemTree(ByVal expand As Boolean)
        Try
            instanceC1TreeView.SuspendLayout()
            systemC1TreeView.SuspendLayout()

            For Each node2 As C1TreeNode In systemC1TreeView.Nodes
                If GetNodeType(node2) = CentralControllerNodeTypes.系統 Then
                    If expand Then
                        node2.Expand(False)
                    Else
                        node2.Collapse(False)
                    End If
                End If
            Next
            For Each node As C1TreeNode In instanceC1TreeView.Nodes
                For Each node2 As C1TreeNode In GetAllChldNodes(node, True)
                    If GetNodeType(node2) = CentralControllerNodeTypes.系統 Then
                        If expand Then
                            node2.Expand(False)
                        Else
                            node2.Collapse(False)
                        End If
                    End If
                Next
            Next
        Finally
            systemC1TreeView.ResumeLayout()
            instanceC1TreeView.ResumeLayout()
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the document's centralized-control error list from the current node results and
    ''' updates the annotation label beneath the tree.
    ''' </summary>
    Public Sub RefreshResult()
        Dim haveErrors As Boolean = False
        _document.Controllers.CentralizedControlErrors.Clear()
        For Each node As C1TreeNode In instanceC1TreeView.Nodes
            ' RefreshNodeResult runs for every root-level node, even after an error has been
            ' found. The descendant scan stops once haveErrors is set, so at most one message is
            ' added: in Japanese when the mode is 国内, in English otherwise.
            RefreshNodeResult(node)
            If Not haveErrors Then
                For Each chlNode As C1TreeNode In GetAllChldNodes(node, True)
                    ' Every descendant's Tag is cast to NodeInformation here.
                    Dim nInfo As NodeInformation = CType(chlNode.Tag, NodeInformation)
                    If nInfo.Result.Errors.Count > 0 Then
                        Dim errText As String = If(_root.ApplicationMode = Root.ApplicationModeKeys.国内, "集中制御の組み合わせにエラーがあります。", "There is an error in the centralized control combination.")

                        _document.Controllers.CentralizedControlErrors.Add(errText)
                        haveErrors = True
                        Exit For
                    End If
                Next
            End If
        Next
        instanceC1TreeView.Refresh()

        'Update annotation tool strip label
        Dim haveAnnotation As Boolean = False
        ' Exit For leaves only the inner loop. As a result, each root-level node that holds an
        ' annotated controller overwrites the label, and the text that remains comes from the last
        ' such node. The prefix is "*" in 海外版 mode and "※" otherwise.
        For Each node As C1TreeNode In instanceC1TreeView.Nodes
            For Each chlNode As C1TreeNode In GetAllChldNodes(node, True)
                Dim nInfo As NodeInformation = CType(chlNode.Tag, NodeInformation)
                If nInfo.RelatedObject IsNot Nothing AndAlso TypeOf (nInfo.RelatedObject) Is FixedCentralControllerBase Then
                    Dim controller As FixedCentralControllerBase = CType(nInfo.RelatedObject, FixedCentralControllerBase)
                    If controller.AnnotationText.Length > 0 Then
                        haveAnnotation = True
                        _annotationToolStripLabel.Text = If(_root.ApplicationMode = Root.ApplicationModeKeys.海外版, "*", "※") & controller.AnnotationText
                        Exit For
                    End If
                End If
            Next
        Next
        ' When no annotation is found the label is only hidden; its previous text is not cleared.
        _annotationToolStripLabel.Visible = haveAnnotation

    End Sub
#End Region

End Class
End Namespace
