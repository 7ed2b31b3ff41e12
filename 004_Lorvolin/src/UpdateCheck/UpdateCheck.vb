Namespace UpdateCheck
    ''' <summary>
    ''' Checks for a newer version of the program. CheckStart downloads the update-information XML
    ''' at the URL it was given and compares its version with the running program's
    ''' (My.Application.Info.Version). The XML, in its plainest form:
    ''' <code>
    ''' &lt;UpdateInfo&gt;
    '''   &lt;Version&gt;1.0.0.0&lt;/Version&gt;       newest version, as System.Version reads it
    '''   &lt;Text&gt;...&lt;/Text&gt;                 update text shown when that version is newer
    ''' &lt;/UpdateInfo&gt;
    ''' </code>
    ''' The appSettings entry "UpdateServerBaseAddress" in the program's .config (e.g.
    ''' http://localhost:8040/), when present and not empty, replaces everything before the URL's
    ''' file name, so the check asks that server for the same file. Without it the URL is used as
    ''' given. The download gives up after a few seconds, so the check at start never holds it up.
    ''' </summary>
    Public Class UpdateCheck
        Private _productCode As String = ""
        Private _url As String = ""
        Private _isLatestVer As Boolean = False
        Private _updateInfo As String = Nothing

        Public Sub New(ByVal productCode As String, ByVal url As String)
            _productCode = productCode
            _url = url
            Dim baseAddress As String = System.Configuration.ConfigurationManager.AppSettings("UpdateServerBaseAddress")
            If Not String.IsNullOrWhiteSpace(baseAddress) Then
                _url = baseAddress.TrimEnd("/"c) & "/" & url.Substring(url.LastIndexOf("/"c) + 1)
            End If
        End Sub

        ''' <summary>
        ''' Runs the check: sets IsLatestVer when the running version is the newest, else UpdateInfo
        ''' to the update text. Returns False when the download or the reading fails.
        ''' </summary>
        Public Function CheckStart(ByVal showMessage As Boolean) As Boolean
            _isLatestVer = False
            _updateInfo = Nothing
            Dim info As XDocument
            Try
                Dim request As System.Net.WebRequest = System.Net.WebRequest.Create(_url)
                request.Timeout = 3000
                Using response As System.Net.WebResponse = request.GetResponse(), stream As IO.Stream = response.GetResponseStream()
                    info = XDocument.Load(stream)
                End Using
                Dim newest As Version = Version.Parse(CStr(info.Root.Element("Version")))
                If My.Application.Info.Version >= newest Then
                    _isLatestVer = True
                Else
                    _updateInfo = CStr(info.Root.Element("Text"))
                End If
            Catch ex As Exception
                If showMessage Then
                    MessageBox.Show(_productCode & " (" & _url & "): " & ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return False
            End Try
            Return True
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
