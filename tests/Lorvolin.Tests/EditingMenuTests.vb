Imports System.Reflection
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Lorvolin.DocumentObjects
Imports DrawingJobsTests

Namespace EditingMenuTests

    ''' <summary>The canvas menu's tube size-up, as the Japanese edition runs it on a drawn system.</summary>
    <Collection("FixedDatas")>
    Public Class TubeSizeUpMenuTests

        <Fact>
        Public Sub TheCanvasMenusSizeUpGivesTheMainTubeTheNextRowAndItsLabelOnThePageShowsIt()
            Dim sizes As New List(Of Decimal)
            Dim label As String = Nothing
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.DrawLine(New SdoPoint(300, 700), New SdoPoint(300, 450))
                                    s.DrawLine(New SdoPoint(300, 450), New SdoPoint(300, 300))
                                    s.DrawLine(New SdoPoint(300, 450), New SdoPoint(700, 450), New SdoPoint(700, 300))
                                    Dim main As Tube = s.System.Tubes.Cast(Of Tube)().First(Function(t) TypeOf t.InItems(0) Is OutdoorUnit)
                                    sizes.Add(main.Master.GasPipeSize)
                                    ' A right click on the tube in the resting mode selects it and opens the canvas menu.
                                    s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                    Dim p As Drawing.Point = s.Page.ScreenDevice.GetDevicePoint(New SdoPoint(300, 510))
                                    s.Page._windowPictureBox_MouseDown(Nothing, New MouseEventArgs(MouseButtons.Right, 1, p.X, p.Y, 0))
                                    s.Page._windowPictureBox_MouseUp(Nothing, New MouseEventArgs(MouseButtons.Right, 1, p.X, p.Y, 0))
                                    s.Window.popupTubeSizeUpMenuItem.PerformClick()
                                    sizes.Add(main.Master.GasPipeSize)
                                    If main.SizeText IsNot Nothing AndAlso s.Page.Shapes.Cast(Of SdoShape)().Contains(main.SizeText.Shape) Then label = main.SizeText.Shape.Text
                                    ' The size-up's own notice (text 7270) is answered by the session and is no failure here.
                                    CType(GetType(JapaneseSession).GetField("_failures", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(s), List(Of String)).RemoveAll(Function(f) f.StartsWith("MessageBoxForm"))
                                End Sub)
            ' AX-224M's main tube is row D (19.05); its size-up key leads to row E (22.22).
            Assert.Equal({19.05D, 22.22D}, sizes)
            Assert.Equal("E", label)
        End Sub
    End Class

    ''' <summary>Tool > Table Edit on a placed system: every shown column of its three grids carries a header.</summary>
    <Collection("FixedDatas")>
    Public Class TableEditHeaderTests

        <Fact>
        Public Sub TheTableEditDialogNamesEveryShownColumnOfItsThreeGrids()
            Dim unnamed As New List(Of String)
            Dim opened As Boolean = False
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    JapaneseSession.Answer = Function(form)
                                                                 If Not TypeOf form Is Lorvolin.DialogObjects.TableEditDialog Then Return False
                                                                 opened = True
                                                                 For Each name As String In {"systemC1FlexGrid", "outdoorUnitC1FlexGrid", "indoorUnitC1FlexGrid"}
                                                                     Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = JapaneseEditingTests.SchematicEditingJobsTests.Member(Of C1.Win.C1FlexGrid.C1FlexGrid)(form, name)
                                                                     For c As Integer = 0 To grid.Cols.Count - 1
                                                                         Dim col As Integer = c
                                                                         ' A header missing from the text master reads empty, a stand-in reads "... (3nn)".
                                                                         If grid.Cols(c).Visible AndAlso Not Enumerable.Range(0, grid.Rows.Fixed).Any(Function(r) Not String.IsNullOrEmpty(CStr(grid(r, col))) AndAlso Not Text.RegularExpressions.Regex.IsMatch(CStr(grid(r, col)), "\(\d+\)$")) Then unnamed.Add(name & " " & c)
                                                                     Next
                                                                 Next
                                                                 form.Close()
                                                                 Return True
                                                             End Function
                                    s.Menu("toolTableEditMenuItem")
                                End Sub)
            Assert.True(opened)
            Assert.Empty(unnamed)
        End Sub
    End Class

    ''' <summary>The line input item of the Edit menu and the canvas menu, as the input mode names it.</summary>
    <Collection("FixedDatas")>
    Public Class LineInputItemTextTests

        <Fact>
        Public Sub BackInTheRefrigerantModeTheLineItemNamesTheRightAngleTubeInputItRuns()
            Dim texts As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.Menu("viewControlWiringMenuItem")
                                    s.Menu("viewRefrigerantTubingMenuItem")
                                    texts.AddRange({s.Window.editInputLineMenuItem.Text, s.Window.popupInputLineMenuItem.Text, s.Root.TextManager.GetText(4301)})
                                    ' The item draws right-angle tubes (the free-angle item is the other one).
                                    s.Window.editInputLineMenuItem.PerformClick()
                                    texts.Add(s.Page.ActionMode.ToString())
                                End Sub)
            Assert.Equal({"配管入力(&L)", "配管入力(&L)", "配管入力(&L)", SdoActionModes.直角ポリライン.ToString()}, texts)
        End Sub
    End Class

    ''' <summary>Tool > Calculation Table of Actual Capacity on a tubed system, in both editions: its rows and columns are named, and each unit shows its equivalent length.</summary>
    <Collection("FixedDatas")>
    Public Class ActualCapacityTableTests

        ' Reads every cell of the dialog's two grids (captions and rows) into the list, then closes it.
        Private Shared Function ReadCells(ByVal form As Form, ByVal cells As List(Of String)) As Boolean
            If form.GetType().Name <> "actualCapacity_Dialog" Then Return False
            For Each name As String In {"systemInformationC1FlexGrid", "actualCapacityOfIndoorUnitC1FlexGrid"}
                Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = JapaneseEditingTests.SchematicEditingJobsTests.Member(Of C1.Win.C1FlexGrid.C1FlexGrid)(form, name)
                For r As Integer = 0 To grid.Rows.Count - 1
                    For c As Integer = 0 To grid.Cols.Count - 1
                        cells.Add(CStr(grid(r, c)))
                    Next
                Next
                ' The system grid has no scroll bars: its rows must fit in it, above the unit grid.
                If grid.ScrollBars = ScrollBars.None AndAlso grid.Rows.Cast(Of C1.Win.C1FlexGrid.Row)().Sum(Function(r) r.HeightDisplay) > grid.ClientSize.Height Then cells.Add("cut off: " & name)
            Next
            form.Close()
            Return True
        End Function

        <Fact>
        Public Sub TheActualCapacityTableNamesItsRowsAndColumnsInBothEditions()
            Dim jp As New List(Of String)
            Dim os As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(2)
                                    s.Menu("toolAutoTubingMenuItem")
                                    For Each tb As Tube In s.System.Tubes
                                        tb.Length = 20
                                    Next
                                    s.Wrapper.SetRefreshFlg_All(True)
                                    s.Wrapper.AfterEditProcedure(False, Nothing, Nothing)
                                    JapaneseSession.Answer = Function(form) ReadCells(form, jp)
                                    s.Menu("toolActualCapacityMenuItem")
                                End Sub)
            OverseasJobsTests.OverseasSession.Run(Sub(s) s.Menu("toolActualCapacityMenuItem"), useWizard:=True, answer:=Function(form) ReadCells(form, os))
            ' The system and each of the two indoor units have a cooling and a heating row (text master 70311, 70312).
            Assert.Equal(3, jp.Where(Function(t) t = "冷房").Count())
            Assert.Equal(3, jp.Where(Function(t) t = "暖房").Count())
            Assert.Equal(3, os.Where(Function(t) t = "Heating").Count())
            ' No caption is a text master placeholder such as "実能力計算結果確認 (320)" or "Message 70314 $$1".
            Assert.DoesNotMatch("(結果確認|results) \(\d+\)|(メッセージ|Message) 7\d{4}", String.Join(vbLf, jp.Concat(os)))
            Assert.Contains("室外機", jp)
            Assert.Contains("Outdoor unit", os)
            ' The system's equivalent length is shown as the actual length times its coefficient (70314), and percentages as "%".
            Assert.Contains(jp, Function(t) t IsNot Nothing AndAlso t.StartsWith("実長×"))
            ' Each unit's equivalent length, its 40 m of tubes times 1.2, fills its merged cooling and heating rows.
            Assert.Equal(4, jp.Where(Function(t) t = "48.0").Count())
            Assert.DoesNotContain("Percent", String.Join(vbLf, jp.Concat(os)))
            Assert.DoesNotContain(jp.Concat(os), Function(t) t IsNot Nothing AndAlso t.StartsWith("cut off"))
        End Sub
    End Class

    ''' <summary>Edit > Room Manager on a plan project: a click on a room's floor cell opens the floor list, and the floor picked is the room's, also after the manager's next OK.</summary>
    <Collection("FixedDatas")>
    Public Class RoomFloorPickTests

        <Fact>
        Public Sub AClickOnARoomsFloorCellOpensTheFloorListAndOkGivesTheRoomThePickedFloorWhichTheNextOkKeeps()
            Dim opened As Boolean = False
            Dim rooms As New List(Of String)
            PlanModeTests.PlanSession.Run(2, Sub(s)
                                                 s.Menu("editRoomManagerMenuItem")
                                                 s.Menu("editRoomManagerMenuItem")
                                                 rooms.AddRange(s.Root.ActiveDocument.Rooms.Cast(Of Room)().Select(Function(r) r.RoomName & "@" & If(r.Floor Is Nothing, "", r.Floor.FloorName)))
                                             End Sub,
                                          Function(form, posted)
                                              If Not TypeOf form Is Lorvolin.DialogObjects.RoomManagerDialog OrElse Not posted.Add(form) Then Return TypeOf form Is Lorvolin.DialogObjects.RoomManagerDialog
                                              Dim dialog As Lorvolin.DialogObjects.RoomManagerDialog = CType(form, Lorvolin.DialogObjects.RoomManagerDialog)
                                              ' The second opening finds the room and only presses OK (its floor is kept, not looked up in a system).
                                              If dialog.mainGrid.Rows.Count = 1 Then
                                                  dialog.addRoomToolStripButton.PerformClick()
                                                  ' A left click in the new room's floor cell (row 1, column 2), as the mouse gives it.
                                                  Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = dialog.mainGrid
                                                  Dim at As New MouseEventArgs(MouseButtons.Left, 1, grid.Cols(0).WidthDisplay + grid.Cols(1).WidthDisplay + 5, grid.Rows(0).HeightDisplay + 5, 0)
                                                  GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, {at})
                                                  Dim list As ComboBox = TryCast(grid.Editor, ComboBox)
                                                  opened = list IsNot Nothing AndAlso list.DroppedDown
                                                  If list IsNot Nothing Then
                                                      list.SelectedIndex = list.Items.IndexOf("1F")
                                                      list.DroppedDown = False
                                                  End If
                                              End If
                                              ' The user's click on OK takes the focus from the list first.
                                              Dim ok As Button = CType(form.Controls.Find("okButton", True)(0), Button)
                                              ok.Focus()
                                              ok.PerformClick()
                                              Return True
                                          End Function)
            Assert.True(opened)
            Assert.Equal({"ルーム@1F"}, rooms)
        End Sub
    End Class

    ''' <summary>Table Edit refuses a summer DB past its range with text 13002 and the range of text 13003.</summary>
    <Collection("FixedDatas")>
    Public Class TableEditRangeMessageTests

        <Fact>
        Public Sub ASummerDbPastItsRangeIsRefusedWithAMessageNamingTheRange()
            Dim shown As New List(Of String)
            Dim posted As Boolean = False
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    JapaneseSession.Answer = Function(form)
                                                                 If Not TypeOf form Is Lorvolin.DialogObjects.TableEditDialog Then Return False
                                                                 For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) PlanModeTests.PlanSession.BoxText(f) <> "").ToList()
                                                                     shown.Add(PlanModeTests.PlanSession.BoxText(box))
                                                                     box.Close()
                                                                 Next
                                                                 If posted Then Return True
                                                                 posted = True
                                                                 ' Typed into the system's summer DB cell (column 3) and ended with Enter, as the user does.
                                                                 form.BeginInvoke(New MethodInvoker(Sub()
                                                                                                        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = JapaneseEditingTests.SchematicEditingJobsTests.Member(Of C1.Win.C1FlexGrid.C1FlexGrid)(form, "systemC1FlexGrid")
                                                                                                        grid.Select(grid.Rows.Fixed, 3)
                                                                                                        Dim key As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                                                                        key.Invoke(grid, {New KeyEventArgs(Keys.F2)})
                                                                                                        grid.Editor.Text = "99"
                                                                                                        key.Invoke(grid.Editor, {New KeyEventArgs(Keys.Return)})
                                                                                                        form.Close()
                                                                                                    End Sub))
                                                                 Return True
                                                             End Function
                                    s.Menu("toolTableEditMenuItem")
                                End Sub)
            Assert.Equal({"設定値が範囲外です。" & vbCrLf & "-5 から 46 の範囲で入力してください。"}, shown)
        End Sub
    End Class

    ''' <summary>Table Edit keeps an outdoor unit's water flow typed into its grid once OK is pressed.</summary>
    <Collection("FixedDatas")>
    Public Class TableEditWaterFlowTests

        <Fact>
        Public Sub AnOutdoorUnitsWaterFlowTypedIntoTheGridIsKeptByOk()
            Dim flow As Double = -1
            Dim posted As Boolean = False
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    JapaneseSession.Answer = Function(form)
                                                                 If Not TypeOf form Is Lorvolin.DialogObjects.TableEditDialog Then Return False
                                                                 If posted Then Return True
                                                                 posted = True
                                                                 ' Typed into the outdoor unit's water flow cell (column 6) and ended with Enter, as the user does.
                                                                 form.BeginInvoke(New MethodInvoker(Sub()
                                                                                                        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = JapaneseEditingTests.SchematicEditingJobsTests.Member(Of C1.Win.C1FlexGrid.C1FlexGrid)(form, "outdoorUnitC1FlexGrid")
                                                                                                        grid.Select(grid.Rows.Fixed, 6)
                                                                                                        Dim key As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                                                                        key.Invoke(grid, {New KeyEventArgs(Keys.F2)})
                                                                                                        grid.Editor.Text = "12.5"
                                                                                                        key.Invoke(grid.Editor, {New KeyEventArgs(Keys.Return)})
                                                                                                        CType(form.Controls.Find("okButton", True)(0), Button).PerformClick()
                                                                                                    End Sub))
                                                                 Return True
                                                             End Function
                                    s.Menu("toolTableEditMenuItem")
                                    flow = s.System.OutdoorUnits.ItemAt(0).WaterFlow
                                End Sub)
            Assert.Equal(12.5, flow)
        End Sub
    End Class

    ''' <summary>Overseas Table Edit takes an outdoor unit number picked from its cell's list and keeps it through OK.</summary>
    <Collection("FixedDatas")>
    Public Class TableEditUnitNumberTests

        <Fact>
        Public Sub AnOutdoorUnitNumberPickedFromTheListIsKeptByOk()
            Dim number As Integer = -1
            Dim posted As Boolean = False
            OverseasJobsTests.OverseasSession.Run(Sub(s)
                                                      s.Menu("toolTableEditMenuItem")
                                                      number = s.System.OutdoorUnits.ItemAt(0).UnitNumber
                                                  End Sub, useWizard:=True,
                                                  answer:=Function(form)
                                                              If Not TypeOf form Is Lorvolin.DialogObjects.TableEditDialog Then Return False
                                                              ' Still open after the posted OK: the edit failed.
                                                              If posted Then form.Close() : Return True
                                                              posted = True
                                                              ' The number cell (column 2) of the only outdoor unit, its list's "1" picked and ended with Enter.
                                                              form.BeginInvoke(New MethodInvoker(Sub()
                                                                                                     Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = JapaneseEditingTests.SchematicEditingJobsTests.Member(Of C1.Win.C1FlexGrid.C1FlexGrid)(form, "outdoorUnitC1FlexGrid")
                                                                                                     grid.Select(grid.Rows.Fixed, 2)
                                                                                                     Dim key As MethodInfo = GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                                                                                                     key.Invoke(grid, {New KeyEventArgs(Keys.F2)})
                                                                                                     CType(grid.Editor, ComboBox).SelectedIndex = 0
                                                                                                     key.Invoke(grid.Editor, {New KeyEventArgs(Keys.Return)})
                                                                                                     CType(form.Controls.Find("okButton", True)(0), Button).PerformClick()
                                                                                                 End Sub))
                                                              Return True
                                                          End Function)
            Assert.Equal(1, number)
        End Sub
    End Class

    ''' <summary>The toolbox's comment and ball valve items start their modes and say in the status bar where to click (texts 7002, 7003).</summary>
    <Collection("FixedDatas")>
    Public Class ToolboxModeStatusTests

        <Fact>
        Public Sub TheCommentAndBallValveItemsTellInTheStatusBarWhereToClick()
            Dim texts As New List(Of String)
            JapaneseSession.Run(Sub(s)
                                    s.PlaceSystem(1)
                                    For Each tool As Func(Of Object, Boolean) In {Function(tag) TypeOf tag Is Lorvolin.PpgGlobalModule.InputModeTypes AndAlso CType(tag, Lorvolin.PpgGlobalModule.InputModeTypes) = Lorvolin.PpgGlobalModule.InputModeTypes.テキスト, ControllerJobsTests.ControllerJobsTests.Device(Lorvolin.PpgGlobalModule.ObjectTypeKeys.ボールバルブ)}
                                        ControllerJobsTests.ControllerJobsTests.Pick(s.Window, tool)
                                        texts.Add(s.Find(Of StatusStrip)("mainStatusStrip").Items("messageStatusLabel").Text)
                                        s.Page._windowPictureBox_PreviewKeyDown(Nothing, New PreviewKeyDownEventArgs(Keys.Escape))
                                    Next
                                End Sub)
            Assert.Equal({"コメントを配置する位置をクリックしてください。", "ボールバルブを配置する配管をクリックしてください。"}, texts)
        End Sub
    End Class

End Namespace
