' Stand-in for the maker's CAD runtime (Belnedex.CadDrawing / Belnedex.CadRuntime on Teigha),
' which cannot be had here and is not rebuilt. Start-up creates and disposes its services; a CAD
' page shape is a plain group shape; CadPageData passes a DXF file through unchanged and refuses
' DWG files, so the DXF background import runs on the project's own DXF reader.
Imports Belnedex.DrawingObjects

Namespace Belnedex.CadRuntime
    Public Class CadRuntimeServices
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace Belnedex.CadDrawing.CadPageConverter
    Public Enum TeighaEntityTypes
        Arc
        Line
        Text
        MText
        Polyline2
        Polyline3
    End Enum
End Namespace

Namespace Belnedex.CadDrawing

    Public Class CadPageServices
        Implements IDisposable
        ''' <summary>Makes CAD page shapes; every other kind as the standard shapes.</summary>
        Public Shared Function CreateShapeExtension(ByVal shapes As SdoShapeCollection, ByVal shapeType As SdoShapeTypes, ByVal key As Integer, ByVal layerKey As Integer) As SdoShape
            If shapeType = SdoShapeTypes.CADページ Then Return New CadPageShape(shapes, key, layerKey)
            Return SdoShapeCollection.CreateShapeStandard(shapes, shapeType, key, layerKey)
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>A CAD page placed on a drawing, held as a group of shapes.</summary>
    Public Class CadPageShape
        Inherits SdoGroupShape
        Public Sub New(ByVal ownerCollection As SdoShapeCollection, ByVal key As Integer, ByVal layerKey As Integer)
            MyBase.New(ownerCollection, key, layerKey)
        End Sub
        Public Overrides ReadOnly Property ShapeType() As SdoShapeTypes
            Get
                Return SdoShapeTypes.CADページ
            End Get
        End Property
    End Class

    Public Class CadPageData
        Implements IDisposable
        Public Enum FileFormats
            Dxf
        End Enum
        Public Enum FileVersions
            AutoCad2000
        End Enum
        Private _fileName As String

        ''' <summary>Nothing when the file was taken; a DWG cannot be read without the runtime.</summary>
        Public Function LoadFile(ByVal fileName As String) As Exception
            If Not System.IO.File.Exists(fileName) Then Return New System.IO.FileNotFoundException(fileName)
            If Not System.IO.Path.GetExtension(fileName).Equals(".dxf", StringComparison.OrdinalIgnoreCase) Then Return New NotSupportedException("A DWG file cannot be read without the CAD runtime.")
            _fileName = fileName
            Return Nothing
        End Function
        ''' <summary>Blocks stay as they are without the runtime.</summary>
        Public Sub Explode()
        End Sub
        ''' <summary>Writes the loaded DXF to the path; Nothing on success.</summary>
        Public Function SaveFile(ByVal fileName As String, ByVal format As FileFormats, ByVal version As FileVersions, ByVal overwrite As Boolean) As Exception
            If _fileName Is Nothing Then Return New InvalidOperationException("No file is loaded.")
            Try
                System.IO.File.Copy(_fileName, fileName, True)
                Return Nothing
            Catch ex As Exception
                Return ex
            End Try
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace
