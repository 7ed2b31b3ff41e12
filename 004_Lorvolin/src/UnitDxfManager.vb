' Holds a base folder for DXF files and one drawing root that every page it loads shares, and
' turns a file-name prefix and view orientation into a grouped shape. CreateUnitShape resolves the
' path, loads the file through UnitDxfConverter, keeps only the DETAIL layer, recolours its shapes
' black and groups them. Disposing the manager disposes that root.
Imports Belnedex.DrawingObjects

Public Class UnitDxfManager
    Implements IDisposable

    Private _sdoRoot As SdoRoot = Nothing
    Private _dxfRootFolderPath As String = Nothing
    Private isDisposed As Boolean = False

    Public Sub New(dxfRootFolderPath As String)
        _dxfRootFolderPath = dxfRootFolderPath
        _sdoRoot = New SdoRoot()
    End Sub

    ''' <summary>
    ''' Only a Dispose(True) call frees the root; the flag is set either way, so later calls do
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not isDisposed Then
            If disposing Then
                If Not _sdoRoot Is Nothing Then
                    _sdoRoot.Dispose()
                    _sdoRoot = Nothing
                End If
            End If
        End If
        isDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public ReadOnly Property SdoRoot As SdoRoot
        Get
            Return _sdoRoot
        End Get
    End Property

    Public ReadOnly Property DxfRootFolderPath As String
        Get
            Return _dxfRootFolderPath
        End Get
    End Property

    Public Enum DataOrientationTypes
        平面図 = 1
        側面図 = 2
    End Enum

    Public Class DxfLayerNames
        Public Const OUTLINE = "OUTLINE"
        Public Const DETAIL = "DETAIL"
        Public Const BASIS = "BASIS"
        Public Const SIZE = "SIZE"
        Public Const NOTE = "NOTE"
        Public Const ARRANGE = "ARRANGE"
        Public Const FIX = "FIX"
        Public Const SERVICESPACE = "SERVICESPACE"
        Public Const ETC = "ETC"
        Public Const ZERO = "0"
        Private Sub New()

        End Sub
    End Class

    Public Function GetDxfFilePath(dxfFileNamePrefix As String, dataOrientationType As DataOrientationTypes) As String
        Dim dxfFileName = GetDxfFileName(dxfFileNamePrefix, dataOrientationType)
        Return System.IO.Path.Combine(_dxfRootFolderPath, dxfFileName)
    End Function

    Public Function GetDxfFileName(dxfFileNamePrefix As String, dataOrientationType As DataOrientationTypes) As String
        ' Each * in the prefix becomes the orientation's number; e.g. UNIT_* with 側面図 gives
        ' UNIT_2.dxf. A Nothing prefix throws here, which is before the Try in CreateUnitShape.
        Return dxfFileNamePrefix.Replace("*", CInt(dataOrientationType).ToString()) + ".dxf"
    End Function

    ''' <summary>
    ''' DXFファイルから図形を作成する
    ''' </summary>
    ''' <returns>失敗の場合Nothingを返す</returns>
    Public Function CreateUnitShape(dxfFileNamePrefix As String, dataOrientationType As DataOrientationTypes) As SdoShape
        Dim dxfFilePath = GetDxfFilePath(dxfFileNamePrefix, dataOrientationType)
        Return CreateUnitShape(dxfFilePath)
    End Function

    ''' <summary>
    ''' DXFファイルから図形を作成する
    ''' </summary>
    ''' <returns>失敗の場合Nothingを返す</returns>
    Public Function CreateUnitShape(dxfFilePath As String) As SdoShape
        Dim shape As SdoGroupShape = Nothing      ' 複数図形による集合体のため、SdoGroupShapeとする
        ' A Nothing path yields Nothing; any exception below is swallowed and also yields Nothing,
        ' because shape is only set by the final AddGroup.
        If dxfFilePath IsNot Nothing Then
            Try
                Dim page = UnitDxfConverter.CreateDxfShapePage(dxfFilePath, _sdoRoot)
                If page IsNot Nothing Then
                    Dim shapeList As SdoShapeList = Nothing
                    Dim layer = UnitDxfConverter.GetLayer(page, "DETAIL")
                    If layer IsNot Nothing Then
                        shapeList = page.Shapes.GetLayerShapeList(layer.Key)
                    End If
                    ' A file with no DETAIL layer, or with an empty one, counts as failure and its
                    ' page is freed.
                    If shapeList Is Nothing OrElse shapeList.Count = 0 Then
                        page.Dispose()
                        page = Nothing
                    Else
                        For Each shape2 In shapeList
                            ' Clearing print widths and forcing black gives every unit the same
                            ' line style whatever the DXF held; Refresh applies the changes.
                            shape2.LinePrintWidth.Items.Clear()
                            shape2.LineColor = Color.Black
                            shape2.Refresh()
                        Next
                        ' The page is not disposed on this path because the group was added to its
                        ' shapes.
                        shape = page.Shapes.AddGroup(shapeList.ToParentList(), -1)
                    End If
                End If
            Catch ex As Exception

            End Try
        End If
        Return shape
    End Function

End Class
