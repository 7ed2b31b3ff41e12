Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' SdoScalePrintValuePair のコレクションクラス
''' </summary>
<Serializable()> _
Public Class SdoScalePrintValuePairCollection
    Inherits List(Of SdoScalePrintValuePair)

#Region "クラスインスタンス作成処理"
    ''' <summary>
    ''' インスタンス作成処理
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' 複製によるインスタンス作成処理
    ''' </summary>
    ''' <param name="source">
    ''' 複製元クラスのインスタンス
    ''' </param>
    ''' <remarks>
    ''' 複製元クラスのデータをコピーします
    ''' </remarks>
    Public Sub New(ByVal source As SdoScalePrintValuePairCollection)
        ' The copy holds new pair instances, so editing one collection's pairs does not affect
        ' the other.
        Me.Import(source)
    End Sub
    ''' <summary>
    ''' XMLファイルからのインスタンス作成処理
    ''' </summary>
    ''' <param name="parent">
    ''' 作成元インスタンス内容定義のXML子ノード情報
    ''' </param>
    ''' <remarks>
    ''' XMLノード情報から作成されるクラスインスタンスになるように
    ''' XMLノード情報からクラスにデータを読み込みます
    ''' 作成元となるクラスインスタンスのWriteXml()メソッドで書き込まれた
    ''' XMLデータのみ読み込み可能です
    ''' </remarks>
    Public Sub New(ByVal parent As System.Xml.XmlElement)
        Me.LoadXml(parent)
    End Sub
    ''' <summary>
    ''' バイトデータからのインスタンス作成処理
    ''' </summary>
    ''' <param name="bytes">バイトデータ配列</param>
    ''' <param name="startIndex">データ開始位置</param>
    ''' <remarks>
    ''' byte配列から作成されるクラスインスタンスになるように
    ''' byte配列からクラスにデータを読み込みます
    ''' 作成元となるクラスインスタンスのToData()メソッドで書き込まれた
    ''' byte配列のみ読み込み可能です
    ''' </remarks>
    Public Sub New(ByVal bytes() As Byte, _
                   ByRef startIndex As Integer)
        MyBase.New()

        Me.FromBytes(bytes, startIndex)
    End Sub
#End Region

#Region "データ操作処理"
    ''' <summary>
    ''' データコピー処理
    ''' </summary>
    ''' <param name="source">
    ''' コピー元クラスインスタンス
    ''' </param>
    ''' <remarks></remarks>
    Public Overridable Sub Import(ByVal source As SdoScalePrintValuePairCollection)
        ' Clearing first makes Import replace the contents rather than append to them.
        Me.Clear()

        Dim item As SdoScalePrintValuePair
        For Each item In source
            Me.Add(New SdoScalePrintValuePair(item))
        Next
    End Sub

    ''' <summary>
    ''' データバイト配列作成処理
    ''' </summary>
    ''' <returns>データを格納したバイト配列</returns>
    ''' <remarks></remarks>
    Public Function ToBytes() As Byte()
        ' Byte layout: the item count, then each pair's bytes in list order. For example, two
        ' pairs give count 2, Scale0, PrintValue0, Scale1, PrintValue1.
        Dim buffer As New List(Of Byte)

        '--- 要素数作成
        buffer.AddRange(SerializeTools.ToBytes(Me.Count))

        Dim item As SdoScalePrintValuePair
        For Each item In Me
            buffer.AddRange(item.ToBytes())
        Next

        Return buffer.ToArray
    End Function

    ''' <summary>
    ''' バイト配列からインスタンス作成処理 
    ''' </summary>
    ''' <param name="bytes">インスタンスデータのバイト配列</param>
    ''' <param name="startIndex">インスタンスデータのバイト配列の開始位置</param>
    ''' <remarks>
    ''' byte配列から作成されるクラスインスタンスになるように
    ''' byte配列からクラスにデータを読み込みます
    ''' 作成元となるクラスインスタンスのToData()メソッドで書き込まれた
    ''' byte配列のみ読み込み可能です
    ''' </remarks>
    Public Sub FromBytes(ByVal bytes() As Byte, _
                         ByRef startIndex As Integer)

        ' Clearing first makes FromBytes replace the contents rather than append to them.
        Me.Clear()

        '--- 要素数取得
        Dim count As Integer = SerializeTools.ToInteger(bytes, startIndex)

        Dim index As Integer
        ' A count of zero or less adds nothing. Each new pair reads from startIndex and moves
        ' it past its own data, ready for the next pair.
        For index = 0 To count - 1
            '--- データ追加
            Me.Add(New SdoScalePrintValuePair(bytes, startIndex))
        Next

    End Sub
#End Region

#Region "XMLデータ入出力処理"
    ''' <summary>
    ''' ＸＭＬデータ読み込み処理
    ''' </summary>
    ''' <param name="parent">
    ''' 作成元インスタンス内容定義のXML子ノード情報
    ''' </param>
    ''' <remarks>
    ''' XMLノード情報から作成されるクラスインスタンスになるように
    ''' XMLノード情報からクラスにデータを読み込みます
    ''' 作成元となるクラスインスタンスのWriteXml()メソッドで書き込まれた
    ''' XMLデータのみ読み込み可能です
    ''' </remarks>
    Public Overridable Sub LoadXml(ByVal parent As System.Xml.XmlElement)
        Me.Clear()

        Dim elmRoot As System.Xml.XmlElement
        ' Each child node is cast to XmlElement, so parent must hold only element children.
        For Each elmRoot In parent.ChildNodes
            ' Items are added in document order and are not sorted by Scale on load.
            If elmRoot.Name = "Item" Then
                Me.Add(New SdoScalePrintValuePair(elmRoot))
            End If
        Next
    End Sub
    ''' <summary>
    ''' ＸＭＬデータ書き込み処理
    ''' </summary>
    ''' <param name="writer">
    ''' ＸＭＬデータ書き込み用インスタンス
    ''' </param>
    ''' <remarks></remarks>
    Public Overridable Sub WriteXml(ByVal writer As Xml.XmlWriter,
                                    ByVal args As SdoWriteXmlIOArgs)
        Dim item As SdoScalePrintValuePair
        For Each item In Me
            ' The element name must match the "Item" name LoadXml filters on.
            writer.WriteStartElement("Item")
            item.WriteXml(writer, args)
            writer.WriteEndElement()
        Next
    End Sub
#End Region

End Class
