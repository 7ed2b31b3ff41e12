''' <summary>
''' 図形のコレクションを表すクラス
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class SdoShapeList
    Inherits List(Of SdoShape)

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal firstShape As SdoShape)
        MyBase.New()
        Me.Add(firstShape)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal shapes As SdoShapeCollection)
        MyBase.New()
        ' A Nothing argument throws in AddRange.
        Me.AddRange(shapes)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal shapeList As SdoShapeList)
        MyBase.New()
        Me.AddRange(shapeList)
    End Sub

    ''' <summary>
    ''' イニシャライザ
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal collection As IEnumerable(Of SdoShape))
        MyBase.New()
        Me.AddRange(collection)
    End Sub

    ''' <summary>
    ''' 指定された図形リストを含む最小の領域を返します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRangeRect() As SdoRectRegion
        Dim rect As New SdoRectRegion()
        ' For an empty list, the region is returned as InitMaxMin left it.
        rect.InitMaxMin()

        '全てのシェイプの外接矩形の最大座標を裁定
        For Each shape As SdoShape In Me
            ' Each shape's RectRegion widens the region, so the result bounds every shape.
            rect.AddMaxMin(shape.RectRegion)
        Next

        Return rect
    End Function

    ''' <summary>
    ''' 指定されたクラスに変換した <see cref="SdoShapeList"/> を返します。
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToShapeList(Of T As SdoShape)() As SdoShapeList
        Dim list As New SdoShapeList()

        For Each shape As SdoShape In Me
            ' This matches T and its subclasses. The result is still an SdoShapeList that
            ' shares the same shape objects.
            If TypeOf shape Is T Then
                list.Add(shape)
            End If
        Next

        Return list
    End Function

    ''' <summary>
    ''' 親を持たない図形のリストを返します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ToParentList() As SdoShapeList
        Dim list As New SdoShapeList()

        For Each shape As SdoShape In Me
            ' Only shapes without a ParentShape are kept, in their original order.
            If shape.ParentShape Is Nothing Then
                list.Add(shape)
            End If
        Next

        Return list
    End Function
End Class
