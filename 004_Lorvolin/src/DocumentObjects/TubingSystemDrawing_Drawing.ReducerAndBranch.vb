' Rebuilds the reducers and branches of a tubing system drawing. ResetReducer, only for certain
' outdoor unit groups chosen per application mode, merges a reducer and the tube after it into the
' main tube, or passes each reducer pair under a main-tube branch to RemoveReducer. RefreshBranch
' discards all existing branches and, floor by floor, creates a branch wherever exactly three
' refrigerant tube ends meet, then restores the comments and tee-image flags of the old branches.
' InitializeBaranceTubeShape applies a fixed style to one line shape.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Collections.Generic
Imports Belnedex.DrawingObjects
Imports System.Drawing.Drawing2D


Namespace DocumentObjects
Partial Public Class TubingSystemDrawing_Drawing
	Inherits TubingSystemDrawing


	''' <summary>
	''' Returns True only when a reducer was removed. Group keys outside the listed sets, or any
	''' other application mode, leave the drawing untouched.
	''' </summary>
	Public Overrides Function ResetReducer() As Boolean
        Dim IsModifid As Boolean = False

        Dim IsTargetOutdoorUnit As Boolean = False
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN形スーパーWマルチ,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN形スーパーマルチ, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BS形スーパーWマルチ高効率,
                 PpgGlobalModule.OutdoorUnitGroupKeys.PAC_BN1形W3WAY, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_E形グリーンマルチ, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY,
                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY,
                PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
             PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    IsTargetOutdoorUnit = True

            End Select
        ElseIf _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
            Select Case _tubingSystem.OutdoorUnitDivision.GroupKey
                Case PpgGlobalModule.OutdoorUnitGroupKeys.PAC_5N_EcoMulti_2way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_5N_EcoMulti_3way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_2way,
                     PpgGlobalModule.OutdoorUnitGroupKeys.PAC_6Series_EcoMulti_3way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_7Series_EcoMulti_2Way, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_mini_8_10HP, PpgGlobalModule.OutdoorUnitGroupKeys.PAC_2WAY_MS3
                    IsTargetOutdoorUnit = True

            End Select
        End If
        If IsTargetOutdoorUnit Then
            If _tubingSystem.MainTube IsNot Nothing Then
                ' First case: the main tube feeds a reducer directly, and the reducer is followed
                ' by a tube that gets folded into the main tube.
                If _tubingSystem.MainTube.OutItems.Count > 0 AndAlso TypeOf (_tubingSystem.MainTube.OutItems(0)) Is Reducer Then

                    Dim Reducer = CType(_tubingSystem.MainTube.OutItems(0), Reducer)
                    If Reducer.OutItems.Count > 0 AndAlso TypeOf Reducer.OutItems(0) Is Tube Then
                        Dim Tube As Tube = CType(Reducer.OutItems(0), Tube)
                        Dim NewLength As Double = _tubingSystem.MainTube.Length + Tube.Length
                        Dim Start As Integer = 1
                        Dim [End] As Integer = Tube.Shape.Vertexes.Count - 1
                        Dim [Step] As Integer = 1
                        ' The tube's vertex that touches the reducer pin is skipped, because the
                        ' main tube already ends at that point. Example: with tube [P,A,B] and P
                        ' on the pin, the loop copies A then B. With [B,A,P] it runs from index 1
                        ' down to 0, which again gives A then B.
                        If Not Tube.Shape.Vertexes(0).Identical(Reducer.Shape.Pin) Then
                            Start = Tube.Shape.Vertexes.Count - 2
                            [End] = 0
                            [Step] = -1
                        End If
                        ' Vertices are prepended when the main tube starts at the pin, and
                        ' appended otherwise. Prepending A and then B to a main tube [P,...]
                        ' yields [B,A,P,...], so the copied vertices stay in geometric order
                        ' either way.
                        Dim InsertAtFront As Boolean = _tubingSystem.MainTube.Shape.Vertexes(0).Identical(Reducer.Shape.Pin)
                        For TubeVindex As Integer = Start To [End] Step [Step]
                            If InsertAtFront Then
                                _tubingSystem.MainTube.Shape.Vertexes.Insert(0, Tube.Shape.Vertexes(TubeVindex))
                            Else
                                _tubingSystem.MainTube.Shape.Vertexes.Add(Tube.Shape.Vertexes(TubeVindex))
                            End If
                        Next
                        ' The merged tube takes the summed length and the tube's downstream item.
                        ' The reducer and the absorbed tube are then removed from the page and
                        ' from the system collections, so no orphan shapes or objects are left
                        ' behind.
                        _tubingSystem.MainTube.Shape.Refresh()
                        _tubingSystem.MainTube.SizeUpIndex = 0
                        _tubingSystem.MainTube.Length = NewLength
                        _tubingSystem.MainTube.OutItems.Clear()
                        _tubingSystem.MainTube.OutItems.Add(Tube.OutItems(0))
                        _tubingSystem.SdoPage.Shapes.Remove(Reducer.Shape, True)
                        _tubingSystem.Reducers.Remove(Reducer)
                        _tubingSystem.SdoPage.Shapes.Remove(Tube.Shape, True)
                        If Tube.SizeText IsNot Nothing Then
                            ClearPipeSizeTexts(Tube, False)
                        End If
                        _tubingSystem.Tubes.Remove(Tube)
                        IsModifid = True
                    End If
                ElseIf _tubingSystem.MainTube.OutItems.Count > 0 AndAlso TypeOf (_tubingSystem.MainTube.OutItems(0)) Is branch Then
                    Dim TargetTubeInReducer = New List(Of Tube())
                    For Each t As Tube In _tubingSystem.Tubes
                        If t Is _tubingSystem.MainTube Then
                            Continue For
                        ElseIf t.BaseMaster Is Nothing OrElse t.BaseMaster.Equals(_tubingSystem.MainTube.BaseMaster) = False Then
                            Continue For
                        ElseIf t.OutItems.Count <> 1 OrElse TypeOf t.OutItems(0) IsNot Reducer Then
                            Continue For
                        End If
                        Dim ChildReducer As Reducer = t.OutItems(0)
                        If ChildReducer.OutItems.Count > 0 AndAlso TypeOf ChildReducer.OutItems(0) Is Tube Then
                            TargetTubeInReducer.Add(New Tube() {t, ChildReducer.OutItems(0)})
                        End If
                    Next
                    ' Pairs are collected first and removed afterwards, so that any changes
                    ' RemoveReducer makes to Tubes do not happen inside the For Each over Tubes.
                    For Each TargetTubes In TargetTubeInReducer
                        RemoveReducer(TargetTubes(0), CType(TargetTubes(1), Tube))
                        IsModifid = True
                    Next
                End If
            End If
        End If

        Return IsModifid
	End Function

	''' <summary>
	''' Every branch is rebuilt from scratch. The old branches are only used to save their
	''' UseTeesImage flags in order, and one owned comment per branch keyed by floor and branch pin.
	''' </summary>
	Public Overrides Sub RefreshBranch()
		Dim BranchTopImage As Image = _root.ImageManager.GetImage("branch_top")
		Dim BranchUseLighteImage As New List(Of Boolean)
		Dim BranchConnectionComments As New Dictionary(Of Floor, Dictionary(Of SdoPoint, Comment))
		For Each item As Branch In _tubingSystem.Branches
			If _root.RenewalSupported Then BranchUseLighteImage.Add(item.UseTeesImage)
			For Each c As Comment In _tubingSystem.Comments
				If c.OwnerObject Is item Then
					If BranchConnectionComments.ContainsKey(item.Floor) = False Then
						BranchConnectionComments.Add(item.Floor, New Dictionary(Of SdoPoint, Comment))
					End If
					BranchConnectionComments(item.Floor).Add(item.Shape.Pin, c)
					Exit For
				End If
			Next
			If item.Shape IsNot Nothing AndAlso item.Floor.Page.Shapes.Contains(item.Shape.Key) = True Then
				item.Floor.Page.Shapes.Remove(item.Shape.Key, False)
			End If
		Next
		' From here on, branches exist only as re-detected from tube geometry.
		_tubingSystem.Branches.Clear()
		For Each f In _tubingSystem.FloorList.Values
			Dim Redo As Boolean = False
			Dim CrNo As Integer = 0
			Dim FindPoints = New List(Of SdoPoint)
			Dim TargetTubeShapes = New List(Of SdoShape)
			For Each s As SdoShape In f.Page.Shapes
				' Candidates are refrigerant tubing polylines that have at least one vertex and
				' are installed on this floor.
				If s.LayerKey = ReservedLayerKeys.RefrigerantTubing AndAlso s.ShapeType = SdoShapeTypes.ポリライン AndAlso s.Vertexes.Count > 0 AndAlso PpgGlobalModule.GetTubeInstalledFloor(s) Is f Then
					TargetTubeShapes.Add(s)
				End If
			Next
			' Each pass adds at most one branch and then restarts the scan. The loop ends after a
			' full pass adds nothing, and FindPoints stops a point from being added twice.
			Do
				Redo = False
				For Each s In TargetTubeShapes
					If s.Tag IsNot Nothing AndAlso TypeOf (s.Tag) Is Tube Then
						CrNo = DirectCast(s.Tag, Tube).GenerateGroupKey
					End If
					' PinNo 0 checks the shape's first vertex and PinNo 1 its last vertex.
					For PinNo As Integer = 0 To 1
						If s.Tag IsNot Nothing AndAlso TypeOf (s.Tag) Is Tube Then CrNo = DirectCast(s.Tag, Tube).GenerateGroupKey
						' VertexCnt starts at 1 for this shape's own end. Each other shape whose
						' first or last vertex is identical to the pin adds one, so 3 means
						' exactly three tube ends meet there.
						Dim VertexCnt As Integer = 1
						Dim Pin As SdoPoint
						If PinNo = 0 Then
							Pin = s.Vertexes(0)
						Else
							Pin = s.Vertexes(s.Vertexes.Count - 1)
						End If
						For Each f2 In TargetTubeShapes
							If f2 Is s = False AndAlso f2.Vertexes.Count > 0 Then
								Dim ParentPoints(1) As SdoPoint
								Dim UseParentShape As Boolean = False
								If Pin.Identical(f2.Vertexes(0)) Then
									VertexCnt += 1
									ParentPoints(0) = f2.Vertexes(0)
									ParentPoints(1) = f2.Vertexes(1)
									UseParentShape = True
								ElseIf Pin.Identical(f2.Vertexes(f2.Vertexes.Count - 1)) Then
									VertexCnt += 1
									ParentPoints(0) = f2.Vertexes(f2.Vertexes.Count - 1)
									ParentPoints(1) = f2.Vertexes(f2.Vertexes.Count - 2)
									UseParentShape = True
								End If
								If UseParentShape Then
									If f2.Tag IsNot Nothing AndAlso TypeOf (f2.Tag) Is Tube Then
										Dim newCrNo As Integer = DirectCast(f2.Tag, Tube).GenerateGroupKey
										' The branch inherits the group key only if all three
										' tubes agree. Example: keys 5, 5 and 5 give the branch
										' key 5, while keys 5, 5 and 7 reset CrNo to 0, so no key
										' is set.
										If CrNo > 0 AndAlso newCrNo <> CrNo Then CrNo = 0
									End If
								End If
							End If
						Next
						If VertexCnt = 3 Then
							'接続点があればそれを使用
							Dim OwnerShape As SdoShape = f.Page.Shapes.Search(Pin)
							Do Until OwnerShape Is Nothing
								If OwnerShape.Layer.Background = False AndAlso ((OwnerShape.ShapeType = SdoShapeTypes.イメージ OrElse OwnerShape.ShapeType = SdoShapeTypes.テキスト) AndAlso (OwnerShape.ShapeType = SdoShapeTypes.テキスト OrElse (OwnerShape.Tag IsNot Nothing AndAlso PpgGlobalModule.GetObjectType(OwnerShape.Tag) = PpgGlobalModule.ObjectTypeKeys.分岐菅))) Then
									Exit Do
								End If
								OwnerShape = f.Page.Shapes.Search(Pin, OwnerShape)
							Loop
							If OwnerShape Is Nothing Then
								'既存の分岐点と重なっている場合は作成しない
								Dim Duplicate As Boolean = False
								For Each p In FindPoints
									' Pins less than 1 unit from a point already used on this
									' floor count as the same junction.
									If SdoTools.GetPointDistance(Pin, p) < 1 Then Duplicate = True
								Next
								If Duplicate = False Then
									Dim br As Branch
									FindPoints.Add(Pin)
									' The new branch image is centred on the pin at a locked 350
									' by 350 size, and is linked to its Branch object through Tag
									' and Shape.
									Dim b2 As SdoImageShape = f.Page.Shapes.AddImage(Pin, BranchTopImage, -1)
									b2.LayerKey = ReservedLayerKeys.Branch
									b2.PinType = SdoShapePinTypes.CenterMiddle
									b2.Width = 350
									b2.Height = 350
									b2.SizeLocked = True
									b2.Refresh()
									br = _tubingSystem.Branches.Add()
									br.Floor = f
									b2.Tag = br
									br.Shape = b2
									' A saved comment is re-owned by the new branch only when the
									' dictionary finds this pin. Once matched, it is removed from
									' the dictionary so that the cleanup below keeps it.
									If BranchConnectionComments.ContainsKey(f) Then
										If BranchConnectionComments(f).ContainsKey(Pin) Then
											BranchConnectionComments(f)(Pin).OwnerObject = br
											BranchConnectionComments(f).Remove(Pin)
										End If
									End If
									If CrNo > 0 Then
										br.GenerateGroupKey = CrNo
									End If
									Redo = True
									Exit For
								End If
							End If
						End If
					Next
					If Redo Then Exit For
				Next
			Loop While Redo
			' The tee-image flags are restored by position, and only when the rebuilt branch count
			' equals the saved count. A different count leaves the new branches with their default
			' flags.
			If _root.RenewalSupported AndAlso BranchUseLighteImage.Count = _tubingSystem.Branches.Count Then
				Dim bi As Integer = 0
				For Each br As Branch In _tubingSystem.Branches
					br.UseTeesImage = BranchUseLighteImage(bi)
					bi += 1
				Next
			End If
		Next
		' Comments whose junction no longer exists were never re-owned. They are removed from both
		' the page and the Comments collection.
		For Each b2 In BranchConnectionComments.Keys
			Dim c2 As Dictionary(Of SdoPoint, Comment) = BranchConnectionComments(b2)
			For Each c In c2.Values
				If b2.Page.Shapes.Contains(c.Shape.Key) = True Then
					b2.Page.Shapes.Remove(c.Shape.Key, False)
				End If
				_tubingSystem.Comments.Remove(c)
			Next
		Next
	End Sub

	''' <summary>
	''' The shape must be a line shape, because the CType cast throws otherwise. The per-scale print
	''' widths are cleared, leaving a fixed orange solid line of width 20 on the balance tube layer.
	''' </summary>
	Public Sub InitializeBaranceTubeShape(ByVal shape As SdoShape)
		Dim bs As SdoShape = CType(shape, SdoLineShape)
		CType(bs.LinePrintWidth.Items, List(Of SdoScalePrintValuePair)).Clear()
		bs.LayerKey = ReservedLayerKeys.DrawingCaptureBalanceTube
		bs.LineStyle = DashStyle.Solid
		bs.LineWidth = 20
		bs.LineColor = Color.Orange
	End Sub

End Class
End Namespace
