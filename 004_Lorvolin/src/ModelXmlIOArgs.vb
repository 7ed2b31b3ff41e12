''' <summary>
''' Adds the data version to the folder path held by the base XmlIOArgs, so model LoadXml and
''' WriteXml calls can read both.
''' </summary>
Public Class ModelXmlIOArgs
    Inherits Belnedex.BaseCollections.XmlIOArgs

    Public Sub New(ByVal dataVersion As System.Version, ByVal folderPath As String)
        MyBase.New(folderPath)
        _dataVersion = dataVersion
    End Sub
    Private _dataVersion As System.Version = Nothing
    Public ReadOnly Property DataVersion As System.Version
        Get
            Return _dataVersion
        End Get
    End Property

End Class
