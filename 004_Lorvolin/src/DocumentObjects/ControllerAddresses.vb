' Keyed list of controller addresses owned by a controller object; a ComunicationAdapter, for
' example, passes itself in. Besides the base collection behaviour, it looks addresses up by the
' pair of tubing system key and indoor unit key. Contains reports whether such an address exists,
' and Search returns it.
Namespace DocumentObjects

    <Serializable()> _
    Public Class ControllerAddresses
      Inherits SpgDocumentCountKeyCollectionBase(Of ControllerAddresses, ControllerAddress)

      ''' <summary>
      ''' Owner of this list, held as Object so any controller type can own addresses; it is exposed
      ''' read-only through Controller.
      ''' </summary>
      Private _controller As Object = Nothing

#Region "オブジェクトの作成、初期化"

      Public Sub New(ByVal document As Document, ByVal controller As Object)
        MyBase.New(document, Nothing)
        _controller = controller
      End Sub

#End Region

#Region "プロパティ、メソッド"

      Protected Overrides Function CreateItem(ByVal key As Integer) As Object

            Return New ControllerAddress(Me, key)
        End Function

        ''' <summary>
        ''' 指定された系統と室内機の組み合わせがあるかを返す
        ''' </summary>
        ''' <param name="systemKey">系統キー</param>
        ''' <param name="indoorUnitKey">室内機キー</param>
        ''' <returns></returns>
        Public Function Contains(ByVal systemKey As Integer, ByVal indoorUnitKey As Integer) As Boolean
            Dim result As Boolean = False
            ' Linear scan in which addresses without an indoor unit are skipped and both keys must
            ' match. For systemKey 1 and indoorUnitKey 4, a unit with key 4 in system 2 does not
            ' match.
            For Each item As ControllerAddress In Me
                If item.IndoorUnit IsNot Nothing Then
                    If item.IndoorUnit.OwnerCollection.TubingSystem.Key = systemKey And _
                       item.IndoorUnit.Key = indoorUnitKey Then
                        result = True
                        Exit For
                    End If
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' 指定された系統と室内機の組み合わせの宛先を返す
        ''' </summary>
        ''' <param name="systemKey">系統キー</param>
        ''' <param name="indoorUnitKey">室内機キー</param>
        ''' <returns></returns>
        Public Function Search(ByVal systemKey As Integer, ByVal indoorUnitKey As Integer) As ControllerAddress
            Dim result As ControllerAddress = Nothing
            ' Uses the same matching as Contains; the first match in enumeration order is
            ' returned, and Nothing when none matches.
            For Each item As ControllerAddress In Me
                If item.IndoorUnit IsNot Nothing Then
                    If item.IndoorUnit.OwnerCollection.TubingSystem.Key = systemKey And _
                       item.IndoorUnit.Key = indoorUnitKey Then
                        result = item
                        Exit For
                    End If
                End If
            Next
            Return result
        End Function

        Public ReadOnly Property Controller() As Object
            Get
                Return _controller
            End Get
        End Property

#End Region

    End Class
End Namespace
