' Keeps the document's floors and creates each one through the Floor constructor that sets up its
' drawing page. It offers lookups by page, by key position and by GL flag. No tubing system is
' attached to this collection.
Imports Belnedex.DrawingObjects

Namespace DocumentObjects

    ''' <summary>
    ''' フロアコレクター
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class Floors
        Inherits SpgDocumentCountKeyCollectionBase(Of Floors, Floor)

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
        ''' <param name="key">キー</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateItem(key As Integer) As Object
            Return New Floor(Me, key)
        End Function

        ''' <summary>
        ''' ページオブジェクトから対応するフロアを取得
        ''' </summary>
        ''' <param name="page"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ItemOfPage(page As SdoPage) As Floor
            ' Matches by reference, so only the exact page object a floor holds will find it.
            ' Returns Nothing when none match.
            For Each floor As Floor In Me
                If floor.Page Is page Then
                    Return floor
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' フロアのインデックスを取得
        ''' </summary>
        ''' <param name="fl"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetFloorIndex(fl As Floor) As Integer
            ' Compares keys rather than references and returns the first matching position, or -1
            ' when the key is absent.
            Dim index As Integer = -1
            For i As Integer = 0 To Me.Count - 1
                If Me.ItemAt(i).Key = fl.Key Then
                    index = i
                    Exit For
                End If
            Next
            Return index
        End Function

        ''' <summary>
        ''' GLフロアを取得
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetGLFloor() As Floor
            ' Returns the first floor flagged as GL in enumeration order, or Nothing when no floor
            ' has the flag. GetFloorLevel depends on this result.
            For Each f As Floor In Me
                If f.IsGLFloor Then
                    Return f
                End If
            Next
            Return Nothing
        End Function

#End Region


    End Class

End Namespace
