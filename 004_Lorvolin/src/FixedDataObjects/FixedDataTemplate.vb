' Declares a collection class whose base takes the class itself and Integer as type arguments; its
' constructor does no work.
Namespace FixedDataObjects
    Friend Class FixedDataTemplate

        Inherits BaseCollections.DataFixedKeyCollection(Of FixedDataTemplate, Integer)

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub

    End Class
End Namespace
