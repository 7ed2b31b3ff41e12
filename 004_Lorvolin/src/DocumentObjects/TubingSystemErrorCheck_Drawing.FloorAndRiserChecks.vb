' Validates a tubing system drawing and records each problem in _tubingSystem.ErrorLists. Each
' entry pairs a list type key and a level with text, taken from _root.TextManager or a literal
' string, and, where one exists, the object at fault. Each private check walks one or more of the
' system's collections, such as floors, branches, risers, up/downs, solenoid valves and HR-BOXes.
' The checks share only the _tubingSystem and _root fields and do not call one another. The riser
' and up/down checks compare a symbol's pin with the vertexes of a polyline found on the
' RefrigerantTubing layer through _root.MainWindow.SdoWrapper, while the capacity checks query
' _tubingSystem.Connection. ErrorCheck_HRBoxConnectIndoorUnitCapacity also shows a message box,
' deletes tubes from the page and the model, and refreshes branches, connections and the
' information layer.
Option Explicit On
Imports Belnedex.Utilities
Imports Belnedex.DrawingObjects
Imports System.Linq

Namespace DocumentObjects
Partial Public Class TubingSystemErrorCheck_Drawing
    Inherits TubingSystemErrorCheck


    ''' <summary>
    ''' 系統のフロアが選択されているかチェック
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckFloorSelected()
        '系統フロア未選択

        '系統に所属するフロアがない場合はエラーとする。
        If _tubingSystem.FloorList.Count = 0 Then
            'エラー文言取得
            Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 76)
            'エラーリストに追加
            _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_系統フロア未選択, errorText, ErrorLevelKeys.Exclamation, _tubingSystem)
            Exit Sub
        End If

    End Sub


    ''' <summary>
    ''' 分岐配管の高さをチェック
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckBranchConnectedTubeHeight()
        '//分岐配管の高さ不一致
        '分岐配管の高さチェック　分岐器、ヘッダー、直管、継手、開閉弁
        '分岐器
        For Each bra As Branch In Me._tubingSystem.Branches
            ' Every branch in HeightNoMatch gets its own entry; the loop does not stop at the
            ' first one, so several entries of the same list type can be added in one run.
            If bra.HeightState = HeightStateKeys.HeightNoMatch Then
                'エラー文言取得
                Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 75)

                'エラーリストに追加
                _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_分岐配管の高さ不一致, errorText, ErrorLevelKeys.Exclamation, bra)
            End If
        Next
        '室内機
        For Each indoor As IndoorUnit In Me._tubingSystem.IndoorUnits
            ' Indoor units use message 90 rather than the branch message 75, but they share the
            ' same list type key, so both appear under one error category.
            If indoor.HeightState = HeightStateKeys.HeightNoMatch Then
                'エラー文言取得
                Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 90)

                'エラーリストに追加
                _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_分岐配管の高さ不一致, errorText, ErrorLevelKeys.Exclamation, indoor)
            End If
        Next
        '垂直点
        For Each targetRiser As Riser In _tubingSystem.Risers
            ' Risers in state RiserStateKeys.中間階 are skipped entirely; any other riser in
            ' HeightNoMatch is reported with the same text as an indoor unit.
            If Not targetRiser.State = RiserStateKeys.中間階 Then
                If targetRiser.HeightState = HeightStateKeys.HeightNoMatch Then
                    Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 90)
                    _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_分岐配管の高さ不一致, errorText, ErrorLevelKeys.Exclamation, targetRiser)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' 氷蓄熱室外機と室外機のフロアが違っていないかチェック
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckIceThermalStorageUnitInstalledFloor()
        '//氷蓄熱室外機フロア違い
        '氷蓄熱室外機のフロアをすべてそろえる
        '代表値の室外機のフロアを取得する。
        Dim baseFloor As Floor = Nothing
        ' Only the first outdoor unit's floor becomes the reference, because Exit For ends the
        ' loop on the first pass. With no outdoor units, baseFloor stays Nothing, and every
        ' ice-thermal unit whose floor is set then fails the test below.
        For Each outdoor As OutdoorUnit In Me._tubingSystem.OutdoorUnits
            If baseFloor Is Nothing Then
                baseFloor = outdoor.Floor
                Exit For
            End If
        Next

        'フロアが他の室外機のフロアと異なっていればエラー
        For Each ice As IceThermalStorageUnit In Me._tubingSystem.IceThermalStorageUnits
            ' Floors are compared by reference with Is, so two distinct Floor objects are treated
            ' as different floors even if they describe the same level.
            If Not ice.Floor Is baseFloor Then
                'エラー文言取得
                Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 82)

                'エラーリストに追加
                _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_氷蓄熱室外機フロア違い, errorText, ErrorLevelKeys.Exclamation, ice)
                ' Only the first ice-thermal unit on a different floor is reported; the remaining
                ' units are not examined.
                Exit Sub
            End If
        Next
    End Sub


    ''' <summary>
    ''' 室外機の設置フロアが違っていないかチェック
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckOutdoorUnitsInstalledFloor()
        '室外機複数フロア
        '室外機のフロアをすべてそろえる
        '代表値の室外機のフロアを取得する。
        Dim baseFloor As Floor = Nothing
        ' Unlike the ice-unit check, the reference floor is taken inside the same loop. If a
        ' unit's Floor is Nothing, baseFloor stays Nothing and the next unit's floor becomes the
        ' reference. For example, floors (Nothing, F1, F2) make F1 the reference and report the
        ' third unit.
        For Each outdoor As OutdoorUnit In Me._tubingSystem.OutdoorUnits
            If baseFloor Is Nothing Then
                baseFloor = outdoor.Floor
            Else
                If Not outdoor.Floor Is baseFloor Then

                    'エラー文言取得
                    Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 81)

                    'エラーリストに追加
                    _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_室外機複数フロア, errorText, ErrorLevelKeys.Exclamation, outdoor)
                    ' There is at most one entry: the first unit whose floor differs from the
                    ' reference is reported and the check ends.
                    Exit Sub
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' 垂直点の長さが負の値の場合エラーとする
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckRiserHeight()
        '//垂直点の長さがマイナス  

        For Each targetRiser As Riser In _tubingSystem.Risers
            '上下1対の中間配管の長さを取得する
            Dim length As Double = targetRiser.GetBetweenRiserHeight()
            '上下1対の中間配管の長さが0未満ならエラーとする
            If length < 0.0# Then
                'エラー文言取得
                Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 80)

                'エラーリストに追加
                _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_垂直点の長さがマイナス, errorText, ErrorLevelKeys.Exclamation, targetRiser)
            End If
        Next

    End Sub

    ''' <summary>
    ''' 立上り立下りが配管上に配置されていることをチェック
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckUpDownConnectedTube()
        '//立上り立下りが配管上に配置されていない                    
        For Each targetUpDown As UpDown In _tubingSystem.UpDowns
            ' Looks up a polyline on the RefrigerantTubing layer of this up/down's floor page,
            ' searching at the symbol's pin. The DirectCast requires Shape to be an SdoShape.
            Dim tubeShape As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(targetUpDown.Floor.Page, DirectCast(targetUpDown.Shape, SdoShape).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
            Dim hit As Boolean = False

            If Not tubeShape Is Nothing Then
                ' Each adjacent vertex pair is one segment, so n vertexes give n-1 segments; for
                ' example, 4 vertexes give j = 0, 1, 2. With fewer than two vertexes the loop runs
                ' zero times and hit stays False.
                For j = 0 To tubeShape.Vertexes.Count - 2
                    ' The loop does not break on a match, but no later segment sets hit back to
                    ' False, so the outcome is the same as stopping at the first segment the pin
                    ' lies on.
                    If SpgPointOnLine(DirectCast(targetUpDown.Shape, SdoShape).Pin, tubeShape.Vertexes.Item(j), tubeShape.Vertexes.Item(j + 1), -1.0#) Then
                        hit = True
                    End If
                Next
            End If

            ' Reached with hit False either when no polyline was found at the pin or when the pin
            ' lies on none of its segments; both cases produce the same entry.
            If hit = False Then
                '//立上り立下りが配管上に配置されていない
                'エラー文言取得
                Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 79)

                'エラーリストに追加
                _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_立上り立下りが配管上に配置, errorText, ErrorLevelKeys.Exclamation, targetUpDown)

            End If
        Next
    End Sub


    ''' <summary>
    ''' 垂直点同士が接続されていることをチェック
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckRiserPair()

        '//垂直点の接続先なし

        For Each targetRiser As Riser In _tubingSystem.Risers
            ' Unlike the height and tube-connection checks, risers in state 中間階 are not skipped
            ' here; every riser without a ConnectedRiser gets its own entry.
            If targetRiser.ConnectedRiser Is Nothing Then
                Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 78)
                _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_垂直点の接続先なし, errorText, ErrorLevelKeys.Exclamation, targetRiser)
            End If
        Next
    End Sub

    ''' <summary>
    ''' 垂直点に配管が接続されていることをチェック
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckRiserConnectedTube()
        '垂直点に配管が接続されている
        For Each targetRiser As Riser In _tubingSystem.Risers
            ' Only risers not in state 中間階 must sit at an end of a tubing polyline; 中間階 risers
            ' skip this first part but are still counted in the second part below.
            If Not targetRiser.State = RiserStateKeys.中間階 Then

                ' Uses the same layer, shape type and pin search as CheckUpDownConnectedTube.
                Dim tubeShape As SdoShape = _root.MainWindow.SdoWrapper.SearchSdoShapeEx(targetRiser.Floor.Page, DirectCast(targetRiser.Shape, SdoShape).Pin, ReservedLayerKeys.RefrigerantTubing, SdoShapeTypes.ポリライン, Nothing)
                Dim hit As Boolean = False

                If Not tubeShape Is Nothing Then
                    ' Here the pin must equal the first or last vertex. A pin lying midway along
                    ' the polyline does not count, unlike the up/down check, which accepts any
                    ' point on a segment.
                    If tubeShape.Vertexes.Item(0).Equals(DirectCast(targetRiser.Shape, SdoShape).Pin) OrElse _
                       tubeShape.Vertexes.Item(tubeShape.Vertexes.Count - 1).Equals(DirectCast(targetRiser.Shape, SdoShape).Pin) Then
                        hit = True
                    End If
                End If

                ' Reached both when no polyline exists at the pin and when the pin is not at an
                ' end of the polyline found.
                If hit = False Then
                    '垂直点に配管が接続されている
                    'エラー文言取得
                    Dim errorText As String = _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 77)

                    'エラーリストに追加
                    _tubingSystem.ErrorLists.Add(ErrorListTypeKeys.キャプチャ_垂直点に配管が接続, errorText, ErrorLevelKeys.Exclamation, targetRiser)

                End If
            End If
        Next

        ' The second part runs for all risers whatever their state. A riser may be the first
        ' in-item or first out-item of only one tube in Tubes, and cRisers records each riser
        ' already seen. Only index 0 of each side is inspected.
        Dim cRisers As New List(Of Riser)
        For Each t As Tube In Me._tubingSystem.Tubes
            If 0 < t.InItems.Count Then
                If TypeOf (t.InItems(0)) Is Riser Then
                    Dim r As Riser = CType(t.InItems(0), Riser)
                    ' A riser met a second time means two tube ends use it; for example, tube A
                    ' ends at riser R and tube B then starts at R. Message 87 is added with R as
                    ' its target and the method returns, so at most one such entry is produced.
                    If cRisers.Contains(r) Then
                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 87), ErrorLevelKeys.Exclamation, r)
                        Return
                    Else
                        cRisers.Add(r)
                    End If
                End If
            End If
            If 0 < t.OutItems.Count Then
                If TypeOf (t.OutItems(0)) Is Riser Then
                    Dim r As Riser = CType(t.OutItems(0), Riser)
                    ' The same rule applies to out-items, so a single tube whose InItems(0) and
                    ' OutItems(0) are the same riser is also reported.
                    If cRisers.Contains(r) Then
                        Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.冷媒配管接続, _root.TextManager.GetText(TextResourceKeys.MSG_エラーチェック関連, 87), ErrorLevelKeys.Exclamation, r)
                        Return
                    Else
                        cRisers.Add(r)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' GHP]GUF、GWF（OC）の電磁弁キットを共有して分岐させる場合
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GHP_U13way_BranchedUnderSolenoid()
        Dim divisionID As Integer = Me._tubingSystem.OutdoorUnitDivisionID
        ' The whole check runs only for the two outdoor-unit division IDs listed; for any other ID
        ' the method adds nothing.
        If divisionID = 10038 OrElse divisionID = 15027 Then
            '電磁弁配下の分岐をチェックする
            '1)	電磁弁下流に接続する分岐は1段のみ
            '2)	分岐量は2か所のみ
            '3)	Headerはいかなる場合も接続できません。
            '4)	16kW(H)を超える室内機の接続はできません
            '5)	高効率機種の『GWF』と低効率機種の『∪4way』を共有する場合、特定の条件以外は『GWF』で制御を行うことが推奨されます。
            '個別運転ができませんので推奨としてグループ制御としてください。
            '6)	α4の機種を含む電磁弁キットの共有はできません。
            '7)	クリーンの機種を含む電磁弁キットの共有はできません。
            '8)	直膨コイル付外気処理ユニットの機種を含む電磁弁キットの共有はできません。
            '9)	U2 と GUF と GWF(OC)間の接続は共有不可です。
            '10) 新規シーケンス制御となる室内機を含む電磁弁キットの共有はできません。

            '    （35形以上のCS・CU,GT品を1次側（冷暖切替）,冷暖個別切り替え品，UWタイプは共有不可）

            Dim branchedUnderSolenoid As Boolean = False
            ' branchedUnderSolenoid becomes True if any valve has a branch or header below it, and
            ' it controls the shared advisory entries added after the loop.
            For Each vvKit As SolenoidValve In _tubingSystem.SolenoidValves
                Dim validTube As Tube = Nothing
                ' Only the valve's first out item is followed. TryCast leaves validTube as Nothing
                ' when that item is not a Tube, and the valve is then skipped.
                If vvKit.OutItems.Count > 0 Then
                    validTube = TryCast(vvKit.OutItems(0), Tube)
                End If

                If Not validTube Is Nothing Then
                    If validTube.OutItems.Count > 0 Then
                        '電磁弁配下
                        Dim objectType As PpgGlobalModule.ObjectTypeKeys = PpgGlobalModule.GetObjectType(validTube.OutItems(0))
                        ' A branch (分岐菅) or header as the first object below that tube marks the
                        ' valve as shared; any other object type, such as an indoor unit, leaves
                        ' the valve unchecked.
                        If PpgGlobalModule.ObjectTypeKeys.分岐菅 = objectType OrElse PpgGlobalModule.ObjectTypeKeys.ヘッダー = objectType Then
                            branchedUnderSolenoid = True

                            '電磁弁下の容量チェック
                            Dim cap As Double = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(vvKit, False, Nothing)
                            ' The test is strictly greater: a total of exactly 16.0 passes, while
                            ' 16.1 adds a Critical entry on the valve.
                            If 16.0# < cap Then
                                '電磁弁キットを共有して接続する室内機のトータル容量が、16.0kWを超えています。
                                Dim errText As String = "電磁弁キットを共有して接続する室内機のトータル容量が、16.0kWを超えています。"
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_3way_電磁弁配下の分岐, errText, ErrorLevelKeys.Critical, vvKit)
                            End If
                            Dim bottomConnectedIdus As List(Of IndoorUnit) = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnits(vvKit)

                            Dim includeCleanAlphaModels As Boolean = False
                            Dim includeDXCoilModels As Boolean = False
                            For Each idu As IndoorUnit In bottomConnectedIdus
                                ' Units without a MasterDivision are skipped, so they cannot set
                                ' either flag.
                                If idu.MasterDivision IsNot Nothing Then
                                    Select Case idu.MasterDivision.CategoryKey
                                        Case PpgGlobalModule.IndoorUnitCategoryKeys.直膨コイル付外気処理ユニット
                                            includeDXCoilModels = True
                                        ' The クリーン and クリーンPAC categories set the same flag. Both
                                        ' flags gather over all units below the valve, so each
                                        ' valve gets at most one entry per flag however many units
                                        ' match.
                                        Case PpgGlobalModule.IndoorUnitCategoryKeys.クリーン, PpgGlobalModule.IndoorUnitCategoryKeys.クリーンPAC
                                            'クリーンの機種を含む電磁弁キットの共有はできません。 
                                            includeCleanAlphaModels = True
                                    End Select
                                End If
                            Next

                            If includeCleanAlphaModels = True Then
                                'クリーンの機種を含む電磁弁キットの共有はできません。 
                                Dim errText As String = "クリーンエアコン を含む電磁弁キットの共有はできません。"
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_3way_電磁弁配下の分岐, errText, ErrorLevelKeys.Critical, vvKit)
                            End If

                            If includeDXCoilModels Then
                                '直膨コイル付外気処理ユニットを含む電磁弁キットの共有はできません。
                                Dim errText As String = "直膨コイル付外気処理ユニットを含む電磁弁キットの共有はできません。"
                                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_3way_電磁弁配下の分岐, errText, ErrorLevelKeys.Critical, vvKit)
                            End If
                        End If
                    End If
                End If
            Next

            ' The three Check-level notes are added once for the whole system, not once per valve,
            ' and have no target object. They are added even when no Critical entry was made.
            If branchedUnderSolenoid Then
                '推奨 
                Dim errText1 As String = "個別運転ができませんのでグループ制御にしてください。グループ内は冷房と暖房の混在運転ができません"
                Dim errText2 As String = "必ず室内ユニットに電磁弁キット共有を行う場合の設定をしてください"
                Dim errText3 As String = "電磁弁キットの共有により、レデューサー（現地調達）が必要にある場合があります。別途ご確認ください。"
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_3way_電磁弁配下の分岐, errText1, ErrorLevelKeys.Check, Nothing)
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_3way_電磁弁配下の分岐, errText2, ErrorLevelKeys.Check, Nothing)
                Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.GHP_3way_電磁弁配下の分岐, errText3, ErrorLevelKeys.Check, Nothing)
            End If
        End If

    End Sub

    ''' <summary>
    ''' HR-BOXから分岐してそれぞれに室内機を接続する場合のチェック
    ''' </summary>
    ''' <remarks>νの筐体よって適用ルールを変更する　Cのルールからのふるまい変更</remarks>
    Private Sub ErrorCheck_HRBoxConnectIndoorUnitCapacity()
        Dim capacityA As Boolean = False
        ' capacityA is True from here on. The length limit is therefore 5.0 m, limits are read
        ' from Master.Capacity with a kW unit, and Not capacityA passes False to every capacity
        ' query.
        capacityA = True


        Dim errText As String = ""
        '同一型式と能力の室内機であること
        'HR-BOXを分岐しない
        Dim lstListError As New List(Of Tube)
        ' The first pass looks for two-way branches fed directly from an HR-BOX whose two outlet
        ' tubes each lead straight to one indoor unit. The DirectCasts require each in and out
        ' item of such a branch to be a Tube.
        For Each bra As Branch In Me._tubingSystem.Branches
            If bra.InItems.Count = 1 AndAlso bra.OutItems.Count = 2 Then
                Dim brain As Tube = DirectCast(bra.InItems(0), Tube)
                Dim stmrLeft As Tube = DirectCast(bra.OutItems(0), Tube)
                Dim stmrRight As Tube = DirectCast(bra.OutItems(1), Tube)
                If brain.InItems.Count = 1 AndAlso TypeOf (brain.InItems(0)) Is HRBox AndAlso stmrLeft.OutItems.Count = 1 AndAlso TypeOf (stmrLeft.OutItems(0)) Is IndoorUnit AndAlso stmrRight.OutItems.Count = 1 AndAlso TypeOf (stmrRight.OutItems(0)) Is IndoorUnit Then
                    Dim idu1 As IndoorUnit = DirectCast(stmrLeft.OutItems(0), IndoorUnit)
                    Dim idu2 As IndoorUnit = DirectCast(stmrRight.OutItems(0), IndoorUnit)
                    ' A pair with a unit that has no model selected is left as is. Otherwise the
                    ' pair matches only when both model key and cooling capacity are equal, and a
                    ' mismatch in either one marks the pair.
                    If idu1.MasterDivision Is Nothing OrElse idu2.MasterDivision Is Nothing OrElse (idu1.MasterDivision.Key = idu2.MasterDivision.Key AndAlso idu1.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房) = idu2.GetCapacity(PpgGlobalModule.CoolHeatKeys.冷房)) Then
                    Else
                        ' Only the right-hand outlet tube, OutItems(1), is recorded, and each tube
                        ' only once, so the deletion below keeps the left unit connected.
                        If lstListError.Contains(stmrRight) Then
                        Else
                            lstListError.Add(stmrRight)
                        End If
                    End If
                End If
            End If
        Next
        If 0 < lstListError.Count Then
            errText = "When branched after an HR-BOX, Indoor units type and capacity shall be the same."
            ' One modal message box is shown for all mismatches before any tube is deleted; it
            ' offers only OK, so the deletion always follows.
            MessageBox.Show(errText, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            For Each t3 As Tube In lstListError

                ' Each recorded tube is first taken out of the drawing, both its line with
                ' connected objects and the shape itself, and then out of the model's Tubes. The
                ' loop walks lstListError rather than Tubes, so removing from Tubes inside the
                ' loop is allowed.
                Me._root.MainWindow.SdoWrapper.RemoveLineWithConnectedObjects(t3.Shape)
                Me._tubingSystem.SdoPage.Shapes.Remove(DirectCast(t3.Shape, SdoShape), True)

                Me._tubingSystem.Tubes.Remove(t3)
            Next
            ' The refresh calls run once, after all removals and before the second pass walks
            ' Branches again.
            _root.MainWindow.SdoWrapper.CollectPolygonShapes(Me._tubingSystem.SdoPage.Shapes, PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing, Nothing, Nothing, False)
            Me._tubingSystem.Drawing.RefreshBranch()
            Me._tubingSystem.Connection.RefreshConnections()
            Me._tubingSystem.Drawing.RefreshInformationLayer(PPGDSSdoWrapper.SdoWrapperActionModeKeys.Normal)
        End If

        ' These three flags gather over all branches; each one yields at most one entry with no
        ' target object after the loop.
        Dim existHRBoxLengthDifferenceError As Boolean = False
        Dim existHeightError As Boolean = False
        'HR-BOXを分岐する
        Dim bXHR As Boolean = False
        For Each bra As Branch In Me._tubingSystem.Branches
            If bra.InItems.Count = 1 AndAlso bra.OutItems.Count = 2 Then
                Dim tIn As Tube = DirectCast(bra.InItems(0), Tube)
                Dim strmLeft As Tube = DirectCast(bra.OutItems(0), Tube)
                Dim strmRight As Tube = DirectCast(bra.OutItems(1), Tube)
                ' Uses the same branch pattern as the first pass, now applied to the system as it
                ' stands after the deletions.
                If tIn.InItems.Count = 1 AndAlso TypeOf (tIn.InItems(0)) Is HRBox AndAlso strmLeft.OutItems.Count = 1 AndAlso TypeOf (strmLeft.OutItems(0)) Is IndoorUnit AndAlso strmRight.OutItems.Count = 1 AndAlso TypeOf (strmRight.OutItems(0)) Is IndoorUnit Then
                    Dim idu1 As IndoorUnit = DirectCast(strmLeft.OutItems(0), IndoorUnit)
                    Dim idu2 As IndoorUnit = DirectCast(strmRight.OutItems(0), IndoorUnit)

                    '・HR-BOXから室内機までの配管長さは、全てにおいて最長と最短の差が5m(案件により異なる)以内の設置です。
                    Dim dThresholdTubingLengthLimitM As Double = 16.0
                    If True = capacityA Then
                        dThresholdTubingLengthLimitM = 5.0
                    End If
                    ' The length difference is tested in both directions. With a limit of 5.0,
                    ' lengths of 12.0 and 6.5 differ by 5.5 and set the flag, while 10.0 and 5.0
                    ' differ by exactly 5.0 and pass.
                    If dThresholdTubingLengthLimitM < strmLeft.Length - strmRight.Length OrElse _
                       dThresholdTubingLengthLimitM < strmRight.Length - strmLeft.Length Then
                        existHRBoxLengthDifferenceError = True
                    End If

                    '・HR-BOXより分流後の室内機間高低差は全て10m以内です。
                    'ループを解除したので、エラーチェックもする
                    If Not idu1.Elevation = idu2.Elevation Then
                        ' Any difference in Elevation sets the flag, with no tolerance.
                        existHeightError = True
                    End If
                End If
            End If
            'Bath＿電磁弁配下の分岐(α,クラス追加）
            If bra.InItems.Count = 2 AndAlso bra.OutItems.Count = 1 Then
                ' This second pattern is a merging branch with two inlets and one outlet, an
                ' indoor unit downstream, and both inlet tubes connected to an HR-BOX.
                Dim tube1 As Tube = DirectCast(bra.InItems(0), Tube)
                Dim tube2 As Tube = DirectCast(bra.InItems(1), Tube)
                Dim tubeOut As Tube = DirectCast(bra.OutItems(0), Tube)
                If _tubingSystem.Connection.GetBottomConnectedObjectType(tubeOut, PpgGlobalModule.ObjectTypeKeys.室内機) _
                        AndAlso _tubingSystem.Connection.CheckTubeConnectObject(tube1, False) = PpgGlobalModule.ObjectTypeKeys.HRBox _
                        AndAlso _tubingSystem.Connection.CheckTubeConnectObject(tube2, False) = PpgGlobalModule.ObjectTypeKeys.HRBox Then
                    '１）	HR-Boxへ接続するVUP品の仕様 5.（3）④
                    '②	α-３/４×７（ラインナップ　：　最新のラインナップをご確認ください。最後に更新日を記載。）
                    '３）	AP約74で2方分岐 4.2の追加
                    '③	AP約74_電磁弁（圧力）逆止機能付き
                    If tube1.InItems(0).Equals(tube2.InItems(0)) Then
                        If DirectCast(tube1.InItems(0), HRBox).Master.SetFlag = True Then
                            Dim funcLoc1 As PpgGlobalModule.HRBoxFunctionPointKeys = DirectCast(tube1.InItems(0), HRBox).GetConnectPointKey(tube1)
                            Dim funcLoc2 As PpgGlobalModule.HRBoxFunctionPointKeys = DirectCast(tube2.InItems(0), HRBox).GetConnectPointKey(tube2)
                            ' Both ports must be 2 or higher and fall in the same group, 2 to 5 or
                            ' 6 to 9. Ports 3 and 4 pass, ports 3 and 7 set bXHR, and port 1 sets
                            ' it with any partner. A first port above 9 falls to Case Else and is
                            ' not flagged.
                            If funcLoc1 < 2 OrElse funcLoc2 < 2 Then
                                bXHR = True
                            Else
                                Select Case (funcLoc1)
                                    Case 2, 3, 4, 5
                                        If funcLoc2 > 5 Then
                                            bXHR = True
                                        End If
                                    Case 6, 7, 8, 9
                                        If funcLoc2 < 6 Then
                                            bXHR = True
                                        End If
                                    Case Else
                                End Select
                            End If
                        End If
                    Else
                        bXHR = True
                    End If
                End If
            End If
        Next
        If existHRBoxLengthDifferenceError Then
            errText = "The difference between maximum and minimum tubing length is over 16ft (5m) from a branch tubing HR-BOX to indoor unit."
            ' Because capacityA is True, the 5 m text always replaces the first text.
            If capacityA Then
                errText = "The difference between maximum and minimum tubing length is over 5m from a branch tubing HR-BOX to indoor unit."
            End If
            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室外接続配管_最長最短, errText, ErrorLevelKeys.Exclamation, Nothing)
        End If
        If existHeightError Then
            errText = "There is an elevation difference between indoor units after distribution from HR-BOX."
            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.室内間高低差, errText, ErrorLevelKeys.Exclamation, Nothing)
        End If
        If bXHR Then
            errText = "The tube connection is imperfect."
            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.分岐から室内機, errText, ErrorLevelKeys.Exclamation, Nothing)
        End If

        ' The third pass works per HR-BOX. Capacity messages are gathered in listErrorText,
        ' deduplicated by exact text across all boxes, and added after the loop.
        errText = ""
        Dim listErrorText As New List(Of String)
        'HR-BOXを分岐する
        For Each hbox As HRBox In Me._tubingSystem.HRBoxes
            ' With SetFlag True, capacities are summed over each distinct downstream indoor unit
            ' by Key. The capacity query is called once per unit rather than once for the box.
            If hbox.Master.SetFlag = True Then
                'HR-Boxを搭載したPUSが、後段の2台の合計能力が、規定能力内である
                Dim total As Double = 0.0R
                Dim lstKey As New List(Of Integer)
                For Each idu As IndoorUnit In Me._tubingSystem.Connection.GetBottomConnectedIndoorUnits(hbox)
                    If Not lstKey.Contains(idu.Key) Then
                        total += Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(idu, Not capacityA, Nothing)
                        lstKey.Add(idu.Key)
                    End If
                Next
                Dim dLimitValue As Double = hbox.Master.Capacity
                Dim strUnit As String = "kW."
                If capacityA = False Then
                    dLimitValue = hbox.Master.CapacityBTU
                    strUnit = "BTU/h."
                End If
                ' For example, a limit of 22.4 and a total of 25.0 give a message ending in
                ' "exceeds 22.4kW.". The format "#,###.#" groups thousands and keeps at most one
                ' decimal, so 1234.5 shows as 1,234.5.
                If dLimitValue < total Then
                    errText = "The Total Capacity of Indoorunits to be connected to the " & hbox.Master.ModelName & " exceeds " & dLimitValue.ToString("#,###.#") & strUnit
                    If Not listErrorText.Contains(errText) Then
                        listErrorText.Add(errText)
                    End If
                End If
            Else


                ' Without SetFlag, each outlet is checked on its own. lstStrBranchChk is created
                ' per box and counts how many of this box's outlet tubes feed the same merging
                ' branch.
                Dim lstStrBranchChk As New Dictionary(Of Branch, Integer)
                Dim strUnit As String = "kW."
                If capacityA = False Then
                    strUnit = "BTU/h."
                End If
                'HR-Boxを搭載したPUZ-ZA以降の前段の分岐器の後段に分岐を設けない、もしくは、その分岐の後段も室内機が接続される場合
                For i As Integer = 0 To hbox.OutItems.Count - 1
                    'HRBox下流のチェック
                    '   1. HR-BOXの下は、Siphonです。継手、Headerは接続できません。
                    '   2. HR-BOXの下段に分岐器を接続する場合は、
                    '　　 チェックボックスにチェックを入れて容量チェックする
                    '   3. HR-BOXに直接2way分岐の分岐器を接続を可能とする
                    '      (3way,4way分岐のヘッダーは接続不可)
                    If TypeOf (hbox.OutItems(i)) Is Tube Then
                        Dim outTube As Tube = DirectCast(hbox.OutItems(i), Tube)
                        If 0 < outTube.OutItems.Count Then
                            If TypeOf (outTube.OutItems(0)) Is IndoorUnit Then
                                ' An outlet that goes straight to an indoor unit is checked on the
                                ' capacity below that outlet against the box limit.
                                Dim total As Double = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(hbox.OutItems(i), Not capacityA, Nothing)
                                Dim dLimitCapacity As Double = hbox.Master.Capacity
                                If capacityA = False Then
                                    dLimitCapacity = hbox.Master.CapacityBTU
                                End If
                                If dLimitCapacity < total Then
                                    errText = "The indoor unit with the capacity exceeding " & dLimitCapacity.ToString("#,###.#") & strUnit & " in the model " & hbox.Master.ModelName & " is connected."
                                    If Not listErrorText.Contains(errText) Then
                                        listErrorText.Add(errText)
                                    End If
                                End If
                            ElseIf TypeOf (outTube.OutItems(0)) Is Branch AndAlso Me._tubingSystem.Connection.GetBottomConnectedObjectType(outTube.OutItems(0), PpgGlobalModule.ObjectTypeKeys.室内機) Then
                                Dim b3way As Branch = CType(outTube.OutItems(0), Branch)
                                ' An outlet that goes to a two-way splitter with an indoor unit
                                ' downstream is checked on the total capacity below that splitter.
                                If b3way.InItems.Count = 1 AndAlso b3way.OutItems.Count = 2 Then
                                    Dim totalCount As Double = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(b3way, Not capacityA, Nothing)
                                    Dim dLimitCapacity As Double = hbox.Master.Capacity
                                    If capacityA = False Then
                                        dLimitCapacity = hbox.Master.CapacityBTU
                                    End If
                                    If dLimitCapacity < totalCount Then
                                        errText = "The indoor unit with the capacity exceeding " & dLimitCapacity.ToString("#,###.#") & strUnit & " in the model " & hbox.Master.ModelName & " is connected."
                                        If Not listErrorText.Contains(errText) Then
                                            listErrorText.Add(errText)
                                        End If
                                    End If
                                ElseIf b3way.InItems.Count = 2 AndAlso b3way.OutItems.Count = 1 Then
                                    ' A merging branch with two inlets and one outlet is not
                                    ' checked here, only counted, because its limit depends on how
                                    ' many of this box's ports feed it.
                                    If Not lstStrBranchChk.ContainsKey(b3way) Then
                                        lstStrBranchChk.Add(b3way, 1)
                                    Else
                                        lstStrBranchChk(b3way) += 1
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                For Each targetBranch As KeyValuePair(Of Branch, Integer) In lstStrBranchChk
                    ' Only merges fed by exactly two ports of this box are checked, against twice
                    ' the box limit. For example, a limit of 7.1 and a downstream total of 15.0
                    ' exceed 14.2 and add the "(unite 2ports)" message. A merge counted once gets
                    ' no capacity check.
                    If 2 = targetBranch.Value Then
                        'V型4way分岐に接続された室内機の場合は、上記を考慮した式で判定する
                        'V型4way分岐の次段に接続され、その次段下流でさらに分岐制御(4way)されている室内機と同等に
                        'HR-BOXに接続されることとなるので以下のパターンは制限される
                        'HR-BOX下流で4way分岐制御(高低差が発生しない場合)
                        Dim total As Double = Me._tubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(targetBranch.Key, Not capacityA, Nothing)
                        Dim dLimitCapacity As Double = hbox.Master.Capacity
                        If capacityA = False Then
                            dLimitCapacity = hbox.Master.CapacityBTU
                        End If
                        If dLimitCapacity * 2.0 < total Then
                            errText = "The indoor unit with the capacity exceeding " & (dLimitCapacity * 2.0).ToString("#,###.#") & strUnit & "(unite 2ports) in the model " & hbox.Master.ModelName & " is connected."
                            If Not listErrorText.Contains(errText) Then
                                listErrorText.Add(errText)
                            End If
                        End If
                    End If
                Next
            End If
        Next

        For Each errorText1 As String In listErrorText
            ' Each distinct message becomes one Exclamation entry with no target object.
            Me._tubingSystem.ErrorLists.Add(ErrorListTypeKeys.分岐から室内機, errorText1, ErrorLevelKeys.Exclamation, Nothing)
        Next

    End Sub

End Class
End Namespace
