' Loads a tab-separated, Shift_JIS text table once in the constructor into a dictionary from
' resource key to string, keeping only the Japanese or English column that matches the application
' mode. Lookups then read that dictionary: a missing key yields an empty string, offset overloads
' add their numbers to the key first, and GetFormattedText substitutes $$1, $$2 and so on with its
' arguments. InitializeWindow walks a form's control tree, treats each control's Tag as a key for
' its text and applies fonts whose names and sizes are themselves entries of the same table, so
' those entries must load before any window is set up.
Option Explicit On
Option Strict On
Imports System.Windows.Forms

Public Class TextManager
    Implements IDisposable
    '*現在はWindowsフォームにおいて、データベースの文字を表示する目的にしか利用されていない。
    '*Windows上の文字列については「T」を基本として、文字列を一箇所レコードに集約に目的化している。
    '*これは、バージョンアップ時の辞書情報のアップデートとフォームデータを分割させ、
    '*レビジョン管理の合理化を狙っている意図がある。

    ''' <summary> 参照するルートコントロール。 </summary>
    Dim _root As Root = Nothing

    ''' <summary>
    ''' Starting at None (-1) and adding one per field maps the first field to ID, the second to 日本語
    ''' and the third to 英語; any further fields get values outside the enum and match no Case.
    ''' </summary>
    Private Enum FieldIndexKeys As Integer
        None = -1
        ID = 0
        日本語
        英語
    End Enum

    '*基本置き換え文字
    Private Const _replaceBaseChar As String = "$$"
    '*内部データ
    Dim _dic As New Dictionary(Of TextResourceKeys, String)
    Dim _fontName As String = ""
    Dim _fontSize As Single = 0
    Dim _pFontName As String = ""
    Dim _pFontSize As Single = 0
    Private disposedValue As Boolean = False ' 重複する呼び出しを検出するには
    ''' <summary>
    ''' コンストラクタです。
    ''' </summary>
    ''' <param name="root">ルートコントロール。</param>
    ''' <param name="languageDatabaseFilePath">辞書データファイル。</param>
    Public Sub New(ByVal root As Root, ByVal languageDatabaseFilePath As String)
        _root = root

        ' Fields are split on tabs, may be quoted, and keep surrounding spaces because trimming is
        ' off; an unreadable file throws out of the constructor, since nothing here catches.
        Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(languageDatabaseFilePath, System.Text.Encoding.GetEncoding("Shift_JIS"))
            parser.TextFieldType = FileIO.FieldType.Delimited
            parser.SetDelimiters(New String() {vbTab})
            parser.HasFieldsEnclosedInQuotes = True
            parser.TrimWhiteSpace = False
            '*一行ごと取得します。
            While (Not parser.EndOfData)
                Dim vline() = parser.ReadFields
                Dim fieldIndex As FieldIndexKeys = FieldIndexKeys.None
                Dim key As TextResourceKeys = Nothing
                Dim value As String = ""
                ' A row whose first field is [ID] is the header line and is skipped.
                If vline(0) = "[ID]" Then
                    '*解析済みヘッダ
                Else
                    For Each vfield In vline
                        fieldIndex = CType(fieldIndex + 1, FieldIndexKeys)
                        Select Case fieldIndex
                            Case FieldIndexKeys.ID
                                ' CInt on a non-numeric ID throws, which ends the whole load.
                                key = CType(CInt(vfield), TextResourceKeys)
                            Case FieldIndexKeys.日本語
                                ' In 国内 mode the Japanese column is kept and the loop stops; in
                                ' 海外版 that column is passed over and the English one kept. A row
                                ' lacking the needed column, or any other mode, stores an empty
                                ' string for the key.
                                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                                    value = vfield
                                    Exit For
                                End If
                            Case FieldIndexKeys.英語
                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                    value = vfield
                                    Exit For
                                End If
                        End Select
                    Next
                    ' Duplicate IDs keep the first value; each later one only triggers a message
                    ' box showing its ID and the dropped text.
                    If Not _dic.ContainsKey(key) Then
                        _dic.Add(key, value)
                    Else
                        MessageBox.Show("this id is invalid." & vbCrLf & CInt(key).ToString & ":" & value, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                End If
            End While
        End Using
    End Sub
    ''' <summary>
    ''' 定数の足し算を行います。
    ''' </summary>
    ''' <param name="key">計算するベースのID</param>
    ''' <param name="offset">ベース計算用オフセット</param>
    ''' <param name="index">個別オフセット</param>
    ''' <returns>計算結果のキー</returns>
    Public Function GetTextID(ByVal key As TextResourceKeys, ByVal offset As TestResourceOffsetKeys, ByVal index As Integer) As TextResourceKeys
        ' Plain integer sum: with key 1000, an offset whose value is 100 and index 3, the result
        ' is key 1103, whether or not such a key is defined.
        Return CType(CInt(key) + CInt(offset) + index, TextResourceKeys)
    End Function
    ''' <summary>
    ''' 指定のキーのテキストを取得します。
    ''' </summary>
    ''' <param name="key">キーを指定します。</param>
    ''' <returns>取得された文字列を返します。 取得できない場合は空文字列が返されます。</returns>
    Public Function GetText(ByVal key As TextResourceKeys) As String
        ' Unknown keys give an empty string instead of throwing, so callers such as
        ' GetFormattedText can simply test Length.
        If Not _dic.ContainsKey(key) Then
            Return ""
        End If
        Return _dic(key)
    End Function
    Public Function GetText(ByVal key As TextResourceKeys, ByVal offset As TestResourceOffsetKeys) As String
        Return GetText(CType(CInt(key) + CInt(offset), TextResourceKeys))
    End Function
    Public Function GetText(ByVal key As TextResourceKeys, ByVal offset As TestResourceOffsetKeys, ByVal index As Integer) As String
        Return GetText(CType(CInt(key) + CInt(offset) + index, TextResourceKeys))
    End Function
    Public Function GetText(ByVal key As Integer) As String
        Return GetText(CType(key, TextResourceKeys))
    End Function
    Public Function GetText(ByVal key As TextResourceKeys, ByVal offset As Integer) As String
        ' The integer here is the per-item index, added on top of the Base offset.
        Return GetText(key, TestResourceOffsetKeys.Base, offset)
    End Function
    ''' <summary>
    ''' 指定の定数のテキストに配列の置換を行います。
    ''' </summary>
    ''' <param name="key">計算するID</param>
    ''' <param name="list">置換配列</param>
    ''' <returns>文字列変換結果を返します。</returns>
    Public Function GetFormattedText(ByVal key As Integer, ByVal ParamArray list() As String) As String
        Return GetFormattedText(CType(key, TextResourceKeys), list)
    End Function
    Public Function GetFormattedText(ByVal key As TextResourceKeys, ByVal ParamArray list() As String) As String
        Dim vtext As String = GetText(key)
        ' Placeholders are one-based: $$1 takes list(0). For text "$$1 not found" and list
        ' {"a.txt"} the result is "a.txt not found"; placeholders with no matching argument stay
        ' in the text, and an empty looked-up text is returned as it is.
        If vtext.Length > 0 Then
            Dim vbase As Integer = list.Length
            For vindex As Integer = 1 To vbase
                Dim vkey As String = _replaceBaseChar & vindex.ToString
                If vtext.IndexOf(vkey) >= 0 Then
                    vtext = Replace(vtext, vkey, list(vindex - 1))
                End If
            Next
        End If
        Return vtext
    End Function

    ''' <summary>
    ''' Windowの初期化を行います。
    ''' </summary>
    ''' <param name="container">対象のカレントフォームをセットしてください。</param>
    Public Sub InitializeWindow(ByVal container As Control)
        ' Any failure below, such as CSng on an empty or non-numeric size text, jumps to ERROR1,
        ' which shows the error and leaves the remaining controls of this container untouched.
        On Error GoTo ERROR1
        '*initialize param
        _fontName = GetText(TextResourceKeys.DefaultFixedFont)
        _fontSize = CSng(GetText(TextResourceKeys.DefaultFixedFontSize))
        _pFontName = GetText(TextResourceKeys.DefaultPropotionalFont)
        _pFontSize = CSng(GetText(TextResourceKeys.DefaultPropotionalFontSize))
        With container
            ' A container with a non-empty Tag gets its caption from that Tag converted to a key;
            ' the font is set either way.
            If Len(.Tag) > 0 Then
                .Text = GetText(CType(.Tag, TextResourceKeys))
            End If
            .Font = New System.Drawing.Font(_fontName, _fontSize)
            For Each ctrl As Control In .Controls
                '*set ctrl text
                InitializeControl(ctrl)
                ' The count tested is the child's, so only children that hold controls of their
                ' own are recursed into and nested containers are reached.
                If ctrl.Controls.Count > 0 Then
                    InitializeWindow(ctrl)
                End If
            Next
        End With
        Exit Sub
ERROR1:
        MessageBox.Show(Err.Description)
    End Sub

    Public Sub InitializeControl(ByVal ctrl As Control)
        ' ListView columns, items and groups are each translated from their own Tag.
        If TypeOf ctrl Is ListView Then
            With CType(ctrl, ListView)
                .Font = New System.Drawing.Font(_fontName, _fontSize)
                For Each col As ColumnHeader In .Columns
                    If Len(col.Tag) > 0 Then
                        col.Text = GetText(CType(col.Tag, TextResourceKeys))
                    End If
                Next
                For Each itm As ListViewItem In .Items
                    If Len(itm.Tag) > 0 Then
                        itm.Text = GetText(CType(itm.Tag, TextResourceKeys))
                    End If
                Next
                For Each grp As ListViewGroup In .Groups
                    If Len(grp.Tag) > 0 Then
                        grp.Header = GetText(CType(grp.Tag, TextResourceKeys))
                    End If
                Next
            End With
        ElseIf TypeOf ctrl Is TabControl Then
            With CType(ctrl, TabControl)
                .Font = New System.Drawing.Font(_fontName, _fontSize)
                For Each tab As TabPage In .TabPages
                    If Len(tab.Tag) > 0 Then
                        tab.Text = GetText(CType(tab.Tag, TextResourceKeys))
                    End If
                Next
            End With
        ElseIf TypeOf ctrl Is ToolStrip Then
            ' ToolStrip items take their key from the Tag, or 0 without one. Buttons and labels
            ' change text only when their display style shows text, and read their designer
            ' tooltip as a numeric key, replacing it only when that number is above zero.
            Dim ts As ToolStrip = CType(ctrl, ToolStrip)
            For Each ai As ToolStripItem In ts.Items
                Dim vkey As Integer = 0
                If Not ai.Tag Is Nothing Then
                    vkey = Utilitys.ConvertValue.ToInt(ai.Tag.ToString)
                End If
                If TypeOf ai Is ToolStripButton Then
                    Dim vch As ToolStripButton = CType(ai, ToolStripButton)
                    If (vch.DisplayStyle = ToolStripItemDisplayStyle.Text Or _
                    vch.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText) Then
                        vch.Text = GetText(CType(vkey, TextResourceKeys))
                    End If
                    '*Tooltip
                    Dim vToolTipID As Integer = Utilitys.ConvertValue.ToInt(vch.ToolTipText)
                    If vToolTipID > 0 Then
                        ai.ToolTipText = GetText(CType(vToolTipID, TextResourceKeys))
                    End If
                ElseIf TypeOf ai Is ToolStripLabel Then
                    Dim lab As ToolStripLabel = CType(ai, ToolStripLabel)
                    If (lab.DisplayStyle = ToolStripItemDisplayStyle.Text Or _
                    lab.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText) Then
                        lab.Text = GetText(CType(vkey, TextResourceKeys))
                    End If
                    '*Tooltip
                    Dim vToolTipID As Integer = Utilitys.ConvertValue.ToInt(lab.ToolTipText)
                    If vToolTipID > 0 Then
                        ai.ToolTipText = GetText(CType(vToolTipID, TextResourceKeys))
                    End If
                ElseIf TypeOf ai Is ToolStripMenuItem Then
                    ' Menu items are handled recursively through their drop-down items.
                    InitializeMenuText(CType(ai, ToolStripMenuItem))
                End If
            Next
        Else
            ' Other controls change font and text only when tagged; in label text each | becomes a
            ' carriage return so one entry can span several lines.
            If Len(ctrl.Tag) > 0 Then
                ctrl.Font = New System.Drawing.Font(_fontName, _fontSize)
                Dim sval As String = GetText(CType(ctrl.Tag, TextResourceKeys))
                If TypeOf ctrl Is Label Then
                    Dim lab As Label = CType(ctrl, Label)
                    If sval.Contains("|") Then
                        sval = Replace(sval, "|", vbCr)
                    End If

                End If
                ctrl.Text = sval
            End If
            ' List and combo boxes get the font even without a Tag.
            If TypeOf ctrl Is ListBox Then
                CType(ctrl, ListBox).Font = New System.Drawing.Font(_fontName, _fontSize)
            ElseIf TypeOf ctrl Is ComboBox Then
                CType(ctrl, ComboBox).Font = New System.Drawing.Font(_fontName, _fontSize)
            End If
        End If
    End Sub

    ''' <summary>
    ''' メニュー項目を設定します。
    ''' </summary>
    ''' <param name="menu">対象メニュー</param>
    Private Sub InitializeMenuText(ByVal menu As ToolStripMenuItem)
        ' An untagged menu item is skipped together with its whole drop-down, so tagged children
        ' under it stay untranslated.
        If Not menu.Tag Is Nothing Then
            menu.Text = GetText(CType(menu.Tag, TextResourceKeys))
            '* サブメニュー
            For Each i As Object In menu.DropDownItems
                If TypeOf i Is ToolStripMenuItem Then
                    InitializeMenuText(CType(i, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

#Region " IDisposable Support "
    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' No resources are released; the call only records the disposed state, and the lookup
        ' methods keep working afterwards since none of them check it.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

    ' Visual Basic によって追加されたコードは、破棄可能なパターンを正しく実装するためのものです。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(ByVal disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
