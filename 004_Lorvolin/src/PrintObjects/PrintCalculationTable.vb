' Holds the fields, setup and reset logic of a landscape print document built on
' PrintDocumentBase; the rest of the partial class reads and updates this state while drawing. The
' constructor fixes the page orientation and, in one mode, shrinks the print font. Reset returns
' the system and sheet counters and the layout key to their starting values before a new print
' run.
Imports Lorvolin.Utilities

Namespace PrintObjects
    Partial Friend Class PrintCalculationTable
        Inherits PrintDocumentBase

#Region "フィールド"
        Private Const _pageHeader As String = "A - "
        ''' <summary>
        ''' Two decimals with thousands separators, e.g. 1234.5 prints as 1,234.50.
        ''' </summary>
        Private Const _kw_format As String = "#,##0.00"
        ''' <summary>
        ''' Whole numbers with thousands separators, e.g. 1234.4 prints as 1,234.
        ''' </summary>
        Private Const _kcal_format As String = "#,##0"

        Private _drawArea As RectangleF
        Private _textSize As SizeF

        Private _currentY As Single

        Private _normalFontWidth As Single
        Private _normalFontHeight As Single
        Private _normalFontTopSpace As Single

        Private _systemName As String

        Private _currentTableUnderLine As Single   '現在の表下線（表全体を一筆書きで書くためのキーになる）
        Private _currentTableTopLine As Single     '現在の表上線

        Private _systemInformationCurrentY As Single   'システム情報１行目の開始位置
        Private _systemDetailsCurrentY As Single       'システム内訳１行目の開始位置

        'システム情報とシステム内訳とを同期させるための開始位置バックアップ
        Private _BeforeSystemInformationCurrentY As Single
        Private _BeforeSystemDetailsCurrentY As Single

        Private _systemCount As Single = 0
        Private _systemIndex As Integer = 0

        'シート数カウンター
        Private _OutdoorIndex As Integer = 0
        Private _IndoorIndex As Integer = 0

        Private _currentLayoutKey As LayoutKeys = LayoutKeys.None   '現在のレイアウト

        Private _colsA As SortedList(Of AColKeys, ColumnInfo) = Nothing
        Private _colsB As SortedList(Of BColKeys, ColumnInfo) = Nothing
        Private _colsC As SortedList(Of CColKeys, ColumnInfo) = Nothing
        Private _colsD As SortedList(Of DColKeys, ColumnInfo) = Nothing
        Private _colsE As SortedList(Of EColKeys, ColumnInfo) = Nothing

        Private _documentNames As SortedList(Of Integer, String) = Nothing

        'フォント
        Private _calculationFont As Font = Nothing
#End Region

#Region "構築・破棄"
        Public Sub New(root As Root)
            MyBase.New(root, root.TextManager.GetText(TextResourceKeys.印刷_実能力計算表_新))

            ' Created once per instance; Reset does not clear it.
            _documentNames = New SortedList(Of Integer, String)()
            _pd.DefaultPageSettings.Landscape = True

            '海外時
            If _root.ActiveDocument.Properties.SHDisplayMode AndAlso _
                _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                ' Only when both SHDisplayMode and overseas mode are on; otherwise _normalFont is
                ' left as it was. Size is the resource size times GetFontRate times 0.7, e.g. 10 ×
                ' 1 × 0.7 = 7.
                _normalFont = New Font(_root.TextManager.GetText(TextResourceKeys.DefaultPrintFont), _
                                       CSng(_document.Root.TextManager.GetText(TextResourceKeys.DefaultPrintFontSize)) * GetFontRate() * 0.7F)
            End If
        End Sub

        Public Overrides Sub Reset()
            ' Base state is reset first, then this class's counters go back to their field initial
            ' values.
            MyBase.Reset()

            _systemIndex = 0
            _systemCount = 0
            _OutdoorIndex = 0
            _IndoorIndex = 0
            _currentLayoutKey = LayoutKeys.None
        End Sub
#End Region

    End Class
End Namespace
