''' <summary>
''' Argument objects passed through XML reading and writing. The reader form carries a
''' string-to-object dictionary and the writer form an object-to-string dictionary; each creates an
''' empty dictionary when none is given. Both derive DataSubFolderPath by joining the base folder
''' with a sub folder name, which defaults to ShapeData.Files.
''' </summary>
Public Class SdoReadXmlIOArgs
    Inherits SdoXmlIOArgs
    ''' <summary>
    ''' Never Nothing after construction, because the three-argument constructor substitutes an
    ''' empty dictionary.
    ''' </summary>
    Public ReadOnly StringToObjectDic As Dictionary(Of String, Object) = Nothing

    Public Sub New(ByVal folderPath As String)
        Me.New(folderPath, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal folderPath As String, ByVal stringToObjectDictionary As Dictionary(Of String, Object))
        Me.New(folderPath, stringToObjectDictionary, Nothing)
    End Sub

    Public Sub New(ByVal folderPath As String, ByVal stringToObjectDictionary As Dictionary(Of String, Object), ByVal dataSubFolderName As String)
        MyBase.New(folderPath, dataSubFolderName)
        StringToObjectDic = stringToObjectDictionary
        If StringToObjectDic Is Nothing Then
            StringToObjectDic = New Dictionary(Of String, Object)()
        End If
    End Sub

End Class

Public Class SdoWriteXmlIOArgs
    Inherits SdoXmlIOArgs
    ''' <summary>
    ''' Never Nothing after construction, because the constructor substitutes an empty dictionary.
    ''' </summary>
    Public ReadOnly ObjectToStringDic As Dictionary(Of Object, String) = Nothing
    Public Sub New(ByVal folderPath As String)
        Me.New(folderPath, Nothing)
    End Sub

    Public Sub New(ByVal folderPath As String, ByVal objectToStringDictionary As Dictionary(Of Object, String))
        ' The writer always passes Nothing for the sub folder name, so it always uses the default
        ' name.
        MyBase.New(folderPath, Nothing)
        ObjectToStringDic = objectToStringDictionary
        If ObjectToStringDic Is Nothing Then
            ObjectToStringDic = New Dictionary(Of Object, String)()
        End If
    End Sub

End Class

Public MustInherit Class SdoXmlIOArgs
    Inherits Belnedex.BaseCollections.XmlIOArgs
    Public ReadOnly DataSubFolderPath As String = Nothing '相対的なSub Objectの読み込みの基点となるFolder
    ''' <summary>
    ''' Left writable so code can record that an error occurred while reading or writing.
    ''' </summary>
    Public HasError As Boolean = False
    Public Sub New(ByVal baseFolderPath As String, ByVal dataSubFolderName As String)
        MyBase.New(baseFolderPath)
        If dataSubFolderName Is Nothing Then
            dataSubFolderName = "ShapeData.Files"
        End If
        ' The path is combined once here, so changes to the folder name after construction have no
        ' effect.
        DataSubFolderPath = System.IO.Path.Combine(baseFolderPath, dataSubFolderName)
    End Sub
End Class
