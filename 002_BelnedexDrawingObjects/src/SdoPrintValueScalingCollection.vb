''' <summary>
''' SdoPrintValueScaling のコレクションクラス
''' </summary>
<Serializable()> _
Public Class SdoPrintValueScalingCollection
    Inherits List(Of SdoPrintValueScaling)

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
    Public Sub New(ByVal source As SdoPrintValueScalingCollection)
        ' Import clears this list first and then adds a new copy of each source item, so the
        ' two lists never hold the same item instances.
        Me.Import(source)
    End Sub
    ''' <summary>
    ''' XMLファイルからのインスタンス作成処理
    ''' </summary>
    ''' <param name="parent">
    ''' 作成元インスタンス内容定義のXML子ノード情報
    ''' </param>
    ''' <param name="args">
    ''' XML定義ファイルの読み込みで使用するパラメータクラス
    ''' </param>
    ''' <remarks>
    ''' XMLノード情報から作成されるクラスインスタンスになるように
    ''' XMLノード情報からクラスにデータを読み込みます
    ''' 作成元となるクラスインスタンスのWriteXml()メソッドで書き込まれた
    ''' XMLデータのみ読み込み可能です
    ''' </remarks>
    Public Sub New(ByVal parent As System.Xml.XmlElement, _
                   ByVal args As SdoReadXmlIOArgs)
        Me.LoadXml(parent, args)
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
    Public Overridable Sub Import(ByVal source As SdoPrintValueScalingCollection)
        ' Clearing first makes Import replace the contents rather than append to them.
        Me.Clear()

        Dim item As SdoPrintValueScaling
        For Each item In source
            Me.Add(New SdoPrintValueScaling(item))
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
    ''' <param name="args">
    ''' XML定義ファイルの読み込みで使用するパラメータクラス
    ''' </param>
    ''' <remarks>
    ''' XMLノード情報から作成されるクラスインスタンスになるように
    ''' XMLノード情報からクラスにデータを読み込みます
    ''' 作成元となるクラスインスタンスのWriteXml()メソッドで書き込まれた
    ''' XMLデータのみ読み込み可能です
    ''' </remarks>
    Public Overridable Sub LoadXml(ByVal parent As System.Xml.XmlElement, _
                                   ByVal args As SdoReadXmlIOArgs)
        Me.Clear()

        Dim elmRoot As System.Xml.XmlElement
        ' Each child node is cast to XmlElement, so parent must hold only element children; a
        ' comment or text node cannot be cast.
        For Each elmRoot In parent.ChildNodes
            ' Children with any other name are skipped, and Item elements are added in
            ' document order.
            If elmRoot.Name = "Item" Then
                Me.Add(New SdoPrintValueScaling(elmRoot, args))
            End If
        Next
    End Sub
    ''' <summary>
    ''' ＸＭＬデータ書き込み処理
    ''' </summary>
    ''' <param name="writer">
    ''' ＸＭＬデータ書き込み用インスタンス
    ''' </param>
    ''' <param name="args">
    ''' XML定義ファイルの書き込みで使用するパラメータクラス
    ''' </param>
    ''' <remarks></remarks>
    Public Overridable Sub WriteXml(ByVal writer As Xml.XmlWriter, _
                                    ByVal args As SdoWriteXmlIOArgs)
        Dim item As SdoPrintValueScaling
        For Each item In Me
            ' Each item is wrapped in its own Item element, the name LoadXml looks for, and
            ' the item writes only its content inside it.
            writer.WriteStartElement("Item")
            item.WriteXml(writer, args)
            writer.WriteEndElement()
        Next
    End Sub
#End Region

End Class
