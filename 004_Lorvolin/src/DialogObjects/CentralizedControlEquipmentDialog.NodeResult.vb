' Recomputes the check result of one node in the centralized-control tree and, through recursion,
' of the relevant nodes beneath it, then refreshes the node's text. Each tree node carries a
' NodeInformation in its Tag, and its Result is cleared and rebuilt on every call. Children are
' refreshed before their totals are read, so the counts flow bottom-up. Limits come either from
' the node's own fixed data object or from the fixed object of the top-most node found by
' GetTopMostNode. The counts are then compared with those limits, and errors are added in the
' language chosen by _root.ApplicationMode.
Imports Microsoft.VisualBasic.ControlChars
Imports Belnedex.DrawingObjects
Imports Lorvolin.DataObjects
Imports Belnedex.Utilities

Namespace DialogObjects
    Partial Public Class CentralizedControlEquipmentDialog
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Rebuilds parentNode's Result as a post-order walk: children first, then this node's
        ''' totals, limits and errors. Callers need only pass the root of the subtree they want
        ''' refreshed, because every case that aggregates calls this method on the children it
        ''' reads. Each node's Tag must hold a NodeInformation, since DirectCast throws on any other
        ''' type. Cases whose RelatedObject is a fixed data object skip their limits when it is
        ''' Nothing, but the counting still runs.
        ''' </summary>
        Private Overloads Sub RefreshNodeResult(ByVal parentNode As C1.Win.TreeView.C1TreeNode)
            Dim parentInfo As NodeInformation = DirectCast(parentNode.Tag, NodeInformation)
            ' The counts below are built with +=, so the result must start empty on each refresh.
            ' Otherwise a second refresh of the same tree would add the children's totals onto the
            ' previous ones.
            parentInfo.Result.Clear()

            ' The node type chosen here drives the Select Case. The closing limit check keys off
            ' parentInfo.NodeType instead.
            Dim nodeType = GetNodeType(parentNode)

            Select Case nodeType

                ' A PA node aggregates all of its children and takes limits from its own fixed
                ' object. The limit set it uses depends on whether any of its PA_OP children is
                ' BACnet software.
                Case DocumentObjects.CentralControllerNodeTypes.PA

                    ' This flag switches the limits further down from the normal set to the BACnet
                    ' set.
                    Dim hasBACnetOP As Boolean = False

                    For Each targetNode In parentNode.Nodes
                        ' Once one BACnet PA_OP child has been found, the flag stays True and
                        ' later PA_OP children are no longer inspected. Children of other types
                        ' never affect the flag.
                        If hasBACnetOP = False AndAlso GetNodeType(targetNode) = DocumentObjects.CentralControllerNodeTypes.PA_OP Then
                            Dim info As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                            Dim relatedObject = DirectCast(info.RelatedObject, Lorvolin.FixedDataObjects.FixedPAIMSSoftware)
                            If relatedObject.IsBACnet = True Then
                                hasBACnetOP = True
                            End If
                        End If
                        ' Every child is refreshed and summed, whatever its type, including
                        ' communication adaptors. For example, two PA_Line children reporting 10
                        ' and 12 outdoor units give this PA node 22.
                        RefreshNodeResult(targetNode)
                        Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                        parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                        parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                        parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                        parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters
                        parentInfo.Result.NumberOfCommunicationAdaptors += childInfo.Result.NumberOfCommunicationAdaptors
                    Next

                    ' The PA node's own RelatedObject supplies its limits. When it is Nothing, no
                    ' limits are set and the limit checks at the end are skipped for the counts,
                    ' because they require a maximum above zero.
                    Dim fixedObject = DirectCast(parentInfo.RelatedObject,
                                                 Lorvolin.FixedDataObjects.FixedP_AIMS)

                    If fixedObject IsNot Nothing Then
                        ' BACnet systems take every limit from BACnetSystemLimit except pulse
                        ' meters, which come from BACnetLineLimit. Only this branch fills
                        ' RecommendedNumberOfIndoorUnits; the non-BACnet branch sets it to zero.
                        If hasBACnetOP Then
                            parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.BACnetSystemLimit.OutdoorUnits
                            parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.BACnetSystemLimit.IndoorUnits
                            parentInfo.Result.MaxNumberOfControllers = fixedObject.BACnetSystemLimit.Controllers
                            parentInfo.Result.RecommendedNumberOfIndoorUnits = fixedObject.BN_RecomendedNumberOfIndoorUnitsInSystem
                            parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.BACnetLineLimit.Meters
                            parentInfo.Result.MaxNumberOfCommunicationAdaptors = fixedObject.BACnetSystemLimit.CommunicationAdaptors
                        Else
                            parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.SystemLimit.OutdoorUnits
                            parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.SystemLimit.IndoorUnits
                            parentInfo.Result.MaxNumberOfControllers = fixedObject.SystemLimit.Controllers
                            parentInfo.Result.RecommendedNumberOfIndoorUnits = 0
                            parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.SystemLimit.Meters
                            parentInfo.Result.MaxNumberOfCommunicationAdaptors = fixedObject.SystemLimit.CommunicationAdaptors
                        End If
                    End If

                    ' ResultType is set to System even when no fixed object was found.
                    parentInfo.Result.ResultType = CheckResult.ResultTypes.System

                ' A PA_Line node sums only its CA children. Any other child is neither refreshed
                ' nor counted here.
                Case DocumentObjects.CentralControllerNodeTypes.PA_Line

                    For Each targetNode In parentNode.Nodes
                        If GetNodeType(targetNode) = DocumentObjects.CentralControllerNodeTypes.CA _
                            Then
                            RefreshNodeResult(targetNode)
                            Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                            parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                            parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                            parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                            parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters
                            parentInfo.Result.NumberOfCommunicationAdaptors += childInfo.Result.NumberOfCommunicationAdaptors
                        End If
                    Next

                    ' Line limits are not held by the line itself. They come from the FixedP_AIMS
                    ' attached to the top-most node, and that node must exist and carry a Tag and
                    ' a RelatedObject.
                    Dim topNode = GetTopMostNode(parentNode, False)
                    If topNode IsNot Nothing AndAlso topNode.Tag IsNot Nothing Then
                        Dim targetInfo As NodeInformation = DirectCast(topNode.Tag, NodeInformation)
                        If targetInfo.RelatedObject IsNot Nothing Then
                            Dim fixedObject = DirectCast(targetInfo.RelatedObject,
                                                         Lorvolin.FixedDataObjects.FixedP_AIMS)
                            parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LineLimit.OutdoorUnits
                            parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LineLimit.IndoorUnits
                            parentInfo.Result.MaxNumberOfControllers = fixedObject.LineLimit.Controllers
                            parentInfo.Result.MaxNumberOfPulseMeters += fixedObject.LineLimit.Meters
                            parentInfo.Result.MaxNumberOfCommunicationAdaptors = fixedObject.LineLimit.CommunicationAdaptors
                            ' ResultType Line is set only inside this guard. A line whose top node
                            ' has no fixed object gets no ResultType from this method.
                            parentInfo.Result.ResultType = CheckResult.ResultTypes.Line
                        End If
                    End If

                ' A CA node counts itself as one communication adaptor. The PA_Line and IC cases
                ' then total these from their CA children, while Link children contribute no
                ' adaptors.
                Case DocumentObjects.CentralControllerNodeTypes.CA

                    parentInfo.Result.NumberOfCommunicationAdaptors += 1

                    ' Only Link children are refreshed and summed, and only four counts are taken
                    ' from them. Adaptors are not summed here because the CA already counted
                    ' itself.
                    For Each targetNode In parentNode.Nodes
                        If GetNodeType(targetNode) = DocumentObjects.CentralControllerNodeTypes.Link Then
                            RefreshNodeResult(targetNode)
                            Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                            parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                            parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                            parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                            parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters
                        End If
                    Next

                    ' The CA's limits depend on what kind of controller sits at the top of its
                    ' tree.
                    Dim topNode = GetTopMostNode(parentNode, False)
                    Select Case GetNodeType(topNode)
                        Case DocumentObjects.CentralControllerNodeTypes.PA
                            Dim fixedObject = DirectCast(
                                                    DirectCast(topNode.Tag, NodeInformation).
                                                                            RelatedObject,
                                                                    Lorvolin.FixedDataObjects.FixedP_AIMS)
                            If fixedObject IsNot Nothing Then
                                ' A CA's outdoor, indoor and controller limits are twice the
                                ' per-link limits, while the pulse-meter limit is not doubled. For
                                ' example, LinkLimit.IndoorUnits of 64 gives the CA a maximum of
                                ' 128 indoor units, but LinkLimit.Meters of 4 stays 4.
                                parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LinkLimit.OutdoorUnits * 2
                                parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LinkLimit.IndoorUnits * 2
                                parentInfo.Result.MaxNumberOfControllers = fixedObject.LinkLimit.Controllers * 2
                                parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.LinkLimit.Meters
                            End If

                        Case DocumentObjects.CentralControllerNodeTypes.IC
                            ' Under an IC, the fixed object is read from the CA's immediate parent
                            ' node rather than from topNode.
                            Dim fixedObject = DirectCast(DirectCast(parentNode.ParentCollection.Parent.Tag,
                                                                    NodeInformation).
                                                                RelatedObject,
                                                            Lorvolin.FixedDataObjects.FixedIntelligentController)
                            If fixedObject IsNot Nothing Then
                                parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LinkLimit.OutdoorUnits * 2
                                parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LinkLimit.IndoorUnits * 2
                                parentInfo.Result.MaxNumberOfControllers = fixedObject.LinkLimit.Controllers * 2
                                parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.LinkLimit.Meters

                            End If

                        ' A CA under a CloudController gets no limits, so the count checks at the
                        ' end raise nothing for it.
                        Case DocumentObjects.CentralControllerNodeTypes.CloudController

                    End Select

                    ' ResultType Link is set for every CA, including those whose limits were not
                    ' found.
                    parentInfo.Result.ResultType = CheckResult.ResultTypes.Link

                ' A Link node counts its children directly. It also tallies how many children
                ' share each central-controller model, so that per-model connection limits can be
                ' checked after the loop.
                Case DocumentObjects.CentralControllerNodeTypes.Link

                    ' Maps a fixed central-controller Key to the number of children under this
                    ' link that use that model.
                    Dim count As New Dictionary(Of Integer, Integer)

                    For Each targetNode In parentNode.Nodes

                        ' childInfo is read before the recursion. It refers to the object held in
                        ' the child's Tag, so after RefreshNodeResult runs it also reflects the
                        ' refreshed result.
                        Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)

                        Select Case GetNodeType(targetNode)
                            ' For a tubing-system child, the counts come straight from the
                            ' TubingSystem object rather than from the child's Result. The child
                            ' is still refreshed so that its own result and text stay current.
                            Case DocumentObjects.CentralControllerNodeTypes.系統
                                RefreshNodeResult(targetNode)
                                Dim relatedObj As DocumentObjects.TubingSystem =
                                                    DirectCast(childInfo.RelatedObject,
                                                                DocumentObjects.TubingSystem)
                                parentInfo.Result.NumberOfOutdoorUnits += relatedObj.OutdoorUnits.Count
                                parentInfo.Result.NumberOfIndoorUnits += relatedObj.IndoorUnits.Count
                                ' Controller adaptors in the tubing system are added to the
                                ' indoor-unit total, not to the controller total.
                                parentInfo.Result.NumberOfIndoorUnits += relatedObj.ControllerAdaptors.Count
                            ' Each pulse-meter child counts as one meter. Any child that is
                            ' neither a tubing system nor a pulse meter counts as one controller.
                            Case DocumentObjects.CentralControllerNodeTypes.PulseMeter
                                parentInfo.Result.NumberOfPulseMeters += 1
                            Case Else
                                parentInfo.Result.NumberOfControllers += 1
                        End Select

                        ' Only children whose RelatedObject is a fixed central-controller entry
                        ' enter the per-model tally, so tubing systems are never counted there.
                        ' For example, three children with the same Key leave count(Key) = 3.
                        If TypeOf childInfo.RelatedObject Is
                            Lorvolin.FixedDataObjects.FixedCentralControllerBase Then
                            Dim subFixedObject = DirectCast(childInfo.RelatedObject,
                                        Lorvolin.FixedDataObjects.FixedCentralControllerBase)
                            If count.ContainsKey(subFixedObject.Key) = False Then
                                count.Add(subFixedObject.Key, 0)
                            End If
                            count(subFixedObject.Key) += 1
                        End If

                    Next

                    ' Link limits come from the LinkLimit of the top-most node's fixed object.
                    ' Each case casts to the fixed type that matches the top node's type, and each
                    ' skips the limits when that object is Nothing. GetTopMostNode is evaluated
                    ' again inside each case.
                    Select Case GetNodeType(GetTopMostNode(parentNode, False))

                        Case DocumentObjects.CentralControllerNodeTypes.PA
                            Dim fixedObject = DirectCast(
                                                    DirectCast(GetTopMostNode(parentNode, False).Tag,
                                                                NodeInformation).
                                                                        RelatedObject,
                                                                Lorvolin.FixedDataObjects.FixedP_AIMS)
                            If fixedObject IsNot Nothing Then
                                parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LinkLimit.OutdoorUnits
                                parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LinkLimit.IndoorUnits
                                parentInfo.Result.MaxNumberOfControllers = fixedObject.LinkLimit.Controllers
                                parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.LinkLimit.Meters
                            End If

                        Case DocumentObjects.CentralControllerNodeTypes.IC
                            Dim fixedObject = DirectCast(
                                                    DirectCast(GetTopMostNode(parentNode, False).Tag,
                                                                NodeInformation).
                                                                        RelatedObject,
                                                                Lorvolin.FixedDataObjects.FixedIntelligentController)
                            If fixedObject IsNot Nothing Then
                                parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LinkLimit.OutdoorUnits
                                parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LinkLimit.IndoorUnits
                                parentInfo.Result.MaxNumberOfControllers = fixedObject.LinkLimit.Controllers
                                parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.LinkLimit.Meters
                            End If

                        Case DocumentObjects.CentralControllerNodeTypes.CloudController
                            Dim fixedObject = DirectCast(
                                                    DirectCast(GetTopMostNode(parentNode, False).Tag,
                                                                NodeInformation).
                                                                        RelatedObject,
                                                                Lorvolin.FixedDataObjects.FixedCloudController)
                            If fixedObject IsNot Nothing Then
                                parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LinkLimit.OutdoorUnits
                                parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LinkLimit.IndoorUnits
                                parentInfo.Result.MaxNumberOfControllers = fixedObject.LinkLimit.Controllers
                                parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.LinkLimit.Meters
                            End If

                        Case DocumentObjects.CentralControllerNodeTypes.ThirdParty
                            Dim fixedObject = DirectCast(
                                                    DirectCast(GetTopMostNode(parentNode, False).Tag,
                                                                NodeInformation).
                                                                        RelatedObject,
                                                                Lorvolin.FixedDataObjects.Fixed3rdPartyController)
                            If fixedObject IsNot Nothing Then
                                parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LinkLimit.OutdoorUnits
                                parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LinkLimit.IndoorUnits
                                parentInfo.Result.MaxNumberOfControllers = fixedObject.LinkLimit.Controllers
                                parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.LinkLimit.Meters
                            End If

                        Case DocumentObjects.CentralControllerNodeTypes.SeriparaIO
                            Dim fixedObject = DirectCast(
                                                    DirectCast(GetTopMostNode(parentNode, False).Tag,
                                                                NodeInformation).
                                                                        RelatedObject,
                                                                Lorvolin.FixedDataObjects.FixedOtherCentralController)
                            If fixedObject IsNot Nothing Then
                                parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.LinkLimit.OutdoorUnits
                                parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.LinkLimit.IndoorUnits
                                parentInfo.Result.MaxNumberOfControllers = fixedObject.LinkLimit.Controllers
                                parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.LinkLimit.Meters
                            End If

                        ' A link under an EmergencyShutdown node gets no limits.
                        Case DocumentObjects.CentralControllerNodeTypes.EmergencyShutdown

                    End Select

                    parentInfo.Result.ResultType = CheckResult.ResultTypes.Link


                    ' Checks each model's tally against that model's MaxNumberOfSameModel, looked
                    ' up from the fixed central-controller table by the same Key. For example, a
                    ' tally of 3 against a maximum of 2 adds one error naming the model's
                    ' category. Pulse meters are excluded here; the IC case checks them across all
                    ' of its links.
                    For Each kv In count
                        Dim connectedFixedObject =
                            Lorvolin.FixedDataObjects.FixedDatas.CentralControllers.GetValue(kv.Key)
                        If connectedFixedObject.CategoryKey <>
                            Lorvolin.FixedDataObjects.CentralControllerTypes.PulseMeter AndAlso
                            kv.Value > connectedFixedObject.MaxNumberOfSameModel Then
                            Dim errorText = ""
                            ' The application mode selects the language of the message. In the
                            ' other branch, the "$$1" placeholder is replaced with the category
                            ' name.
                            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                errorText = String.Format("{0}の同時接続台数が制限を超えています。", connectedFixedObject.CategoryName)
                            Else
                                errorText = "The Number Of Simultaneous $$1 Connected Exceeds The Limit.".Replace("$$1", connectedFixedObject.CategoryName)
                            End If
                            parentInfo.Result.Errors.Add(errorText)
                        End If
                    Next

                ' An IC node sums its CA and Link children and counts any other child as one
                ' controller. Its limits come from its own FixedIntelligentController.
                Case DocumentObjects.CentralControllerNodeTypes.IC

                    Dim tempNumberOfPulseMeterThroughLink As Integer = 0

                    For Each targetNode In parentNode.Nodes

                        Select Case GetNodeType(targetNode)
                            Case DocumentObjects.CentralControllerNodeTypes.CA
                                ' CA children are the only children of an IC whose
                                ' communication-adaptor counts are added.
                                RefreshNodeResult(targetNode)
                                Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                                parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                                parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                                parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                                parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters
                                parentInfo.Result.NumberOfCommunicationAdaptors += childInfo.Result.NumberOfCommunicationAdaptors
                            Case DocumentObjects.CentralControllerNodeTypes.Link
                                RefreshNodeResult(targetNode)
                                Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                                parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                                parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                                parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                                parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters

                                ' Pulse meters reached through Link children are kept in a
                                ' separate tally for the same-model check below. Meters under CA
                                ' children are left out of that tally.
                                tempNumberOfPulseMeterThroughLink += childInfo.Result.NumberOfPulseMeters

                            Case Else
                                parentInfo.Result.NumberOfControllers += 1
                        End Select

                    Next

                    ' The IC uses its own SystemLimit, including the communication-adaptor limit,
                    ' and sets no limits if its RelatedObject is Nothing.
                    Dim fixedObject = DirectCast(parentInfo.RelatedObject,
                                                 Lorvolin.FixedDataObjects.FixedIntelligentController)
                    If fixedObject IsNot Nothing Then
                        parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.SystemLimit.OutdoorUnits
                        parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.SystemLimit.IndoorUnits
                        parentInfo.Result.MaxNumberOfControllers = fixedObject.SystemLimit.Controllers
                        parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.SystemLimit.Meters
                        parentInfo.Result.MaxNumberOfCommunicationAdaptors = fixedObject.SystemLimit.CommunicationAdaptors
                    End If

                    parentInfo.Result.ResultType = CheckResult.ResultTypes.System

                    ' The same-model limit for pulse meters is taken from the primary pulse-meter
                    ' entry in the fixed table. If there is no such entry, the check is skipped.
                    Dim pulseMeter As Lorvolin.FixedDataObjects.FixedCentralControllerBase =
                        Lorvolin.FixedDataObjects.FixedDatas.CentralControllers.GetPrimaryCentralController(
                            Lorvolin.FixedDataObjects.CentralControllerTypes.PulseMeter)
                    ' For example, links that together hold 5 pulse meters, against a
                    ' MaxNumberOfSameModel of 4, add one error naming the pulse-meter category.
                    If pulseMeter IsNot Nothing AndAlso tempNumberOfPulseMeterThroughLink > pulseMeter.MaxNumberOfSameModel Then
                        Dim errorText = ""
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            errorText = String.Format("{0}の同時接続台数が制限を超えています。", pulseMeter.CategoryName)
                        Else
                            errorText = "The Number Of Simultaneous $$1 Connected Exceeds The Limit.".Replace("$$1", pulseMeter.CategoryName)
                        End If
                        parentInfo.Result.Errors.Add(errorText)
                    End If


                ' An SC node counts its children the same way as a Link node: tubing systems by
                ' their units, each pulse meter as one, and anything else as one controller. It
                ' does not keep a per-model tally, and its limits come from its own
                ' FixedSystemController.
                Case DocumentObjects.CentralControllerNodeTypes.SC

                    For Each targetNode In parentNode.Nodes

                        Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                        Select Case GetNodeType(targetNode)
                            Case DocumentObjects.CentralControllerNodeTypes.系統
                                RefreshNodeResult(targetNode)
                                Dim relatedObj As DocumentObjects.TubingSystem =
                                                    DirectCast(childInfo.RelatedObject,
                                                                DocumentObjects.TubingSystem)
                                parentInfo.Result.NumberOfOutdoorUnits += relatedObj.OutdoorUnits.Count
                                parentInfo.Result.NumberOfIndoorUnits += relatedObj.IndoorUnits.Count
                                parentInfo.Result.NumberOfIndoorUnits += relatedObj.ControllerAdaptors.Count
                            Case DocumentObjects.CentralControllerNodeTypes.PulseMeter
                                parentInfo.Result.NumberOfPulseMeters += 1
                            Case Else
                                parentInfo.Result.NumberOfControllers += 1
                        End Select

                    Next

                    ' No communication-adaptor limit is set for an SC, so that count is not
                    ' limited for this node.
                    Dim fixedObject = DirectCast(parentInfo.RelatedObject,
                                                 Lorvolin.FixedDataObjects.FixedSystemController)
                    If fixedObject IsNot Nothing Then
                        parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.SystemLimit.OutdoorUnits
                        parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.SystemLimit.IndoorUnits
                        parentInfo.Result.MaxNumberOfControllers = fixedObject.SystemLimit.Controllers
                        parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.SystemLimit.Meters
                    End If

                    parentInfo.Result.ResultType = CheckResult.ResultTypes.System

                ' A RemoteStation refreshes and sums every child but sets no limits or ResultType
                ' of its own. The count checks below therefore raise nothing for it.
                Case DocumentObjects.CentralControllerNodeTypes.RemoteStation
                    For Each targetNode In parentNode.Nodes
                        RefreshNodeResult(targetNode)
                        Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                        parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                        parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                        parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                        parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters
                    Next

                ' A SeriparaIO node counts like an SC and additionally counts how many
                ' tubing-system children it has.
                Case DocumentObjects.CentralControllerNodeTypes.SeriparaIO

                    Dim tempNumberOfTubingSystem As Integer = 0

                    For Each targetNode In parentNode.Nodes

                        Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                        Select Case GetNodeType(targetNode)
                            Case DocumentObjects.CentralControllerNodeTypes.系統
                                RefreshNodeResult(targetNode)
                                Dim relatedObj As DocumentObjects.TubingSystem =
                                                    DirectCast(childInfo.RelatedObject,
                                                                DocumentObjects.TubingSystem)
                                parentInfo.Result.NumberOfOutdoorUnits += relatedObj.OutdoorUnits.Count
                                parentInfo.Result.NumberOfIndoorUnits += relatedObj.IndoorUnits.Count
                                parentInfo.Result.NumberOfIndoorUnits += relatedObj.ControllerAdaptors.Count

                                ' This tally feeds the check below, which allows at most one
                                ' tubing system.
                                tempNumberOfTubingSystem += 1

                            Case DocumentObjects.CentralControllerNodeTypes.PulseMeter
                                parentInfo.Result.NumberOfPulseMeters += 1
                            Case Else
                                parentInfo.Result.NumberOfControllers += 1
                        End Select

                    Next

                    ' When a fixed object is present, all four limits are set to zero, which turns
                    ' off the count checks at the end for this node. The tubing-system rule below
                    ' is the only error this case can add.
                    Dim fixedObject = DirectCast(parentInfo.RelatedObject,
                                                 Lorvolin.FixedDataObjects.FixedCentralControllerBase)
                    If fixedObject IsNot Nothing Then
                        parentInfo.Result.MaxNumberOfOutdoorUnits = 0
                        parentInfo.Result.MaxNumberOfIndoorUnits = 0
                        parentInfo.Result.MaxNumberOfControllers = 0
                        parentInfo.Result.MaxNumberOfPulseMeters = 0
                    End If

                    parentInfo.Result.ResultType = CheckResult.ResultTypes.System

                    ' For example, two tubing-system children give a tally of 2 and add one error
                    ' that uses the node's own NodeText. One child, or none, adds nothing.
                    If tempNumberOfTubingSystem > 1 Then

                        Dim errorText = ""
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                            errorText = String.Format("{0}には1つの配管系統のみ設定してください。", parentInfo.NodeText)
                        Else
                            errorText = "Set Only One Piping System For The $$1.".Replace("$$1", parentInfo.NodeText)
                        End If
                        parentInfo.Result.Errors.Add(errorText)

                    End If

                ' A ThirdParty node sums its Link children and counts every other child as one
                ' controller. Its limits come from its own Fixed3rdPartyController.
                Case DocumentObjects.CentralControllerNodeTypes.ThirdParty

                    For Each targetNode In parentNode.Nodes
                        Dim subNodeType = GetNodeType(targetNode)
                        If subNodeType = DocumentObjects.CentralControllerNodeTypes.Link Then
                            RefreshNodeResult(targetNode)
                            Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                            parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                            parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                            parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                            parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters
                        Else
                            parentInfo.Result.NumberOfControllers += 1
                        End If

                    Next

                    Dim fixedObject = DirectCast(parentInfo.RelatedObject,
                                                 Lorvolin.FixedDataObjects.Fixed3rdPartyController)
                    If fixedObject IsNot Nothing Then
                        parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.SystemLimit.OutdoorUnits
                        parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.SystemLimit.IndoorUnits
                        parentInfo.Result.MaxNumberOfControllers = fixedObject.SystemLimit.Controllers
                        parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.SystemLimit.Meters
                    End If

                    parentInfo.Result.ResultType = CheckResult.ResultTypes.System

                ' A CloudController node aggregates exactly like ThirdParty, with limits from its
                ' own FixedCloudController.
                Case DocumentObjects.CentralControllerNodeTypes.CloudController

                    For Each targetNode In parentNode.Nodes
                        Dim subNodeType = GetNodeType(targetNode)
                        If subNodeType = DocumentObjects.CentralControllerNodeTypes.Link Then
                            RefreshNodeResult(targetNode)
                            Dim childInfo As NodeInformation = DirectCast(targetNode.Tag, NodeInformation)
                            parentInfo.Result.NumberOfOutdoorUnits += childInfo.Result.NumberOfOutdoorUnits
                            parentInfo.Result.NumberOfIndoorUnits += childInfo.Result.NumberOfIndoorUnits
                            parentInfo.Result.NumberOfControllers += childInfo.Result.NumberOfControllers
                            parentInfo.Result.NumberOfPulseMeters += childInfo.Result.NumberOfPulseMeters
                        Else
                            parentInfo.Result.NumberOfControllers += 1
                        End If

                    Next

                    Dim fixedObject = DirectCast(parentInfo.RelatedObject,
                                                 Lorvolin.FixedDataObjects.FixedCloudController)
                    If fixedObject IsNot Nothing Then
                        parentInfo.Result.MaxNumberOfOutdoorUnits = fixedObject.SystemLimit.OutdoorUnits
                        parentInfo.Result.MaxNumberOfIndoorUnits = fixedObject.SystemLimit.IndoorUnits
                        parentInfo.Result.MaxNumberOfControllers = fixedObject.SystemLimit.Controllers
                        parentInfo.Result.MaxNumberOfPulseMeters = fixedObject.SystemLimit.Meters
                    End If

                    parentInfo.Result.ResultType = CheckResult.ResultTypes.System

                ' A tubing-system node is a leaf here. Its counts are assigned rather than added,
                ' and controller adaptors count as indoor units. For example, 2 outdoor units, 15
                ' indoor units and 1 adaptor give 2 and 16.
                Case DocumentObjects.CentralControllerNodeTypes.系統
                    Dim relatedObject As DocumentObjects.TubingSystem =
                         DirectCast(parentInfo.RelatedObject,
                                    DocumentObjects.TubingSystem)
                    parentInfo.Result.NumberOfOutdoorUnits = relatedObject.OutdoorUnits.Count

                    parentInfo.Result.NumberOfIndoorUnits = relatedObject.IndoorUnits.Count
                    parentInfo.Result.NumberOfIndoorUnits += relatedObject.ControllerAdaptors.Count

                    ' Limits are set only when the system has outdoor units. A set outdoor unit
                    ' takes precedence; otherwise the Master of the typical outdoor unit supplies
                    ' them.
                    If relatedObject.OutdoorUnits.Count > 0 Then
                        If relatedObject.SetOutdoorUnit IsNot Nothing Then
                            parentInfo.Result.MaxNumberOfOutdoorUnits =
                                relatedObject.SetOutdoorUnit.MaxOutdoorUnits
                            parentInfo.Result.MaxNumberOfIndoorUnits =
                                relatedObject.SetOutdoorUnit.MaxIndoorUnits
                        Else
                            parentInfo.Result.MaxNumberOfOutdoorUnits =
                                relatedObject.OutdoorUnits.Typical.Master.MaxOutdoorUnits
                            parentInfo.Result.MaxNumberOfIndoorUnits =
                                relatedObject.OutdoorUnits.Typical.Master.MaxIndoorUnits
                        End If
                    End If

                    parentInfo.Result.ResultType = CheckResult.ResultTypes.TubingSystem

                ' These node types get no counts or limits of their own in this method. They still
                ' pass through the common checks and the text refresh below.
                Case DocumentObjects.CentralControllerNodeTypes.PA_OP

                Case DocumentObjects.CentralControllerNodeTypes.EmergencyShutdown

                Case DocumentObjects.CentralControllerNodeTypes.LonWorkInterface
                Case DocumentObjects.CentralControllerNodeTypes.ONOFFController
                Case DocumentObjects.CentralControllerNodeTypes.ScheduleTimer
                Case DocumentObjects.CentralControllerNodeTypes.BACnetAdaptor
                Case DocumentObjects.CentralControllerNodeTypes.RemoteMonitoringAdaptor
                Case DocumentObjects.CentralControllerNodeTypes.PulseMeter

            End Select

            ' Tubing-system nodes skip these checks, so the limits stored for them raise no errors
            ' in this method.
            If parentInfo.NodeType <> DocumentObjects.CentralControllerNodeTypes.系統 Then
                ' Each check runs only when its maximum is above zero, so a zero limit means
                ' unchecked. The error text ends with "(count/max)"; for example, 9 controllers
                ' against a limit of 8 append "(9/8)".
                If parentInfo.Result.MaxNumberOfControllers > 0 AndAlso parentInfo.Result.NumberOfControllers > parentInfo.Result.MaxNumberOfControllers Then
                    Dim errorText = ""
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        errorText = "集中制御機器の台数が制限値を超えています。"
                    Else
                        errorText = "The Number of Centralized Control Devices Exceeds The Limit."
                    End If
                    errorText &= "(" & parentInfo.Result.NumberOfControllers.ToString() & "/" & parentInfo.Result.MaxNumberOfControllers.ToString() & ")"
                    parentInfo.Result.Errors.Add(errorText)
                End If

                ' This is the same pattern as the controller check, applied to outdoor units.
                If parentInfo.Result.MaxNumberOfOutdoorUnits > 0 AndAlso parentInfo.Result.NumberOfOutdoorUnits > parentInfo.Result.MaxNumberOfOutdoorUnits Then
                    Dim errorText = ""
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        errorText = "室外機の台数が制限値を超えています。"
                    Else
                        errorText = "The Number Of Outdoor Units Exceeds The Limit."
                    End If
                    errorText &= "(" & parentInfo.Result.NumberOfOutdoorUnits.ToString() & "/" & parentInfo.Result.MaxNumberOfOutdoorUnits.ToString() & ")"
                    parentInfo.Result.Errors.Add(errorText)
                End If

                ' Here the indoor total includes controller adaptors where tubing systems were
                ' counted.
                If parentInfo.Result.MaxNumberOfIndoorUnits > 0 AndAlso parentInfo.Result.NumberOfIndoorUnits > parentInfo.Result.MaxNumberOfIndoorUnits Then
                    Dim errorText = ""
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        errorText = "室内機の台数が制限値を超えています。"
                    Else
                        errorText = "The Number Of Indoor Units Exceeds The Limit."
                    End If
                    errorText &= "(" & parentInfo.Result.NumberOfIndoorUnits.ToString() & "/" & parentInfo.Result.MaxNumberOfIndoorUnits.ToString() & ")"
                    parentInfo.Result.Errors.Add(errorText)
                End If

                ' This is the same pattern applied to pulse meters. It is separate from the
                ' same-model pulse-meter check in the IC case, so both errors can appear on one
                ' node.
                If parentInfo.Result.MaxNumberOfPulseMeters > 0 AndAlso parentInfo.Result.NumberOfPulseMeters > parentInfo.Result.MaxNumberOfPulseMeters Then
                    Dim errorText = ""
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        errorText = "パルスメーターの台数が制限値を超えています。"
                    Else
                        errorText = "The Number Of Pulse Meters Exceeds The Limit."
                    End If
                    errorText &= "(" & parentInfo.Result.NumberOfPulseMeters.ToString() & "/" & parentInfo.Result.MaxNumberOfPulseMeters.ToString() & ")"
                    parentInfo.Result.Errors.Add(errorText)
                End If

                ' Only the PA and IC cases set a communication-adaptor limit, so this check can
                ' raise errors only for those nodes.
                If parentInfo.Result.MaxNumberOfCommunicationAdaptors > 0 AndAlso parentInfo.Result.NumberOfCommunicationAdaptors > parentInfo.Result.MaxNumberOfCommunicationAdaptors Then
                    Dim errorText = ""
                    If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        errorText = "通信アダプターの台数が制限値を超えています。"
                    Else
                        errorText = "The Number Of Communication Adaptors Exceeds The Limit."
                    End If
                    errorText &= "(" & parentInfo.Result.NumberOfCommunicationAdaptors.ToString() & "/" & parentInfo.Result.MaxNumberOfCommunicationAdaptors.ToString() & ")"
                    parentInfo.Result.Errors.Add(errorText)
                End If
            End If

            ' The text is refreshed last so that it reflects the finished result. Children have
            ' already had their own text refreshed by their recursive calls.
            RefreshNodeText(parentNode)
        End Sub


    End Class
End Namespace
