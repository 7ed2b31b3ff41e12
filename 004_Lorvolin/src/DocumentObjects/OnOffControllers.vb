' Holds the document's on/off controllers without a tubing system of its own. Each controller
' created here sets up its addresses in its constructor, while its tubing system is assigned per
' item.
Imports System
Imports Belnedex.DrawingObjects

Namespace DocumentObjects

    ''' <summary>
    ''' On/Offコントローラーコレクション
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Friend Class OnOffControllers
        Inherits SpgDocumentCountKeyCollectionBase(Of OnOffControllers, OnOffController)

#Region "Constructors"

        ''' <summary>
        ''' コンストラクタ(Document)
        ''' </summary>
        ''' <param name="document"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal document As Document)
            ' Casting Nothing to TubingSystem selects the base constructor overload that takes a
            ' tubing system.
            MyBase.New(document, CType(Nothing, TubingSystem))
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' アイテムを作成
        ''' </summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            Return New OnOffController(Me, key)
        End Function

#End Region

    End Class

End Namespace
