' Fills the form's report list views from the active tubing system and the open document. For
' EQ1600 equipment, one routine first refreshes the system's tubes. It then writes tube group 1
' and tube group 2 each into one of two views, chosen by operation mode: a renewal table of
' liquid-pipe totals for seven fixed sizes with additional charge, or a tube list built from a
' temporary unit list manager. A companion routine adds or removes a second pair of result tabs in
' domestic mode so the second group has a place to appear. A helper builds a balance-tube row from
' outdoor-connected tube lengths. The error list routine rebuilds the error view from controller
' errors, third-party controller annotations, overseas AHU checks, installation notes, per-system
' error lists and up/down connection checks, and sets each system tab's icon from that system's
' error list.
Imports Lorvolin.PPGDSCalculation
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "内部プロパティ"
#End Region

#Region "寸法計算リストにEQ1600チューブの報告を出力する"
    ''' <summary>
    ''' EQ1600系の配管情報を配管リストに表示する
    ''' </summary>
    Private Sub Eq1600UpdateTubeInfo()

        ' Both halves below dereference _activeSystem, and this guard is what makes that possible;
        ' with it in place, the later null test inside the tube-list branch can never be false.
        If _activeSystem Is Nothing OrElse Not _activeSystem.IsUXEquipment1600 Then Exit Sub

        ' Runs once before anything is read, so Eq1600Tubes1, Eq1600Tubes2 and the unit lists
        ' built below all come after this refresh.
        _activeSystem.RefreshEq1600TubesAndBranches()
        ' Renewal mode sends group 1 to RenewalListView, and any other mode sends it to
        ' tubeListView. The block starting at the second mode test repeats the same logic for
        ' group 2 with the "2" views.
        If _activeSystem.OperationMode = OperationModeKeys.リニューアル Then
            ' 液配管の報告書
            Me.RenewalListView.BeginUpdate()
            ' Clearing inside BeginUpdate/EndUpdate replaces every row from the previous call, and
            ' the view repaints once at EndUpdate.
            Me.RenewalListView.Items.Clear()

            ' 規定されている7種類の配管名称
            Dim tubeNames() As String = {6.35D.ToString("0.00"),
                                         9.52D.ToString("0.00"),
                                         12.7D.ToString("0.00"),
                                         15.88D.ToString("0.00"),
                                         19.05D.ToString("0.00"),
                                         22.22D.ToString("0.00"),
                                         25.4D.ToString("0.00")}

            ' Holds the per-metre rates in the same order as tubeNames, so index i pairs a size,
            ' its rate and its accumulated length.
            Dim tubeAddCharge() As Decimal = {_activeSystem.GetAddChargeValue(6.35D),
                                              _activeSystem.GetAddChargeValue(9.52D),
                                              _activeSystem.GetAddChargeValue(12.7D),
                                              _activeSystem.GetAddChargeValue(15.88D),
                                              _activeSystem.GetAddChargeValue(19.05D),
                                              _activeSystem.GetAddChargeValue(22.22D),
                                              _activeSystem.GetAddChargeValue(25.4D)}

            ' One length accumulator per size, all starting at zero.
            Dim tubeLength() As Double = {0, 0, 0, 0, 0, 0, 0}
            ' 配管長を集計する
            For Each currentTube As Tube In _activeSystem.Eq1600Tubes1
                ' A tube counts only if its length is positive and both renewal sizes are
                ' non-empty. The gas size only gates the tube and never picks the row.
                If currentTube.Length > 0 AndAlso currentTube.RenewalLiquidPipe.Length > 0 AndAlso currentTube.RenewalGazPipe.Length > 0 Then
                    ' 有効なデータとみなして集計する
                    For i As Integer = 0 To tubeNames.Length - 1
                        ' The match is a string comparison against the sizes formatted with "0.00"
                        ' in the current culture. A liquid size written as "9.5" or with another
                        ' decimal separator matches no row, and that tube's length is not added
                        ' anywhere.
                        If currentTube.RenewalLiquidPipe = tubeNames(i) Then
                            ' 液配管サイズが合致した場合
                            tubeLength(i) += currentTube.Length
                            ' The seven names are distinct, so a tube can match at most one row.
                            Exit For
                        End If
                    Next
                End If
            Next

            ' ListViewの作成
            Dim lvItem(6) As ListViewItem

            ' Always produces exactly seven rows, one per fixed size, including sizes with no
            ' tubes.
            For i As Integer = 0 To 6
                ' TYPE
                lvItem(i) = New ListViewItem("-")
                'SIZE (IN),(mm)
                lvItem(i).SubItems.Add(tubeNames(i))

                ' A size with no length still shows its rate, but the length and charge columns
                ' stay blank.
                If tubeLength(i) = 0 Then
                    ' LENGTH(m)
                    lvItem(i).SubItems.Add("")
                    ' 追加チャージ量(kg/m)
                    lvItem(i).SubItems.Add(tubeAddCharge(i).ToString("0.000"))
                    ' 追加チャージ量(kg)
                    lvItem(i).SubItems.Add("")
                Else
                    ' LENGTH(m)
                    Dim ttlLen As Double = Math.Round(tubeLength(i), 1, MidpointRounding.AwayFromZero)
                    ' The sum is rounded half away from zero before display. For example, tubes of
                    ' 2.25 m and 1.0 m total 3.25, which shows as "3.3".
                    lvItem(i).SubItems.Add(ttlLen.ToString("0.0"))
                    ' 追加チャージ量(kg/m)
                    lvItem(i).SubItems.Add(tubeAddCharge(i).ToString("0.000"))
                    ' 追加チャージ量(kg)
                    Dim val As Double = CDbl(tubeAddCharge(i)) * ttlLen
                    ' The charge uses the rounded length, not the raw sum. With a rate of 0.020
                    ' kg/m and 3.3 m, the charge is 0.066 and shows as "0.066".
                    lvItem(i).SubItems.Add(val.ToString("0.000"))
                End If
                Me.RenewalListView.Items.Add(lvItem(i))
            Next
            Me.RenewalListView.EndUpdate()
        Else
            With tubeListView
                .BeginUpdate()
                ' Clearing here means the view shows only the rows built by this call.
                .Items.Clear()

                ' 配管一覧を表示する
                If Not _activeSystem Is Nothing Then
                    ' 主ラインのみを表示する
                    Dim unitList As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)
                    ' A fresh manager is built on each call and holds only the active system under
                    ' its Key. UpdateUnitList then fills Eq1600TubeList1 from that one system.
                    unitList.TubingSystems.Add(_activeSystem.Key, _activeSystem)
                    unitList.UpdateUnitList()
                    For Each unitItem In unitList.Eq1600TubeList1
                        ' The cast expects every LinkObject in this list to be a FixedTube.
                        ' Anything else throws InvalidCastException, and this Sub has no handler,
                        ' so it leaves the method with the view still inside BeginUpdate.
                        Dim addPipeInfo As FixedTube = CType(unitItem.Value.LinkObject, FixedTube)
                        ' 配管品名を出力する
                        Dim tubeListViewItem As New ListViewItem(addPipeInfo.Text)
                        ' ガス管を出力
                        tubeListViewItem.SubItems.Add(addPipeInfo.GasPipeSize.ToString("0.00"))
                        ' 吐出管の出力
                        If addPipeInfo.TubeType = TubeTypes._3Way Then
                            ' Only 3-way tubes have a discharge size. Other tubes get a blank cell
                            ' so the liquid and length columns keep their positions.
                            tubeListViewItem.SubItems.Add(addPipeInfo.DischargePipeSize.ToString("0.00"))
                        Else
                            tubeListViewItem.SubItems.Add("")
                        End If
                        ' 液管を出力
                        tubeListViewItem.SubItems.Add(addPipeInfo.LiquidPipeSize.ToString("0.00"))
                        ' 配管長さ
                        tubeListViewItem.SubItems.Add(unitItem.Value.Length(_activeSystem.Key).ToString("0.0"))
                        ' Each row reads: name, gas size, discharge size, liquid size, and the
                        ' length stored for this system's key.
                        .Items.Add(tubeListViewItem)
                    Next
                End If
                .EndUpdate()
            End With
        End If

        ' Same as the first half, but uses group 2, RenewalListView2 and tubeListView2.
        If _activeSystem.OperationMode = OperationModeKeys.リニューアル Then
            ' 液配管の報告書
            Me.RenewalListView2.BeginUpdate()
            ' Clears the second renewal view so only this call's seven rows remain.
            Me.RenewalListView2.Items.Clear()

            ' 規定されている7種類の配管名称
            Dim tubeNames() As String = {6.35D.ToString("0.00"),
                                         9.52D.ToString("0.00"),
                                         12.7D.ToString("0.00"),
                                         15.88D.ToString("0.00"),
                                         19.05D.ToString("0.00"),
                                         22.22D.ToString("0.00"),
                                         25.4D.ToString("0.00")}

            Dim tubeAddCharge() As Decimal = {_activeSystem.GetAddChargeValue(6.35D),
                                              _activeSystem.GetAddChargeValue(9.52D),
                                              _activeSystem.GetAddChargeValue(12.7D),
                                              _activeSystem.GetAddChargeValue(15.88D),
                                              _activeSystem.GetAddChargeValue(19.05D),
                                              _activeSystem.GetAddChargeValue(22.22D),
                                              _activeSystem.GetAddChargeValue(25.4D)}

            Dim tubeLength() As Double = {0, 0, 0, 0, 0, 0, 0}
            ' 配管長を集計する
            For Each currentTube As Tube In _activeSystem.Eq1600Tubes2
                If currentTube.Length > 0 AndAlso currentTube.RenewalLiquidPipe.Length > 0 AndAlso currentTube.RenewalGazPipe.Length > 0 Then
                    ' 有効なデータとみなして集計する
                    For i As Integer = 0 To tubeNames.Length - 1
                        If currentTube.RenewalLiquidPipe = tubeNames(i) Then
                            ' 液配管サイズが合致した場合
                            tubeLength(i) += currentTube.Length
                            Exit For
                        End If
                    Next
                End If
            Next

            ' ListViewの作成
            Dim lvItem(6) As ListViewItem

            For i As Integer = 0 To 6
                ' TYPE
                lvItem(i) = New ListViewItem("-")
                'SIZE (IN),(mm)
                lvItem(i).SubItems.Add(tubeNames(i))

                If tubeLength(i) = 0 Then
                    ' LENGTH(m)
                    lvItem(i).SubItems.Add("")
                    ' 追加チャージ量(kg/m)
                    lvItem(i).SubItems.Add(tubeAddCharge(i).ToString("0.000"))
                    ' 追加チャージ量(kg)
                    lvItem(i).SubItems.Add("")
                Else
                    ' LENGTH(m)
                    Dim ttlLen As Double = Math.Round(tubeLength(i), 1, MidpointRounding.AwayFromZero)
                    ' Applies the same rounding as group 1, so the charge below uses the rounded
                    ' length.
                    lvItem(i).SubItems.Add(ttlLen.ToString("0.0"))
                    ' 追加チャージ量(kg/m)
                    lvItem(i).SubItems.Add(tubeAddCharge(i).ToString("0.000"))
                    ' 追加チャージ量(kg)
                    Dim val As Double = CDbl(tubeAddCharge(i)) * ttlLen
                    lvItem(i).SubItems.Add(val.ToString("0.000"))
                End If
                Me.RenewalListView2.Items.Add(lvItem(i))
            Next
            Me.RenewalListView2.EndUpdate()
        Else
            With tubeListView2
                .BeginUpdate()
                .Items.Clear()

                ' 配管一覧を表示する
                If Not _activeSystem Is Nothing Then
                    ' 主ラインのみを表示する
                    Dim unitList As UnitListManager = _root.ObjectCreator.CreateUnitListManager(_root)
                    unitList.TubingSystems.Add(_activeSystem.Key, _activeSystem)
                    unitList.UpdateUnitList()
                    ' A second temporary manager is built so that Eq1600TubeList2 comes from the
                    ' active system alone.
                    For Each unitItem In unitList.Eq1600TubeList2
                        Dim addPipeInfo As FixedTube = CType(unitItem.Value.LinkObject, FixedTube)
                        ' 配管品名を出力する
                        Dim tubeListViewItem As New ListViewItem(addPipeInfo.Text)
                        ' ガス管を出力
                        tubeListViewItem.SubItems.Add(addPipeInfo.GasPipeSize.ToString("0.00"))
                        ' 吐出管の出力
                        If addPipeInfo.TubeType = TubeTypes._3Way Then
                            tubeListViewItem.SubItems.Add(addPipeInfo.DischargePipeSize.ToString("0.00"))
                        Else
                            tubeListViewItem.SubItems.Add("")
                        End If
                        ' 液管を出力
                        tubeListViewItem.SubItems.Add(addPipeInfo.LiquidPipeSize.ToString("0.00"))
                        ' 配管長さ
                        tubeListViewItem.SubItems.Add(unitItem.Value.Length(_activeSystem.Key).ToString("0.0"))
                        .Items.Add(tubeListViewItem)
                    Next
                End If
                .EndUpdate()
            End With
        End If
    End Sub
#End Region

#Region "バランス管情報の追加"
    ''' <summary>
    ''' バランス管を出力する
    ''' </summary>
    Private Function GetBalanceTubeLength(ByVal ts As TubingSystem) As ListViewItem
        ' Returns no row when the system's outdoor unit division has its set flag on.
        If Not ts.OutdoorUnitDivision Is Nothing AndAlso ts.OutdoorUnitDivision.SetFlg Then Return Nothing

        ' バランス管の長さを集計
        Dim total As Double = 0.0
        Dim FoundFlg As Boolean = False
        ' Only tubes connected to an outdoor unit are summed. FoundFlg tells "no such tube" apart
        ' from a total of zero.
        For Each currentTube As Tube In ts.Tubes
            If Not currentTube.IsConnectOutdoorUnit Then Continue For
            FoundFlg = True
            total += currentTube.Length
        Next

        ' With no outdoor-connected tube the caller gets Nothing, not a row showing 0.0.
        If Not FoundFlg Then Return Nothing

        ' Builds a five-column row like the tube list: "BT", balance pipe size, two blank cells,
        ' then the total. For example, lengths of 1.25 and 0.5 give 1.75, which shows as "1.8".
        Dim retVal As New ListViewItem("BT")
        With retVal.SubItems
            .Add(ts.OutdoorUnitDivision.BalancePipeSize)
            .Add("")
            .Add("")
            .Add(total.ToString("0.0"))
        End With
        Return retVal

    End Function
#End Region

#Region "EQ1600画面 - 集計"
    ''' <summary>
    ''' EQ1600系の場合は集計画面の配管タブを2分割し、1タブ目を「主ライン」2タブ目を「分岐」に切り替える
    ''' </summary>
    Public Sub RefreshVisibleTubeInfoTabpage2()
        ' Acts only in domestic mode. In other modes the tabs are left as they are.
        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            If Not _activeSystem Is Nothing AndAlso _activeSystem.IsUXEquipment1600 Then
                ' Only the first page of the pair is tested because both pages are always added or
                ' removed together. That makes repeated calls add nothing twice.
                If Not Me.InformationC1DockingTab.TabPages.Contains(Me.resultC1TabPage2) Then
                    ' 登録済みのタブにタブが無い場合は追加する
                    Me.InformationC1DockingTab.TabPages.Add(Me._resultC1TabPage2)
                    Me.InformationC1DockingTab.TabPages.Add(Me._branchC1TabPage2)
                    ' Labels the first pair with a circled one so it can be told apart from the
                    ' added second pair.
                    Me.resultC1TabPage.Text = "配管①"
                    Me.branchC1TabPage.Text = "継手類①"
                End If
            Else
                ' Without an EQ1600 system, the second pair is removed and the first pair gets its
                ' plain labels back.
                If Me.InformationC1DockingTab.TabPages.Contains(Me.resultC1TabPage2) Then
                    ' 登録済みのタブにタブがある場合は削除する
                    Me.InformationC1DockingTab.TabPages.Remove(Me.resultC1TabPage2)
                    Me.InformationC1DockingTab.TabPages.Remove(Me.branchC1TabPage2)
                    Me.resultC1TabPage.Text = "配管"
                    Me.branchC1TabPage.Text = "継手類"
                End If
            End If
        End If
    End Sub
#End Region

    '''<summary>
    ''' ErrorListに存在する項目を入れ替える。
    '''</summary>
    Friend Sub ReloadErrorList()
        ' The Finally block runs EndUpdate on every exit path, including the early Return when no
        ' document is open and any exception.
        Try
            errorListView.BeginUpdate()
            ' The list is rebuilt from scratch on every call, so rows are never merged with
            ' earlier ones.
            errorListView.Items.Clear()

            ' With no active document, the list stays empty.
            If _root.ActiveDocument Is Nothing Then Return
            ' インフォメーションの設定がONの場合はインフォメーションを追加する
            If _root.ActiveDocument.Properties.SHDisplayMode Then
                ' Adds an information row with no system name when the document's display setting
                ' is on.
                Dim item As ListViewItem = Me.errorListView.Items.Add("")
                item.SubItems.Add(_root.TextManager.GetText(TextResourceKeys.全般, 20))
                item.ImageKey = "information"
            End If
            Dim duplicater As Generic.List(Of String)
            ' Controller errors are added in their original order, and a repeated message appears
            ' only once.
            If _root.ActiveDocument.Controllers.CentralizedControlErrors.Count > 0 Then
                duplicater = New Generic.List(Of String)

                For Each str As String In _root.ActiveDocument.Controllers.CentralizedControlErrors
                    If Not duplicater.Contains(str) Then
                        ' Critical級
                        Dim item As ListViewItem = Me.errorListView.Items.Add("")
                        item.SubItems.Add(str)
                        item.ImageKey = "exclamation"
                        ' These rows carry a string tag, while system-related rows carry the
                        ' TubingSystem or the ErrorListItem itself.
                        item.Tag = "CentralController"
                        duplicater.Add(str)
                    End If
                Next
            End If
            '20210217 集中コントローラAOTH対応 Ins St
            If _root.ActiveDocument.Controllers.IsCategorySelected(CentralControllerNodeTypes.ThirdParty) Then
                ' The variable is reused with a new list. Non-empty, unique annotation texts are
                ' collected first and then emitted as information rows.
                duplicater = New System.Collections.Generic.List(Of String)

                For Each controller As CentralizedControllerNode In _root.ActiveDocument.Controllers
                    If Not controller.RelatedObject Is Nothing AndAlso TypeOf controller.RelatedObject Is FixedCentralControllerBase Then
                        Dim centralController As FixedCentralControllerBase = CType(controller.RelatedObject, FixedCentralControllerBase)
                        If centralController.AnnotationText.Length > 0 AndAlso Not duplicater.Contains(centralController.AnnotationText) Then
                            duplicater.Add(centralController.AnnotationText)
                        End If
                    End If
                Next

                For Each value As String In duplicater
                    Dim item As ListViewItem = Me.errorListView.Items.Add("")
                    item.SubItems.Add(value)
                    item.ImageKey = "information"
                    item.Tag = "CentralController"
                Next
            End If
            '20210217 集中コントローラAOTH対応 Ins En
            ' Error, Checkの列挙
            For Each targetSystem As TubingSystem In _root.ActiveDocument.TubingSystems
                ' The AHU checks run only in overseas mode.
                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                    Dim ahuFlg As Boolean = False
                    For Each iu As IndoorUnit In targetSystem.IndoorUnits
                        ' Handles the first indoor unit with the AHU kit flag and then stops.
                        ' Either Exit For limits each system to one kit row and at most one
                        ' combination error.
                        If iu.MasterDivision.AHUkitFlg Then
                            ahuFlg = True
                            Dim item As ListViewItem = Me.errorListView.Items.Add(targetSystem.SystemName)
                            item.SubItems.Add(_root.TextManager.GetText(TextResourceKeys.全般, 32)) 'The information 'AHUkit' is "kit"
                            item.ImageKey = "information"
                            item.Tag = targetSystem
                            If _sdoWrapper.AHUcombinationCheck(targetSystem) Then
                                Exit For
                            Else
                                Dim itemAhu As ListViewItem = Me.errorListView.Items.Add(targetSystem.SystemName)
                                itemAhu.SubItems.Add(_root.TextManager.GetText(TextResourceKeys.全般, 33)) 'system has combination error of SET'AHUkit'and the others
                                itemAhu.ImageKey = "exclamation"
                                itemAhu.Tag = targetSystem
                                Exit For
                            End If
                        End If
                    Next
                    ' The horizontal check runs only in system-diagram drawing mode. The
                    ' containment check runs whenever an AHU kit was found.
                    If ahuFlg = True Then
                        If targetSystem.DrawingMode = DrawingModeKeys.系統図 Then
                            If Not _sdoWrapper.AHUhorizonCheck(targetSystem) Then
                                Dim itemAhu As ListViewItem = Me.errorListView.Items.Add(targetSystem.SystemName)
                                itemAhu.SubItems.Add(_root.TextManager.GetText(TextResourceKeys.全般, 34)) 'The outdoor unit shall not be set in AHU kit
                                itemAhu.ImageKey = "exclamation"
                                itemAhu.Tag = targetSystem
                            End If
                        End If
                        If Not _sdoWrapper.AHUcontainCheck(targetSystem) Then
                            Dim itemAhu As ListViewItem = Me.errorListView.Items.Add(targetSystem.SystemName)
                            itemAhu.SubItems.Add(_root.TextManager.GetText(TextResourceKeys.全般, 35)) 'The outdoor unit shall not be set in AHU kit, and must be contained in IDU
                            itemAhu.ImageKey = "exclamation"
                            itemAhu.Tag = targetSystem
                        End If
                    End If
                End If
                ' Information
                Dim information As New Generic.List(Of String)
                ' Outdoor units are read first, then indoor units. Non-empty installation notes
                ' are kept once each, in first-seen order, and shown as check rows.
                For Each outdoor As OutdoorUnit In targetSystem.OutdoorUnits
                    If outdoor.Master.InstallationNotes <> "" Then
                        If Not information.Contains(outdoor.Master.InstallationNotes) Then
                            information.Add(outdoor.Master.InstallationNotes)
                        End If
                    End If
                Next
                For Each indoor As IndoorUnit In targetSystem.IndoorUnits
                    If indoor.Master.InstallationNotes <> "" Then
                        If Not information.Contains(indoor.Master.InstallationNotes) Then
                            information.Add(indoor.Master.InstallationNotes)
                        End If
                    End If
                Next
                For Each value As String In information
                    ' Check級
                    Dim item As ListViewItem = Me.errorListView.Items.Add(targetSystem.SystemName)
                    item.SubItems.Add(value)
                    item.ImageKey = "icon_check"
                    item.Tag = targetSystem
                Next
                ' 入ってくるエラーの種類をカウント
                Dim errorLevel As Integer '0:None, 1:Information, 2:Exclamation, 3:Critical, 4:Check
                ' The level sets the tab icon with this precedence: Critical, then Exclamation,
                ' then Check, then Information. For example, Check followed by Exclamation ends at
                ' 2, Exclamation followed by Check stays 2, and Information followed by Check
                ' becomes 4.
                errorLevel = 0
                If targetSystem.ErrorLists.Count > 0 Then
                    For Each errorMessage As ErrorListItem In targetSystem.ErrorLists
                        ' These rows are labelled with targetSystem.Text, while the other system
                        ' rows use SystemName.
                        Dim item As ListViewItem = Me.errorListView.Items.Add(targetSystem.Text)
                        item.SubItems.Add(errorMessage.ErrorMessage)
                        item.Tag = errorMessage
                        Select Case errorMessage.ErrorLevel
                            Case ErrorLevelKeys.Information
                                item.ImageKey = "information"
                                If errorLevel = 0 Then errorLevel = 1
                            Case ErrorLevelKeys.Exclamation
                                item.ImageKey = "exclamation"
                                If errorLevel <> 3 Then errorLevel = 2
                            Case ErrorLevelKeys.Critical
                                item.ImageKey = "critical"
                                errorLevel = 3
                            Case ErrorLevelKeys.Check
                                item.ImageKey = "icon_check"
                                If errorLevel < 2 Then errorLevel = 4
                        End Select
                    Next
                End If
                ' 一番上の階層のエラーを設定する
                Select Case errorLevel
                    ' Only the system's own error list affects the icon. Level 0 removes any icon
                    ' left from an earlier call.
                    Case 0
                        targetSystem.TabPage.Image = Nothing
                    Case 1
                        targetSystem.TabPage.Image = Global.Lorvolin.Properties.Resources.icon_information
                    Case 2
                        targetSystem.TabPage.Image = Global.Lorvolin.Properties.Resources.icon_exclamation
                    Case 3
                        targetSystem.TabPage.Image = Global.Lorvolin.Properties.Resources.icon_critical
                    Case 4
                        targetSystem.TabPage.Image = Global.Lorvolin.Properties.Resources.icon_check
                End Select
                ' 昇り降りステージに問題がないかチェックする
                For Each upDownItem As UpDown In targetSystem.UpDowns
                    ' Flags an up/down item that is missing either an incoming or an outgoing
                    ' connection. This check runs after the icon is set, so it never changes the
                    ' tab image.
                    If upDownItem.InItems.Count = 0 OrElse upDownItem.OutItems.Count = 0 Then
                        Dim item As ListViewItem = Me.errorListView.Items.Add(targetSystem.SystemName)
                        item.SubItems.Add(_root.TextManager.GetText(TextResourceKeys.全般, 37)) 'Error ; Not connectted by tube.
                        item.ImageKey = "exclamation"
                        item.Tag = targetSystem
                    End If
                Next
            Next
        Catch ex As Exception
            ' Rows added before the failure stay in the list, and only the message is shown.
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Ends the update started at the top so the view repaints once, whichever way the
            ' method exits.
            errorListView.EndUpdate()
        End Try
    End Sub
End Class
