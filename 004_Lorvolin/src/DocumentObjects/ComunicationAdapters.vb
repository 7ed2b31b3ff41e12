' Document-level collection of communication adapters; it passes Nothing as its tubing system, so
' each adapter carries its own TubingSystem instead.
Namespace DocumentObjects
    <Serializable()> _
    Public Class ComunicationAdapters
        Inherits SpgDocumentCountKeyCollectionBase(Of ComunicationAdapters, ComunicationAdapter)

#Region "オブジェクトの作成、初期化"

        Sub New(ByVal document As Document)
            MyBase.New(document, Nothing)
        End Sub

#End Region

#Region "プロパティ、メソッド"

        ''' <summary>
        ''' 通信アダプタの生成
        ''' </summary>
        ''' <param name="key">通信アダプタキー</param>
        ''' <returns>通信アダプタオブジェクト</returns>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object

            ' Factory override that binds each new adapter to this collection and key.
            Return New ComunicationAdapter(Me, key)

        End Function

#End Region
    End Class
End Namespace
