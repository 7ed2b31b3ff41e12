' Holds a picture's tiles as an ordered list. Add and AddRange append, Clear empties, and
' enumeration yields tiles in insertion order, which is the order in which they are drawn and
' serialized.
Imports System.Collections.Generic

<Serializable> _
Public Class SdoDivideImageCollection
    Implements IEnumerable(Of SdoDivideImageItem)

    Private _items As New List(Of SdoDivideImageItem)

    Public ReadOnly Property Count As Integer
        Get
            Return _items.Count
        End Get
    End Property
    ''' <summary>
    ''' Zero-based; an index outside the list makes List throw ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As SdoDivideImageItem
        Get
            Return _items(index)
        End Get
    End Property

    Public Sub Clear()
        Me._items.Clear()
    End Sub

    Public Sub Add(ByVal item As SdoDivideImageItem)
        Me._items.Add(item)
    End Sub
    Public Sub AddRange(ByVal collection As IEnumerable(Of SdoDivideImageItem))
        Me._items.AddRange(collection)
    End Sub

#Region "IEnmerable"
    Public Function GetEnumerator() As IEnumerator(Of SdoDivideImageItem) Implements IEnumerable(Of SdoDivideImageItem).GetEnumerator
        Return CType(Me._items.GetEnumerator, IEnumerator(Of SdoDivideImageItem))
    End Function
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return CType(Me._items.GetEnumerator, System.Collections.IEnumerator)
    End Function
#End Region
End Class
