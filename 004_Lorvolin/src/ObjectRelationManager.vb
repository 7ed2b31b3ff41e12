''' <summary>
''' オブジェクト相関関係を表すクラス
''' </summary>
Public Class RelationItem
    ''' <summary>
    ''' Owning manager; the constructor takes this item's key from it.
    ''' </summary>
    Private _manager As ObjectRelationManager = Nothing
    ''' <summary>識別Key</summary>
    Private _key As Integer = 0
    ''' <summary>
    ''' Items linked on the input side, keyed by the other item's Key.
    ''' </summary>
    Private _inItems As Dictionary(Of Integer, RelationItem)  '入力数に制限は無い
    Private _outItems As Dictionary(Of Integer, RelationItem) '出力数に制限は無い
    ''' <summary>リンクしているこのインスタンスと同じオブジェクト種別</summary>
    Private _objectKey As ObjectTypeKeys = ObjectTypeKeys.None
    ''' <summary>リンクしているオブジェクト</summary>
    Private _object As Object = Nothing
    ''' <summary>リンクしているオブジェクトの座標(配管の場合は始点・終点)</summary>
    Private _point As Belnedex.DrawingObjects.SdoPoint()

    ''' <summary>
    ''' Takes a key from the manager at once, so the key's bit stays marked as used even if the item
    ''' is never added to the manager's Items. For a tube, the first two shape vertices are kept as
    ''' its start and end points; the other object types store no points.
    ''' </summary>
    Public Sub New(manager As ObjectRelationManager, obj As Object)
        _manager = manager
        _key = _manager.GenerateFreeKey()
        _inItems = New Dictionary(Of Integer, RelationItem)
        _outItems = New Dictionary(Of Integer, RelationItem)
        _object = obj
        _objectKey = GetObjectType(obj)
        Select Case _objectKey
            Case ObjectTypeKeys.配管
                Dim tube As DocumentObjects.Tube = DirectCast(_object, DocumentObjects.Tube)
                ' Array.Resize on an unassigned array creates a new two-element array.
                Array.Resize(_point, 2)
                _point(0) = tube.Shape.Vertexes.Item(0)
                _point(1) = tube.Shape.Vertexes.Item(1)
            Case ObjectTypeKeys.室外機
                Dim obj1 As DocumentObjects.OutdoorUnit = DirectCast(_object, DocumentObjects.OutdoorUnit)
                Dim shape = obj1.Shape
            Case ObjectTypeKeys.室内機
                Dim obj1 As DocumentObjects.IndoorUnit = DirectCast(_object, DocumentObjects.IndoorUnit)
                Dim shape = obj1.Shape
            Case ObjectTypeKeys.分岐菅
                Dim obj1 As DocumentObjects.Branch = DirectCast(_object, DocumentObjects.Branch)
                Dim shape = obj1.Shape
            Case ObjectTypeKeys.ヘッダー
                Dim obj1 As DocumentObjects.HeaderJoint = DirectCast(_object, DocumentObjects.HeaderJoint)
                Dim shape = obj1.Shape
            Case ObjectTypeKeys.氷蓄熱ユニット, ObjectTypeKeys.トリプル
        End Select
    End Sub

    ''' <summary>このインスタンスを識別するキー</summary>
    Public ReadOnly Property Key As Integer
        Get
            Return _key
        End Get
    End Property

    ''' <summary>このインスタンスがリンクしているオブジェクトを返します</summary>
    Public ReadOnly Property LinkedObject As Object
        Get
            Return _object
        End Get
    End Property

    ''' <summary>リンクオブジェクトの種別を取得します</summary>
    Public ReadOnly Property LinkedObjectType As ObjectTypeKeys
        Get
            Return _objectKey
        End Get
    End Property

    Public Enum RelationInOutKeys As Integer
        Both = 0
        InSide = 1
        OutSide = 2
    End Enum

    ''' <summary>全てのリンクを解除します</summary>
    Public Sub LinkClear(Optional inout As RelationInOutKeys = RelationInOutKeys.Both)
        If inout = RelationInOutKeys.Both Or inout = RelationInOutKeys.InSide Then _inItems.Clear()
        If inout = RelationInOutKeys.Both Or inout = RelationInOutKeys.OutSide Then _outItems.Clear()
    End Sub

    ''' <summary>引数のオブジェクトをリンクに追加します</summary>
    Public Sub LinkAdd(inout As RelationInOutKeys, item As RelationItem)
        If inout = RelationInOutKeys.InSide Then
            _inItems.Add(item.Key, item)
        Else
            _outItems.Add(item.Key, item)
        End If
    End Sub

    ''' <summary>
    ''' Keys that are not linked are ignored, so removing an absent link is harmless.
    ''' </summary>
    Public Sub LinkRemove(inout As RelationInOutKeys, key As Integer)
        If inout = RelationInOutKeys.Both Or inout = RelationInOutKeys.InSide Then
            If _inItems.ContainsKey(key) Then
                _inItems.Remove(key)
            End If
        End If
        If inout = RelationInOutKeys.Both Or inout = RelationInOutKeys.OutSide Then
            If _outItems.ContainsKey(key) Then
                _outItems.Remove(key)
            End If
        End If
    End Sub
End Class

''' <summary>関連図を管理するクラス</summary>
Public Class ObjectRelationManager
    ''' <summary>
    ''' Size of the key bitmap: keys come from 0 to 499.
    ''' </summary>
    Private _maxKeyBits As Integer = 500
    Private _root As Root = Nothing
    Private _doc As DocumentObjects.Document = Nothing
    Private _ts As DocumentObjects.TubingSystem = Nothing
    ''' <summary>空白キーを探すためのビットマップ配列</summary>
    Private _bitArray As BitArray = Nothing

    ''' <summary>キーが重複しないKeyValuePair配列</summary>
    Private _items As Dictionary(Of Integer, RelationItem) = Nothing


    Public Sub New(root As Root, ts As DocumentObjects.TubingSystem)
        _root = root
        _doc = _root.ActiveDocument
        _ts = ts
        _bitArray = New BitArray(_maxKeyBits, False)
        _items = New Dictionary(Of Integer, RelationItem)
    End Sub

    ''' <summary>空白キーを検出します</summary>
    ''' <returns>非負のキー番号</returns>
    Public Function GenerateFreeKey() As Integer
        Dim key As Integer
        For i As Integer = 0 To _bitArray.Length
            If (_bitArray.Item(i) = False) Then
                _bitArray.Item(i) = True
                key = i
                Exit For
            End If
        Next
        Return key
    End Function

    ''' <summary>オブジェクトを追加します</summary>
    ''' <param name="obj">DrawingObjectsの種別</param>
    Public Function Add(obj As Object) As RelationItem
        Dim item As New RelationItem(Me, obj)
        _items.Add(item.Key, item)
        Return item
    End Function

    ''' <summary>引数と共通の識別子が存在するアイテムを削除します</summary>
    ''' <param name="key">削除するアイテムの識別子</param>
    Public Sub Remove(key As Integer)
        For Each item As KeyValuePair(Of Integer, RelationItem) In _items
            If item.Key = key Then Continue For
            item.Value.LinkRemove(RelationItem.RelationInOutKeys.Both, key)
        Next
        If _items.Remove(key) Then _bitArray.Item(key) = False
    End Sub

    ''' <summary>
    ''' Returns the live dictionary, so callers' changes affect the manager directly.
    ''' </summary>
    Public ReadOnly Property Items As Dictionary(Of Integer, RelationItem)
        Get
            Return _items
        End Get
    End Property

    ''' <summary>オブジェクトを全て削除します</summary>
    Public Sub Clear()
        _bitArray.SetAll(False)
        _items.Clear()
    End Sub

End Class
