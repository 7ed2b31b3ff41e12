' Command that zooms in on the page given at construction by calling its ZoomIn with 0. It is
' enabled whenever a page was supplied, with no check of operation or action mode.
Imports Belnedex.DrawingObjects

Public Class ZoomInCommand
    Inherits CommandBase
    Private _page As Belnedex.DrawingObjects.SdoPage = Nothing

#Region "コンストラクタ"
    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)

    End Sub
    Public Sub New(ByVal root As Root, ByVal page As Belnedex.DrawingObjects.SdoPage, ByVal image As Image)
        MyBase.New(root, image)
        _page = page
    End Sub
#End Region


#Region "Textプロパティ"
    Public Overrides ReadOnly Property Text() As String
        Get
            Return _root.TextManager.GetText(Lorvolin.TextResourceKeys.画面_メインウィンドウ, 248)
        End Get
    End Property
#End Region

#Region "Enabledプロパティ"
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim result As Boolean = False

            If _page Is Nothing = False Then
                result = True
            End If

            Return result
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Needs a non-null _page, which only the three-argument constructor sets; Enabled is False
    ''' otherwise.
    ''' </summary>
    Public Overrides Sub Click()
        _page.ZoomIn(0)
    End Sub

End Class
