' Models a riser symbol on one floor that is paired with a riser on another floor. The pair is
' held two ways: a live reference, which binary serialization skips, and a key that survives XML
' and Import so the link can be rebuilt. IsUpper and IsLower compare the two floors' positions in
' the tubing system's floor list. GetBetweenRiserHeight turns those positions and the heights
' above floor into a vertical pipe length. LoadXml and AppendXml persist the name, partner key,
' reducer lengths, direct-input flag and the group symbol shape, while State, GroupNumber and the
' symbol are reset by Risers.RefreshRiserStates.
Imports Belnedex.DrawingObjects
Imports Lorvolin.PpgGlobalModule

Namespace DocumentObjects

    <Serializable()>
    Public Class Riser
        Inherits SpgDocumentCountKeyObjectItemBase(Of Risers, Riser)

#Region "Private変数"
        Private _shape As SdoGroupShape = Nothing
        ''' <summary>
        ''' Binary deserialization leaves this Nothing, so after a copy or load only
        ''' _connectedRiserKey is left to re-establish the pairing.
        ''' </summary>
        <NonSerialized()>
        Private _connectedRiser As Riser = Nothing                      '$018
        ''' <summary>
        ''' Holds 0 when there is no partner, both in Import and when the XML value is absent.
        ''' </summary>
        Private _connectedRiserKey As Integer = 0                       '$027 - 実行時にストレージとのリンクを設定 M-UP#I
        Private _riserName As String = ""
        Private _state As RiserStateKeys = RiserStateKeys.None
        Private _groupNumber As Integer = 0
        Private _sizeTextResetFlg As Boolean = False

        '2023.06.26 サイズアップ/ライザーマージン対応 Start
        Private _hasReducer As Boolean
        ''' <summary>
        ''' These two lengths are only read and written while _hasReducer is True, so without a
        ''' reducer they keep whatever value the object already had.
        ''' </summary>
        Private _upStreamLength As Decimal
        Private _downStreamLength As Decimal

        Private _heightAboveFloorDirectInput As Boolean = False     '$033 M-UP#I 直接入力フラグ

#End Region

#Region "コンストラクタ"

        Public Sub New(ByVal ownerCollection As Risers, ByVal key As Integer)
            MyBase.New(ownerCollection, key)
        End Sub

#End Region

#Region "作成メソッド"

        ''' <summary>
        ''' Copies only the base data; the shape, the partner key and the other riser fields are
        ''' left as they were.
        ''' </summary>
        Public Overrides Sub Import(ByVal item As Riser)
            MyBase.Import(item)
        End Sub

        ''' <summary>
        ''' Only the source partner's key is recorded, not the reference, so the pairing can later
        ''' be resolved among the copies. With shapeImport, a new riser symbol is built on this
        ''' riser's floor page at the source pin, with 0 as its state argument, only when no shape
        ''' exists yet. This needs Floor to be set and item.Shape to be non-Nothing.
        ''' </summary>
        Public Overloads Sub Import(ByVal item As Riser, ByVal shapeImport As Boolean)
            MyBase.Import(item)
            If item.ConnectedRiser IsNot Nothing Then
                _connectedRiserKey = item.ConnectedRiser.Key
            Else
                _connectedRiserKey = 0
            End If
            If shapeImport = True Then
                If _shape Is Nothing Then
                    _shape = DirectCast(DirectCast(_ownerCollection.Root.MainWindow.SdoWrapper, PPGDSSdoWrapper_Drawing).CreateSimbolShapes(Me.Floor.Page, ObjectTypeKeys.ライザー, item.Shape.Pin, 0,
                                ReservedLayerKeys.Accessories), SdoGroupShape)
                End If
                ' Tag is set even when an existing shape was kept, so the shape always points back
                ' to this riser.
                _shape.Tag = Me
            End If
        End Sub

#End Region

#Region "プロパティ"

        '''<summary>ライザーのシンボル図形</summary>
        Public Property Shape() As SdoGroupShape
            Get
                Return _shape
            End Get
            Set(ByVal Value As SdoGroupShape)
                _shape = Value
            End Set
        End Property

        '''<summary>ライザー記号用文字</summary>
        Public Property RiserName() As String
            Get
                Return _riserName
            End Get
            Set(ByVal Value As String)
                _riserName = Value
            End Set
        End Property

        '''<summary>接続先ライザーへのポインタ</summary>
        Public Property ConnectedRiser() As Riser
            Get
                Return _connectedRiser
            End Get
            Set(ByVal Value As Riser)
                _connectedRiser = Value
            End Set
        End Property

        '''<summary>ライザーの配置状態(上階,下階,中間階)</summary>
        Public Property State() As RiserStateKeys
            Get
                Return _state
            End Get

            Set(ByVal Value As RiserStateKeys)
                _state = Value
            End Set
        End Property

        '''<summary>接続階オブジェクトへのポインタ</summary>
        Public ReadOnly Property ConnectedFloor() As Floor
            Get
                ' Returns Nothing when no partner reference is set, even if _connectedRiserKey is
                ' non-zero.
                Dim f As Floor = Nothing
                If _connectedRiser IsNot Nothing Then
                    f = _connectedRiser.Floor
                End If
                Return f
            End Get
        End Property

        '''<summary>ライザーが上階図形か</summary>
        Public ReadOnly Property IsUpper() As Boolean
            Get
                Return RiserPairPositionCheck(True)
            End Get
        End Property

        '''<summary>ライザーが下階図形か</summary>
        Public ReadOnly Property IsLower() As Boolean
            Get
                Return RiserPairPositionCheck(False)
            End Get
        End Property

        '''<summary>接続先ライザーのキー値</summary>
        Public ReadOnly Property ConnectedRiserKey() As Integer
            Get
                Return _connectedRiserKey
            End Get
        End Property

        '''<summary>グループ番号(自動設定)</summary>
        Public Property GroupNumber() As Integer
            Get
                Return _groupNumber
            End Get
            Set(ByVal Value As Integer)
                _groupNumber = Value
            End Set
        End Property

        '''<summary>レデューサー有無</summary>
        Public Property HasReducer() As Boolean
            Get
                Return _hasReducer
            End Get
            Set(ByVal Value As Boolean)
                _hasReducer = Value
            End Set
        End Property

        '''<summary>上流側長さ</summary>
        Public Property UpStreamLength() As Decimal
            Get
                Return _upStreamLength
            End Get
            Set(ByVal Value As Decimal)
                _upStreamLength = Value
            End Set
        End Property

        '''<summary>下流側長さ</summary>
        Public Property DownStreamLength() As Decimal
            Get
                Return _downStreamLength
            End Get
            Set(ByVal Value As Decimal)
                _downStreamLength = Value
            End Set
        End Property

        '''<summary>ライザー記号用文字の再セットフラグ(コピー時などに変動)</summary>
        Public Property SizeTextResetFlg() As Boolean
            Get
                Return _sizeTextResetFlg
            End Get
            Set(ByVal Value As Boolean)
                _sizeTextResetFlg = Value
            End Set
        End Property

        '''<summary>高さ直接入力フラグ</summary>
        Public Property HeightAboveFloorDirectInput As Boolean
            Get
                Return _heightAboveFloorDirectInput
            End Get
            Set(value As Boolean)
                _heightAboveFloorDirectInput = value
            End Set
        End Property


        '''<summary>出力先がライザー1件のみか</summary>
        Public ReadOnly Property IsInsideRiser() As Boolean
            Get
                Dim ret As Boolean = False
                ' True only for exactly one outgoing item that is a Riser; no items, or more than
                ' one, give False.
                If OutItems.Count = 1 Then
                    If TypeOf OutItems(0) Is Riser Then
                        ret = True
                    End If
                End If
                Return ret
            End Get
        End Property

#End Region

#Region "入出力メソッド"

        ''' <summary>
        ''' Walks FloorList.Values and records the 1-based positions of this riser's floor and the
        ''' partner's floor. For example, with floors F1, F2, F3, a riser on F1 paired with F3 gets
        ''' owner 1 and connected 3, so an upper check is True and a lower check is False. Without a
        ''' partner both checks return False, and a floor that is never found keeps position 0.
        ''' </summary>
        Private Function RiserPairPositionCheck(checkUpper As Boolean) As Boolean
            Dim out As Boolean = False
            If _connectedRiser IsNot Nothing Then
                Dim ownerFloorOrder As Integer = 0
                Dim connectedFloorOrder As Integer = 0
                Dim c = 0
                For Each f In _ownerCollection.TubingSystem.FloorList.Values
                    If f.Key = Me.Floor.Key Then
                        ownerFloorOrder = c + 1
                    ElseIf f.Key = _connectedRiser.Floor.Key Then
                        connectedFloorOrder = c + 1
                    End If
                    ' Stops as soon as both positions are known, since later floors cannot change
                    ' them.
                    If ownerFloorOrder > 0 AndAlso connectedFloorOrder > 0 Then
                        Exit For
                    End If
                    c += 1
                Next

                If checkUpper Then
                    If ownerFloorOrder < connectedFloorOrder Then '上階
                        out = True
                    End If
                Else
                    If ownerFloorOrder > connectedFloorOrder Then '下階
                        out = True
                    End If
                End If
            End If
            Return out
        End Function

        ''' <summary>
        ''' Sums the heights of the floors strictly between the two riser floors in Document.Floors
        ''' order, then adds the pipe part on each end floor: HeightAboveFloor for an upper end,
        ''' FloorHeight minus HeightAboveFloor for a lower end. For example, an upper riser on index
        ''' 0 with 500 above floor, paired with index 3 whose FloorHeight is 3000 and
        ''' HeightAboveFloor is 1000, with floors 1 and 2 at 3000 each, gives 6000 + 500 + 2000 =
        ''' 8500. ConnectedRiser must be set.
        ''' </summary>
        Public Function GetBetweenRiserHeight() As Double
            Dim totalHeight As Double = 0.0
            Dim floorHeight As Double = 0.0

            If _ownerCollection Is Nothing Then
                Return totalHeight
            End If

            Dim startIndx As Integer = _ownerCollection.Document.GetFloorIndexFromAllFloors(Me.Floor)
            Dim endIndx As Integer = _ownerCollection.Document.GetFloorIndexFromAllFloors(Me.ConnectedRiser.Floor)
            ' Floors next to each other, or the same floor, contribute no intermediate floor
            ' height.
            If Math.Abs(startIndx - endIndx) > 1 Then
                Dim cnt As Integer = 0
                For Each floor As Floor In _ownerCollection.Document.Floors
                    ' Both comparisons are strict, so the two end floors are left to the
                    ' HeightAboveFloor terms below.
                    If cnt > Math.Min(startIndx, endIndx) AndAlso cnt < Math.Max(startIndx, endIndx) Then
                        totalHeight += CType(floor.FloorHeight, Double)
                    End If
                    cnt += 1
                Next
            End If
            If Me.IsUpper Then
                totalHeight += Me.HeightAboveFloor
            ElseIf Me.IsLower Then
                totalHeight += Me.Floor.FloorHeight - Me.HeightAboveFloor
            End If
            If Me.ConnectedRiser.IsUpper Then
                totalHeight += ConnectedRiser.HeightAboveFloor
            ElseIf Me.ConnectedRiser.IsLower Then
                totalHeight += Me.ConnectedRiser.Floor.FloorHeight - Me.ConnectedRiser.HeightAboveFloor
            End If
            Return totalHeight
        End Function

        ''' <summary>
        ''' Only the partner key is read here; the reducer lengths are read only when HasReducer is
        ''' True. The symbol is re-created on the page of the inherited _floor, which must already
        ''' be set at this point, or the saved shape is ignored.
        ''' </summary>
        Public Overrides Sub LoadXml(ByVal parent As System.Xml.XmlElement)
            MyBase.LoadXml(parent)

            _riserName = Utilitys.XmlTools.GetValue(parent, "RiserName")
            '入れ子は後から生成
            _connectedRiserKey = Utilitys.ConvertValue.ToInt(Utilitys.XmlTools.GetValue(parent, "ConnectedRiserKey"))    '$027 M-UP#I
            _hasReducer = Utilitys.ConvertValue.ToBool(Utilitys.XmlTools.GetValue(parent, "HasReducer"))
            If _hasReducer Then
                _upStreamLength = Utilitys.ConvertValue.ToDecimal(Utilitys.XmlTools.GetValue(parent, "UpStreamLength"))
                _downStreamLength = Utilitys.ConvertValue.ToDecimal(Utilitys.XmlTools.GetValue(parent, "DownStreamLength"))
            End If
            _heightAboveFloorDirectInput = Utilitys.ConvertValue.ToBool(Utilitys.XmlTools.GetValue(parent, "HeightAboveFloorDirectInput"))

            If parent.Item("Shape") IsNot Nothing Then
                If Not _floor Is Nothing Then
                    _shape = DirectCast(_floor.Page.Shapes.Add(parent.Item("Shape"), Nothing), SdoGroupShape)
                    _shape.Tag = Me
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes the same element names that LoadXml reads. The length values appear only with a
        ''' reducer, which keeps the two methods symmetric.
        ''' </summary>
        Public Overrides Sub AppendXml(ByVal parent As System.Xml.XmlElement)
            MyBase.AppendXml(parent)

            Utilitys.XmlTools.AppendValue(parent, "RiserName", _riserName)
            ' The key is taken from the live reference when it is set, otherwise from
            ' _connectedRiserKey.
            Utilitys.XmlTools.AppendValue(parent, "ConnectedRiserKey", If(_connectedRiser IsNot Nothing, _connectedRiser.Key, _connectedRiserKey).ToString)
            Utilitys.XmlTools.AppendValue(parent, "HasReducer", _hasReducer.ToString)
            If _hasReducer Then
                Utilitys.XmlTools.AppendValue(parent, "UpStreamLength", _upStreamLength.ToString)
                Utilitys.XmlTools.AppendValue(parent, "DownStreamLength", _downStreamLength.ToString)
            End If
            Utilitys.XmlTools.AppendValue(parent, "HeightAboveFloorDirectInput", _heightAboveFloorDirectInput.ToString)

            ' The symbol goes into its own "Shape" child element, which LoadXml adds back to the
            ' floor page.
            If _shape IsNot Nothing Then
                Dim e As System.Xml.XmlElement = Utilitys.XmlTools.AppendElement(parent, "Shape")
                _shape.AppendXml(e)
            End If
        End Sub

#End Region

    End Class
End Namespace
