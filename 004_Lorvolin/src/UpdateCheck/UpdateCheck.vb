Namespace UpdateCheck
    ''' <summary>
    ''' Plain stand-in for the maker's update check. The update server is not part of this build
    ''' and is never contacted: CheckStart reports that the check could not be made, so the
    ''' caller says so when asked (Help) and the start goes on without waiting.
    ''' </summary>
    Public Class UpdateCheck
        Private _productCode As String = ""
        Private _url As String = ""
        Private _isLatestVer As Boolean = False
        Private _updateInfo As String = Nothing

        Public Sub New(ByVal productCode As String, ByVal url As String)
            _productCode = productCode
            _url = url
        End Sub

        ''' <summary>
        ''' Runs the check. Returns False: no update server is reachable from this build, so
        ''' neither "latest" nor update information is known.
        ''' </summary>
        Public Function CheckStart(ByVal showMessage As Boolean) As Boolean
            _isLatestVer = False
            _updateInfo = Nothing
            If showMessage Then
                MessageBox.Show("No update server is available for " & _productCode & " (" & _url & ").", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return False
        End Function

        Public ReadOnly Property IsLatestVer As Boolean
            Get
                Return _isLatestVer
            End Get
        End Property

        ''' <summary>Text of an available update, or Nothing.</summary>
        Public ReadOnly Property UpdateInfo As String
            Get
                Return _updateInfo
            End Get
        End Property

        Public Sub ShowUpdateInfoDialog(ByVal owner As IWin32Window, ByVal isOversea As Boolean)
            If _updateInfo Is Nothing Then Return
            MessageBox.Show(owner, _updateInfo, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class
End Namespace
