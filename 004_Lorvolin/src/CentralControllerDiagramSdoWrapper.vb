Imports Belnedex.DrawingObjects

''' <summary>
''' Owns the SdoRoot of a centralized controller diagram: one square page of BlockCount blocks
''' of 200 units, on which CentralControllerDiagramGenerater places the controllers.
''' </summary>
Public Class CentralControllerDiagramSdoWrapper
    Inherits SdoWrapperBase

    Private _blockCount As Integer = 10

    Public Sub New(ByVal root As Root)
        MyBase.New(root)
    End Sub

    Public Property BlockCount As Integer
        Get
            Return _blockCount
        End Get
        Set(ByVal value As Integer)
            _blockCount = value
        End Set
    End Property

    ''' <summary>Adds a page shown in container, set up with layers and grid.</summary>
    Public Overloads Function AddSdoPage(ByVal container As System.Windows.Forms.Control) As SdoPage
        Dim page As New SdoPage(_sdo)
        page.Tag = Nothing
        page.OwnerContainer = container
        page.UndoBuffers.Enabled = False
        Me.InitializeSdoPage(page)
        Return page
    End Function

    ''' <summary>Sizes the paper to BlockCount blocks after the grid is laid.</summary>
    Public Overrides Sub RefreshDrawArea(Optional ByVal page As SdoPage = Nothing)
        If page Is Nothing Then Return
        MyBase.RefreshDrawArea(page)
        page.PaperOriginalSize = New System.Drawing.Size(200 * _blockCount, 200 * _blockCount)
    End Sub

    ''' <summary>Copies every shape of the diagram page except the grid into shapes.</summary>
    Public Sub InitShapes(ByVal shapes As SdoShapeCollection, ByVal sourcePage As SdoPage)
        For Each sh As SdoShape In sourcePage.Shapes
            If sh.LayerKey = PpgGlobalModule.ReservedLayerKeys.Grid Then Continue For
            Dim shape As SdoShape = shapes.Add(sh.ShapeType, -1, -1)
            shape.Import(sh)
        Next
    End Sub

End Class
