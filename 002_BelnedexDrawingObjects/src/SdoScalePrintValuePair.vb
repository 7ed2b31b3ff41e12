Imports Belnedex.DrawingObjects.Utilities

''' <summary>
''' 実スケールと印刷値のペア
''' </summary>
<Serializable()> _
Public Class SdoScalePrintValuePair
    Implements IComparable(Of SdoScalePrintValuePair)

#Region "クラスメンバー変数定義"
    ''' <summary>
    ''' 実スケール
    ''' </summary>
    ''' <remarks></remarks>
    Public Scale As Double = 1.0

    ''' <summary>
    ''' 印刷値
    ''' </summary>
    ''' <remarks></remarks>
    Public PrintValue As Double = 1.0
#End Region

#Region "クラスインスタンス作成処理"
    ''' <summary>
    ''' インスタンス作成処理
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' A default pair has Scale 1.0 and PrintValue 1.0.
        MyBase.New()
    End Sub
    ''' <summary>
    ''' インスタンス作成処理
    ''' </summary>
    ''' <param name="scale">
    ''' 実スケール
    ''' </param>
    ''' <param name="printValue">
    ''' 印刷値
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New(ByVal scale As Double, _
                   ByVal printValue As Double)
        MyBase.New()

        Me.Scale = scale
        Me.PrintValue = printValue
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
    Public Sub New(ByVal source As SdoScalePrintValuePair)
        MyBase.New()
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

    ''' <summary>
    ''' 実行スケール取得処理
    ''' </summary>
    Public ReadOnly Property Value() As Single
        Get
            ' This is recomputed from both fields on every read and is returned as Single, so
            ' it has less precision than the Double fields.
            Return SdoPrintValueScaling.PrintValueToValue(Me.Scale, _
                                                          Me.PrintValue)
        End Get
    End Property

    ''' <summary>
    ''' データコピー処理
    ''' </summary>
    ''' <param name="item">
    ''' コピー元クラスインスタンス
    ''' </param>
    ''' <remarks></remarks>
    Public Sub Import(ByVal item As SdoScalePrintValuePair)
        ' item must not be Nothing; both fields are read from it directly.
        Me.Scale = item.Scale
        Me.PrintValue = item.PrintValue
    End Sub

    ''' <summary>
    ''' データバイト配列作成処理
    ''' </summary>
    ''' <returns>データを格納したバイト配列</returns>
    ''' <remarks></remarks>
    Public Function ToBytes() As Byte()
        ' Byte layout: Scale, then PrintValue. FromBytes reads in the same order, so changing
        ' this order makes existing data unreadable.
        Dim buffer As New List(Of Byte)

        '--- クラスデータ作成
        buffer.AddRange(SerializeTools.ToBytes(Me.Scale))
        buffer.AddRange(SerializeTools.ToBytes(Me.PrintValue))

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

        ' The read order must match ToBytes. startIndex is ByRef so the caller gets back the
        ' position reached after these reads and can continue with the next pair.
        Me.Scale = SerializeTools.ToDouble(bytes, startIndex)
        Me.PrintValue = SerializeTools.ToDouble(bytes, startIndex)

    End Sub

    ''' <summary>
    ''' 比較処理
    ''' </summary>
    ''' <param name="other">比較対象インスタンス</param>
    ''' <returns>
    ''' 比較結果値を返します<para/>
    ''' 0=比較二項目が等しい<para/>
    ''' 1=比較対象項目が比較元項目より小さい<para/>
    ''' -1=比較対象項目が比較元項目より大きい
    ''' </returns>
    ''' <remarks></remarks>
    Public Function CompareTo(ByVal other As SdoScalePrintValuePair) _
           As Integer Implements IComparable(Of SdoScalePrintValuePair).CompareTo
        Dim result As Integer = 0

        ' Only Scale is compared, so pairs with equal Scale but different PrintValue compare
        ' as 0. List.Sort does not keep their original order. other must not be Nothing.
        If Me.Scale < other.Scale Then
            result = -1
        ElseIf Me.Scale > other.Scale Then
            result = 1
        End If

        Return result
    End Function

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

        '--- 判定項目
        Me.Scale = XmlTools.GetAttributeValue(parent, "Scale", Me.Scale)
        ' The current field value is passed as the default, so an absent attribute leaves a
        ' new pair at 1.0.
        Me.PrintValue = XmlTools.GetAttributeValue(parent, "PrintValue", Me.PrintValue)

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
    Public Overridable Sub WriteXml(ByVal writer As Xml.XmlWriter,
                                    ByVal args As SdoWriteXmlIOArgs)
        ' These attribute names must match the ones LoadXml reads.
        XmlTools.WriteAttribute(writer, "Scale", Me.Scale, True)
        XmlTools.WriteAttribute(writer, "PrintValue", Me.PrintValue, True)
    End Sub
End Class
