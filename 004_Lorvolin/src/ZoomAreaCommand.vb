' Command that switches the active page into area-zoom mode. It uses whatever page the root
' currently reports as active instead of one fixed at construction. It is enabled whenever such a
' page exists and shows as checked while that page is in AreaZoom mode.
Imports Belnedex.DrawingObjects

Public Class ZoomAreaCommand
    Inherits CommandBase

#Region "コンストラクタ"
    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)

    End Sub
#End Region

#Region "Textプロパティ"
    Public Overrides ReadOnly Property Text() As String
        Get
            Return "指定エリア拡大"
        End Get
    End Property
#End Region

#Region "Enabledプロパティ"
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim result As Boolean = False

            'ドキュメントがある
            If _root.ActiveSdoPage Is Nothing = False Then
                result = True
            End If

            Return result
        End Get
    End Property
#End Region

#Region "Checked"
    Public Overrides Function CheckedSupported() As Boolean
        Return True
    End Function

    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            Dim result As Boolean = Enabled

            ' Enabled is checked first and AndAlso short-circuits, so ActiveSdoPage is not read
            ' when it is Nothing.
            If result = True AndAlso Root.ActiveSdoPage.OperationMode <> SdoOperationModes.AreaZoom Then
                result = False
            End If

            Return result
        End Get
    End Property
#End Region

#Region "Click"
    ''' <summary>
    ''' Click only enters AreaZoom and has no branch to leave it, so clicking again while checked
    ''' leaves the mode unchanged.
    ''' </summary>
    Public Overrides Sub Click()
        Root.ActiveSdoPage.OperationMode = SdoOperationModes.AreaZoom
    End Sub
#End Region

End Class
