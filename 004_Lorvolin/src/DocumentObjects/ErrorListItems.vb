Imports BaseColl = Lorvolin.BaseCollections
Imports PPG = Lorvolin.PpgGlobalModule


Namespace DocumentObjects
    ''' <summary>
    ''' Error list owned by one document and one tubing system; items are created through CreateItem
    ''' and filled in by the Add overload.
    ''' </summary>
    Public Class ErrorListItems
        Inherits DocumentDataCountKeyCollectionBase(Of ErrorListItems, ErrorListItem)

        ''' <summary>
        ''' The tubing system is stored after the base has kept the document, and items read it back
        ''' through their TubingSystem property.
        ''' </summary>
        Public Sub New(ByVal document As Document, ByVal ts As TubingSystem)
            MyBase.New(document)
            Me._tubingSystem = ts
        End Sub

        ''' <summary>アイテム追加</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overloads Function Add(ByVal errorTypeKey As ErrorListTypeKeys, message As String, Optional ByVal errorLevel As ErrorLevelKeys = ErrorLevelKeys.Exclamation, Optional obj As Object = Nothing) As ErrorListItem
            ' The parameterless Add supplies a new item, and then every field is set; errorLevel
            ' defaults to Exclamation and obj defaults to Nothing.
            Dim item As ErrorListItem = Me.Add()
            item.ErrorTypeKey = errorTypeKey
            item.ErrorMessage = message
            item.ErrorLevel = errorLevel
            item.RelatedObject = obj
            Return item
        End Function

        '----------------------------------------------------------------------------------
        ' アイテムの生成
        '----------------------------------------------------------------------------------
        ''' <summary>子アイテムの作成</summary>
        ''' <param name="key"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function CreateItem(ByVal key As Integer) As Object
            ' Built without a related object; the Add overload sets it afterwards.
            Return New ErrorListItem(Me, key)
        End Function

        Private _tubingSystem As TubingSystem = Nothing
        ''' <summary>この部位が設置されている系統</summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property TubingSystem As TubingSystem
            Get
                Return Me._tubingSystem
            End Get
        End Property
    End Class

End Namespace
