' Defines the nodes of an abstract connection graph and a record of pipe size-up needs.
' AbstructionBase ties a node to an object type and to the document objects it stands for, with
' the first as the main one. AbstructionObject adds a capacity and incoming and outgoing connector
' lists, from which it judges end nodes and counts direct downstream neighbors. SizeUpInfoPipeSet
' holds gas, liquid and discharge flags with a length, and merges another set only when all flags
' agree.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Belnedex.DrawingObjects
Imports Belnedex.DrawingObjects.Internals
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Utilitys
Imports Lorvolin.UtilityModules

Namespace DocumentObjects
    Public Class AbstructionBase
        Private _key As Integer = 0
        Private _relatedObject As Object = Nothing
        Private _relatedObjects As List(Of Object) = Nothing
        Private _objectType As ObjectTypeKeys = ObjectTypeKeys.None

        ''' <summary>
        ''' The given object becomes element 0 of the related list, which is what RelatedObject
        ''' returns.
        ''' </summary>
        Public Sub New(ByVal objType As ObjectTypeKeys, ByVal obj As Object)
            _objectType = objType
            _relatedObjects = New List(Of Object)
            _relatedObjects.Add(obj)
        End Sub
        Public ReadOnly Property ObjectType() As ObjectTypeKeys
            Get
                Return _objectType
            End Get
        End Property
        Public ReadOnly Property RelatedObject() As Object
            Get
                Return _relatedObjects(0)
            End Get
        End Property
        Public ReadOnly Property RelatedObjects() As List(Of Object)
            Get
                Return _relatedObjects
            End Get
        End Property
    End Class
    Public Class AbstructionObject
        Inherits AbstructionBase
        Public Capacity As Double = 0.0#
        Public InConnectors As List(Of AbstructionConnector) = Nothing
        Public OutConnectors As List(Of AbstructionConnector) = Nothing
        Public Sub New(ByVal objType As ObjectTypeKeys, ByVal obj As Object, Optional ByVal capa As Double = 0.0#)
            MyBase.New(objType, obj)
            Capacity = capa
            InConnectors = New List(Of AbstructionConnector)
            OutConnectors = New List(Of AbstructionConnector)
        End Sub
        ''' <summary>
        ''' True when either list is empty, so an isolated node also counts as terminal.
        ''' </summary>
        Public ReadOnly Property IsTerminal As Boolean
            Get
                Return InConnectors.Count = 0 OrElse OutConnectors.Count = 0
            End Get
        End Property
        ''' <summary>
        ''' Looks one step downstream only, counting outgoing connectors whose far object has the
        ''' given type.
        ''' </summary>
        Public Function GetCountOfObjectConnectedDownStream(ByVal objType As ObjectTypeKeys) As Integer
            Dim c As Integer = 0
            For Each connector As AbstructionConnector In OutConnectors
                If connector.OutObject.ObjectType = objType Then
                    c += 1
                End If
            Next
            Return c
        End Function
    End Class
    Public Class SizeUpInfoPipeSet
        Public Gas As Boolean = False
        Public Liquid As Boolean = False
        Public Discharge As Boolean = False
        Public ReadOnly Property NeedSizeUp As Boolean
            Get
                Return Gas OrElse Liquid OrElse Discharge
            End Get
        End Property
        Public Length As Double = 0.0#
        Public Sub Import(base As SizeUpInfoPipeSet)
            Gas = base.Gas
            Liquid = base.Liquid
            Discharge = base.Discharge
            Length = base.Length
        End Sub
        ''' <summary>
        ''' Merges only sets with identical flags; the stored length then becomes the larger one, so
        ''' 5 merged with 8 gives 8. If any flag differs, nothing changes and False is returned.
        ''' </summary>
        Public Function CheckSizeup(newSizeupInfo As SizeUpInfoPipeSet) As Boolean
            Dim result As Boolean = False
            If Gas = newSizeupInfo.Gas AndAlso Liquid = newSizeupInfo.Liquid AndAlso Discharge = newSizeupInfo.Discharge Then
                If Length < newSizeupInfo.Length Then Length = newSizeupInfo.Length
                result = True
            End If
            Return result
        End Function
    End Class
End Namespace
