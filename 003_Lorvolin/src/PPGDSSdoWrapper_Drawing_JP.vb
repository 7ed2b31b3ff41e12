' Reworks tube size-up in the Japanese drawing-mode editor each time a tube is updated. After
' refreshing results, the override picks outdoor-unit groups by operation mode and checks tubes
' that run from a branch to an indoor unit. Above 30 it shows a warning and calls
' ChangeSizeUpIndex with True, and at or below 30 it calls it with False if the tube is already
' sized up. Outside cooling it also copies a tube's length to the other inlet of a two-inlet
' branch beside an HR box. Every path then recollects design-view shapes, sets all refresh flags,
' runs AfterEditProcedure and redraws the page.
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects

Public Class PPGDSSdoWrapper_Drawing_JP
    Inherits PPGDSSdoWrapper_Drawing
    Public Sub New(ByVal root As Root_JP)
        MyBase.New(root)
    End Sub

    '管径自動サイズアップ調査のため、条件にOrを連ねている。
    '必要な条件が固まって来た段階で不要な条件を消していく
    Protected Overrides Sub UpdateSizeUp(tb As Tube)

        ' The active system's results are refreshed before any length or size-up state is read
        ' from the tube.
        _activeSystem.RefreshResult()
        '----------------------------------------------------------
        '-   Update SizeUp
        '----------------------------------------------------------
        If _activeSystem.OperationMode = PpgGlobalModule.OperationModeKeys.Cooling Then
            '冷房の場合
            Dim jdg As Boolean = False
            '上記、指定処理機種を下記Select文に指定
            Select Case _activeSystem.OutdoorUnitDivision.GroupKey
                ' Ten cooling groups set jdg. Any other group leaves it False.
                Case PpgGlobalModule.OutdoorUnitGroupKeys.MX2
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.MX2E
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.MX3E
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.Q8
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.Q11
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.MX5
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.Q20
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.MX5E
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.MX7E
                    jdg = True
                Case PpgGlobalModule.OutdoorUnitGroupKeys.MX10
                    jdg = True

            End Select

            '指定処理機種の時
            If jdg Then

                _refreshMainTubeSizeUp = True

            End If

            ' This list holds nine of the ten Select groups, with MX10 absent. The Count checks
            ' come before each (0) index, so empty item lists fail the test instead of throwing.
            If _activeSystem.OutdoorUnitDivision IsNot Nothing AndAlso (_activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.MX2 _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.Q20 _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.MX5 _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.Q8 _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.Q11 _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.MX2E _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.MX7E _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.MX5E _
                                                                                    OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.MX3E _
                                                                                  ) AndAlso tb.InItems.Count > 0 AndAlso PpgGlobalModule.GetObjectType(tb.InItems(0)) = PpgGlobalModule.ObjectTypeKeys.分岐菅 _
                                                                                    AndAlso tb.OutItems.Count > 0 AndAlso PpgGlobalModule.GetObjectType(tb.OutItems(0)) = PpgGlobalModule.ObjectTypeKeys.室内機 _
                                                                                  Then

                ' The test is strictly greater than 30, so a tube of exactly 30 falls to the Else
                ' branch and a tube of 30.1 gets the warning.
                If tb.Length > 30 _
                        Then
                    '30m以上過ぎる場合で 一つ前が管径アップ対象の場合に
                    If tb.SizeUpped = False OrElse (tb.SizeUpIndex = tb.ManualSizeUpIndex _
                                                        AndAlso tb.ManualSizeUpIndex >= 1) Then
                        ' Reached when the tube is not sized up, or when SizeUpIndex equals a
                        ' ManualSizeUpIndex of at least 1. For example, 2 and 2 warns again, while
                        ' SizeUpIndex 1 with ManualSizeUpIndex 0 stays silent.
                        Dim sh1 As String = _root.TextManager.GetText(23703)
                        Dim sh2 As String = _root.TextManager.GetText(23701)
                        ' The box is modal, so ChangeSizeUpIndex runs only after the user presses
                        ' OK.
                        MessageBox.Show(sh1 + vbCrLf + sh2, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                        tb.ChangeSizeUpIndex(True, False)
                    End If

                Else
                    '30m以上でない場合

                    If tb.SizeUpped = True Then
                        ' Runs only for a tube of 30 or less that still reports SizeUpped, and
                        ' passes False where the long-tube branch passes True.
                        tb.ChangeSizeUpIndex(False, False)
                    End If

                End If
            End If

        Else
            ' Every mode other than cooling reaches this branch.
            _refreshMainTubeSizeUp = True

            ' Seven RX groups qualify here. The Nothing check comes before GroupKey is read, and
            ' the tests below repeat the cooling logic.
            If _activeSystem.OutdoorUnitDivision IsNot Nothing _
                 AndAlso (_activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.RX3All OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.RX3a6 OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.RX3a8 _
                                               OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.RX4a6 OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.RX4a8 OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.RX6All OrElse _activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.RX8All) Then
                If tb.InItems.Count > 0 AndAlso PpgGlobalModule.GetObjectType(tb.InItems(0)) = PpgGlobalModule.ObjectTypeKeys.分岐菅 _
                                AndAlso tb.OutItems.Count > 0 AndAlso PpgGlobalModule.GetObjectType(tb.OutItems(0)) = PpgGlobalModule.ObjectTypeKeys.室内機 _
                                Then
                    '管路長30m以上の場合
                    If tb.Length > 30 _
                        Then
                        '30m以上過ぎる場合で 一つ前が管径アップ対象の場合に
                        If tb.SizeUpped = False OrElse (tb.SizeUpIndex = tb.ManualSizeUpIndex _
                                                            AndAlso tb.ManualSizeUpIndex >= 1) Then
                            ' Same texts, same modal warning and same ChangeSizeUpIndex(True,
                            ' False) call as in the cooling path.
                            Dim sh1 As String = _root.TextManager.GetText(23703)
                            Dim sh2 As String = _root.TextManager.GetText(23701)
                            MessageBox.Show(sh1 + vbCrLf + sh2, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                            tb.ChangeSizeUpIndex(True, False)
                        End If

                    Else
                        '30m以上でない場合

                        If tb.SizeUpped = True Then
                            ' Same False call as in cooling for a short tube that is still sized
                            ' up.
                            tb.ChangeSizeUpIndex(False, False)
                        End If

                    End If
                End If
            End If

            '------------------------------------------------------------------------
            '   HRBOXサポート機種の場合
            '------------------------------------------------------------------------

            '同じ冷媒管二本の間にHRBOXがいた場合
            If _root.HRBoxSupported AndAlso _activeSystem.HRBoxes.Count > 0 Then


                ' Both ends are checked, True then False. Only a branch on the first end and an HR
                ' box on the second lead into the length sync.
                If _activeSystem.Connection.CheckTubeConnectObject(tb, True) = PpgGlobalModule.ObjectTypeKeys.分岐菅 AndAlso _activeSystem.Connection.CheckTubeConnectObject(tb, False) = PpgGlobalModule.ObjectTypeKeys.HrBox Then
                    ' The tube's first out-item must be a Branch, since CType throws
                    ' InvalidCastException for any other type.
                    Dim brc As Branch = CType(tb.OutItems(0), Branch)

                    ' Only a branch with exactly two inlets is synced. With one inlet, or three or
                    ' more, no lengths change.
                    If brc.InItems.Count = 2 Then

                        ' Whichever inlet is tb, the other tube gets tb's length. For example, a
                        ' 12 m tb at index 0 sets InItems(1) to 12 m, keeping the two tubes equal.
                        If brc.InItems(0).Equals(tb) Then
                            CType(brc.InItems(1), Tube).Length = tb.Length

                        ElseIf brc.InItems(1).Equals(tb) Then
                            CType(brc.InItems(0), Tube).Length = tb.Length
                        End If

                    End If

                End If
            End If

        End If

        ' Runs in every mode, after any size-up or length change, and collects polygon shapes on
        ' the active page's design-view layer.
        CollectPolygonShapes(_sdoActivePage.Shapes, PpgGlobalModule.ReservedLayerKeys.DesignView, Nothing, Nothing, False)

        ' All refresh flags are set before AfterEditProcedure runs, so each one already reads True
        ' when it is called.
        _refreshConnection = True
        _refreshModelName = True
        _refreshErrorList = True
        _refreshResult = True
        _refreshGenerateAccessories = True

        ' This ensures _refreshMainTubeSizeUp ends True on every path, whatever the mode and
        ' group.
        _refreshMainTubeSizeUp = True

        AfterEditProcedure(False, Nothing, Nothing)

        ' The page is redrawn last, after the after-edit pass has run.
        _sdoActivePage.Draw()


    End Sub

End Class
