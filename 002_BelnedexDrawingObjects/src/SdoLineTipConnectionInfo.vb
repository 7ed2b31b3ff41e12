' Records which shape, and which function point on it, one end of a line is attached to. It stores
' a shape key and a point index rather than a reference, so the link is resolved against a shape
' collection each time it is used. GetConnectedLocation builds on GetConnectedShape to turn the
' stored key and index into a coordinate. The same two fields are copied by Import and
' round-tripped through XML attributes and a byte form, and a shape key of -1 marks no connection.
Imports System.Xml
Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' 線分の先端の結合情報を格納するクラスです。  
''' </summary>
<Serializable()> _
Public Class SdoLineTipConnectionInfo

    ''' <summary>
    ''' Which end of the line a connection belongs to.
    ''' </summary>
    Public Enum TipTypes As Integer
        ''' <summary>線の始点を表します。</summary>
        始点 = 0
        ''' <summary>線の終点を表します。</summary>
        終点 = 1
    End Enum

    ''' <summary>結合している図形のキー</summary>
    Public ConnectedShapeKey As Integer = -1
    ''' <summary>結合している図形の機能点のインデックス</summary>
    Public ConnectedFunctionPointIndex As Integer = 0

#Region "初期化および終了処理"

    ''' <summary>
    ''' 新規インスタンスを生成します。
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' 新規インスタンスを生成します。
    ''' </summary>
    ''' <param name="connectedShapeKey">結合している図形のキー</param>
    ''' <param name="connectedFunctionPointIndex">結合している図形の機能点のインデックス</param>
    Public Sub New(ByVal connectedShapeKey As Integer, ByVal connectedFunctionPointIndex As Integer)
        Me.ConnectedShapeKey = connectedShapeKey
        Me.ConnectedFunctionPointIndex = connectedFunctionPointIndex
    End Sub

    ''' <summary>
    ''' 指定されたインスタンスの内容をコピーして新しいインスタンスを生成します。  
    ''' </summary>
    ''' <param name="source"></param>
    Public Sub New(ByVal source As SdoLineTipConnectionInfo)
        ' Copy constructor that delegates to Import, which dereferences source.
        Me.Import(source)
    End Sub

#End Region

    ''' <summary>結合している図形を返します。  
    ''' 図形を参照しているメンバは解放処理では解放されません。  
    ''' </summary>
    Public Function GetConnectedShape(ByVal shapes As SdoShapeCollection) As SdoShape
        Dim connectedShape As SdoShape = Nothing

        ' Contains is checked first, so a key that is not in the collection yields Nothing instead
        ' of reaching the indexer.
        If shapes.Contains(ConnectedShapeKey) Then
            connectedShape = shapes(ConnectedShapeKey)
        End If
        Return connectedShape
    End Function

    ''' <summary>結合している場合、結合している図形の機能点の座標を返します。  
    ''' </summary>
    Public Function GetConnectedLocation(ByVal shapes As SdoShapeCollection, ByRef isConnected As Boolean) As SdoPoint
        Dim connectedLocation As New SdoPoint
        ' Reset up front so every path that does not find a valid point reports not connected.
        isConnected = False

        Dim shape As SdoShape = GetConnectedShape(shapes)
        If shape IsNot Nothing Then
            ' The index must fall inside the shape's function point list; with 4 points, only 0 to
            ' 3 connect. Otherwise the returned location stays a new default SdoPoint.
            If ConnectedFunctionPointIndex >= 0 AndAlso _
               ConnectedFunctionPointIndex < shape.FunctionPoints.Count Then
                connectedLocation = shape.FunctionPoints(ConnectedFunctionPointIndex).Location
                isConnected = True
            End If
        End If
        Return connectedLocation
    End Function

    ''' <summary>
    ''' 指定されたインスタンスの内容をコピーします。  
    ''' </summary>
    ''' <param name="source"></param>
    Public Sub Import(ByVal source As SdoLineTipConnectionInfo)
        ConnectedShapeKey = source.ConnectedShapeKey
        ConnectedFunctionPointIndex = source.ConnectedFunctionPointIndex
    End Sub

#Region "XML出力"

    Public Sub WriteXml(ByVal writer As XmlWriter, ByVal args As SdoWriteXmlIOArgs)
        ' Writes attributes only, so the caller must already have opened the element.
        XmlTools.WriteAttribute(writer, "ConnectedShapeKey", Me.ConnectedShapeKey, True)
        XmlTools.WriteAttribute(writer, "ConnectedFunctionPointIndex", Me.ConnectedFunctionPointIndex, True)
    End Sub

#End Region

#Region "線分形状であれば真を返す。"
    ''' <summary>
    ''' 線分形状であれば真を返す。  
    ''' </summary>
    ''' <param name="shape"></param>
    ''' <returns></returns>
    Public Shared Function IsLineTypeShape(ByVal shape As SdoShape) As Boolean
        Dim result As Boolean = False

        If TypeOf shape Is SdoLineShape Then
            result = True
        ElseIf TypeOf shape Is SdoPolylineShape Then
            ' Polylines and splines count as line-like only while open; any other shape type gives
            ' False.
            If shape.Closed = False Then
                result = True
            End If
        ElseIf TypeOf shape Is SdoSplineShape Then
            If shape.Closed = False Then
                result = True
            End If
        End If
        Return result
    End Function
#End Region

#Region "バイト配列化"
    Public Shared Function ToBytes(ByVal item As SdoLineTipConnectionInfo) As Byte()
        Dim result As Byte() = Nothing

        If item IsNot Nothing Then
            Dim bytes As New List(Of Byte)

            ' Layout is shape key, then point index; FromBytes reads them back in this order.
            bytes.AddRange(SerializeTools.ToBytes(item.ConnectedShapeKey))
            bytes.AddRange(SerializeTools.ToBytes(item.ConnectedFunctionPointIndex))
            result = bytes.ToArray
        End If
        Return result
    End Function
    ''' <summary>
    ''' startIndex is ByRef and passed through both reads, so the caller's offset is shared with
    ''' SerializeTools.ToInteger. Nothing bytes gives Nothing.
    ''' </summary>
    Public Shared Function FromBytes(ByVal bytes As Byte(), ByRef startIndex As Integer) As SdoLineTipConnectionInfo
        Dim result As SdoLineTipConnectionInfo = Nothing

        If bytes IsNot Nothing Then
            result = New SdoLineTipConnectionInfo
            result.ConnectedShapeKey = SerializeTools.ToInteger(bytes, startIndex)
            result.ConnectedFunctionPointIndex = SerializeTools.ToInteger(bytes, startIndex)
        End If
        Return result
    End Function
#End Region

    Public Shared Function FromXml(ByVal parent As XmlElement) As SdoLineTipConnectionInfo
        Dim result As SdoLineTipConnectionInfo = Nothing

        If parent IsNot Nothing Then
            Dim connectedShapeKey As Integer = XmlTools.GetAttributeValue(parent, "ConnectedShapeKey", -1)

            ' A missing ConnectedShapeKey attribute defaults to -1, and -1 returns Nothing, so an
            ' unconnected tip is read as no object rather than an empty one.
            If connectedShapeKey <> -1 Then
                result = New SdoLineTipConnectionInfo
                result.ConnectedShapeKey = connectedShapeKey
                result.ConnectedFunctionPointIndex = XmlTools.GetAttributeValueInteger(parent, "ConnectedFunctionPointIndex")
            End If
        End If
        Return result
    End Function

End Class
