' Provides a toggle that switches the active page into hand-scroll mode and back. It reads the
' root's active page on every call instead of holding a page of its own. It is enabled whenever an
' active page exists, and shows as checked only while that page is in HandScroll mode.
Imports Belnedex.DrawingObjects

Public Class GripScrollCommand
    Inherits CommandBase

#Region "コンストラクタ"
    Public Sub New(ByVal root As Root, ByVal image As Image)
        MyBase.New(root, image)

    End Sub
#End Region

#Region "Textプロパティ"
    Public Overrides ReadOnly Property Text() As String
        Get
            Return "グリップスクロール"
        End Get
    End Property
#End Region

#Region "Enabledプロパティ"
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim result As Boolean = False

            Select Case True
                'ドキュメントがある
                Case _root.ActiveSdoPage Is Nothing = False
                    result = True
            End Select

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

            ' Enabled is evaluated first and AndAlso short-circuits, so ActiveSdoPage is never
            ' read when it is Nothing.
            If result = True AndAlso Root.ActiveSdoPage.OperationMode <> SdoOperationModes.HandScroll Then
                result = False
            End If

            Return result
        End Get
    End Property
#End Region

#Region "Click"
    Public Overrides Sub Click()
        ' Switching off restores the page's PreOperationMode instead of a fixed mode. A second
        ' click therefore returns the page to the mode recorded before hand-scroll.
        If Root.ActiveSdoPage.OperationMode <> SdoOperationModes.HandScroll Then
            _root.ActiveSdoPage.OperationMode = SdoOperationModes.HandScroll
        Else
            _root.ActiveSdoPage.OperationMode = _root.ActiveSdoPage.PreOperationMode
        End If
    End Sub
#End Region

End Class
