' Starts the placement of a user-chosen part on the schematic, and drops any pipe length or pipe
' diameter entry, or branch-pipe choice, that a mouse wheel or zoom interrupts. The wheel handler
' tears down the length text box and, when renewal is supported, the diameter picture box and its
' highlight. The zoom handler hides the branch-pipe selection box. StartUserShapeMode maps the
' object to an image key, object type, layer and rotation/flip permissions, switches the input
' menu, builds tagged shapes in a detached collection, and hands them to the active page's paste
' action anchored at the first shape's pin.
Option Strict Off
Option Explicit On

Imports Belnedex.DrawingObjects
Imports Belnedex.CadDrawing
Imports Belnedex.Utilities
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgEnvironment
Imports Lorvolin.PpgGlobalModule
Imports C1.Win.C1FlexGrid
Imports Lorvolin.DocumentObjects
Imports C1.Util.Data

Imports C1.C1Excel

Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Belnedex.BaseCollections

Partial Public Class PPGDSSdoWrapper_Schematic
    Inherits PPGDSSdoWrapper

#Region " Method "

    'Sdo.ActivePage.MouseWheel
    Protected Overrides Sub tbInputing_mouseWheel(sender As Object, e As MouseEventArgs)

        'TextBox.MouseWheel時に,設計図ならば入力配管長をクリアする
        If Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.配管長入力 Then
            ' The box is taken off the page's client only when it is currently hosted there, so it
            ' is detached before it is disposed.
            If _sdoActivePage.WindowClient.Controls.Contains(_textBox) Then
                _sdoActivePage.WindowClient.Controls.Remove(_textBox)
            End If
            '20130829
            If _textBox.Tag IsNot Nothing Then
                ' Dropping the tag means the disposed box no longer points at the shape whose
                ' length was being entered.
                _textBox.Tag = Nothing
            End If
            ' Dispose runs even when the box was never hosted, so a later length entry needs a new
            ' text box.
            _textBox.Dispose()
        End If

        ' Only the diameter branch depends on renewal support; the length clean-up above runs
        ' either way.
        If Me._root.RenewalSupported = True Then
            '配管径入力中なら,再入力できるようにピクチャーボックスの表示をキャンセル
            If Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.配管径入力 Then
                '20130829
                If _pictBox.Tag IsNot Nothing Then
                    '20130702
                    CType(_pictBox.Tag, SdoShape).LineColor = _normalLineColor
                    ' The tag holds the shape highlighted for diameter entry; its line color goes
                    ' back to _normalLineColor before the reference is dropped.
                    _pictBox.Tag = Nothing
                End If
                If _sdoActivePage.WindowClient.Controls.Contains(_pictBox) Then
                    _sdoActivePage.WindowClient.Controls.Remove(_pictBox)
                End If
                _pictBox.Dispose()

                'ユーザーインジェクションを削除
                Me.RemoveShapesByLayerKey(_sdoActivePage, ReservedLayerKeys.UserInterface)
                ' The page is redrawn after the UserInterface layer is emptied so the removed
                ' helper shapes vanish from the screen.
                _sdoActivePage.Draw()

                'ここでMODEを配管径入力に設定するのは変
                Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.Normal
                ' The mode is set to Normal and then back to 配管径入力, so its setter runs twice and
                ' the wrapper ends in diameter entry with the box and highlight cleared, ready for
                ' a new pick.
                Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.配管径入力
            End If

        End If

    End Sub

    'Sdo.ActivePage.MouseZoom
    Protected Overrides Sub _sdoActivePage_MouseZoom(sender As Object, e As SdoCancelMouseEventArgs) Handles _sdoActivePage.MouseZoom

        '分岐管選択中ならば中止
        If Me._root.RenewalSupported = True Then
            ' The box may not exist yet, so it is checked for Nothing before Visible; the zoom
            ' itself goes ahead, since e is not changed.
            If Me.SdoWrapperActionMode = SdoWrapperActionModeKeys.分岐管選択 Then
                If _selectBranchBox Is Nothing = False Then
                    If _selectBranchBox.Visible Then
                        _selectBranchBox.Hide()
                    End If
                End If
            End If

        End If

    End Sub

    'SpgRoot.StartUserPlacingOrder
    Public Overrides Sub StartUserShapeMode(baseObject As Object)

        ' Defaults: an empty image key means nothing is placed, the paste size limit is 200 by
        ' 200, the layer is Unit, and input mode None leaves the current menu alone.
        Dim imageKey As String = ""
        Dim objectType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.ObjectTypeKeys.None
        Dim allowRotation As Boolean = True
        Dim allowFlip As Boolean = True
        Dim maxWidth As Double = 200
        Dim maxHeight As Double = 200
        Dim layerKey As PpgGlobalModule.ReservedLayerKeys = PpgGlobalModule.ReservedLayerKeys.Unit
        Dim inputModeKey As InputModeTypes = InputModeTypes.None

        If TypeOf baseObject Is FixedOutdoorUnitDivision Then

            Dim outdoorUnitDivision As FixedOutdoorUnitDivision = CType(baseObject, FixedOutdoorUnitDivision)

            'MSZ-J、MUZ-JはSetしない
            If outdoorUnitDivision.SetFlg = False Then
                ' A division whose SetFlg is True leaves imageKey empty and objectType None, so no
                ' shape is placed for it.
                imageKey = outdoorUnitDivision.ImageKey
                objectType = ObjectTypeKeys.室外機
            End If

            '室外機の最大台数判定
            If Me._activeSystem.OutdoorUnits.Count > 0 Then
                '新設の場合
                If Me._activeSystem.OutdoorUnits.Count + 1 >= Me._activeSystem.MaxOutdoorUnits Then
                    '回転と反転を抑止
                    allowRotation = False
                    ' Rotation and flip are locked once this unit would reach the system's limit;
                    ' with MaxOutdoorUnits 3, two placed units give 2 + 1 >= 3 and lock, while one
                    ' placed unit gives 2 >= 3 and does not.
                    allowFlip = False
                End If
            Else
                '既設の場合
                '20121107-2
                If outdoorUnitDivision.MaxOutdoorUnits = 1 Then
                    '回転と反転を抑止
                    allowRotation = False
                    ' With no outdoor unit in the system yet, the division's own limit decides,
                    ' and only a limit of 1 locks.
                    allowFlip = False
                End If
            End If

        ElseIf TypeOf baseObject Is FixedOutdoorUnit Then

            Dim outdoorUnit As FixedOutdoorUnit = CType(baseObject, FixedOutdoorUnit)

            imageKey = outdoorUnit.ImageKey
            objectType = ObjectTypeKeys.室外機

            '室外機の最大台数判定
            If Me._activeSystem.OutdoorUnits.Count > 0 Then
                '新設の場合
                Dim maxNum As Integer = Me._activeSystem.MaxOutdoorUnits
                If Me._activeSystem.OutdoorUnits.Count + 1 >= maxNum Then
                    '回転と反転を抑止
                    allowRotation = False
                    allowFlip = False
                End If
            Else
                '既設の場合
                '20121107-2 追加
                Dim maxOUNum As Integer = outdoorUnit.Division.MaxOutdoorUnits
                ' A positive per-unit limit overrides the division limit; division 3 with unit 0
                ' keeps 3 and allows rotation, while unit 1 gives 1 and locks it.
                If outdoorUnit.MaxOutdoorUnits > 0 Then
                    maxOUNum = outdoorUnit.MaxOutdoorUnits
                End If
                If maxOUNum = 1 Then
                    '回転と反転を抑止
                    allowRotation = False
                    allowFlip = False
                End If
            End If
        ElseIf TypeOf baseObject Is FixedIndoorUnitDivision Then
            Dim indoorUnitDivision As FixedIndoorUnitDivision = CType(baseObject, FixedIndoorUnitDivision)
            imageKey = indoorUnitDivision.ImageKey
            objectType = ObjectTypeKeys.室内機

            ' The check needs a master outdoor unit; without one, rotation and flip stay allowed.
            ' With MaxIndoorUnits 8 and seven units placed, 7 + 1 >= 8 locks them.
            If Me._activeSystem.OutdoorUnits.Typical.Master IsNot Nothing AndAlso Me._activeSystem.IndoorUnits.Count + 1 >= Me._activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnits Then
                '回転と反転を抑止
                allowRotation = False
                allowFlip = False
            End If

        ElseIf TypeOf baseObject Is FixedIndoorUnit Then
            Dim indoorUnit As FixedIndoorUnit = CType(baseObject, FixedIndoorUnit)
            imageKey = indoorUnit.ImageKey
            objectType = ObjectTypeKeys.室内機

            ' Same limit rule as for an indoor division, based on the master outdoor unit's
            ' MaxIndoorUnits.
            If Me._activeSystem.OutdoorUnits.Typical.Master IsNot Nothing AndAlso Me._activeSystem.IndoorUnits.Count + 1 >= Me._activeSystem.OutdoorUnits.Typical.Master.MaxIndoorUnits Then
                '回転と反転を抑止
                allowRotation = False
                allowFlip = False
            End If
        ElseIf TypeOf baseObject Is FixedIceThermalStorageUnit Then
            Dim ithu As FixedIceThermalStorageUnit = CType(baseObject, FixedIceThermalStorageUnit)
            imageKey = ithu.ImageKey
            objectType = ObjectTypeKeys.氷蓄熱ユニット
            ' An ice storage unit never rotates; flip is locked too once the next unit reaches the
            ' master's NeedIceThermalUnits.
            allowRotation = False
            '最大台数超過の場合は追加抑止する
            If Me._activeSystem.IceThermalStorageUnits.Count + 1 >= Me._activeSystem.OutdoorUnits.Typical.Master.NeedIceThermalUnits Then
                '20121107-2
                allowRotation = False
                allowFlip = False
            End If
        ElseIf TypeOf baseObject Is FixedHeaderJoint Then
            imageKey = "header_single"
            objectType = ObjectTypeKeys.ヘッダー
            ' Unlike the valves below, a header keeps rotation allowed and only loses flip; it
            ' goes on the Accessories layer.
            maxWidth = 0
            allowFlip = False
            layerKey = ReservedLayerKeys.Accessories

        ElseIf TypeOf baseObject Is FixedSolenoidValve Then

            imageKey = "solenoid_valve"
            objectType = ObjectTypeKeys.電磁弁
            allowRotation = False
            allowFlip = False
            layerKey = ReservedLayerKeys.Accessories

        ElseIf TypeOf baseObject Is FixedCompoundSolenoidValve Then

            imageKey = "compound_solenoid_valve"
            objectType = ObjectTypeKeys.集合電磁弁
            allowRotation = False
            allowFlip = False
            layerKey = ReservedLayerKeys.Accessories

            'ADD "安全しゃ断弁キット"
        ElseIf TypeOf baseObject Is FixedSafetyShutoffValveKit Then

            imageKey = "safety_shutoff_valve_kit"
            objectType = ObjectTypeKeys.安全しゃ断弁キット
            allowRotation = False
            allowFlip = False
            layerKey = ReservedLayerKeys.Accessories

        ElseIf TypeOf baseObject Is FixedHRBox Then


            ' Without HR box support, imageKey stays empty and nothing is placed; a port count
            ' other than 4, 6 or 8 also leaves it empty.
            If Me._root.HRBoxSupported = True Then

                Select Case CType(baseObject, FixedHRBox).IndoorUnits
                    '20170628
                    Case 4
                        imageKey = "hrbox_4port"
                    Case 6
                        imageKey = "hrbox_6port"
                    Case 8
                        imageKey = "hrbox_8port"
                End Select

                objectType = ObjectTypeKeys.HRBox
                allowRotation = False
                allowFlip = False
                layerKey = ReservedLayerKeys.Accessories
            End If

            '20160919 ControllerAdaptor追加
        ElseIf TypeOf baseObject Is FixedControllerAdaptor Then
            imageKey = CType(baseObject, FixedControllerAdaptor).ImageName
            objectType = ObjectTypeKeys.コントローラアダプタ
            allowRotation = False
            allowFlip = False
            layerKey = ReservedLayerKeys.Unit

        ElseIf TypeOf baseObject Is PpgGlobalModule.ShapeTagItem Then

            ' Every shape-tag item starts on the Accessories layer with rotation and flip locked;
            ' the cases below only pick the image and sometimes a layer.
            Dim shapeTag As PpgGlobalModule.ShapeTagItem = CType(baseObject, PpgGlobalModule.ShapeTagItem)

            objectType = shapeTag.ItemType
            layerKey = PpgGlobalModule.ReservedLayerKeys.Accessories
            allowRotation = False
            allowFlip = False

            Select Case shapeTag.ItemType

                Case ObjectTypeKeys.ヘッダー

                    ' Any count other than 2, including 0, gives the single header.
                    If Not shapeTag.Count = 2 Then
                        imageKey = "header_single"
                    Else
                        imageKey = "header_double"
                    End If

                Case ObjectTypeKeys.トリプル

                    ' A system takes at most one triple branch; the message and Exit Sub come
                    ' before any input-mode change.
                    If Me._activeSystem.TripleBranches.Count > 0 Then
                        'トリプル連配管が既に設置されている場合は追加させない。
                        MessageBox.Show(Me._root.TextManager.GetText(5014),
                                        Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If

                    ' Count picks the orientation, with 0 and 1 both giving left; a count above 4
                    ' leaves imageKey empty.
                    Select Case shapeTag.Count
                        Case 0, 1
                            imageKey = "triple_left"
                        Case 2
                            imageKey = "triple_top"
                        Case 3
                            imageKey = "triple_right"
                        Case 4
                            imageKey = "triple_bottom"
                    End Select

                Case ObjectTypeKeys.ボールバルブ

                    imageKey = "ballvalve_h"
                    ' Ball valves and gas valve kits go on TubeAccessories instead of the
                    ' Accessories default.
                    layerKey = PpgGlobalModule.ReservedLayerKeys.TubeAccessories

                    'Add ガス管弁キット
                Case ObjectTypeKeys.ガス管弁キット
                    imageKey = "rap_valve"
                    'MODIFY 2014/05/09 配置するレイヤーが間違っている
                    layerKey = PpgGlobalModule.ReservedLayerKeys.TubeAccessories

                Case ObjectTypeKeys.レデューサー

                    imageKey = "reducer_left"

                    'インテリジェントコントローラ
                Case ObjectTypeKeys.インテリジェントコントローラ
                    imageKey = "intelligent_controller"

                    'MODIFY 2013/06/13
                    'マルチコントローラ
                    '集中コントローラ
                Case ObjectTypeKeys.マルチコントローラ, ObjectTypeKeys.ONOFF集中コントローラ

                    If shapeTag.ItemType = ObjectTypeKeys.マルチコントローラ Then
                        imageKey = "multi_controller"
                    Else
                        'ONOFF集中コントローラの場合
                        imageKey = "onoff_controller"
                    End If

                Case ObjectTypeKeys.システムコントローラ


                    imageKey = "system_controller"

                Case ObjectTypeKeys.ゲートウェイ

                    imageKey = "ammy_adapter"

                Case ObjectTypeKeys.スケジュールタイマー
                    imageKey = "schedule_timer"
                Case ObjectTypeKeys.通信アダプタ
                    imageKey = "communication_adapter"
                Case ObjectTypeKeys.電源開閉器

                    ' The power switch image is set only with power wiring support, so otherwise
                    ' nothing is placed.
                    If Me._root.PowerWiringSupported = True Then
                        imageKey = "power_switch"
                    End If

                Case ObjectTypeKeys.HRBox

                    If Me._root.HRBoxSupported = True Then

                        Select Case shapeTag.Count
                            Case 4
                                imageKey = "hrbox_4port"
                            Case 6
                                imageKey = "hrbox_6port"
                            Case 8
                                'SetFlag対応
                                If CType(shapeTag.Item, FixedHRBox).SetFlag = True Then
                                    imageKey = "hrbox_4x2port"
                                Else
                                    imageKey = "hrbox_8port"
                                End If
                        End Select

                    End If

            End Select
        End If

        ' Second pass on the object type: controllers switch to wiring input on the Controllers
        ' layer, pipe parts switch to refrigerant input and keep their layer, and the power switch
        ' moves to PowerSupplyWiring when supported. Types not listed, such as コントローラアダプタ or
        ' outdoor units, keep input mode None.
        Select Case objectType
            Case ObjectTypeKeys.インテリジェントコントローラ,
                     ObjectTypeKeys.マルチコントローラ,
                     ObjectTypeKeys.システムコントローラ,
                     ObjectTypeKeys.スケジュールタイマー,
                     ObjectTypeKeys.ゲートウェイ,
                     ObjectTypeKeys.通信アダプタ,
                ObjectTypeKeys.ONOFF集中コントローラ
                inputModeKey = InputModeTypes.操作配線
                layerKey = ReservedLayerKeys.Controllers

            Case ObjectTypeKeys.レデューサー,
                ObjectTypeKeys.トリプル,
                ObjectTypeKeys.ヘッダー,
                ObjectTypeKeys.電磁弁,
                ObjectTypeKeys.集合電磁弁,
                ObjectTypeKeys.ボールバルブ,
                ObjectTypeKeys.ガス管弁キット,
                ObjectTypeKeys.電動弁,
            ObjectTypeKeys.安全しゃ断弁キット
                inputModeKey = InputModeTypes.冷媒配管


                '20151106
            Case ObjectTypeKeys.電源開閉器
                If Me._root.PowerWiringSupported = True Then
                    inputModeKey = InputModeTypes.電源配線
                    layerKey = ReservedLayerKeys.PowerSupplyWiring
                End If

                '20170511
            Case ObjectTypeKeys.HRBox

                If Me._root.HRBoxSupported = True Then
                    inputModeKey = InputModeTypes.冷媒配管
                End If

        End Select

        '入力中は入力メニュー迄変更される
        If inputModeKey <> InputModeTypes.None And Not (inputModeKey = Me._inputMode) Then
            ' The menu changes only for a real mode that differs from the current one, and it
            ' changes before the image checks, so it can switch even when nothing is placed
            ' afterwards.
            Me.InputMode = inputModeKey
        End If

        ' An empty image key ends the call here, with no shape and no paste action.
        If imageKey.Length > 0 Then

            'イメージの登録状態のチェックをここに戻します.
            If Me._root.ImageManager.Contains(imageKey) = False Then
                MessageBox.Show(imageKey & vbNewLine & _
                                "not registerd",
                                Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                ' An unregistered image shows its key and stops, leaving any input-mode change
                ' above in effect.
                Exit Sub
            End If

            Dim im As System.Drawing.Image = Me._root.ImageManager.GetImage(imageKey)
            ' The shapes are built in a collection with no page and are copied into a page-bound
            ' collection before pasting.
            Dim shapeCollection As New SdoShapeCollection(Nothing)
            Dim sdoShape As SdoShape = Nothing

            '室外機セットはFixedOutdoorUnitをセットして一度に25台挿入するモードに変更する
            '複数機挿入の場合

            Dim inserted As Boolean = False
            If objectType = ObjectTypeKeys.室外機 AndAlso TypeOf baseObject Is FixedOutdoorUnit Then

                Dim outdoorUnit As FixedOutdoorUnit = CType(baseObject, FixedOutdoorUnit)

                ' A set outdoor unit places one shape per member, 200 apart. With TopRowUnitCount
                ' 3 and five members, the shapes land at (0,0), (200,0), (400,0), then (0,-200)
                ' and (200,-200); the row breaks only once, at member TopRowUnitCount.
                If outdoorUnit.Division.SetFlg Then


                    Dim tolX As Double = 0
                    Dim tolY As Double = 0
                    Dim idx2 As Integer
                    Dim su2 As Integer = outdoorUnit.SetOutdoorUnits.Count
                    For idx2 = 1 To su2

                        ' SetOutdoorUnits is read by index from 1 to Count.
                        Dim ou As FixedOutdoorUnit = CType(outdoorUnit.SetOutdoorUnits.Item(idx2), FixedOutdoorUnit)

                        sdoShape = Me.SpgAddSdoImageShape(shapeCollection, _
                                                  New SdoPoint(tolX, tolY), ou.ImageKey, _
                                                  objectType, ReservedLayerKeys.Unit)

                        ' Each member shape carries the member as its item and the whole set unit
                        ' as SubItem.
                        Dim tag As ShapeTagItem = New ShapeTagItem(objectType, ou)
                        tag.SubItem = baseObject
                        sdoShape.Tag = tag

                        If outdoorUnit.TopRowUnitCount > 0 AndAlso idx2 = outdoorUnit.TopRowUnitCount Then
                            tolX = 0
                            tolY = tolY - 200
                        Else
                            tolX = tolX + 200
                        End If
                    Next

                    ' Marking the set as inserted skips the single-shape path; the whole group is
                    ' then pasted without rotation or flip.
                    inserted = True

                    '複数機Setは180°回転、水平、垂直反転は許容しない。
                    allowRotation = False
                    allowFlip = False
                End If


            End If

            If inserted = False Then
                ' A single shape sits at the origin on the chosen layer, and its tag also records
                ' the image key used.
                sdoShape = Me.SpgAddSdoImageShape(shapeCollection, _
                                                  New SdoPoint(0, 0), imageKey, _
                                                  objectType, layerKey)

                Dim tag As PpgGlobalModule.ShapeTagItem = New PpgGlobalModule.ShapeTagItem(objectType, baseObject)
                tag.ImageKey = imageKey
                sdoShape.Tag = tag


                '20140716-1
                If objectType = ObjectTypeKeys.室内機 Then
                    Dim inDiv As FixedIndoorUnitDivision = Nothing
                    If TypeOf baseObject Is FixedIndoorUnit Then
                        inDiv = CType(baseObject, FixedIndoorUnit).Division
                    ElseIf TypeOf baseObject Is FixedIndoorUnitDivision Then
                        inDiv = CType(baseObject, FixedIndoorUnitDivision)
                    End If
                    If inDiv IsNot Nothing Then
                        If inDiv.TwinOutdoorUnit Then
                            Dim yohaku As Double = 10
                            If Me._activeSystem.DrawingMode = DrawingModeKeys.平面図 Then yohaku = 300
                            ' For a twin outdoor unit division, the shape's function points are
                            ' replaced by two connect points left and right of the pin, 10 apart
                            ' each way, or 300 in 平面図 mode.
                            sdoShape.FunctionPoints.Clear()
                            sdoShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, sdoShape.Pin.X - yohaku, sdoShape.Pin.Y, 0, False, False, "")
                            sdoShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, sdoShape.Pin.X + yohaku, sdoShape.Pin.Y, 0, False, False, "")
                        End If
                    End If

                End If
                ' An ice storage unit is tubed at two side points, 0 and 1 (EcoIceAutoTubing, the connection refresh).
                If objectType = ObjectTypeKeys.氷蓄熱ユニット Then
                    ' Unlike the twin case, these points are appended to whatever function points
                    ' the shape already has.
                    sdoShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, sdoShape.Pin.X - 20, sdoShape.Pin.Y, 0, False, False, "")
                    sdoShape.FunctionPoints.Add(SdoFunctionPointTypes.ConnectPoint, sdoShape.Pin.X + 20, sdoShape.Pin.Y, 0, False, False, "")
                End If

            End If

            'コレクションから複写先のコレクションを作成.API的にはちと不運
            If shapeCollection.Count > 0 Then

                ' Every built shape is copied into a collection bound to the active page, and the
                ' active layer is set to layerKey before the paste starts. The first shape's pin
                ' is the anchor, which for a set is the first member at (0,0).
                Dim pasteShapeCollection As New SdoShapeCollection(Me._sdoActivePage)
                For Each sdoSShape As SdoShape In shapeCollection
                    pasteShapeCollection.Add(sdoSShape)
                Next

                '20100092
                Me._sdoActivePage.ActiveLayerKey = layerKey
                'KEEP 20090630 オブジェクトが結びつかない
                Me._sdoActivePage.SetPasteAction(pasteShapeCollection, shapeCollection.Item(0).Pin, _
                                   allowRotation, allowFlip, maxWidth, maxHeight)

            End If

        End If

    End Sub

#End Region

End Class
