' Handles the schematic page of a tubing system. It opens the right property dialog for the
' selected shapes or for one given shape, and writes confirmed values back to the document objects
' and their images. It checks where unit and controller shapes are dropped, and grows the canvas
' when they land past its edges. It also reruns the dependent drawing, connection, result and
' error-check work after an edit. ShowProperty and AfterEditProcedure share the inherited
' _refresh* flags: the dialog cases set them, and AfterEditProcedure runs and clears the matching
' steps. ShowProperty calls AfterEditProcedure only after a dialog returns OK, and only then
' redraws the page.
Imports Belnedex.DrawingObjects
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms

Imports Lorvolin.DocumentObjects

Partial Public Class PPGDSSdoWrapper_Schematic
    Inherits PPGDSSdoWrapper

    ''' <summary>
    ''' Passes root to the base wrapper and does nothing else.
    ''' </summary>
    Public Sub New(ByVal root As Root)
        MyBase.New(root)
    End Sub

#Region " 画面表示回り "
    ''' <summary>
    ''' Returns True only when a dialog closed with OK; the text-only path returns its own result.
    ''' With editShape given, only that shape's object is edited and its tag decides the dialog.
    ''' Without it, the active page's Selection is pruned in place, so shapes that cannot be edited
    ''' stay deselected after the call.
    ''' </summary>
    Public Overrides Function _
        ShowProperty(Optional ByVal editShape As SdoShape = Nothing) As Boolean
        Dim dirty As Boolean = False
        Dim res As DialogResult = DialogResult.Cancel
        Dim objTag As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None

        Dim tempTag As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
        Dim textFlg As Boolean = False

        'ウインドウ再表示フラグ
        Dim RedisplayFlg As Boolean = False

        '室外機が設置されていない場合プロパティを表示しない
        If Me._activeSystem.OutdoorUnits.Count = 0 Then
            ' A system with no outdoor units gets a warning and no dialog, and returns False so
            ' the caller sees nothing changed.
            MessageBox.Show(Me._root.TextManager.GetText(27419), _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)
            Return False
        End If

        'テキストのみ選択の場合、文字プロパティ画面のみを開く
        Dim retry As Boolean
        Do
            retry = False
            ' textFlg ends True only when every selected shape is a テキスト shape; the first other
            ' shape sets it False and stops the scan. An empty selection leaves it False.
            For Each shpTxt As SdoShape In Me._sdoActivePage.Selection
                If shpTxt.ShapeType = SdoShapeTypes.テキスト Then
                    textFlg = True
                Else
                    textFlg = False
                    Exit For
                End If
            Next shpTxt
        Loop Until retry = False

        'テキストオブジェクトの選択だった場合、文字プロパティ画面
        If textFlg Then
            ' The text dialog edits the whole selection at once.
            Dim textp As New Lorvolin.DialogObjects.TextProperty(Me._root, Me._sdoActivePage.Selection)
            Dim pt As Point
            ' The dialog is placed at the (X1, Y1) corner of the selection's range: page
            ' coordinates go to device pixels, move 10 pixels down, then go from client to screen
            ' coordinates.
            Dim rangeRect As SdoRectRegion = Me._sdoActivePage.Selection.GetRangeRect
            pt = Me._sdoActivePage.ScreenDevice.GetDevicePoint(New SdoPoint(rangeRect.X1, rangeRect.Y1))
            pt.Offset(0, 10)
            pt = Me._sdoActivePage.WindowClient.PointToScreen(pt)
            textp.Location = pt

            Dim result As DialogResult = textp.ShowDialog(Me._root.MainWindow)
            If result = DialogResult.OK Then
                ' The text path applies the values and redraws, then returns. It sets no refresh
                ' flags and does not call AfterEditProcedure.
                textp.RefrectionData(Me._sdoActivePage.Selection)
                Me._sdoActivePage.Draw()
                Return True
            End If
            Return False
        End If

        If editShape Is Nothing Then
            'プロパティ表示対象外オブジェクトをシェイプリストから除外
            Do
                ' Each pass removes at most one shape and then restarts, so the enumeration never
                ' continues over a Selection it has just changed. Only イメージ shapes whose tag maps
                ' to one of the eight listed types survive. For example, [unit image, line, note]
                ' loses the line on pass one and the note on pass two; pass three removes nothing
                ' and ends the loop.
                retry = False
                For Each shp As SdoShape In Me._sdoActivePage.Selection
                    If shp.ShapeType = SdoShapeTypes.イメージ Then
                        Dim shpTag As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(shp.Tag)
                        If shpTag = PpgGlobalModule.ObjectTypeKeys.室外機 OrElse shpTag = PpgGlobalModule.ObjectTypeKeys.室内機 OrElse shpTag = PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット OrElse _
                           shpTag = PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ OrElse shpTag = PpgGlobalModule.ObjectTypeKeys.マルチコントローラ OrElse shpTag = PpgGlobalModule.ObjectTypeKeys.システムコントローラ OrElse _
                           shpTag = PpgGlobalModule.ObjectTypeKeys.通信アダプタ OrElse shpTag = PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ Then
                            Continue For
                        End If
                    End If
                    Me._sdoActivePage.Selection.Remove(shp)
                    retry = True
                    Exit For
                Next
            Loop Until retry = False

            '選択オブジェクトの種類を取得
            For Each shp As SdoShape In Me._sdoActivePage.Selection
                ' The first image fixes tempTag, and any image of a different type turns it into
                ' Merge. For example, two 室内機 shapes give 室内機, while a 室内機 with a 室外機 gives Merge
                ' and stops the scan.
                If shp.ShapeType = SdoShapeTypes.イメージ Then
                    objTag = PpgGlobalModule.GetObjectType(shp.Tag)
                    If tempTag = PpgGlobalModule.ObjectTypeKeys.None Then
                        tempTag = objTag
                    Else
                        If Not objTag = tempTag Then
                            tempTag = PpgGlobalModule.ObjectTypeKeys.Merge
                            Exit For
                        End If
                    End If
                Else
                    Me._sdoActivePage.Selection.Remove(shp)
                End If
            Next
        Else
            ' With an explicit shape, its tag alone decides the dialog and the selection is left
            ' untouched.
            tempTag = PpgGlobalModule.GetObjectType(editShape.Tag)
        End If

        ' Mixed object types cannot share one dialog, so a warning is shown and nothing is edited.
        If tempTag = PpgGlobalModule.ObjectTypeKeys.Merge Then
            MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.全般, 8), _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Warning)

            Return False
        ElseIf tempTag = PpgGlobalModule.ObjectTypeKeys.None And editShape Is Nothing Then
            ' Nothing editable is left after pruning; the redraw shows the reduced selection. With
            ' editShape given and a None type, no Case below matches, res stays Cancel, and the
            ' call returns False.
            Me._sdoActivePage.Draw()
            Return False
        End If

        ' When set, and only in 国内 mode, model numbers are refreshed once more after
        ' AfterEditProcedure.
        Dim alreadyRefreshedModelNumber As Boolean = False

        '対象オブジェクトごとのプロパティ画面を表示
        Select Case tempTag
            Case PpgGlobalModule.ObjectTypeKeys.室外機
                ' When editShape is Nothing this cast yields Nothing, but the variable is read
                ' only in the editShape branch.
                Dim odImageShape As SdoImageShape = CType(editShape, SdoImageShape)
                Dim odp As DialogObjects.OutdoorUnitProperty = Nothing
                Dim immediateOu As DocumentObjects.OutdoorUnit = Nothing
                If editShape IsNot Nothing Then
                    immediateOu = CType(editShape.Tag, DocumentObjects.OutdoorUnit)
                    odp = New Lorvolin.DialogObjects.OutdoorUnitProperty(Me._root, immediateOu)
                Else
                    odp = New Lorvolin.DialogObjects.OutdoorUnitProperty(Me._root, Me._sdoActivePage.Selection)
                End If
                ' The dialog was built either around the single unit or around the whole
                ' selection, and the write-back below uses the same target.
                res = odp.ShowDialog(Me._root.MainWindow)
                If res = DialogResult.OK Then
                    RedisplayFlg = True

                    If editShape IsNot Nothing Then
                        ' Values go into the unit object first. The shape image is then reloaded
                        ' from Master's ImageKey, or from MasterDivision's when Master is Nothing;
                        ' with neither, the old image stays.
                        odp.ReflectionInputData(immediateOu)
                        odImageShape.Tag = immediateOu

                        If immediateOu.Master IsNot Nothing Then
                            Me.RefreshImageShapeImage(odImageShape, immediateOu.Master.ImageKey)
                        ElseIf immediateOu.MasterDivision IsNot Nothing Then
                            Me.RefreshImageShapeImage(odImageShape, immediateOu.MasterDivision.ImageKey)
                        End If

                        Me._refreshModelName = True
                        Me._refreshErrorList = True
                        Me._refreshResult = True
                        Me._refreshGenerateAccessories = True
                        ' _refreshAutoRAPValve is set False, so any pending automatic RAP valve
                        ' creation is dropped for outdoor unit edits.
                        Me._refreshAutoRAPValve = False
                        Me._refreshCleanlessPipingKit = True
                    Else
                        ' After bulk write-back, only shapes tagged with an OutdoorUnit get their
                        ' image reloaded. The typed loop variable holds because pruning left only
                        ' image shapes in the selection.
                        odp.ReflectionInputData(Me._sdoActivePage.Selection)

                        For Each shape As SdoImageShape In Me._sdoActivePage.Selection
                            If TypeOf shape.Tag Is DocumentObjects.OutdoorUnit Then
                                immediateOu = CType(shape.Tag, DocumentObjects.OutdoorUnit)
                                If immediateOu.Master IsNot Nothing Then
                                    Me.RefreshImageShapeImage(shape, immediateOu.Master.ImageKey)
                                ElseIf immediateOu.MasterDivision IsNot Nothing Then
                                    Me.RefreshImageShapeImage(shape, immediateOu.MasterDivision.ImageKey)
                                End If
                            End If
                        Next

                        Me._refreshModelName = True
                        Me._refreshErrorList = True
                        Me._refreshResult = True
                        Me._refreshGenerateAccessories = True
                        Me._refreshAutoRAPValve = False
                        Me._refreshCleanlessPipingKit = True
                    End If
                    ' Set only on OK, so the extra model-number refresh never follows a cancelled
                    ' dialog.
                    alreadyRefreshedModelNumber = True
                End If
            Case PpgGlobalModule.ObjectTypeKeys.室内機
                Dim idImageShape As SdoImageShape = CType(editShape, SdoImageShape)
                Dim id As DocumentObjects.IndoorUnit = Nothing
                Dim idp As DialogObjects.IndoorUnitProperty = Nothing
                If editShape IsNot Nothing Then
                    '(編集対象が指定されている場合、そのオブジェクトのプロパティ設定を行う)
                    id = CType(editShape.Tag, DocumentObjects.IndoorUnit)
                    idp = New Lorvolin.DialogObjects.IndoorUnitProperty(Me._root, id)
                Else
                    '(編集対象が指定されていない場合、選択中のオブジェクト全てのプロパティ設定を行う)
                    idp = New Lorvolin.DialogObjects.IndoorUnitProperty(Me._root, Me._sdoActivePage.Selection)
                End If
                res = idp.ShowDialog(Me._root.MainWindow)
                If res = DialogResult.OK Then
                    RedisplayFlg = True

                    If editShape IsNot Nothing Then
                        idp.ReflectionInputData(id)
                        idImageShape.Tag = id

                        If id.Master IsNot Nothing Then
                            Me.RefreshImageShapeImage(idImageShape, id.Master.ImageKey)
                        ElseIf id.MasterDivision IsNot Nothing Then
                            Me.RefreshImageShapeImage(idImageShape, id.MasterDivision.ImageKey)
                        End If

                        ' Runs after ReflectionInputData, so the sort sees the values just
                        ' entered.
                        Me._activeSystem.IndoorUnits.SortByOrder(id)

                        ' HR box connection tubes are flagged only when the root supports HR boxes
                        ' and the system has at least one.
                        If Me._root.HRBoxSupported AndAlso Me._activeSystem.HRBoxes.Count > 0 Then
                            Me._refreshHRBoxConnectTube = True
                        End If
                        Me._refreshModelName = True
                        Me._refreshErrorList = True
                        Me._refreshResult = True
                        Me._refreshAutoRAPValve = True
                        Me._refreshGenerateAccessories = True

                    Else
                        idp.ReflectionInputData(Me._sdoActivePage.Selection)

                        For Each shape As SdoImageShape In Me._sdoActivePage.Selection
                            If TypeOf shape.Tag Is DocumentObjects.IndoorUnit Then
                                id = CType(shape.Tag, DocumentObjects.IndoorUnit)
                                If id.Master IsNot Nothing Then
                                    Me.RefreshImageShapeImage(shape, id.Master.ImageKey)
                                ElseIf id.MasterDivision IsNot Nothing Then
                                    Me.RefreshImageShapeImage(shape, id.MasterDivision.ImageKey)
                                End If

                                ' With several indoor units selected, no sort is done; only a
                                ' one-shape selection re-sorts.
                                If Me._sdoActivePage.Selection.Count = 1 Then
                                    Me._activeSystem.IndoorUnits.SortByOrder(id)
                                End If

                                If Me._root.HRBoxSupported AndAlso Me._activeSystem.HRBoxes.Count > 0 Then
                                    Me._refreshHRBoxConnectTube = True
                                End If
                            End If
                        Next
                        Me._refreshModelName = True
                        Me._refreshErrorList = True
                        Me._refreshResult = True
                        Me._refreshAutoRAPValve = True
                        Me._refreshGenerateAccessories = True
                    End If

                    ' Unlike the outdoor case, the indoor case asks for the extra model-number
                    ' refresh only in 国内 mode.
                    If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        alreadyRefreshedModelNumber = True
                    End If
                    Me._refreshMainTubeSizeUp = True
                End If
            Case PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット
                Dim item As SdoShape
                Dim ice As DocumentObjects.IceThermalStorageUnit
                Dim icep As DialogObjects.IceThermalStorageUnitProperty
                Dim imageItem As SdoImageShape
                ' Only the first selected shape is edited, even if several ice units are selected.
                ' Its image is reloaded from Master.ImageKey with no MasterDivision fallback.
                If Me._sdoActivePage.Selection.Count > 0 Then
                    item = Me._sdoActivePage.Selection.ItemAt(0)
                    imageItem = CType(item, SdoImageShape)
                    ice = CType(item.Tag, DocumentObjects.IceThermalStorageUnit)
                    icep = New Lorvolin.DialogObjects.IceThermalStorageUnitProperty(Me._root, ice)
                    res = icep.ShowDialog(Me._root.MainWindow)
                    If res = DialogResult.OK Then
                        icep.ReflectionInputData(ice)
                        imageItem.Tag = ice
                        Me.RefreshImageShapeImage(imageItem, ice.Master.ImageKey)

                        Me._refreshResult = True
                        Me._refreshErrorList = True
                        Me._refreshModelName = True
                        ' Among the dialog cases, only this one requests a connection refresh.
                        Me._refreshConnection = True
                        Me._refreshAutoRAPValve = False

                        RedisplayFlg = True
                    End If
                End If
            Case PpgGlobalModule.ObjectTypeKeys.リンク配線

                Dim item As SdoShape
                Dim ls As DocumentObjects.LinkSystem
                Dim lsp As DialogObjects.LinkSettingDialog

                ' The dialog is prefilled from the LinkSystem on the first selected shape.
                If Me._sdoActivePage.Selection.Count > 0 Then
                    item = CType(Me._sdoActivePage.Selection.ItemAt(0), SdoShape)
                    ls = CType(item.Tag, DocumentObjects.LinkSystem)
                    lsp = New Lorvolin.DialogObjects.LinkSettingDialog(Me._root)
                    lsp.systemComboBox.SelectedItem = ls.TubingSystem
                    ' Direction 0 shows as left and any other value as right. When the system has
                    ' exactly two link systems, the opposite direction button is disabled.
                    If ls.Direction = 0 Then
                        lsp.dirLeftRadioButton.Checked = True
                        If Me._activeSystem.LinkSystems.Count = 2 Then lsp.dirRightRadioButton.Enabled = False
                    Else
                        lsp.dirRightRadioButton.Checked = True
                        If Me._activeSystem.LinkSystems.Count = 2 Then lsp.dirLeftRadioButton.Enabled = False
                    End If
                    ' This dialog is shown without an owner window, unlike the other dialogs here.
                    res = lsp.ShowDialog()
                    If res = DialogResult.OK Then
                        ' The system and direction are written back only when a system is chosen;
                        ' left maps to 0 and right to 1. The shape is then rebuilt from its first
                        ' vertex.
                        If lsp.systemComboBox.SelectedItem IsNot Nothing Then
                            ls.TubingSystem = CType(lsp.systemComboBox.SelectedItem, DocumentObjects.TubingSystem)
                            ls.Direction = If(lsp.dirLeftRadioButton.Checked = True, 0, 1)
                            Me.RefreshLinkSystemShape(ls, item, item.Vertexes.Item(0))
                        End If

                        'リンク配線(L系統)番号の設定を行う
                        Me._root.ActiveDocument.RefreshLinkSystemNumbers()

                        'システムアドレスの設定を行う
                        If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                            Me._root.ActiveDocument.RefreshSystemAddress()
                        End If
                    End If

                End If
            ' Controller dialogs make no write-back here. An OK still marks the document dirty and
            ' runs the shared post-edit block.
            Case PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ, PpgGlobalModule.ObjectTypeKeys.マルチコントローラ, PpgGlobalModule.ObjectTypeKeys.システムコントローラ, PpgGlobalModule.ObjectTypeKeys.通信アダプタ
                Dim shape As SdoShape = Nothing
                shape = Me._sdoActivePage.Selection.ItemAt(0)
                Dim cp As New Lorvolin.DialogObjects.ControllerProperty(Me._root, shape.Tag)
                res = cp.ShowDialog(Me._root.MainWindow)
            Case PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ
                Dim ca As DocumentObjects.ControllerAdaptor = Nothing
                ca = CType(Me._sdoActivePage.Selection.ItemAt(0).Tag, DocumentObjects.ControllerAdaptor)
                Dim cap As New Lorvolin.DialogObjects.ControllerAdaptorProperty(Me._root, ca)
                res = cap.ShowDialog(Me._root.MainWindow)
            ' These two types have no dialog, so res stays Cancel and the call returns False.
            Case PpgGlobalModule.ObjectTypeKeys.スケジュールタイマー
            Case PpgGlobalModule.ObjectTypeKeys.ゲートウェイ

        End Select

        ' Every confirmed dialog, of any type, takes this shared path.
        If res = DialogResult.OK Then

            dirty = True

            'コントロールワイヤリング延長線の状態を現状に合わせ設定
            Me._activeSystem.Drawing.RefreshControlWiringDecoration()

            ' allInputMode is False, so the tubing block in AfterEditProcedure runs only while
            ' _inputMode is 冷媒配管. Outside that mode, its flags stay set for a later call.
            Me.AfterEditProcedure(False, Nothing, Nothing)

            If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 AndAlso tempTag = PpgGlobalModule.ObjectTypeKeys.室外機 Then
                If Me._activeSystem.OutdoorUnitDivision.GroupKey = PpgGlobalModule.OutdoorUnitGroupKeys.PAC_3WAY_MF3 Then
                    For Each iu As DocumentObjects.IndoorUnit In Me._activeSystem.IndoorUnits
                        Dim d As Integer = iu.InItems.Count
                    Next
                End If
            End If
            ' This covers 国内 mode when the current input mode skipped the model-number refresh
            ' inside AfterEditProcedure.
            If alreadyRefreshedModelNumber AndAlso Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                Me._activeSystem.Drawing.RefreshModelNumbers()
            End If

            Me._sdoActivePage.Draw()
        End If

        ' Only the outdoor, indoor and ice unit cases set this flag, and only on OK.
        If RedisplayFlg Then
            Me.OnRefreshToolBox()
        End If

        ' dirty is True exactly when res was OK.
        Return dirty
    End Function

#End Region

    ''' <summary>
    ''' ユニットシェイプ位置のチェックを行う
    ''' </summary>
    Protected Overrides Function _
        UnitShapePositionCheck(ByVal e As Belnedex.DrawingObjects.SdoCancelShapesEventArgs) As Boolean

        ' Checks each unit or controller image in e.ShapeList. It rejects an overlap with another
        ' image in the same grid cell, and positions outside the allowed range. On a rejection it
        ' sets e.Cancel and returns False. Otherwise it works out how far the canvas must grow.
        ' rowAdd and blockCount keep the largest need over all shapes, and nothing is changed
        ' until every shape has passed.
        Dim rowAdd As Integer = 0
        Dim blockCount As Integer = 0
        ' MinYPoint ends up holding the largest Pin.X seen and MaxYPoint the largest Pin.Y;
        ' together they build the rectangle scrolled into view below.
        Dim MinYPoint As Double = 0
        Dim MaxYPoint As Double = 0

        For Each eitShape As SdoShape In e.ShapeList
            If eitShape.ShapeType = SdoShapeTypes.イメージ Then
                Dim sdoImage As SdoImageShape
                sdoImage = CType(eitShape, SdoImageShape)

                Dim eflg As Boolean = False

                ' A tag is either a ShapeTagItem, read through ItemType, or an object classified
                ' by GetObjectType. Both branches accept the same nine types, and every other
                ' image is skipped.
                If TypeOf sdoImage.Tag Is PpgGlobalModule.ShapeTagItem Then
                    Select Case CType(sdoImage.Tag, PpgGlobalModule.ShapeTagItem).ItemType
                        Case PpgGlobalModule.ObjectTypeKeys.室外機, PpgGlobalModule.ObjectTypeKeys.室内機, PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット, PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ
                            eflg = True
                        Case PpgGlobalModule.ObjectTypeKeys.システムコントローラ, PpgGlobalModule.ObjectTypeKeys.マルチコントローラ, PpgGlobalModule.ObjectTypeKeys.通信アダプタ, PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ, PpgGlobalModule.ObjectTypeKeys.ゲートウェイ
                            eflg = True
                    End Select
                Else
                    Dim ObjTag As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(sdoImage.Tag)
                    Select Case ObjTag
                        Case PpgGlobalModule.ObjectTypeKeys.室外機, PpgGlobalModule.ObjectTypeKeys.室内機, PpgGlobalModule.ObjectTypeKeys.氷蓄熱ユニット, PpgGlobalModule.ObjectTypeKeys.コントローラアダプタ
                            eflg = True

                        Case PpgGlobalModule.ObjectTypeKeys.システムコントローラ, PpgGlobalModule.ObjectTypeKeys.マルチコントローラ, PpgGlobalModule.ObjectTypeKeys.通信アダプタ, PpgGlobalModule.ObjectTypeKeys.インテリジェントコントローラ, PpgGlobalModule.ObjectTypeKeys.ゲートウェイ
                            eflg = True
                    End Select
                End If

                If eflg Then
                    Dim GradPinX As Double
                    Dim GradPinY As Double

                    ' The pin snaps to the centre of its 200-unit cell: (450, 130) gives
                    ' (2×200+100, 0×200+100) = (500, 100). The \ operator rounds each Double to
                    ' Long before dividing.
                    GradPinX = CLng(eitShape.Pin.X \ 200) * 200 + 100
                    GradPinY = CLng(eitShape.Pin.Y \ 200) * 200 + 100
                    Dim objs As SdoShape

                    objs = SearchSdoShapeEx(Me._sdoActivePage, New SdoPoint(GradPinX, GradPinY), _
                                            PpgGlobalModule.ReservedLayerKeys.None, SdoShapeTypes.イメージ, Nothing)

                    ' The search is repeated, each call passing the previous hit to move past it,
                    ' until it finds a hit that is not the moved shape or finds nothing.
                    Do Until objs Is Nothing
                        If Not objs Is eitShape Then
                            Exit Do
                        Else
                            objs = SearchSdoShapeEx(Me._sdoActivePage, eitShape.Pin, PpgGlobalModule.ReservedLayerKeys.None, SdoShapeTypes.イメージ, objs)
                        End If
                    Loop
                    If Not objs Is Nothing AndAlso objs IsNot eitShape Then
                        '指定座標上に他のオブジェクトが存在する場合メッセージ表示を行う
                        '(比較対照のシェイプは除外)
                        MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.全般, 9), Application.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Return False

                    End If

                    Dim Doc As Lorvolin.DocumentObjects.TubingSystem
                    Doc = CType(Me._sdoActivePage.Tag, DocumentObjects.TubingSystem)
                    ' This is the canvas width in units; for example, 10 blocks give 2000.
                    Dim LimmitRightDot As Integer = (200 * Doc.CanvasBlockCount)

                    Dim TempAddXCount As Integer = 0
                    Dim TempAddY As Integer = 0
                    Dim TempXp As Integer = 0
                    Dim TempYp As Integer = 0

                    '範囲外チェック
                    If eitShape.Pin.X < 0 OrElse eitShape.Pin.Y > LimmitRightDot Then
                        MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.全般, 21), Application.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Return False
                    End If

                    If eitShape.Pin.Y < 0 Then
                        ' For example, Pin.Y = -250 gives Ceiling(250/200) = 2 extra rows and a
                        ' block count of CanvasBlockCount+2. The shift below moves the shape to
                        ' -250+400 = 150.
                        TempAddY = Convert.ToInt32(Math.Ceiling(Math.Abs(eitShape.Pin.Y) / 200))
                        TempYp = Doc.CanvasBlockCount + TempAddY
                        If rowAdd < TempAddY AndAlso TempAddY > 0 AndAlso Doc.CanvasBlockCount < TempYp Then
                            rowAdd = TempAddY
                            blockCount = TempYp
                        End If
                    End If
                    If eitShape.Pin.X > LimmitRightDot Then
                        ' For example, with 10 blocks (limit 2000) and Pin.X = 2350:
                        ' Ceiling(350/200) = 2 rows to add and Ceiling(2350/200) = 12 blocks.
                        ' Since 10 < 12, rowAdd becomes 2 and blockCount 12.
                        TempAddXCount = Convert.ToInt32(Math.Ceiling((eitShape.Pin.X - LimmitRightDot) / 200))
                        TempXp = Convert.ToInt32(Math.Ceiling(eitShape.Pin.X / 200))
                        If rowAdd < TempAddXCount AndAlso TempAddXCount > 0 AndAlso Doc.CanvasBlockCount < TempXp Then
                            rowAdd = TempAddXCount
                            blockCount = TempXp
                        End If
                    End If

                    ' Each shape is checked in turn against the running maximum. The first shape
                    ' that pushes it past 99 cancels the whole operation before the canvas is
                    ' touched.
                    If rowAdd > 99 Then
                        MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.全般, 21), Application.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Return False
                    End If

                    If MaxYPoint < eitShape.Pin.Y Then MaxYPoint = eitShape.Pin.Y
                    If MinYPoint < eitShape.Pin.X Then MinYPoint = eitShape.Pin.X

                    If blockCount > 99 Then
                        MessageBox.Show(Me._root.TextManager.GetText(TextResourceKeys.全般, 21), Application.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        e.Cancel = True
                        Return False
                    End If

                End If
            End If
        Next

        ' Growth is applied once for all shapes. The block count is set, every shape on the page
        ' moves by rowAdd×200 in Y, the draw area is refreshed, and the affected point is scrolled
        ' into view.
        If rowAdd > 0 Then
            Me.ActiveSystem.CanvasBlockCount = blockCount
            Me._sdoActivePage.Shapes.MoveOffset(0, rowAdd * 200)

            Me.RefreshDrawArea(Me._sdoActivePage)
            Dim VisualRect As New SdoRectRegion(MinYPoint, MaxYPoint + rowAdd * 200, MinYPoint, MaxYPoint + rowAdd * 200)
            Me._sdoActivePage.EnsureVisible(VisualRect, 150)

            Me._sdoActivePage.Draw()
        End If

        ' True means no shape was rejected, whether or not the canvas grew.
        Return True

    End Function

    ''' <summary>
    ''' Consumes the _refresh* flags set by the edit paths. Each flagged step runs once and clears
    ''' its flag. The tubing steps are gated by the 冷媒配管 input mode or allInputMode, wiring by its
    ''' mode, and power wiring by 国内 mode. Results and the error check come last, after all drawing,
    ''' connection and ordering updates.
    ''' </summary>
    Public Overrides _
        Sub AfterEditProcedure(Optional ByVal allInputMode As Boolean = False, Optional ByVal ts As Lorvolin.DocumentObjects.TubingSystem = Nothing, Optional ByVal undoBuffer As Belnedex.DrawingObjects.SdoUndoBuffer = Nothing)
        ' Returns with no work if the system, page or document is missing.
        If Me._activeSystem Is Nothing Or _
           Me._sdoActivePage Is Nothing Or _
           Me._root.ActiveDocument Is Nothing Then
            Exit Sub
        End If

        '%%%%% 冷媒配管関連 %%%%%
        If Me._inputMode = PpgGlobalModule.InputModeTypes.冷媒配管 Or allInputMode = True Then

            If Me._refreshBranch = True Then
                Me._activeSystem.Drawing.RefreshBranch()
                Me._refreshBranch = False
            End If

            If Me._refreshConnection = True Then
                Me._activeSystem.Connection.RefreshConnections()
                Me._refreshConnection = False
            End If

            If Me._refreshAutoRAPValve = True Then
                Me._activeSystem.Drawing.AutoCreateRAPValve()
                Me._refreshAutoRAPValve = False
            End If

            ' In a mode other than 国内, this flag is never cleared here and stays set.
            If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso Me._refreshCleanlessPipingKit Then
                Me._activeSystem.Drawing.AutoCreateCleanlessPipingKit()
                Me._refreshCleanlessPipingKit = False
            End If

            '配管のサイズアップ処理
            If Me._refreshMainTubeSizeUp = True Then
                If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                    For Each iu As DocumentObjects.IndoorUnit In Me._activeSystem.IndoorUnits
                        Dim b As Integer = iu.InItems.Count
                    Next
                End If
                Me._refreshMainTubeSizeUp = False
            End If

            If Me._root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                If Me._refreshIndoorUnitValueSizeUp = True Then
                    Me._refreshIndoorUnitValueSizeUp = False

                End If
            End If

            '機種名標記の再設定を行う
            If Me._refreshModelName Then
                Me._activeSystem.Drawing.RefreshModelNumbers()
                Me._refreshModelName = False
            End If

            'サイズアップ再設定フラグ
            If Me._refreshSizeUp Then

                ' The third argument is the inverse of Document.CancelMessage. When the size-up
                ' reports NeedResetUndoBuffer, the main window's undo buffers are reset.
                Dim objautoSizeUp As New DocumentObjects.AutoSizeUp(Me._root)

                objautoSizeUp.PerformSizeUp(Me._activeSystem, Nothing, Not (Me._activeSystem.Document.CancelMessage), Nothing)
                If objautoSizeUp.NeedResetUndoBuffer Then
                    Me._root.MainWindow.ResetUndoBuffers()
                End If
            End If
            ' The flag is set back to True, so the size-up runs on each later pass through this
            ' block.
            Me._refreshSizeUp = True

            'コネクションポイントの再設定を行う
            Me._activeSystem.Drawing.RefreshBranch()
            ' Branches, connections and model numbers are rebuilt here on every pass through this
            ' block, whatever the flags above said.
            Me._activeSystem.Connection.RefreshConnections()
            Me._activeSystem.Drawing.RefreshModelNumbers()

            If Me._root.HRBoxSupported AndAlso Me._refreshHRBoxConnectTube Then
                Me._refreshHRBoxConnectTube = False
            End If

            '配管付属品生成処理
            If Me._refreshGenerateAccessories Then
                ' Accessories are generated after the connection and model-number rebuild above.
                Me._activeSystem.Drawing.GenerateTubingAccessories()
                Me._refreshGenerateAccessories = False

            End If


        End If

        '%%%%% 操作配線関連 %%%%%
        Dim autoGrouping As Boolean = Me._activeSystem.AutoControlWireGrouping()
        ' AutoControlWireGrouping is called on every invocation, before this test. A True result
        ' forces the control wire refresh even outside 操作配線 mode.
        If Me._inputMode = PpgGlobalModule.InputModeTypes.操作配線 Or _
           allInputMode Or _
           autoGrouping Then
            Me._activeSystem.Drawing.RefreshControlWire()

            '操作配線装飾の設定を行う
            Me._activeSystem.Drawing.RefreshControlWiringDecoration()
        End If

        '%%%%% 電源配線関連 %%%%%
        If Me._root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
            ' In 国内 mode, power wiring connections follow the input mode. ELB and power switch
            ' capacities and the wiring decoration are refreshed on every call.
            If Me._inputMode = PpgGlobalModule.InputModeTypes.電源配線 Or allInputMode Then
                '電源配線の再設定を行う
                Me._activeSystem.Connection.RefreshPowerSupplyWiringConnection()
            End If

            '漏電遮断機と電源開放器メッセージの再設定を行う
            Me._activeSystem.RefreshELBandPowerSwitchCapacity()

            '電源配線装飾の設定を行う
            Me._activeSystem.Drawing.RefreshPowerSupplyWiringDecoration()
        End If

        '１−２配管サイズ判定処理追加
        If Me._root.RenewalSupported Then
            Me._activeSystem.TubeJudgement()
        End If

        If Me._activeSystem.Tubes IsNot Nothing Then
            'チューブのサイズを再設定
            For Each tb As Tube In Me._activeSystem.Tubes
                ' A manual size-up fills in only where the automatic index is 0. For example,
                ' SizeUpIndex 0 with ManualSizeUpIndex 2 becomes 2, while SizeUpIndex 1 is kept.
                If tb.SizeUpIndex = 0 AndAlso Not tb.ManualSizeUpIndex = 0 Then
                    tb.SizeUpIndex = tb.ManualSizeUpIndex
                End If
            Next
        End If
        'ID表記やメモの再設定を行う
        Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)

        'コントロールワイヤーの再設定を行う
        Me._activeSystem.Drawing.RefreshGroupControlWires()

        'システムの境界線座標を更新
        Me._activeSystem.UpdateSystemBorder()

        '作図順序（Zオーダ）の再設定
        If Me._sdoActivePage IsNot Nothing Then
            ' Runs after all the refreshes above that create or rebuild shapes, so new shapes are
            ' included in the ordering.
            CollectShapeOrder(Me._sdoActivePage.Shapes)
        End If

        '結果更新
        If Me._refreshResult Then
            ' Results are recalculated after the drawing and ordering updates, and before the
            ' error check.
            Me._activeSystem.RefreshResult()
            Me._refreshResult = False
        End If

        'エラーチェック
        If Me._refreshErrorList Then
            Me._activeSystem.ErrorCheck(DocumentObjects.ErrorCheckRangeKeys.All)
            Me._refreshErrorList = False
        End If

        ' Each reducer is released only once both its InItems and OutItems are non-empty. The main
        ' one also refreshes the information layer before it is released.
        If Me._forDeltaLUndoReducer IsNot Nothing Then
            If Me._forDeltaLUndoReducer.InItems.Count > 0 AndAlso Me._forDeltaLUndoReducer.OutItems.Count > 0 Then
                Me._forDeltaLUndoReducer = Nothing
            End If
        End If
        If Me._forMainUndoReducer IsNot Nothing Then
            If Me._forMainUndoReducer.InItems.Count > 0 AndAlso Me._forMainUndoReducer.OutItems.Count > 0 Then
                Me._activeSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
                Me._forMainUndoReducer = Nothing
            End If
        End If
    End Sub


End Class
