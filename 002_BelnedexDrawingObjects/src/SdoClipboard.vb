' Wraps the Windows Forms Clipboard so that clipboard errors never reach callers. The read methods
' swallow any exception and fall back to a default: False, an empty string, or Nothing for T.
' SetText and the single-object SetData both funnel into the array overload of SetData. That
' overload builds one DataObject holding optional text plus each given object and places it on the
' clipboard. If that fails, it shows a warning dialog instead of throwing.
Imports System.Windows.Forms

Friend Class SdoClipboard

    Public Shared Function ContainsText() As Boolean
        Dim contains As Boolean = False
        Try
            If Clipboard.ContainsText() = True Then
                ' Text that is present but zero-length counts as absent.
                If Clipboard.GetText().Length > 0 Then
                    contains = True
                End If
            End If
        Catch ex As Exception
        End Try
        Return contains
    End Function

    Public Shared Function Contains(ByVal dataType As Type) As Boolean
        Dim bResult As Boolean = False
        Try
            Dim iData As IDataObject
            iData = Clipboard.GetDataObject
            If iData Is Nothing = False Then
                If iData.GetDataPresent(dataType) = True Then bResult = True
            End If
        Catch ex As Exception
        End Try
        Return bResult
    End Function

    Public Shared Function GetText() As String
        Dim data As String = ""
        Try
            data = Clipboard.GetText()
        Catch ex As Exception
        End Try
        Return data
    End Function

    Public Shared Function GetData(Of T)() As T
        Dim data As T = Nothing
        Try
            Dim ido As IDataObject = Clipboard.GetDataObject
            If ido Is Nothing = False Then
                ' If the stored object cannot be converted to T, the cast exception is caught and
                ' the default of T is returned.
                data = CType(ido.GetData(GetType(T)), T)
            End If
        Catch
        End Try
        Return data
    End Function

    Public Shared Sub SetText(ByVal text As String)
        SetData(text, Nothing)
    End Sub

    Public Shared Sub SetData(ByVal text As String, ByVal data As Object)
        SetData(text, New Object() {data})
    End Sub

    Public Shared Sub SetData(ByVal text As String, ByVal datas As Object())
        Dim bComplete As Boolean = True
        Try
            Dim dataObj As New DataObject
            If text Is Nothing = False Then
                dataObj.SetText(text)
            End If
            If datas Is Nothing = False Then
                For Each o As Object In datas
                    ' SetData with a bare object registers it under its own type as the format,
                    ' which is what Contains(Type) and GetData(Of T) look up.
                    dataObj.SetData(o)
                Next
            End If
            ' Passing True keeps the data on the clipboard after this application exits.
            Clipboard.SetDataObject(dataObj, True)
        Catch ex As Exception
            bComplete = False
        End Try
        If bComplete = False Then
            ' The Japanese message says the clipboard could not be set and asks the user to do the
            ' operation again; the dialog caption is the product name.
            Dim message As String = "クリップボードにデータを設定できませんでした。" _
                                    & System.Environment.NewLine _
                                    & "作業を再度行ってください。"
            MessageBox.Show(message, _
                            Application.ProductName, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
        End If
    End Sub

End Class
