' Records one link from a parent tubing system to a child system as a start point, a direction and
' the linked TubingSystem. The constructor sets all three, and each property reads or replaces its
' field directly with no checks, so any field can be changed after the link is built.
Imports Belnedex.DrawingObjects


Namespace DocumentObjects
    ''' <summary>
    ''' 親システムと子システムの接続を表現する
    ''' </summary>
    Public Class SystemLink
        ''' <summary>
        ''' These defaults are always overwritten, because the only constructor assigns all three
        ''' fields.
        ''' </summary>
        Private _point As SdoPoint = New SdoPoint
        Private _direction As LinkDirectionKeys = LinkDirectionKeys.Left
        Private _tubingSystem As TubingSystem = Nothing

        ''' <summary>
        ''' 生成
        ''' </summary>
        Public Sub New(ByVal point As SdoPoint, ByVal direction As LinkDirectionKeys, ByVal ts As TubingSystem)
            ' Values are stored as passed, with no null check, so the linked system may be Nothing
            ' until TubingSystem is set.
            _point = point : _direction = direction : _tubingSystem = ts
        End Sub

        ''' <summary>
        ''' システムリンクの起点
        ''' </summary>
        Public Property Point() As SdoPoint
            Get
                Return _point
            End Get
            Set(ByVal value As SdoPoint)
                _point = value
            End Set
        End Property

        ''' <summary>
        '''リンクの方向
        ''' </summary>
        Public Property Direction() As LinkDirectionKeys
            Get
                Return _direction
            End Get
            Set(ByVal value As LinkDirectionKeys)
                _direction = value
            End Set
        End Property

        ''' <summary>
        ''' リンクされるシステム
        ''' </summary>
        Public Property TubingSystem() As TubingSystem
            Get
                Return _tubingSystem
            End Get
            Set(ByVal value As TubingSystem)
                _tubingSystem = value
            End Set
        End Property
    End Class


End Namespace
