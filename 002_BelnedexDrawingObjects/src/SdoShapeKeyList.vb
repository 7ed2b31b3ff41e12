Imports System.Xml

Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' 図形のキーのコレクションのクラス
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class SdoShapeKeyList
    Inherits List(Of Integer)

    ''' <summary>
    ''' This set mirrors the list so that Contains and the duplicate check avoid a scan. Every
    ''' change must update both. Members here are Shadows, so calls made through a List(Of
    ''' Integer) reference reach the base methods and skip this set.
    ''' </summary>
    Private keys As Generic.HashSet(Of Integer)

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        keys = New Generic.HashSet(Of Integer)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal keys As SdoShapeKeyList)
        MyBase.New(keys)
        ' The source list already holds unique keys, so the list and the set start out equal.
        ' A Nothing argument throws in the base constructor.
        Me.keys = New Generic.HashSet(Of Integer)(keys)
    End Sub

    ''' <summary>
    ''' 指定されたキーを含んでいるか
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shadows Function Contains(ByVal key As Integer) As Boolean
        Return keys.Contains(key)
    End Function

    ''' <summary>
    ''' クリア
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Clear()
        MyBase.Clear()
        keys.Clear()
    End Sub

    ''' <summary>
    ''' キーの追加
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <remarks></remarks>
    Public Shadows Sub Add(ByVal key As Integer)
        ' A duplicate key is ignored without error, and the key keeps its first position.
        If Not keys.Contains(key) Then
            MyBase.Add(key)
            keys.Add(key)
        End If
    End Sub

    ''' <summary>
    ''' キーの追加
    ''' </summary>
    ''' <param name="collection">キーのコレクション</param>
    ''' <remarks></remarks>
    Public Overloads Sub AddRange(ByVal collection As IEnumerable(Of Integer))
        For Each key As Integer In collection
            Me.Add(key)
        Next
    End Sub

    ''' <summary>
    ''' キーの削除
    ''' </summary>
    ''' <param name="key">キー</param>
    ''' <remarks></remarks>
    Public Shadows Sub Remove(ByVal key As Integer)
        ' The base Remove drops only the first match; with no duplicates, that is the only
        ' one.
        MyBase.Remove(key)
        keys.Remove(key)
    End Sub

    ''' <summary>
    ''' キーの削除
    ''' </summary>
    ''' <param name="index">位置</param>
    ''' <remarks></remarks>
    Public Shadows Sub RemoveAt(ByVal index As Integer)
        ' The key is read before removal so its set entry can be dropped. An index out of
        ' range throws before anything changes.
        Dim key As Integer = MyBase.Item(index)
        MyBase.RemoveAt(index)
        keys.Remove(key)
    End Sub

    ''' <summary>
    ''' キーの削除
    ''' </summary>
    ''' <param name="match">削除条件</param>
    ''' <remarks></remarks>
    <Obsolete("使用不可", True)>
    Public Shadows Sub RemoveAll(ByVal match As Predicate(Of Integer))
        '未使用
    End Sub

    ''' <summary>
    ''' バイト形式に変換する
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToBytes() As Byte()
        ' The layout is the count, then each key in list order. For example, keys {5, 9} give
        ' 2, 5, 9.
        Dim retValue As New List(Of Byte)()

        '要素数
        retValue.AddRange(SerializeTools.ToBytes(Me.Count))
        For Each key As Integer In Me
            retValue.AddRange(SerializeTools.ToBytes(key))
        Next

        Return retValue.ToArray()
    End Function

    ''' <summary>
    ''' バイト形式から復元する
    ''' </summary>
    ''' <param name="bytes"></param>
    ''' <param name="startIndex"></param>
    ''' <remarks></remarks>
    Public Sub FromBytes(ByVal bytes() As Byte,
                         ByRef startIndex As Integer)
        ' Clearing first makes the restore replace the contents rather than merge with them.
        Me.Clear()

        ' startIndex is ByRef, so the caller can keep reading after this list. Duplicate keys
        ' in the bytes are dropped, so Count can end up below the stored count.
        Dim count As Integer = SerializeTools.ToInteger(bytes, startIndex)
        For index As Integer = 0 To count - 1
            Me.Add(SerializeTools.ToInteger(bytes, startIndex))
        Next
    End Sub

    ''' <summary>
    ''' インポート
    ''' </summary>
    ''' <param name="collection"></param>
    ''' <remarks></remarks>
    Public Overridable Overloads Sub Import(ByVal collection As SdoShapeKeyList)
        Me.Clear()

        For Each key As Integer In collection
            Me.Add(key)
        Next
    End Sub

    ''' <summary>
    ''' XML読み込み
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
    Public Overridable Overloads Sub LoadXml(ByVal parent As XmlElement)
        Me.Clear()

        ' Every child node is cast to XmlElement; a comment or text child throws
        ' InvalidCastException.
        For Each el As XmlElement In parent.ChildNodes
            Dim key As Integer = XmlTools.GetAttributeValueInteger(el, "Key")
            Me.Add(key)
        Next
    End Sub

    ''' <summary>
    ''' XML書き込み
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Public Overridable Sub WriteXml(ByVal writer As XmlWriter,
                                    ByVal args As SdoWriteXmlIOArgs)
        ' This writes one Item element with a Key attribute per key, which is the shape
        ' LoadXml reads back. The caller writes the enclosing element.
        For Each key As Integer In Me
            writer.WriteStartElement("Item")
            XmlTools.WriteAttribute(writer, "Key", key.ToString())
            writer.WriteEndElement()
        Next
    End Sub
End Class
