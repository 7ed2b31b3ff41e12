' Models one pipe run in a tubing diagram. It holds a fixed master record, a size-up index into
' that master's SizeUpKey table, valve and kit placements, renewal size symbols and the polyline
' shape that draws it. The size-up routines pick an index from rules that depend on the outdoor
' unit group, the 2Way or 3Way type, main-tube status and application mode. They normally go
' through the SizeUpIndex setter, so the drawn line width follows the chosen index. Master turns
' the index into a catalogue record, which SizeUpped and the size-text functions read. LoadXml and
' AppendXml persist the state, and Import copies it from another Tube, optionally rebuilding its
' shape on the owner's page.
Imports System.Xml
Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys

Namespace DocumentObjects

    ''' <summary>Tubeコレクションの要素であるTubeオブジェクトを表すクラス</summary>
    <Serializable()>
    Public Class Tube
        Inherits SpgDocumentCountKeyObjectItemBase(Of Tubes, Tube)

#Region " Members "
        ''' <summary>0:2way、1:3way</summary>
        Private _type As TubeTypes = TubeTypes._2Way
        ''' <summary>追加支持数（フリー入力）</summary>
        Protected _length As Double = 0
        ''' <summary>サイズアップインデックス</summary>
        Protected _sizeUpIndex As Integer = 0
        ''2012/10/17 高圧冷媒対応 追加 Start
        ''' <summary>メイン菅フラグ（True:メイン菅）</summary>
        Protected _isMainTube As Boolean = False
        ''2012/10/17 高圧冷媒対応 追加 End
        '1UP対応 140731 追加 Start----------------------------------------------------------------------------
        ''' <summary>室外ユニットへの接続</summary>
        Private _isConnectOutdoorUnit As Boolean = False
        ''' <summary>氷蓄熱ユニットへの接続</summary>
        Private _isConnectIceThermalStorageUnit As Boolean = False
        '1UP対応 140731 追加 End------------------------------------------------------------------------------

#Region "Water"
        ''' <summary>ボール弁接続するか否か</summary>
        Private _ballValveConnected As Boolean = False
        ''' <summary>ボール弁の位置インデックス</summary>
        Private _ballValvePosIndex As Integer = 0
        '20111227 RAP Add Start'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''' <summary>ボール弁マスター</summary>
        Private _ballValveMaster As FixedDataObjects.FixedBallValve = Nothing
        ''' <summary>RAP弁接続するか否か（RAP仕様）</summary>
        Private _rapValveConnected As Boolean = False
        ''' <summary>RAP弁の位置インデックス（RAP仕様）</summary>
        Private _rapValvePosIndex As Integer = 0
        ''' <summary>RAP弁マスター（RAP仕様）</summary>
        Private _rapValveMaster As FixedDataObjects.FixedRAPValve = Nothing

        '高効率水冷TYPE2 追加------------------START
        ''' <summary>EEEバルブ接続するか否か</summary>
        Private _eeeValveConnected As Boolean = False
        ''' <summary>EEEバルブの位置インデックス</summary>
        Private _eeeValvePosIndex As Integer = 0

        '高効率水冷TYPE2 追加------------------START
        ''' <summary>EEEバルブマスター</summary>
        Private _eeeValveMaster As FixedDataObjects.FixedEEEValve = Nothing
        '高効率水冷TYPE2 追加------------------END

        '大配管仕様書 配管サイズアップに伴う処置 追加----------------------START
        ''' <summary>クリーンレス配管キット本体</summary>
        Private _cleanlessPipingKitConnected As Boolean = False
        ''' <summary>クリーンレス配管キットの位置</summary>
        Private _cleanlessPipingKitPosIndex As Integer = 0
        ''' <summary>クリーンレス配管キットマスター</summary>
        Private _cleanlessPipingKitMaster As FixedDataObjects.FixedCleanlessPipingKit = Nothing
        '大配管仕様書 配管サイズアップに伴う処置 追加----------------------END

        '2015.11.30 リニューアル記号が複数ある場合の記載変更 Start
        ''' <summary>今回のリニューアルの場合、入力する記号（ガス）（未入力の場合、マスタより算出）</summary>
        Private _reNewalGazPipe As String = ""
        ''' <summary>今回のリニューアルの場合、入力する記号（液）（未入力の場合、マスタより算出）</summary>
        Private _reNewalLiquidPipe As String = ""
        Public textG As String = ""
        Public textL As String = ""
        Public gazNoMach As Boolean = False
        Public liqNoMach As Boolean = False
        '2015.11.30 リニューアル記号が複数ある場合の記載変更 End

        ''' <summary>今回のリニューアルの場合、入力する記号（吐出）（未入力の場合、マスタより算出）</summary>
        Public _reNewalDischargePipe As String = ""
        Public textD As String = ""
        Public disNoMatch As Boolean = False
        Public bkHRBoxMaster As FixedDataObjects.FixedTube = Nothing
        ''' <summary>
        ''' When set, the Length getter returns 0 whatever is stored, and RefreshLength forces the
        ''' stored length to 0 instead of measuring the shape.
        ''' </summary>
        Public IsZeroLength As Boolean = False
        ''' <summary>
        ''' When set, RefreshLength leaves the stored length alone, so a typed-in length is not
        ''' overwritten by the shape's measured length.
        ''' </summary>
        Public IsDirectInput As Boolean = False

#End Region

        '大配管仕様書 配管サイズアップに伴う処置 追加----------------------START
        '大配管用のテキスト追加に伴う変更 追加----------------------START
        ''' <summary>ガスサイズテキスト（大配管より追加）</summary>
        <NonSerialized()> Private _gazSizeText As Comment = Nothing
        ''' <summary>液サイズテキスト（大配管より追加）</summary>
        <NonSerialized()> Private _liquidSizeText As Comment = Nothing
        ''' <summary>吐出サイズテキスト（大配管より追加）</summary>
        <NonSerialized()> Private _dischargeSizeText As Comment = Nothing
        '大配管用のテキスト追加に伴う変更 追加----------------------END
        '大配管仕様書 配管サイズアップに伴う処置 追加----------------------END

#End Region '　＝＝＝＝＝＝＝＝ MEMBERS ＝＝＝＝＝＝＝＝ END

#Region " Ctor "
        ''' <summary>コンストラクタ</summary>
        Public Sub New(ByVal ownerCollection As Tubes, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
            ' The accessory list is marked NonSerialized and only this constructor creates it. The
            ' Accesories property hands out this same list instance, so callers fill it in place.
            _accesories = New ArrayList
        End Sub
#End Region '　＝＝＝＝＝＝＝＝＝＝＝ CTOR ＝＝＝＝＝＝＝＝＝＝＝ END

#Region " Private Variables "
        ''' <summary>付属品リスト</summary>
        <NonSerialized()> Private _accesories As ArrayList = Nothing
#End Region

#Region " Methods "
#Region "Water"
        ''' <summary>ボール弁接続するか否か</summary>
        Public Property BallValveConnected() As Boolean
            Get
                Return _ballValveConnected
            End Get
            Set(ByVal Value As Boolean)
                _ballValveConnected = Value
            End Set
        End Property

        ''' <summary>ボール弁の位置インデックス</summary>
        Public Property BallValvePosIndex() As Integer
            Get
                Return _ballValvePosIndex
            End Get
            Set(ByVal Value As Integer)
                ' Without a shape there is nothing to clamp against, so the value is stored as
                ' given.
                If Not _shape Is Nothing Then
                    ' Only the upper bound is limited, to the last vertex index. For example, a
                    ' shape with 4 vertices turns a value of 7 into 3. Negative values pass
                    ' through unchanged.
                    If Value > _shape.Vertexes.Count - 1 Then Value = _shape.Vertexes.Count - 1
                End If
                _ballValvePosIndex = Value
            End Set
        End Property

        '20111227 RAP Add Start'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''' <summary>ボール弁マスター</summary>
        Public Property BallValveMaster() As FixedDataObjects.FixedBallValve
            Get
                Return _ballValveMaster
            End Get
            Set(ByVal value As FixedDataObjects.FixedBallValve)
                _ballValveMaster = value
            End Set
        End Property

        ''' <summary>RAP弁接続するか否か（RAP仕様）</summary>
        Public Property RAPValveConnected() As Boolean
            Get
                Return _rapValveConnected
            End Get
            Set(ByVal value As Boolean)
                _rapValveConnected = value
            End Set
        End Property

        ''' <summary>RAP弁の位置インデックス（RAP仕様）</summary>
        Public Property RAPValvePosIndex() As Integer
            Get
                Return _rapValvePosIndex
            End Get
            Set(ByVal value As Integer)
                ' Same clamp as BallValvePosIndex: the position cannot pass the shape's last
                ' vertex, and with no shape the value is kept as given.
                If Not _shape Is Nothing Then
                    If value > _shape.Vertexes.Count - 1 Then value = _shape.Vertexes.Count - 1
                End If
                _rapValvePosIndex = value
            End Set
        End Property

        ''' <summary>RAP弁マスター（RAP仕様）</summary>
        Public Property RAPValveMaster() As FixedDataObjects.FixedRAPValve
            Get
                Return _rapValveMaster
            End Get
            Set(ByVal value As FixedDataObjects.FixedRAPValve)
                _rapValveMaster = value
            End Set
        End Property

        ''' <summary>RAPバルブ図形</summary>
        <NonSerialized()> Private _rapValveShape As SdoImageShape = Nothing
        ''' <summary>RAPバルブ図形</summary>
        Public Property RAPValveShape() As SdoImageShape
            Get
                Return _rapValveShape
            End Get
            Set(ByVal value As SdoImageShape)
                _rapValveShape = value
            End Set
        End Property
        '20111227 RAP Add End'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        '高効率水冷タイプ２　追加-----------START
        ''' <summary>EEEバルブ接続するか否か</summary>
        Public Property EEEValveConnected() As Boolean
            Get
                Return _eeeValveConnected
            End Get
            Set(ByVal value As Boolean)
                _eeeValveConnected = value
            End Set
        End Property

        ''' <summary>EEEバルブの位置インデックス</summary>
        Public Property EEEValvePosIndex() As Integer
            Get
                Return _eeeValvePosIndex
            End Get
            Set(ByVal value As Integer)
                ' Same last-vertex clamp as the other valve position indexes.
                If Not _shape Is Nothing Then
                    If value > _shape.Vertexes.Count - 1 Then value = _shape.Vertexes.Count - 1
                End If
                _eeeValvePosIndex = value
            End Set
        End Property
        '高効率水冷タイプ２　追加-----------END

        '高効率水冷TYPE2 追加------------------START
        ''' <summary>EEEバルブマスター</summary>
        Public Property EEEValveMaster() As FixedDataObjects.FixedEEEValve
            Get
                Return _eeeValveMaster
            End Get
            Set(ByVal value As FixedDataObjects.FixedEEEValve)
                _eeeValveMaster = value
            End Set
        End Property
        '高効率水冷TYPE2 追加------------------END

        '大配管仕様書　配管サイズアップに伴う処置　追加-------START
        ''' <summary>クリーンレス配管キット本体</summary>
        Public Property CleanlessPipingKitConnected() As Boolean
            Get
                Return _cleanlessPipingKitConnected
            End Get
            Set(ByVal value As Boolean)
                _cleanlessPipingKitConnected = value
            End Set
        End Property

        ''' <summary>クリーンレス配管キットの位置</summary>
        Public Property CleanlessPipingKitPosIndex() As Integer
            Get
                Return _cleanlessPipingKitPosIndex
            End Get
            Set(ByVal value As Integer)
                ' Same last-vertex clamp as the valve positions, applied to the kit position.
                If Not _shape Is Nothing Then
                    If value > _shape.Vertexes.Count - 1 Then value = _shape.Vertexes.Count - 1
                End If
                _cleanlessPipingKitPosIndex = value
            End Set
        End Property

        ''' <summary>クリーンレス配管キットマスター</summary>
        Public Property CleanlessPipingKitMaster() As FixedDataObjects.FixedCleanlessPipingKit
            Get
                Return _cleanlessPipingKitMaster
            End Get
            Set(ByVal value As FixedDataObjects.FixedCleanlessPipingKit)
                _cleanlessPipingKitMaster = value
            End Set
        End Property
        '大配管仕様書　配管サイズアップに伴う処置　追加-------END

        ''' <summary>アイテムをインポートします</summary>
        ''' <param name="item"></param>
        Public Overloads Sub Import(ByVal item As Tube)
            ' Shape import defaults to on, so this overload also creates or refreshes this tube's
            ' drawing shape.
            Me.Import(item, True)
        End Sub

        ''' <summary>アイテムをインポートします</summary>
        ''' <param name="item"></param>
        Public Overloads Sub Import(ByVal item As Tube, shapeImport As Boolean)
            ' The base import runs first. The lines below then overwrite this tube's own fields
            ' with the source's values.
            MyBase.Import(item)

            _type = item.Type
            ' item.Length goes through the getter, so a source flagged IsZeroLength gives 0 here
            ' even when its stored length is not zero.
            _length = item.Length
            ' Written straight to the field, so the SizeUpIndex setter and its line-width update
            ' do not run for this copy.
            _sizeUpIndex = item.SizeUpIndex

            _ballValveConnected = item.BallValveConnected
            _ballValvePosIndex = item.BallValvePosIndex
            _ballValveMaster = item.BallValveMaster

            _rapValveConnected = item.RAPValveConnected
            _rapValvePosIndex = item.RAPValvePosIndex
            _rapValveMaster = item.RAPValveMaster

            '大配管仕様書 配管サイズアップに伴う処置 追加 START
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' Kit data is copied only in the 国内 mode. LoadXml and AppendXml also read and
                ' write it only in that mode.
                _cleanlessPipingKitConnected = item.CleanlessPipingKitConnected
                _cleanlessPipingKitPosIndex = item.CleanlessPipingKitPosIndex
                _cleanlessPipingKitMaster = item.CleanlessPipingKitMaster
            End If
            '大配管仕様書 配管サイズアップに伴う処置 追加 END

            _master = item.Master
            ' Master itself is computed from _baseMaster and the index. _master is the value
            ' AppendXml saves as MasterKey, so both are copied.
            _baseMaster = item.BaseMaster

            ' Both connection lists are cleared and refilled with the same objects the source
            ' holds. This tube ends up linked to the source's neighbours, not to copies of them.
            _inItems.Clear()
            For Each bItem In item.InItems
                _inItems.Add(bItem)
            Next
            _outItems.Clear()
            For Each bItem In item.OutItems
                _outItems.Add(bItem)
            Next

            ' The renewal symbols are copied as typed. GetRenewalTubingSizeMergedText joins them
            ' without consulting any master.
            _reNewalGazPipe = item.RenewalGazPipe
            _reNewalLiquidPipe = item.RenewalLiquidPipe

            _reNewalDischargePipe = item.RenewalDischargePipe

            ' Copying the manual index after the automatic one keeps the source's manual choice,
            ' which the automatic size-up routines would otherwise clear.
            _manualSizeUpIndex = item.ManualSizeUpIndex

            ' The zero-length flag travels with the copy, so the Length getter here masks the
            ' stored value in the same way as on the source.
            Me.IsZeroLength = item.IsZeroLength
            Me.IsDirectInput = item.IsDirectInput

            '1UP対応 140731 追加 Start----------------------------------------------
            _isConnectOutdoorUnit = item.IsConnectOutdoorUnit
            '1UP対応 140731 追加 End----------------------------------------------

            '2011/12/13 clone時にcompulsionSizeUpをコピーするように変更
            _isCompulsionSizeUp = item.IsCompulsionSizeUp
            ' Both forced size-up flags are copied. The SizeUpIndex setter reads
            ' IsCompulsionSizeUp to choose the line width.
            _isCompulsionSizeUp2 = item.IsCompulsionSizeUp2

            If shapeImport = True Then
                ' A new shape is made only when this tube has none yet. An existing shape is
                ' reused and overwritten by the import below.
                If _shape Is Nothing Then
                    ' The new shape's kind follows the source: a right-angle polyline for 直角ポリライン,
                    ' a plain polyline otherwise, both on the tubing system's SdoPage.
                    If item.Shape.ShapeType = SdoShapeTypes.直角ポリライン Then
                        _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddRightAnglePolylineShape(-1)
                    Else
                        _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.AddPolyline(-1)
                    End If
                End If
                ' Import copies the source shape's data, and Refresh makes the page show it.
                _shape.Import(item.Shape)
                _shape.Refresh()
                ' Tag points the shape back at this Tube rather than at the source item, whose
                ' values were just copied in.
                _shape.Tag = Me
            End If

            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' Like its XML handling, the Delta flag is copied only in 国内 mode. The L and
                ' Main50 flags below are copied in every mode.
                SizeUpedByDelta = item.SizeUpedByDelta
            End If
            SizeUpedByDeltaL = item.SizeUpedByDeltaL
            SizeUpedByMain50 = item.SizeUpedByMain50

            Me.IsDirectInput = item.IsDirectInput

            '★1-051:配管床面適用範囲修正
            _floor = item.Floor
        End Sub

#Region "SizeUp"
        ''' <summary>サイズアップインデックスを自動的に変更</summary>
        Public Overridable Sub ChangeSizeUpIndex(Optional ByVal maxUpFlg As Boolean = True, Optional ByVal onlyLiquidPipe As Boolean = False)
            ' Without a base master there is no SizeUpKey table to search, so the index and the
            ' manual index are both left as they are.
            If _baseMaster Is Nothing Then Exit Sub
            ' The manual size-up choice is cleared because the index chosen below replaces it.
            Me.ManualSizeUpIndex = 0

            Dim targetSizeUpList As New SortedList(Of Integer, Integer)
            ' Only the keys of this list matter: they are the indexes the search may accept. Key 0
            ' is entered but never matched, because the search raises the counter before each
            ' test.
            targetSizeUpList.Add(0, 0)
            ' The outdoor unit group decides which indexes are allowed. The PAC 3Way groups allow
            ' 3 and 4, the listed 2Way groups allow 1 and 2, and other groups follow the GHP and
            ' fallback rules below.
            Select Case _ownerCollection.TubingSystem.OutdoorUnitDivision.GroupKey
                Case OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ, OutdoorUnitGroupKeys.PAC_BN1形W3WAY,
                     OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル
                    '3Way
                    If maxUpFlg = True Then
                        ' With maxUpFlg only 4 is allowed. Otherwise 3 is allowed too, so a search
                        ' starting at 0 tries 3 before 4.
                        targetSizeUpList.Add(4, 4)
                    Else
                        targetSizeUpList.Add(3, 3)
                        targetSizeUpList.Add(4, 4)
                    End If
                Case OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱, OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ,
                     OutdoorUnitGroupKeys.PAC_BN形スーパーWマルチ, OutdoorUnitGroupKeys.PAC_BS形スーパーWマルチ高効率,
                     OutdoorUnitGroupKeys.PAC_E形グリーンマルチ, OutdoorUnitGroupKeys.PAC_E形グリーンマルチ_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UX4_2WAY, OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ,
                     OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UX5_2WAY,
                     OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXPR5_2WAY, OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                     OutdoorUnitGroupKeys.PAC_ULR5_2WAY, OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                     OutdoorUnitGroupKeys.PAC_UX4_設備用, OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                    '2Way
                    If maxUpFlg = True Then
                        ' With maxUpFlg only 2 is allowed. Otherwise 1 is allowed as well, so
                        ' repeated calls without the flag can step from 1 to 2.
                        targetSizeUpList.Add(2, 2)
                    Else
                        targetSizeUpList.Add(1, 1)
                        targetSizeUpList.Add(2, 2)
                    End If
                Case Else
                    ' GHP systems get rules that also depend on the tube's position in the system.
                    ' Every non-GHP system in the Case Else branch allows only index 1.
                    If _ownerCollection.TubingSystem.OutdoorUnitDivision.Type = EnergyTypes.GHP Then
                        If _ownerCollection.TubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッドシステム OrElse
                           _ownerCollection.TubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_EP_ハイブリッド_リニューアル Then
                            ' With no outdoor unit set, no index is added, so only the unreachable
                            ' 0 is in the list and the search ends by resetting the index to 0.
                            If Not _ownerCollection.TubingSystem.SetOutdoorUnit Is Nothing Then
                                ' The selected outdoor unit's UnitSize picks the rule set: one
                                ' value gets the position-based rules below, and every other size
                                ' allows only 2.
                                Dim oName As Integer = _ownerCollection.TubingSystem.SetOutdoorUnit.UnitSize
                                Select Case oName
                                    Case 1120
                                        ' In this unit size the main tube is allowed index 5.
                                        If IsMainTube = True Then
                                            targetSizeUpList.Add(5, 5)
                                        Else
                                            ' A branch tube missing a neighbour on either side
                                            ' allows only 2.
                                            If Me.OutItems.Count = 0 OrElse Me.InItems.Count = 0 Then
                                                targetSizeUpList.Add(2, 2)
                                            Else
                                                ' Index 5 or 6 needs a 分岐菅 on both ends and a
                                                ' connected indoor capacity below this tube above
                                                ' 101. Every other shape of connection allows 2.
                                                If GetObjectType(Me.OutItems(0)) = ObjectTypeKeys.分岐菅 Then
                                                    If GetObjectType(Me.InItems(0)) = ObjectTypeKeys.分岐菅 Then
                                                        If _ownerCollection.TubingSystem.Connection.GetBottomConnectedIndoorUnitsCapacity(Me, False, Nothing) > 101 Then
                                                            ' A tube sharing the main tube's base master gets 5,
                                                            ' the same step as the main tube; any other base
                                                            ' master gets 6.
                                                            If _ownerCollection.TubingSystem.MainTube.BaseMaster.Equals(Me.BaseMaster) Then
                                                                targetSizeUpList.Add(5, 5)
                                                            Else
                                                                targetSizeUpList.Add(6, 6)
                                                            End If
                                                        Else
                                                            targetSizeUpList.Add(2, 2)
                                                        End If
                                                    Else
                                                        targetSizeUpList.Add(2, 2)
                                                    End If
                                                Else
                                                    targetSizeUpList.Add(2, 2)
                                                End If
                                            End If
                                        End If
                                    Case Else
                                        targetSizeUpList.Add(2, 2)
                                End Select
                            End If
                        Else
                            ' Outside the hybrid groups, a main tube or a tube sharing the main
                            ' tube's base master gets 5, and every other tube gets 6.
                            If Me.IsMainTube = True Then
                                targetSizeUpList.Add(5, 5)
                            Else
                                ' The null check keeps a system without a main tube on the 6
                                ' branch instead of reading a missing master.
                                If _ownerCollection.TubingSystem.MainTube IsNot Nothing AndAlso
                                   _ownerCollection.TubingSystem.MainTube.BaseMaster.Equals(Me.BaseMaster) Then
                                    targetSizeUpList.Add(5, 5)
                                Else
                                    targetSizeUpList.Add(6, 6)
                                End If
                            End If
                        End If
                    Else
                        'Scroll,sineplex,一般EcoG,多E_Eco適用
                        targetSizeUpList.Add(1, 1)
                    End If
            End Select

            If maxUpFlg = True Then
                ' With maxUpFlg the search restarts from 0 and takes the lowest allowed index with
                ' a key. Without it, the search continues above the current index.
                _sizeUpIndex = 0
            End If

            ' Trace with a 2Way group, maxUpFlg off, current index 0, SizeUpKey(1) = 0 and
            ' SizeUpKey(2) > 0. The counter at 1 is allowed but has no key, and at 2 it matches,
            ' so the index becomes 2. Called again from 2, nothing above matches and the index
            ' falls back to 0.
            Do
                _sizeUpIndex += 1
                ' A positive SizeUpKey means the base master has a target record for that step. An
                ' allowed index without one is skipped.
                If targetSizeUpList.ContainsKey(_sizeUpIndex) _
                 AndAlso _baseMaster.SizeUpKey(_sizeUpIndex) > 0 Then
                    ' The match goes through the property setter so the drawn line width switches
                    ' to the size-up width.
                    Me.SizeUpIndex = _sizeUpIndex
                    Exit Sub
                End If
            Loop Until _sizeUpIndex > _ownerCollection.Root.RootRunArgs.MaxSizeUpIndex
            ' No allowed index had a key before the counter passed MaxSizeUpIndex, so the tube
            ' returns to its base size.
            _sizeUpIndex = 0

            ' Setting through the property also restores the normal line width after the search
            ' left a high value in the field.
            Me.SizeUpIndex = _sizeUpIndex
        End Sub

        ''' <summary>HRBoxと接続している配管のサイズアップを行ないます。</summary>
        Public Sub SizeUpByHRBoxConnectTube()
            ' Without a base master there is no key table, so nothing changes, including the
            ' manual index.
            If _baseMaster Is Nothing Then Exit Sub
            Me.ManualSizeUpIndex = 0

            ' The configured HRBox index wins whenever the base master has a key there. It is
            ' applied through the setter so the line width follows.
            If _baseMaster.SizeUpKey(_ownerCollection.Root.RootRunArgs.HRBoxSizeUpIndex) > 0 Then
                Me.SizeUpIndex = _ownerCollection.Root.RootRunArgs.HRBoxSizeUpIndex
                Exit Sub
            End If

            ' Fallback candidates by type: 2Way tubes use 0, 1 and 2, and 3Way tubes use 0, 3 and
            ' 4.
            Dim targetSizeUpList As New List(Of Integer)
            targetSizeUpList.Add(0)
            If Me.Type = TubeTypes._2Way Then
                targetSizeUpList.Add(1)
                targetSizeUpList.Add(2)
            Else
                targetSizeUpList.Add(3)
                targetSizeUpList.Add(4)
            End If
            ' Reversing puts the highest step first. For a 2Way tube the order becomes 2, 1, 0, so
            ' the largest available size-up is taken.
            targetSizeUpList.Reverse()

            ' The index is reset first, so a base master with no positive key among the candidates
            ' leaves the tube at 0.
            _sizeUpIndex = 0
            For Each upIndex As Integer In targetSizeUpList
                If _baseMaster.SizeUpKey(upIndex) > 0 Then
                    ' This writes the field directly, so unlike the HRBox path above, the shape's
                    ' line width is not updated here.
                    _sizeUpIndex = upIndex
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>サイズアップ発生した事のフラグ</summary>
        Private _SizeUpedByDelta As Boolean
        ''' <summary>サイズアップ発生した事のフラグ</summary>
        Public Property SizeUpedByDelta As Boolean
            Get
                ' Raised by SizeUpByDeltaLOver40m in 国内 mode. Import, LoadXml and AppendXml also
                ' handle it only in that mode.
                Return _SizeUpedByDelta
            End Get
            Set(ByVal value As Boolean)
                _SizeUpedByDelta = value
            End Set
        End Property

        ''' <summary>サイズアップ発生した事のフラグ[L]</summary>
        Private _SizeUpedByDeltaL As Boolean
        ''' <summary>サイズアップ発生した事のフラグ[L]</summary>
        Public Property SizeUpedByDeltaL As Boolean
            Get
                ' Copied by Import and saved in XML in every application mode, unlike
                ' SizeUpedByDelta.
                Return _SizeUpedByDeltaL
            End Get
            Set(ByVal value As Boolean)
                _SizeUpedByDeltaL = value
            End Set
        End Property

        '★200.00:メイン菅50以上対応 ADD STR------------------------------------------------------------------------------
        ''' <summary>サイズアップ発生した事のフラグ</summary>
        Private _SizeUpedByMain50 As Boolean
        ''' <summary>サイズアップ発生した事のフラグ</summary>
        Public Property SizeUpedByMain50 As Boolean
            Get
                Return _SizeUpedByMain50
            End Get
            Set(ByVal value As Boolean)
                _SizeUpedByMain50 = value
            End Set
        End Property

        Private _SizeUpedByMain50Length As Double
        Public Property SizeUpedByMain50Length As Double
            Get
                ' Saved and loaded through XML together with SizeUpedByMain50.
                Return _SizeUpedByMain50Length
            End Get
            Set(ByVal value As Double)
                _SizeUpedByMain50Length = value
            End Set
        End Property

        ''' <summary>重複リデューサー追加防止のためのプロパティー</summary>
        Private _DoubleAddReducer As Boolean
        ''' <summary>重複リデューサー追加防止のためのプロパティー</summary>
        Public Property DoubleAddReducer As Boolean
            Get
                ' Persisted in XML, so the flag survives a save and reload of the document.
                Return _DoubleAddReducer
            End Get
            Set(ByVal value As Boolean)
                _DoubleAddReducer = value
            End Set
        End Property

        Private _Main50Swap As Boolean
        Public Property Main50Swap As Boolean
            Get
                Return _Main50Swap
            End Get
            Set(ByVal value As Boolean)
                _Main50Swap = value
            End Set
        End Property
        '★200.00:メイン菅50以上対応 ADD END---------------------------------------------------------------------------------

        ''' <summary>分岐菅が40m超の場合のサイズアップ</summary>
        Public Sub SizeUpByDeltaLOver40m()
            ' Without a base master the method stops before touching the Delta flag or the manual
            ' index.
            If _baseMaster Is Nothing Then Exit Sub
            Me.ManualSizeUpIndex = 0

            ' The flag is raised before any index is chosen, so in 国内 mode it is set even when no
            ' size-up key is found.
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then SizeUpedByDelta = True

            Select Case _ownerCollection.Root.ApplicationMode
                Case Root.ApplicationModeKeys.国内
                    ' In 国内 mode the HRBox index must have a positive key, and for 2Way tubes that
                    ' key is also checked against steps 1 and 2.
                    Dim sizeup_key As Integer = _baseMaster.SizeUpKey(_ownerCollection.Root.RootRunArgs.HRBoxSizeUpIndex)
                    If sizeup_key > 0 Then
                        Dim is_ = True
                        If Type = TubeTypes._2Way Then
                            Dim temp As Integer = _baseMaster.SizeUpKey(1)
                            Dim temp_ As Integer = _baseMaster.SizeUpKey(2)
                            ' The check applies only when both step 1 and step 2 have keys. If
                            ' either key is 0, the HRBox index is accepted as is.
                            If temp > 0 AndAlso temp_ > 0 Then
                                ' Key numbers are compared directly. With an HRBox key of 30 and
                                ' step keys 25 and 32, the HRBox key is below 32, so the HRBox
                                ' index is rejected and the fallback search runs.
                                If sizeup_key < temp OrElse sizeup_key < temp_ Then
                                    is_ = False
                                End If
                            End If
                        End If
                        If is_ = True Then
                            ' The accepted HRBox index goes through the setter so the line width
                            ' updates.
                            Me.SizeUpIndex = _ownerCollection.Root.RootRunArgs.HRBoxSizeUpIndex
                            Exit Sub
                        End If
                    End If
                Case Root.ApplicationModeKeys.海外版
                    ' In 海外版 mode only the existence of a positive HRBox key is checked, with no
                    ' comparison against the 2Way steps.
                    If _baseMaster.SizeUpKey(_ownerCollection.Root.RootRunArgs.HRBoxSizeUpIndex) > 0 Then
                        Me.SizeUpIndex = _ownerCollection.Root.RootRunArgs.HRBoxSizeUpIndex
                        Exit Sub
                    End If
            End Select

            ' The same candidate lists as SizeUpByHRBoxConnectTube: 0, 1, 2 for 2Way and 0, 3, 4
            ' for 3Way.
            Dim targetSizeUpList As New List(Of Integer)
            targetSizeUpList.Add(0)
            If Me.Type = TubeTypes._2Way Then
                targetSizeUpList.Add(1)
                targetSizeUpList.Add(2)
            Else
                targetSizeUpList.Add(3)
                targetSizeUpList.Add(4)
            End If
            ' Highest step first, so the largest step with a positive key is chosen.
            targetSizeUpList.Reverse()

            ' The field is reset without the setter. If no candidate has a key, the index ends at
            ' 0 but the shape keeps whatever width it had.
            _sizeUpIndex = 0
            For Each upIndex As Integer In targetSizeUpList
                If _baseMaster.SizeUpKey(upIndex) > 0 Then
                    ' A match is applied through the setter, so the width follows here, unlike the
                    ' direct write in SizeUpByHRBoxConnectTube.
                    Me.SizeUpIndex = upIndex
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>サイズアップインデックス</summary>
        Public Property SizeUpIndex() As Integer
            Get
                Return _sizeUpIndex
            End Get
            Set(ByVal Value As Integer)
                ' Any value is stored. Master falls back to the base record when the index has no
                ' catalogue key, so an out-of-table index does not fail here.
                _sizeUpIndex = Value
                ' Width can only change once the tube has a shape and belongs to a collection
                ' whose tubing system supplies the drawing mode.
                If Not _shape Is Nothing AndAlso Not _ownerCollection Is Nothing Then
                    '2011/12/13 強制SizeUp入力がされていない場合に太さを変更するように変更
                    If Me.IsCompulsionSizeUp = False Then
                        ' 平面図 drawings use widths 150 and 100, other modes 5 and 3, with the
                        ' thicker line marking a size-up.
                        If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
                            _shape.LineWidth = If(_sizeUpIndex > 0, 150, 100)
                        Else
                            _shape.LineWidth = If(_sizeUpIndex > 0, 5, 3)
                        End If
                    Else
                        ' With a forced size-up the normal thin width is used whatever the index,
                        ' so the thick line marks only automatic size-ups.
                        If _ownerCollection.TubingSystem.DrawingMode = DrawingModeKeys.平面図 Then
                            _shape.LineWidth = 100
                        Else
                            _shape.LineWidth = 3
                        End If
                    End If
                End If
            End Set
        End Property

        ''' <summary>1UP対応 140731 追加</summary>
        ''' <summary>手動サイズアップインデックス</summary>
        Private _manualSizeUpIndex As Integer = 0
        ''' <summary>手動サイズアップインデックス</summary>
        Public Property ManualSizeUpIndex() As Integer
            Get
                ' Every automatic size-up routine resets this to 0. Import and XML carry it over
                ' unchanged.
                Return _manualSizeUpIndex
            End Get
            Set(ByVal value As Integer)
                _manualSizeUpIndex = value
            End Set
        End Property

        ''' <summary>1UP対応 140731 追加</summary>
        ''' <summary>屋外ユニットへの接続</summary>
        Public Property IsConnectOutdoorUnit() As Boolean
            Get
                ' Import copies this flag from the source tube.
                Return _isConnectOutdoorUnit
            End Get
            Set(value As Boolean)
                _isConnectOutdoorUnit = value
            End Set
        End Property

        ''' <summary>2017.02.28 氷蓄熱ユニットへの接続</summary>
        Public Property IsConnectIceThermalStorageUnit() As Boolean
            Get
                Return _isConnectIceThermalStorageUnit
            End Get
            Set(value As Boolean)
                _isConnectIceThermalStorageUnit = value
            End Set
        End Property

        ''' <summary>付属品リスト</summary>
        Public ReadOnly Property Accesories() As ArrayList
            Get
                ' Returns the live list, not a copy, so changes made through it change this tube's
                ' accessories.
                Return _accesories
            End Get
        End Property

        ''' <summary>サイズアップしたマスターを返す</summary>
        Public Overridable ReadOnly Property Master() As FixedDataObjects.FixedTube
            Get
                ' Index 0 always means the base record, including when _baseMaster is Nothing.
                If _sizeUpIndex = 0 Then
                    Return _baseMaster
                Else
                    If _baseMaster Is Nothing Then
                        Return Nothing
                    Else
                        ' The key is looked up in the shared FixedDatas.Tubes catalogue. For
                        ' example, index 2 with SizeUpKey(2) = K returns catalogue item K when it
                        ' exists, and the base record otherwise.
                        If FixedDataObjects.FixedDatas.Tubes.Contains(_baseMaster.SizeUpKey(_sizeUpIndex)) Then
                            Return FixedDataObjects.FixedDatas.Tubes.Item(_baseMaster.SizeUpKey(_sizeUpIndex))
                        Else
                            ' When the key is missing, the size-up silently shows as the base
                            ' size, which SizeUpped then reports as no growth in the PAC groups.
                            Return _baseMaster
                        End If
                    End If
                End If
            End Get
        End Property

        ''' <summary>マスター</summary>
        <NonSerialized()> Private _master As FixedDataObjects.FixedTube = Nothing

        ''' <summary>サイズアップ前のマスター</summary>
        <NonSerialized()> Protected _baseMaster As FixedDataObjects.FixedTube = Nothing

        ''' <summary>サイズアップ前のマスター</summary>
        Public Property BaseMaster() As FixedDataObjects.FixedTube
            Get
                Return _baseMaster
            End Get
            Set(ByVal value As FixedDataObjects.FixedTube)
                _baseMaster = value
            End Set
        End Property

        ''' <summary>配管図形</summary>
        <NonSerialized()> Protected _shape As SdoPolylineShape = Nothing
        ''' <summary>配管図形</summary>
        Public Property Shape() As SdoPolylineShape
            Get
                Return _shape
            End Get
            Set(ByVal value As SdoPolylineShape)
                _shape = value
            End Set
        End Property

        ''' <summary>配管タイプ（2Way、3Way）</summary>
        Public Property Type() As TubeTypes
            Get
                Return _type
            End Get
            Set(ByVal Value As TubeTypes)
                _type = Value
            End Set
        End Property

        ''' <summary>追加支持数（フリー入力）</summary>
        Public Property Length() As Double
            Get
                If IsZeroLength = False Then
                    Return _length
                Else
                    Return 0
                End If
            End Get
            Set(ByVal Value As Double)
                _length = Value
            End Set
        End Property

        ''' <summary>配管サイズ表示用テキスト</summary>
        <NonSerialized()> Private _sizeText As Comment = Nothing
        ''' <summary>配管サイズ表示用テキスト[2UP]</summary>
        Public Property SizeText() As Comment
            Get
                Return _sizeText
            End Get
            Set(ByVal value As Comment)
                _sizeText = value
            End Set
        End Property


        ''' <summary>配管サイズ表示用テキスト</summary>
        Public Property GazSizeText() As Comment
            Get
                Return _gazSizeText
            End Get
            Set(ByVal value As Comment)
                _gazSizeText = value
            End Set
        End Property

        ''' <summary>配管サイズ表示用テキスト</summary>
        Public Property DischargeText() As Comment
            Get
                Return _dischargeSizeText
            End Get
            Set(ByVal value As Comment)
                _dischargeSizeText = value
            End Set
        End Property

        ''' <summary>配管サイズ表示用テキスト</summary>
        Public Property LiquidSizeText() As Comment
            Get
                Return _liquidSizeText
            End Get
            Set(ByVal value As Comment)
                _liquidSizeText = value
            End Set
        End Property

        Private _sizeTextResetFlg As Boolean = False
        Public Property SizeTextResetFlg As Boolean
            Get
                Return _sizeTextResetFlg
            End Get
            Set(ByVal value As Boolean)
                _sizeTextResetFlg = value
            End Set
        End Property


        ''' <summary>サイズアップしているか否か</summary>
        Public Overridable ReadOnly Property SizeUpped() As Boolean
            Get
                ' The result is computed on every read from the current index, Master and the
                ' system's outdoor unit group.
                Dim bRet As Boolean = False
                Dim Mstr As FixedDataObjects.FixedTube = Master

                ' No size-up is reported at index 0, without a resolvable Master, or when the
                ' system has no outdoor unit division.
                If _sizeUpIndex > 0 AndAlso Not Mstr Is Nothing Then
                    If Not _ownerCollection.TubingSystem.OutdoorUnitDivision Is Nothing Then

                        Select Case _ownerCollection.TubingSystem.OutdoorUnitDivision.GroupKey
                            Case OutdoorUnitGroupKeys.PAC_B形水熱源3WAYマルチ, OutdoorUnitGroupKeys.PAC_BN1形W3WAY,
                                 OutdoorUnitGroupKeys.PAC_UXE3_3WAY_リニューアル
                                '3Way
                                If Mstr.GasPipeSize <= _baseMaster.GasPipeSize _
                                        AndAlso Mstr.DischargePipeSize <= _baseMaster.DischargePipeSize _
                                        AndAlso Mstr.LiquidPipeSize <= _baseMaster.LiquidPipeSize Then
                                Else
                                    ' For 3Way groups the result is true only if at least one of
                                    ' the gas, discharge or liquid sizes grew. For example, gas 22
                                    ' against a base of 20 gives true, while equal sizes give
                                    ' false.
                                    bRet = True
                                End If
                            Case OutdoorUnitGroupKeys.PAC_B形スーパーWマルチ氷蓄熱, OutdoorUnitGroupKeys.PAC_B形水熱源2WAYマルチ,
                                 OutdoorUnitGroupKeys.PAC_BN形スーパーWマルチ, OutdoorUnitGroupKeys.PAC_BS形スーパーWマルチ高効率,
                                 OutdoorUnitGroupKeys.PAC_E形グリーンマルチ, OutdoorUnitGroupKeys.PAC_E形グリーンマルチ_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UX4_2WAY, OutdoorUnitGroupKeys.PAC_UX4_2WAY_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ,
                                 OutdoorUnitGroupKeys.PAC_UL4_標準ビル用マルチ_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UX4_標準ビル用マルチ_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UXP4_高効率ビル用マルチ_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UXK_2WAY_寒冷地用_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UX5_2WAY,
                                 OutdoorUnitGroupKeys.PAC_UX5_2WAY_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UXPR5_2WAY, OutdoorUnitGroupKeys.PAC_UXPR5_2WAY_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_ULR5_2WAY, OutdoorUnitGroupKeys.PAC_ULR5_2WAY_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用, OutdoorUnitGroupKeys.PAC_UXKR5_2WAY_寒冷地用_リニューアル,
                                 OutdoorUnitGroupKeys.PAC_UX4_設備用, OutdoorUnitGroupKeys.PAC_UX4_設備用_リニューアル
                                '2Way
                                If Mstr.GasPipeSize <= _baseMaster.GasPipeSize _
                                        AndAlso Mstr.LiquidPipeSize <= _baseMaster.LiquidPipeSize Then
                                Else
                                    ' 2Way groups compare only the gas and liquid sizes, so a
                                    ' change in discharge size alone does not count.
                                    bRet = True
                                End If
                            Case OutdoorUnitGroupKeys.GHP_E_シンプレックス_ECO, OutdoorUnitGroupKeys.GHP_S1_ECO,
                                 OutdoorUnitGroupKeys.PAC_BSBN形氷蓄熱エコアイス, OutdoorUnitGroupKeys.PAC_BN形スーパーマルチ,
                                 OutdoorUnitGroupKeys.PAC_B形氷蓄熱エコアイス別置, OutdoorUnitGroupKeys.PAC_E形エスパシオ,
                                 OutdoorUnitGroupKeys.GHP_S1_大空間, OutdoorUnitGroupKeys.GHP_マルチ_リニューアル,
                                 OutdoorUnitGroupKeys.GHP_マルチ_リニューアル32HP, OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル,
                                 OutdoorUnitGroupKeys.GHP_Wマルチ_リニューアル60HP
                                ' For these groups, and for every other group below, any index
                                ' above 0 counts as a size-up, even when Master fell back to the
                                ' base record.
                                bRet = True
                            Case Else
                                bRet = True
                        End Select

                    End If

                End If
                Return bRet
            End Get
        End Property

        ''2012/10/17 高圧冷媒対応 追加 Start
#Region "高圧冷媒対応"
        ''' <summary>メイン菅フラグを返す（True:メイン菅）</summary>
        Public Property IsMainTube() As Boolean
            Get
                ' Read by ChangeSizeUpIndex to grant the main-tube index and by SizeUpBySinglePE2,
                ' which acts only on main tubes.
                Return _isMainTube
            End Get
            Set(ByVal Value As Boolean)
                _isMainTube = Value
            End Set
        End Property

        '2014/10/17 保留案件対応 追加 Start
        ''' <summary>今回のリニューアルの場合、入力する記号（ガス）（未入力の場合、マスタより算出）</summary>
        Public Property RenewalGazPipe() As String
            Get
                ' Free-text symbol used only by GetRenewalTubingSizeMergedText. It is not checked
                ' against any master.
                Return _reNewalGazPipe
            End Get
            Set(value As String)
                _reNewalGazPipe = value
            End Set
        End Property

        ''' <summary>今回のリニューアルの場合、入力する記号（吐出）（未入力の場合、マスタより算出）</summary>
        Public Property RenewalDischargePipe() As String
            Get
                Return _reNewalDischargePipe
            End Get
            Set(value As String)
                _reNewalDischargePipe = value
            End Set
        End Property
        '2014/10/17 保留案件対応 追加 End


        ''' <summary>今回のリニューアルの場合、入力する記号（液）（未入力の場合、マスタより算出）</summary>
        Public Property RenewalLiquidPipe() As String
            Get
                Return _reNewalLiquidPipe
            End Get
            Set(value As String)
                _reNewalLiquidPipe = value
            End Set
        End Property

        ''' <summary>2011/12/13 強制サイズアップフラグ</summary>
        Private _isCompulsionSizeUp As Boolean = False
        ''' <summary>2011/12/13 高圧・超高高圧冷媒配管を作る場合の強制サイズアップフラグ</summary>
        Public Property IsCompulsionSizeUp() As Boolean
            Get
                ' When true, the SizeUpIndex setter keeps the normal line width even for a
                ' non-zero index.
                Return _isCompulsionSizeUp
            End Get
            Set(ByVal value As Boolean)
                _isCompulsionSizeUp = value
            End Set
        End Property
        ''' <summary>2011/12/13 高圧・超高高圧冷媒配管を作る場合の強制サイズアップフラグ</summary>
        Private _isCompulsionSizeUp2 As Boolean = False
        ''' <summary>2011/12/13 高圧・超高高圧冷媒配管を作る場合の強制サイズアップフラグ</summary>
        Public Property IsCompulsionSizeUp2() As Boolean
            Get
                Return _isCompulsionSizeUp2
            End Get
            Set(ByVal value As Boolean)
                _isCompulsionSizeUp2 = value
            End Set
        End Property
#End Region
        ''2012/10/17 高圧冷媒対応 追加 End

#Region "IsVertical(引数) → 現在の座標が垂直サイズアップ対象か調べる処理"
        ''' <summary>現在の座標が垂直サイズアップ対象か調べます。</summary>
        ''' <param name="pt">調査するポイント</param>
        ''' <returns>座標が垂直な区間上にある場合True</returns>
        Public Function IsVertical(ByVal pt As SdoPoint) As Boolean
            ' Stays False when there is no shape or fewer than two vertices, since then no segment
            ' is tested.
            Dim ret As Boolean = False

            If Not Shape Is Nothing Then
                ' Segments are checked in vertex order, and only the first segment containing the
                ' point decides the result. A point on a shared corner therefore takes the earlier
                ' segment.
                For i As Integer = 0 To Shape.Vertexes.Count - 2
                    Dim spt As SdoPoint = Shape.Vertexes.Item(i)
                    Dim ept As SdoPoint = Shape.Vertexes.Item(i + 1)

                    If SdoTools.PointOnLine(pt, spt, ept) = True Then
                        ' A segment counts as vertical only when both ends have exactly the same
                        ' X.
                        ret = spt.X = ept.X
                        Exit For
                    End If
                Next
            End If
            Return ret
        End Function
#End Region '　＝＝＝＝＝＝＝ IsVertical(引数) → 現在の座標が垂直サイズアップ対象か調べる処理 ＝＝＝＝＝＝＝ END

#Region "GetTubingSizeMergedText(引数) → 配管サイズを表すテキストを返す処理"
        ''' <summary>配管サイズを表すテキストを返します。</summary>
        ''' <returns>配管サイズを表すテキストを返す</returns>
        Public Function GetTubingSizeMergedText(Optional ByVal delimiter As String = "x") As String
            ' Empty when Master cannot be resolved.
            Dim res As String = ""

            ' The sizes come from Master, so the text shows the size-up record when the index
            ' points at one.
            Dim Mstr As FixedDataObjects.FixedTube = Master
            If Not Mstr Is Nothing Then
                res = res & Localize.GetTubingSizeText(CDbl(Mstr.GasPipeSize))

                ' Only 3Way tubes add the discharge size between gas and liquid. With the default
                ' delimiter that gives gas x discharge x liquid, and gas x liquid for 2Way.
                If _type = TubeTypes._3Way Then
                    res = res & delimiter & Localize.GetTubingSizeText(CDbl(Mstr.DischargePipeSize))
                End If

                '高効率水冷対応　変更---------------START
                res = res & delimiter & Localize.GetTubingSizeText(CDbl(Mstr.LiquidPipeSize))
                '高効率水冷対応　変更---------------END

            End If

            Return res
        End Function

        ''' <summary>配管サイズを表すテキストを返します。（リニューアル仕様）</summary>
        Public Function GetRenewalTubingSizeMergedText(Optional ByVal delimiter As String = "x") As String
            ' Built only from the typed renewal symbols, with no master lookup.
            Dim res As String = ""

            If Me.Type = TubeTypes._2Way Then
                ' 2Way joins gas and liquid; the 3Way branch puts discharge in the middle, in the
                ' same order as GetTubingSizeMergedText.
                res = RenewalGazPipe & delimiter & RenewalLiquidPipe
            Else
                res = RenewalGazPipe & delimiter & RenewalDischargePipe & delimiter & RenewalLiquidPipe
            End If

            Return res
        End Function
#End Region '　＝＝＝ GetTubingSizeMergedText(引数) → 配管サイズを表すテキストを返す処理 ＝＝＝ END

#End Region '　＝＝＝＝＝＝＝＝ PROPERTY End ＝＝＝＝＝＝＝＝

#Region " IO "
        ''' <summary>子xml要素からオブジェクトを生成します。</summary>
        ''' <param name="parent">親エレメント</param>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            ' The base class loads its own part first, and each field below comes from a child
            ' value of the same parent element.
            MyBase.LoadXml(parent)
            Dim tmp As Integer = 0

            ' The stored length is read raw. The Length getter still masks it when IsZeroLength is
            ' loaded below.
            _length = ConvertValue.ToDouble(XmlTools.GetValue(parent, "Length"))
            _manualSizeUpIndex = ConvertValue.ToInt(XmlTools.GetValue(parent, "ManualSizeUpIndex"))

            '■ボール弁
            _ballValveConnected = ConvertValue.ToBool(XmlTools.GetValue(parent, "BallValveConnected"))
            _ballValvePosIndex = ConvertValue.ToInt(XmlTools.GetValue(parent, "BallValvePosIndex"))
            ' The XML keeps only each valve's connection flag and position, so after loading, the
            ' valve masters are Nothing until something assigns them.
            _ballValveMaster = Nothing

            '20111227 RAP Add Start''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            _rapValveConnected = ConvertValue.ToBool(XmlTools.GetValue(parent, "RAPValveConnected"))
            _rapValvePosIndex = ConvertValue.ToInt(XmlTools.GetValue(parent, "RAPValvePosIndex"))
            ' RAP valves follow the ball valve pattern: flag and position come from XML, and the
            ' master is cleared.
            _rapValveMaster = Nothing
            '20111227 RAP Add End''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            '高効率水冷TYPE2 追加------------------START
            '■EEEバルブ
            _eeeValveConnected = ConvertValue.ToBool(XmlTools.GetValue(parent, "EEEValveConnected"))
            _eeeValvePosIndex = ConvertValue.ToInt(XmlTools.GetValue(parent, "EEEValvePosIndex"))
            ' EEE valves follow the same pattern: flag and position are restored, and the master
            ' is cleared.
            _eeeValveMaster = Nothing
            '高効率水冷TYPE2 追加------------------END


            '大配管仕様書 配管サイズアップに伴う処置 追加----------------------START
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                '■クリーンレス配管キット
                _cleanlessPipingKitConnected = ConvertValue.ToBool(XmlTools.GetValue(parent, "CleanlessPipingKitConnected"))
                ' Kit values are read only in 国内 mode. In other modes the fields keep their
                ' current values, matching AppendXml, which writes them only in that mode.
                _cleanlessPipingKitPosIndex = ConvertValue.ToInt(XmlTools.GetValue(parent, "CleanlessPipingKitPosIndex"))
                _cleanlessPipingKitMaster = Nothing
            End If
            '大配管仕様書 配管サイズアップに伴う処置 追加----------------------END


            _reNewalGazPipe = XmlTools.GetValue(parent, "RenewalGazPipe").ToString
            _reNewalLiquidPipe = XmlTools.GetValue(parent, "RenewalLiquidPipe").ToString
            ' The three renewal symbols are read back as strings under the same names AppendXml
            ' writes.
            _reNewalDischargePipe = XmlTools.GetValue(parent, "RenewalDischargePipe").ToString

            ' The Delta flag is loaded only in 国内 mode, matching AppendXml and Import.
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then SizeUpedByDelta = ConvertValue.ToBool(XmlTools.GetValue(parent, "SizeUpedByDelta"))

            SizeUpedByDeltaL = ConvertValue.ToBool(XmlTools.GetValue(parent, "SizeUpedByDeltaL"))
            SizeUpedByMain50 = ConvertValue.ToBool(XmlTools.GetValue(parent, "SizeUpedByMain50"))
            ' Restores the Main50 length that AppendXml writes next to its flag.
            SizeUpedByMain50Length = ConvertValue.ToDouble(XmlTools.GetValue(parent, "SizeUpedByMain50Length"))
            DoubleAddReducer = ConvertValue.ToBool(XmlTools.GetValue(parent, "DoubleAddReducer"))

            ' The length flags are loaded before the shape block because RefreshLength there reads
            ' both of them.
            IsZeroLength = ConvertValue.ToBool(XmlTools.GetValue(parent, "IsZeroLength"))
            Me.IsDirectInput = ConvertValue.ToBool(XmlTools.GetValue(parent, "IsDirectInput"))


            tmp = ConvertValue.ToInt(XmlTools.GetValue(parent, "MasterKey"))
            ' Only a positive key is looked up, so a missing or zero MasterKey leaves _master
            ' unchanged.
            If tmp > 0 Then
                _master = FixedDataObjects.FixedDatas.Tubes.Item(tmp)
            End If

            ' A tube saved without a Shape element loads with no shape, and the code below is
            ' skipped.
            If Not parent.Item("Shape") Is Nothing Then
                If Me._ownerCollection.TubingSystem.DrawingMode <> DrawingModeKeys.平面図 Then
                    ' Outside 平面図 mode the shape goes onto the tubing system's single SdoPage.
                    _shape = _ownerCollection.TubingSystem.SdoPage.Shapes.Add(parent.Item("Shape"), Nothing)
                    _floor = Nothing    'まだフロアに配置していないのでNothingのまま
                Else
                    '★1-051:配管床面適用範囲修正
                    Dim _floorKey As Integer = 0
                    _floorKey = ConvertValue.ToInt(XmlTools.GetValue(parent, "FloorKey"))
                    ' In 平面図 mode the shape is placed on the page of the floor saved as FloorKey.
                    ' An unknown key leaves the tube without a new shape and without a floor.
                    If Me._ownerCollection.TubingSystem.FloorList.ContainsKey(_floorKey) = True Then
                        _floor = _ownerCollection.TubingSystem.FloorList.Item(_floorKey)
                        ' After placement on the floor page, connector points are initialised and
                        ' the length is recomputed from the shape, unless one of the length flags
                        ' says otherwise.
                        _shape = _floor.Page.Shapes.Add(parent.Item("Shape"), Nothing)

                        'ページに置いて同時にコネクタポイントを生成する
                        _ownerCollection.Root.MainWindow.SdoWrapper.InitializeSpgSdoPolylineShape(_shape, InputModeTypes.冷媒配管_フリー, 0)

                        '追加時に長さを再計算する
                        RefreshLength()
                    End If
                End If

                If Not _shape Is Nothing Then
                    '2012/04/03 うっすらと残る線のゴミ対応
                    _shape.LinePrintWidth.Items.Clear()

                    ' Tag points the loaded shape back at this Tube.
                    _shape.Tag = Me
                End If
            End If
        End Sub

        ''' <summary>子xml要素にオブジェクトの内容を保存します。</summary>
        ''' <param name="parent">親エレメント</param>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            ' Stays Nothing unless a shape is written, since only the shape needs a child element.
            Dim ele As XmlElement = Nothing
            MyBase.AppendXml(parent)

            ' The raw field is saved, not the Length getter, so a zero-length tube keeps its
            ' measured value in the file.
            XmlTools.AppendValue(parent, "Length", _length.ToString)
            XmlTools.AppendValue(parent, "ManualSizeUpIndex", _manualSizeUpIndex.ToString)

            '■ボール弁
            XmlTools.AppendValue(parent, "BallValveConnected", _ballValveConnected.ToString)
            XmlTools.AppendValue(parent, "BallValvePosIndex", _ballValvePosIndex.ToString)

            '■RAP弁
            XmlTools.AppendValue(parent, "RAPValveConnected", _rapValveConnected.ToString)
            XmlTools.AppendValue(parent, "RAPValvePosIndex", _rapValvePosIndex.ToString)

            '■EEEバルブ
            XmlTools.AppendValue(parent, "EEEValveConnected", _eeeValveConnected.ToString)
            XmlTools.AppendValue(parent, "EEEValvePosIndex", _eeeValvePosIndex.ToString)

            ' Kit values are written only in 国内 mode, the same condition under which LoadXml and
            ' Import handle them.
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                '■クリーンレス配管キット
                XmlTools.AppendValue(parent, "CleanlessPipingKitConnected", _cleanlessPipingKitConnected.ToString)
                XmlTools.AppendValue(parent, "CleanlessPipingKitPosIndex", _cleanlessPipingKitPosIndex.ToString)
            End If

            XmlTools.AppendValue(parent, "RenewalGazPipe", _reNewalGazPipe)
            XmlTools.AppendValue(parent, "RenewalLiquidPipe", _reNewalLiquidPipe)
            XmlTools.AppendValue(parent, "RenewalDischargePipe", _reNewalDischargePipe)

            ' In other modes SizeUpedByDelta is not written, and LoadXml does not read it either.
            If _ownerCollection.Root.ApplicationMode = Root.ApplicationModeKeys.国内 Then XmlTools.AppendValue(parent, "SizeUpedByDelta", SizeUpedByDelta.ToString)
            XmlTools.AppendValue(parent, "SizeUpedByDeltaL", SizeUpedByDeltaL.ToString)
            XmlTools.AppendValue(parent, "SizeUpedByMain50", SizeUpedByMain50.ToString)
            XmlTools.AppendValue(parent, "SizeUpedByMain50Length", SizeUpedByMain50Length.ToString)
            XmlTools.AppendValue(parent, "DoubleAddReducer", DoubleAddReducer.ToString)

            XmlTools.AppendValue(parent, "IsZeroLength", IsZeroLength.ToString)
            ' Both length flags are saved so that RefreshLength behaves the same after reload.
            XmlTools.AppendValue(parent, "IsDirectInput", Me.IsDirectInput.ToString)


            If Not _master Is Nothing Then
                ' MasterKey is written only when _master is set. LoadXml also ignores keys that
                ' are not positive.
                XmlTools.AppendValue(parent, "MasterKey", _master.Key.ToString)
            End If

            If Not _shape Is Nothing Then
                ' The shape is nested under a Shape child element, which LoadXml looks for by that
                ' name.
                ele = XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(ele)
            End If
        End Sub

#End Region

        ''' <summary>行列コード変換時のＨＲ分岐チェック用</summary>
        ''' <param name="master">ＨＲマスター</param>
        ''' <param name="mainMaster">メイン配管マスター</param>
        ''' <param name="mainSizeUpKey">メイン配管サイズアップインデックス</param>
        ''' <remarks>サイズアップしていない場合もあるので計算の手順としては、メイン配管のサイズアップが行われた後</remarks>
        Public Sub SetHRBoxMaster(ByVal master As FixedDataObjects.FixedTube, ByVal mainMaster As FixedDataObjects.FixedTube, ByVal mainSizeUpKey As Integer)
            ' Any earlier copy is disposed first, so each call rebuilds the copy from scratch.
            If Me.bkHRBoxMaster IsNot Nothing Then
                Try
                    ' Errors from Dispose are swallowed so a failed disposal does not stop the new
                    ' copy from being built.
                    Me.bkHRBoxMaster.Dispose()
                Catch ex As Exception
                End Try
                Me.bkHRBoxMaster = Nothing
            End If

            '分岐配管のサイズアップキーをメイン配管のサイズアップキーに合わせておく
            Dim mainUnitSizeupKey As Integer = mainSizeUpKey
            ' The main tube's effective key is its own key at index 0. Otherwise it is the
            ' catalogue key its SizeUpKey gives for that index. For example, index 2 with
            ' SizeUpKey(2) = K in the catalogue gives K.
            If mainSizeUpKey = 0 Then
                mainUnitSizeupKey = mainMaster.Key
            ElseIf FixedDataObjects.FixedDatas.Tubes.Contains(mainMaster.SizeUpKey(mainSizeUpKey)) Then
                mainUnitSizeupKey = mainMaster.SizeUpKey(mainSizeUpKey)
            End If

            ' The copy starts from the catalogue entry for master.Key and is then overwritten
            ' field by field, so it carries master's values.
            Me.bkHRBoxMaster = FixedDataObjects.FixedDatas.Tubes.Clone(master.Key)     '分岐配管のマスター
            Me.bkHRBoxMaster.DischargePipeAddValue = master.DischargePipeAddValue
            Me.bkHRBoxMaster.DischargePipeSize = master.DischargePipeSize
            Me.bkHRBoxMaster.GasPipeSize = master.GasPipeSize
            Me.bkHRBoxMaster.LiquidPipeSize = master.LiquidPipeSize
            Me.bkHRBoxMaster.Order = master.Order
            Me.bkHRBoxMaster.Text = master.Text
            Me.bkHRBoxMaster.TubeType = master.TubeType
            ' Eight size-up slots, indexes 0 to 7, are copied one by one.
            For i As Integer = 0 To 7
                Me.bkHRBoxMaster.SizeUpKey(i) = master.SizeUpKey(i)
            Next
            '逆算後のサイズアップを再現する
            Me.bkHRBoxMaster.SizeUpKey(_ownerCollection.Root.RootRunArgs.HRBoxSizeUpIndex) = mainUnitSizeupKey
        End Sub

        ''2015.06.01 単品PE2（オーストラリア用） Start
        ''' <summary>メイン菅の指定距離以上の外部表示サイズアップ</summary>
        Public Sub SizeUpBySinglePE2()
            ' Nothing happens for a tube outside a collection or tubing system.
            If Not Me._ownerCollection Is Nothing AndAlso Me._ownerCollection.TubingSystem IsNot Nothing Then
                ' Acts only on a main tube in a PAC_Single_PE2_Oceania system.
                If Me._isMainTube = True _
                    AndAlso _ownerCollection.TubingSystem.OutdoorUnitDivision IsNot Nothing _
                    AndAlso _ownerCollection.TubingSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_Single_PE2_Oceania Then
                    ' The main tube must run directly from an outdoor unit, as its first in-item,
                    ' to an indoor unit, as its first out-item.
                    If Me._inItems.Count > 0 AndAlso TypeOf (Me._inItems(0)) Is OutdoorUnit _
                        AndAlso Me._outItems.Count > 0 AndAlso TypeOf (Me._outItems(0)) Is IndoorUnit Then
                        ' Only outdoor units with a UnitSize above 61 can be sized up; smaller
                        ' units have any size-up removed below.
                        If DirectCast(Me._inItems(0), OutdoorUnit).Master.UnitSize > 61 Then
                            ' Above 30 the tube is sized up once through ChangeSizeUpIndex with
                            ' maxUpFlg, so repeated calls do not step further. At 30 or below an
                            ' existing size-up is removed.
                            If Me._length > 30 Then
                                If SizeUpped = False Then
                                    ChangeSizeUpIndex(True, False)
                                End If
                            Else
                                If SizeUpped = True Then
                                    ' The index is cleared directly and the normal width is set by
                                    ' hand, the same widths the SizeUpIndex setter uses at index
                                    ' 0.
                                    Me._sizeUpIndex = 0

                                    Select Case _ownerCollection.TubingSystem.DrawingMode
                                        Case DrawingModeKeys.平面図
                                            _shape.LineWidth = 100
                                        Case Else
                                            _shape.LineWidth = 3
                                    End Select
                                End If
                            End If
                        Else
                            If SizeUpped = True Then
                                ' Same reset as the short-length case: index 0 and the normal line
                                ' width for the drawing mode.
                                Me._sizeUpIndex = 0

                                Select Case _ownerCollection.TubingSystem.DrawingMode
                                    Case DrawingModeKeys.平面図
                                        _shape.LineWidth = 100
                                    Case Else
                                        _shape.LineWidth = 3
                                End Select
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>シェイプの長さより配管長を計算しプロパティーにセットする。</summary>
        Public Sub RefreshLength()

            ' A zero-length tube always stores 0, whatever its shape.
            If IsZeroLength = True Then
                Me._length = 0
            Else
                ' A directly entered length is kept, and a tube without a shape keeps its previous
                ' length.
                If IsDirectInput = False Then
                    If Not Me._shape Is Nothing Then
                        Dim tmp As [Double]
                        Me._length = 0
                        ' Segment lengths between consecutive vertices are summed, then divided by
                        ' 1000 and rounded to 2 places. For example, 12346 gives 12.35.
                        For index As Integer = 0 To Me._shape.Vertexes.Count - 2
                            tmp = SdoTools.GetPointDistance(Me._shape.Vertexes.Item(index), Me._shape.Vertexes.Item(index + 1))
                            Me._length += tmp
                        Next
                        '（ミリからメートルへ）
                        Me._length = Math.Round(Me._length / 1000, 2, MidpointRounding.AwayFromZero)
                    End If
                End If
            End If
        End Sub


        '隠蔽配管 内訳確認出力用に追加(2015/11/18)-----------------START
        ''' <summary>隠蔽配管の高さプロパティ</summary>
        Private ReadOnly Property ConnectedUpDownHeight() As Double
            Get
                ' Sums the UpDownHeight of UpDown links found by walking out from this tube in
                ' both directions.
                Dim updownheight As Double = 0
                Dim tubefocus As Tube = Nothing
                Dim flg As Boolean = False

                '起点の配管
                tubefocus = Me

                ' Upstream walk: while the first in-item is an UpDown, its height is added. The
                ' walk continues only if that UpDown's own first in-item is another Tube.
                Do
                    flg = False
                    ' Only item 0 of each list is followed, so other connections are ignored.
                    If tubefocus.InItems.Count > 0 AndAlso tubefocus.InItems.Item(0) IsNot Nothing AndAlso TypeOf (tubefocus.InItems.Item(0)) Is UpDown Then
                        Dim _UpDown As UpDown = DirectCast(tubefocus.InItems.Item(0), UpDown)
                        updownheight += CDbl(_UpDown.UpDownHeight)

                        If _UpDown.InItems.Count > 0 AndAlso _UpDown.InItems.Item(0) IsNot Nothing AndAlso TypeOf (_UpDown.InItems.Item(0)) Is Tube Then
                            'さらに隠蔽配管がある場合
                            tubefocus = DirectCast(_UpDown.InItems.Item(0), Tube)
                            '再度スタート
                            flg = True
                        End If
                    End If
                Loop While flg = True


                '起点の配管
                tubefocus = Me

                ' Downstream walk: the same pattern through first out-items, starting again from
                ' this tube.
                Do
                    flg = False
                    If tubefocus.OutItems.Count > 0 AndAlso tubefocus.OutItems.Item(0) IsNot Nothing AndAlso TypeOf (tubefocus.OutItems.Item(0)) Is UpDown Then
                        Dim _UpDown As UpDown = DirectCast(tubefocus.OutItems.Item(0), UpDown)
                        updownheight += CDbl(_UpDown.UpDownHeight)

                        If _UpDown.OutItems.Count > 0 AndAlso _UpDown.OutItems.Item(0) IsNot Nothing AndAlso TypeOf (_UpDown.OutItems.Item(0)) Is Tube Then
                            'さらに隠蔽配管がある場合
                            tubefocus = DirectCast(_UpDown.OutItems.Item(0), Tube)
                            '再度スタート
                            flg = True
                        End If
                    End If
                Loop While flg = True

                ' For example, an UpDown of height 2 above this tube, then a Tube, then an UpDown
                ' of height 3, plus one UpDown of height 1 below, gives 6.
                Return updownheight
            End Get
        End Property
        '隠蔽配管 内訳確認出力用に追加(2015/11/18)-----------------END
#End Region

        ''2015.06.01 単品PE2（オーストラリア用） End

#End Region ' Methods
    End Class
End Namespace
