' Copies a whole tubing system from a source system into this one: its settings, its floors and
' drawing helpers, every equipment collection and its comments. Scalar settings are always copied
' first. When convertTubingFlg is False, the rest rebuilds the floors and then each collection in
' a fixed order, with comments last. In a full copy, each collection is cleared and refilled by
' key, and dicComment records which new object should own each source comment; that link is
' applied only when the comments themselves are copied. In attribute-only mode, existing items are
' looked up by the source keys and updated in place. ErrorCheck checks either one system or all
' systems in the owning collection, depending on a shared flag that it then clears.
#Region "Imports"

Imports Lorvolin.BaseCollections
Imports SDO = Belnedex.DrawingObjects

#End Region

Namespace DocumentObjects
Partial Public Class TubingSystem
    Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

#Region "複製"

#Region "インポート"
    ''' <summary>
    ''' インポート処理
    ''' </summary>
    ''' <param name="originalItem">インポート元配管系統</param>
    ''' <param name="attributeOnly">属性値のみフラグ</param>
    ''' <param name="shapeImport">図面ごとインポートフラグ</param>
    ''' <param name="connectFloorFlg">機器を階に接続するフラグ</param>
    ''' <param name="convertTubingFlg">配管変換フラグ</param>
    Public Overloads Sub Import(ByVal originalItem As TubingSystem, ByVal attributeOnly As Boolean, ByVal shapeImport As Boolean, Optional ByVal connectFloorFlg As Boolean = True, Optional ByVal convertTubingFlg As Boolean = False)
        ''KeysBase
        Call MyBase.Import(originalItem)
        ''インポート順を設定
        _order = originalItem.Order
        ''高さを設定
        _elevation = originalItem.Elevation
        ''計測係数を設定
        _measureCoefficient = originalItem.MeasureCoefficient
        ' When convertTubingFlg is True, the drawing mode and the connection, drawing and
        ' error-check helpers stay as they are, and the later floor, collection and comment
        ' copying is skipped too, so only the plain settings reach this system.
        If (convertTubingFlg = False) Then
            ''図面モード
            Me.DrawingMode = originalItem.DrawingMode
            ' Floor-plan mode gets the _Drawing variants of the three helpers and every other mode
            ' gets the _Schematic variants, each built for this system by the root's
            ' ObjectCreator, so the helpers always match the drawing mode just copied.
            If (_drawingMode = DrawingModeKeys.平面図) Then
                ''接続処理クラス
                _connection = Me._root.ObjectCreator.CreateTubingSystemConnection_Drawing(Me)
                ''図面処理クラス
                _drawing = Me._root.ObjectCreator.CreateTubingSystemDrawing_Drawing(Me)
                ''エラーチェッククラス
                _errorCheck = Me._root.ObjectCreator.CreateTubingSystemErrorCheck_Drawing(Me)
            Else
                ''接続処理クラス
                _connection = Me._root.ObjectCreator.CreateTubingSystemConnection_Schematic(Me)
                ''図面処理クラス
                _drawing = Me._root.ObjectCreator.CreateTubingSystemDrawing_Schematic(Me)
                ''エラーチェッククラス
                _errorCheck = Me._root.ObjectCreator.CreateTubingSystemErrorCheck_Schematic(Me)
            End If
        End If
        ''室内寸法_幅(mm)
        _minRoomDimensionWidth = originalItem.MinRoomDimensionWidth
        ''室内寸法_奥行(mm)
        _minRoomDimensionLength = originalItem.MinRoomDimensionLength
        ''室内寸法_高さ(mm)
        _minRoomDimensionHeight = originalItem.MinRoomDimensionHeight


        ' The bottom-floor room dimensions are copied only in domestic application mode; in any
        ' other mode these three fields keep whatever values this system already had.
        If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
            ''追加リクエスト対応
            ''境界設定:室内寸法_幅[mm](最下階)
            _minBottomFloorRoomDimensionWidth = originalItem.MinBottomFloorRoomDimensionWidth
            ''境界設定:室内寸法_奥行[mm](最下階)
            _minBottomFloorRoomDimensionLength = originalItem.MinBottomFloorRoomDimensionLength
            ''境界設定:室内寸法_高さ[mm](最下階)
            _minBottomFloorRoomDimensionHeight = originalItem.MinBottomFloorRoomDimensionHeight
            ''追加リクエスト対応
        End If

        ''不凍液
        _antiFreezeSolution = originalItem.AntiFreezeSolution
        ''水量
        _waterFlow = originalItem.WaterFlow
        ''外気条件
        _temperature = New Temperature(originalItem.Temperature.DB.Summer, originalItem.Temperature.DB.Winter, originalItem.Temperature.WB.Summer, originalItem.Temperature.WB.Winter, originalItem.Temperature.RH.Summer, originalItem.Temperature.RH.Winter)
        ''冷却塔条件(℃)
        _waterTemp = New TemperaturePair(originalItem.WaterTemp.Summer, originalItem.WaterTemp.Winter)
        ''新配分枝データ使用するフラグ
        _useNewBranchFlag = originalItem.UseNewBranchFlag
        ''配分派生分岐　使用フラグ
        _useBranchType = originalItem.UseBranchType
        ''負荷システムフラグ（0：なし、1:あり）
        _loadSystemFlag = originalItem.LoadSystemFlag
        ' This full block runs only for a normal import: it refreshes the draw area for this
        ' system's page, copies the canvas block count and outdoor unit set count, and then
        ' rebuilds the floors and all owned collections.
        If (convertTubingFlg = False) Then
            ''3D作図キャンバスブロック数
            _canvasBlockCount = originalItem.CanvasBlockCount
            ''シート設定（リサイズ完了）
            _root.MainWindow.SdoWrapper.RefreshDrawArea(_sdoPage)
            ''室外機組数
            _setOutdoorUnit = originalItem.SetOutdoorUnit


            MainTubesClear()
            ' dicComment maps each source Comment to the new object that should own its copy,
            ' compared by reference. It is filled only by full-copy loops and read only in the
            ' comment pass, so comments must stay the last collection copied.
            Dim dicComment As New Dictionary(Of Comment, Object)
            ' This reads this system's mode, which was just set from the source, so floors are
            ' rebuilt only for floor-plan systems.
            If (Me.DrawingMode = DrawingModeKeys.平面図) Then
                ''フロアリスト
                FloorList.Clear()

                ' Each source floor becomes a new Floor with the same key; its starting-point,
                ' function-point and line-tip connection key tables are copied before its shape
                ' collection is cleared, then it is added and its print range imported against the
                ' new floor.
                For Each orgFloor In originalItem.FloorList.Values
                    Dim newFloor As New Floor(_root, orgFloor.Key)
                    newFloor.Import(orgFloor)
                    newFloor.Page.Shapes.StartingPointShapeKeys.Import(orgFloor.Page.Shapes.StartingPointShapeKeys)
                    newFloor.Page.Shapes.FunctionPointShapeKeys.Import(orgFloor.Page.Shapes.FunctionPointShapeKeys)
                    newFloor.Page.Shapes.LineTipConnectionInfoShapeKeys.Import(orgFloor.Page.Shapes.LineTipConnectionInfoShapeKeys)
                    ''2014.07.16 インポート時にシェイプをクリア
                    ''同じシェイプキーで同じシェイプが存在するので
                    newFloor.Page.Shapes.Clear()
                    ''2014.07.16 インポート時にシェイプをクリア

                    Me.FloorList.Add(orgFloor.Key, newFloor)

                    ''印刷範囲
                    newFloor.PrintRange.Import(orgFloor.PrintRange, newFloor)
                Next

                ''フロアタブを再作成
                RefreshFloorTabPages()

                ''背景イメージを設定する
                RefreshBackGroundImage()
            End If

            ''室外機_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each origidu In originalItem.OutdoorUnits
                    ' Attribute-only mode indexes the existing collection by each source key, so
                    ' every source key must already exist in this system; items that exist only
                    ' here are left untouched and nothing is added or removed.
                    _outdoorUnits(origidu.Key).Import(origidu, shapeImport)
                Next
            Else
                ''すべてコピー
                _outdoorUnits.Clear()
                ' In a full copy, each outdoor unit is recreated under its source key, and every
                ' source comment is scanned for one owned by that source unit so the copy can
                ' later be reattached to the new unit; the work grows as units times comments.
                For Each origidu In originalItem.OutdoorUnits
                    Dim newIdu = _outdoorUnits.Add(origidu.Key)
                    newIdu.Import(origidu, shapeImport)
                    For Each orgComment As Comment In originalItem.Comments
                        If orgComment.OwnerObject Is origidu Then
                            dicComment.Add(orgComment, newIdu)
                        End If
                    Next
                Next
            End If

            ''室内機_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each origidu In originalItem.IndoorUnits
                    _indoorUnits(origidu.Key).Import(origidu, shapeImport)
                Next
            Else
                ''すべてコピー
                _indoorUnits.Clear()
                ' Indoor units follow the same pattern as outdoor units, and the loop names are
                ' reused as they stand; comments owned by each source unit are recorded against
                ' its new copy.
                For Each origidu In originalItem.IndoorUnits
                    Dim newIdu = _indoorUnits.Add(origidu.Key)
                    newIdu.Import(origidu, shapeImport)
                    For Each orgComment As Comment In originalItem.Comments
                        If orgComment.OwnerObject Is origidu Then
                            dicComment.Add(orgComment, newIdu)
                        End If
                    Next
                Next
            End If

            ''蓄熱ユニット_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each iceUnit In originalItem.IceThermalStorageUnits
                    _iceThermalStorageUnits(iceUnit.Key).Import(iceUnit, shapeImport)
                Next
            Else
                ''すべてコピー
                _iceThermalStorageUnits.Clear()
                ' No comment ownership is recorded for ice thermal storage units, so the comment
                ' pass does not assign an owner to comments attached to them.
                For Each iceUnit In originalItem.IceThermalStorageUnits
                    Dim newIdu = _iceThermalStorageUnits.Add(iceUnit.Key)
                    newIdu.Import(iceUnit, shapeImport)
                Next
            End If

            ''管_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each t In originalItem.Tubes
                    _tubes(t.Key).Import(t, shapeImport)
                Next
            Else
                ''すべてコピー
                _tubes.Clear()
                For Each t In originalItem.Tubes
                    Dim newTube = _tubes.Add(t.Key)
                    ' Each tube is recreated under its source key, and in renewal operation mode
                    ' it also takes over the existing-pipe data from the source tube.
                    newTube.Import(t, shapeImport)
                    ''リニューアル時は既設配管情報を引き継ぐ
                    If Me.OperationMode = OperationModeKeys.リニューアル Then
                        ' Gas and liquid existing-pipe values are always carried over in renewal
                        ' mode; the discharge value only in domestic mode when the source outdoor
                        ' unit division is three-way.
                        newTube.RenewalGazPipe = t.RenewalGazPipe
                        newTube.RenewalLiquidPipe = t.RenewalLiquidPipe
                        If _root.ApplicationMode = Root.ApplicationModeKeys.国内 AndAlso originalItem.OutdoorUnitDivision.Is3way Then
                            newTube.RenewalDischargePipe = t.RenewalDischargePipe
                        End If
                    End If
                    ' Every source comment is checked against this tube. In renewal mode, a
                    ' comment whose shape Tag is the same object as the tube's gas-size,
                    ' liquid-size or, in domestic mode only, discharge text is not mapped to the
                    ' new tube. Each comment's Shape must cast to a non-null SdoShape here, or the
                    ' Tag access fails.
                    For Each c In originalItem.Comments
                        If Me.OperationMode = OperationModeKeys.リニューアル Then
                            Select Case _root.ApplicationMode
                                Case Root.ApplicationModeKeys.国内
                                    If CType(c.Shape, SDO.SdoShape).Tag Is t.GazSizeText Then
                                        ' Continue For applies to the innermost loop, the one over
                                        ' comments, so only this comment is skipped for this tube
                                        ' and the loop moves on to the next comment.
                                        Continue For
                                    ElseIf CType(c.Shape, SDO.SdoShape).Tag Is t.LiquidSizeText Then
                                        Continue For
                                    ElseIf CType(c.Shape, SDO.SdoShape).Tag Is t.DischargeText Then
                                        Continue For
                                    End If
                                ' Overseas mode has no discharge check, and any other application
                                ' mode skips no comment at all.
                                Case Root.ApplicationModeKeys.海外版
                                    If CType(c.Shape, SDO.SdoShape).Tag Is t.GazSizeText Then
                                        Continue For
                                    ElseIf CType(c.Shape, SDO.SdoShape).Tag Is t.LiquidSizeText Then
                                        Continue For
                                    End If
                            End Select
                        End If
                        ' A comment that passed the filter and belongs to this source tube is
                        ' linked to the new tube; in the comment pass the tube's SizeText is then
                        ' pointed at the copied comment.
                        If c.OwnerObject Is t Then
                            dicComment.Add(c, newTube)
                        End If
                    Next
                Next
            End If

            ''分岐_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each orgBranch In originalItem.Branches
                    _branches(orgBranch.Key).Import(orgBranch, shapeImport)
                Next
            Else
                ''すべてコピー
                _branches.Clear()
                ' Branches are rebuilt the same way, and comments owned by each source branch are
                ' recorded against the new branch.
                For Each orgBranch In originalItem.Branches
                    Dim newBranch = _branches.Add(orgBranch.Key)
                    newBranch.Import(orgBranch, shapeImport)
                    For Each c In originalItem.Comments
                        If c.OwnerObject Is orgBranch Then
                            dicComment.Add(c, newBranch)
                        End If
                    Next
                Next
            End If

            ''ヘッダージョイント_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each hj In originalItem.HeaderJoints
                    ' Header joints, solenoid valves and compound solenoid valves are copied
                    ' without any comment ownership mapping.
                    _headerJoints(hj.Key).Import(hj, shapeImport)
                Next
            Else
                ''すべてコピー
                _headerJoints.Clear()
                For Each hj In originalItem.HeaderJoints
                    Dim newhj = _headerJoints.Add(hj.Key)
                    newhj.Import(hj, shapeImport)
                Next
            End If

            ''電磁弁_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each sv In originalItem.SolenoidValves
                    _solenoidValves(sv.Key).Import(sv, shapeImport)
                Next
            Else
                ''すべてコピー
                _solenoidValves.Clear()
                For Each sv In originalItem.SolenoidValves
                    Dim newsv = _solenoidValves.Add(sv.Key)
                    newsv.Import(sv, shapeImport)
                Next
            End If

            ''複合電磁弁_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each csv In originalItem.CompoundSolenoidValves
                    _compoundSolenoidValves(csv.Key).Import(csv, shapeImport)
                Next
            Else
                ''すべてコピー
                _compoundSolenoidValves.Clear()
                For Each csv In originalItem.CompoundSolenoidValves
                    Dim newcsv = _compoundSolenoidValves.Add(csv.Key)
                    newcsv.Import(csv, shapeImport)
                Next
            End If

            ' Safety shutoff valve kits exist only in domestic mode; in other modes this
            ' collection is neither cleared nor copied.
            If (_root.ApplicationMode = Root.ApplicationModeKeys.国内) Then
                ''安全遮断弁キット コレクション
                If (attributeOnly = True) Then
                    ''属性値のみコピー
                    For Each svk In originalItem.SafetyShutoffValveKits
                        _safetyShutoffValveKits(svk.Key).Import(svk, shapeImport)
                    Next
                Else
                    ''すべてコピー
                    _safetyShutoffValveKits.Clear()
                    For Each svk In originalItem.SafetyShutoffValveKits
                        Dim newSvk = _safetyShutoffValveKits.Add(svk.Key)
                        newSvk.Import(svk, shapeImport)
                    Next
                End If
            End If

            ''追加リクエスト対応
            If (_root.HRBoxSupported = True) Then
                ''HRBox コレクション
                If (attributeOnly = True) Then
                    ''属性値のみコピー
                    For Each hr In originalItem.HRBoxes
                        ' HR boxes are handled only when the root reports HR box support;
                        ' otherwise this collection is left as it was.
                        _hrBoxes(hr.Key).Import(hr, shapeImport)
                    Next
                Else
                    ''すべてコピー
                    _hrBoxes.Clear()
                    For Each hr In originalItem.HRBoxes
                        Dim newHr = _hrBoxes.Add(hr.Key)
                        newHr.Import(hr, shapeImport)
                    Next
                End If
            End If
            ''追加リクエスト対応

            ''三角ブランチ_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each orgTripleBranch In originalItem.TripleBranches
                    ' Triple branches and reducers follow the plain copy pattern, with no comment
                    ' ownership mapping.
                    _tripleBranches(orgTripleBranch.Key).Import(orgTripleBranch, shapeImport)
                Next
            Else
                ''すべてコピー
                _tripleBranches.Clear()
                For Each orgTripleBranch In originalItem.TripleBranches
                    Dim _newtripleBranch = _tripleBranches.Add(orgTripleBranch.Key)
                    _newtripleBranch.Import(orgTripleBranch, shapeImport)
                Next
            End If

            ''リデューサー_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each orgReducer In originalItem.Reducers
                    _reducers(orgReducer.Key).Import(orgReducer, shapeImport)
                Next
            Else
                ''すべてコピー
                _reducers.Clear()
                For Each orgReducer In originalItem.Reducers
                    Dim newReducer = _reducers.Add(orgReducer.Key)
                    newReducer.Import(orgReducer, shapeImport)
                Next
            End If

            ''基本は平面図にのみ存在する系統要素
            If (originalItem.DrawingMode = DrawingModeKeys.平面図) Then
                ''立上り_コレクション
                If (attributeOnly = True) Then
                    ''属性値のみコピー
                    For Each orgRiser In originalItem.Risers
                        ' Risers and up/downs are copied only for a floor-plan source. After the
                        ' risers are in place, their connection keys are resolved against this
                        ' system's own riser collection.
                        _risers(orgRiser.Key).Import(orgRiser, shapeImport)
                    Next
                Else
                    ''すべてコピー
                    _risers.Clear()
                    ' Comments owned by each source riser are recorded against its new copy, so
                    ' riser comments keep their owner after the import.
                    For Each orgRiser In originalItem.Risers
                        Dim newRiser = _risers.Add(orgRiser.Key)
                        newRiser.Import(orgRiser, shapeImport)
                        For Each c In originalItem.Comments
                            If c.OwnerObject Is orgRiser Then
                                dicComment.Add(c, newRiser)
                            End If
                        Next
                    Next
                End If
                ''立上り接続情報更新
                RefreshRiserConnections()

                ''関連上下_コレクション
                If (attributeOnly = True) Then
                    ''属性値のみコピー
                    For Each orgUpDown In originalItem.UpDowns
                        _upDowns(orgUpDown.Key).Import(orgUpDown, shapeImport)
                    Next
                Else
                    ''すべてコピー
                    _upDowns.Clear()
                    ' Up/downs also record their comment ownership, for the same reason as risers.
                    For Each orgUpDown In originalItem.UpDowns
                        Dim newUpDown = _upDowns.Add(orgUpDown.Key)
                        newUpDown.Import(orgUpDown, shapeImport)
                        For Each c In originalItem.Comments
                            If c.OwnerObject Is orgUpDown Then
                                dicComment.Add(c, newUpDown)
                            End If
                        Next
                    Next
                End If
            End If

            ''制御配線_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each orgControlWire In originalItem.ControlWires
                    ' Control wires and link systems are copied without comment ownership mapping.
                    _controlWires(orgControlWire.Key).Import(orgControlWire, shapeImport)
                Next
            Else
                ''すべてコピー
                _controlWires.Clear()
                For Each orgControlWire In originalItem.ControlWires
                    Dim newControlWire = _controlWires.Add(orgControlWire.Key)
                    newControlWire.Import(orgControlWire, shapeImport)
                Next
            End If

            ''LS変換_コレクション
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each orgLinkSystem In originalItem.LinkSystems
                    _linkSystems(orgLinkSystem.Key).Import(orgLinkSystem, shapeImport)
                Next
            Else
                ''すべてコピー
                _linkSystems.Clear()
                For Each orgLinkSystem In originalItem.LinkSystems
                    Dim newLinkSystems = _linkSystems.Add(orgLinkSystem.Key)
                    newLinkSystems.Import(orgLinkSystem, shapeImport)
                Next
            End If

            ''コントロールアダプター のコピー
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each c In originalItem._controllerAdaptors
                    ' The source's private _controllerAdaptors field can be read directly because
                    ' both objects are TubingSystem instances; comments owned by each adaptor are
                    ' recorded against the new one.
                    _controllerAdaptors(c.Key).Import(c, shapeImport)
                Next
            Else
                ''すべてコピー
                _controllerAdaptors.Clear()
                For Each c In originalItem._controllerAdaptors
                    Dim controllerAdaptor = _controllerAdaptors.Add(c.Key)
                    controllerAdaptor.Import(c, shapeImport)
                    For Each orgComment As Comment In originalItem.Comments
                        If orgComment.OwnerObject Is c Then
                            dicComment.Add(orgComment, controllerAdaptor)
                        End If
                    Next
                Next
            End If

            ' The power supply wiring type, power wires and power switches are copied only when
            ' power wiring is supported; otherwise all three keep their current state.
            If _root.PowerWiringSupported Then
                ''電源配線工事タイプ
                ''TubingSystem単位で設定できるフラグ
                Me._powerSupplyWiringTypeKey = originalItem.PowerSupplyWiringType
                ''電源配線_コレクション
                If (attributeOnly = True) Then
                    ''属性値のみコピー
                    For Each orgPowerWire In originalItem.PowerWires
                        _powerWires(orgPowerWire.Key).Import(orgPowerWire, shapeImport)
                    Next
                Else
                    ''すべてコピー
                    _powerWires.Clear()
                    For Each orgPowerWire In originalItem.PowerWires
                        Dim newPowerWire = _powerWires.Add(orgPowerWire.Key)
                        newPowerWire.Import(orgPowerWire, shapeImport)
                    Next
                End If

                ''電源SW_コレクション
                If (attributeOnly = True) Then
                    ''属性値のみコピー
                    For Each orgPowerSwitch In originalItem.PowerSwitches
                        _powerSwitches(orgPowerSwitch.Key).Import(orgPowerSwitch, shapeImport)
                    Next
                Else
                    ''すべてコピー
                    _powerSwitches.Clear()
                    For Each orgPowerSwitch In originalItem.PowerSwitches
                        Dim newPowerSwitch = _powerSwitches.Add(orgPowerSwitch.Key)
                        newPowerSwitch.Import(orgPowerSwitch, shapeImport)
                    Next
                End If
            End If

            ' nameCmt ends up as the copied comment with TS_Name status; if several comments have
            ' that status the last one wins, and it stays Nothing when there is none.
            Dim nameCmt As Comment = Nothing
            ''コメントを設定
            If (attributeOnly = True) Then
                ''属性値のみコピー
                For Each c In originalItem.Comments
                    ' Attribute-only mode updates the existing comment with the same key, so each
                    ' source comment key must already exist here.
                    _comments(c.Key).Import(c, shapeImport)
                    If c.Status = CommentStatusKeys.TS_Name Then
                        nameCmt = _comments(c.Key)
                    End If
                Next
            Else
                ''すべてコピー
                _comments.Clear()
                For Each c In originalItem.Comments
                    ' With renewal support and renewal operation mode, comments with the renewal
                    ' gas, discharge or liquid status are not copied at all, so their keys are
                    ' missing from this system's comment collection.
                    If _root.RenewalSupported AndAlso Me.OperationMode = OperationModeKeys.リニューアル AndAlso (c.Status = CommentStatusKeys.Tube_RenewalGaz OrElse c.Status = CommentStatusKeys.Tube_RenewalDischarge OrElse c.Status = CommentStatusKeys.Tube_RenewalLiquid) Then
                        ''リニューアル時ガス管と液管は除外する
                        Continue For
                    End If
                    Dim newComment = _comments.Add(c.Key)
                    newComment.Import(c, shapeImport)
                    ' An owner is set only for comments recorded by the full-copy loops. When
                    ' several comments map to the same tube, the one copied last becomes that
                    ' tube's SizeText.
                    If dicComment.ContainsKey(c) = True Then
                        newComment.OwnerObject = dicComment(c)
                        If TypeOf (dicComment(c)) Is Tube Then
                            CType(dicComment(c), Tube).SizeText = newComment
                        End If
                    End If
                    If c.Status = CommentStatusKeys.TS_Name Then
                        nameCmt = newComment
                    End If
                Next
            End If
            ' After a full copy the comments were cleared, so the copied name comment is always
            ' used. In attribute-only mode an existing name comment is never replaced, and the
            ' copied one is used only when this system has none yet.
            If attributeOnly = False Then
                Me._nameComment = nameCmt
            ElseIf _nameComment Is Nothing And nameCmt IsNot Nothing Then
                Me._nameComment = nameCmt
            End If

            ''国内版のみ
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' Cleanless piping kits are domestic-only and follow the same attribute-only or
                ' full-copy split as the other collections.
                If attributeOnly = True Then
                    ''属性値のみコピー
                    For Each c In originalItem.CleanlessPipingKits
                        Me._cleanlessPipingKits(c.Key).Import(c, shapeImport)
                    Next
                Else
                    ''すべてコピー
                    Me._cleanlessPipingKits.Clear()
                    For Each c In originalItem.CleanlessPipingKits
                        Dim newComment = Me._cleanlessPipingKits.Add(c.Key)
                        newComment.Import(c, shapeImport)
                    Next
                End If
            End If

            ' Equipment is connected to floors only after every collection has been rebuilt;
            ' callers pass False to skip this step.
            If connectFloorFlg = True Then
                ''機器を階に接続
                ConnectEquipmentsToFloors()
            End If

            If (Me.DrawingMode = DrawingModeKeys.平面図) Then
                ''フロアごとにシェイプ移動
                For Each floorItem In FloorList.Values
                    ' ZoomAll runs on each floor page after all shapes have been imported, so
                    ' every page view covers its final content.
                    floorItem.Page.ZoomAll()
                Next
            End If
        End If

    End Sub
#End Region
#End Region

#Region "エラーチェック処理"

    ''' <summary>
    ''' エラーチェックを実行する
    ''' </summary>
    Public Sub ErrorCheck(Optional range As ErrorCheckRangeKeys = ErrorCheckRangeKeys.All)

        ' When the owning collection's IsAllErrorCheckFlag is set, every tubing system in it is
        ' checked with the same range; otherwise only this one is checked.
        If OwnerCollection.IsAllErrorCheckFlag Then
            For Each ts As TubingSystem In OwnerCollection
                ts.ErrorCheckClass.StartErrorCheck(range)
            Next
        Else
            Me.ErrorCheckClass.StartErrorCheck(range)
        End If

        ' The flag is cleared after any check, so the next call checks only one system unless
        ' something sets the flag again.
        OwnerCollection.IsAllErrorCheckFlag = False

        ' ErrorListChanged is raised once, on this instance only, even when every system in the
        ' collection was checked.
        RaiseEvent ErrorListChanged()
    End Sub

#End Region

#Region "その他メソッド"

    ''' <summary>
    ''' Links each riser to the riser in this system whose key matches its ConnectedRiserKey, so the
    ''' links point at this system's objects. Keys that are not present leave ConnectedRiser
    ''' unchanged, and outside floor-plan mode nothing is done.
    ''' </summary>
    Private Sub RefreshRiserConnections()
        If Me.DrawingMode = DrawingModeKeys.平面図 Then
            For Each r As Riser In _risers
                If _risers.Contains(r.ConnectedRiserKey) Then
                    r.ConnectedRiser = _risers(r.ConnectedRiserKey)
                End If
            Next
        End If
    End Sub

#End Region
End Class
End Namespace
