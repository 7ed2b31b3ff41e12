''' <summary>
''' モデルファクトリの基底クラス
''' </summary>
''' <remarks></remarks>
<Serializable()>
Public MustInherit Class ModelFactry
    ''' <summary>
    ''' Not serialized, so this field is Nothing after deserialization.
    ''' </summary>
    <NonSerialized>
    Protected _undoManager As UndoManager = Nothing

    Public Sub New(ByVal um As UndoManager)
        _undoManager = um
    End Sub
    ''' <summary>
    ''' モデル生成メソッド
    ''' </summary>
    ''' <param name="parentElement">XMLエレメント</param>
    ''' <param name="args">XML入出力制御引数</param>
    ''' <returns></returns>
    ''' <remarks>XMLエレメントから読み込みを行う</remarks>
    Public MustOverride Function Create(ByVal parentElement As System.Xml.XmlElement, ByVal args As ModelXmlIOArgs) As [Object]
End Class
