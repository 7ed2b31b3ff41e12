' Shows a dialog with two grids for the active document: one lists each tubing system with its
' unit counts and link number, and the other totals those counts per link number. The constructor
' sets a wait cursor, wires the Load and FormClosed handlers, builds the form, fills the header
' text and then fills both grids from the document's TubingSystems. On Load, the saved size and
' location are restored and the cursor is reset. On close, the form bounds are saved through
' AppConfig. The address-settings button opens a child dialog for the link number in the selected
' row.
Option Strict On

Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Partial Class LinkSystemListDialog

    ''' <summary>
    ''' Gives access to the main window, text resources, application config and the active document.
    ''' </summary>
    Protected _root As Root
    Protected _document As Document
    ''' <summary>
    ''' Holds the form size captured in InitializeForm, before any saved size is applied; this_Load
    ''' later uses it as MinimumSize.
    ''' </summary>
    Private _saveSize As System.Drawing.Size


    ' リンクテーブルの項目番号を定義しています。
    Private Enum linkColumnKeys
        リンク番号
        室外機台数
        室内機台数
        制御機器台数
        合計台数
    End Enum

    ' 系統テーブルの項目番号を定義しています。
    Private Enum systemColumnKeys
        系統番号
        系統名
        室外機台数
        室内機台数
        制御機器台数
        リンク系統番号
    End Enum


#Region " コンストラクタ "
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="root">ルートオブジェクト</param>
    Public Sub New(ByVal root As Root)
        ' Stays a wait cursor until this_Load resets it once the form has loaded.
        root.MainWindow.Cursor = Cursors.WaitCursor

        _root = root
        _document = root.ActiveDocument

        ' These handlers run in addition to the methods declared with Handles clauses for the same
        ' events.
        AddHandler Me.Load, AddressOf Me.this_Load
        AddHandler Me.FormClosed, AddressOf Me.this_FormClosed

        InitializeComponent()

        ' Must follow InitializeComponent, because it reads the designer's Size and
        ' FormBorderStyle.
        InitializeForm()

        _root.TextManager.InitializeWindow(Me)

        ' --------------------------------
        ' グリッドのセル設定
        ' --------------------------------
        Dim cell As C1.Win.C1FlexGrid.C1FlexGrid = Me.systemFlexGrid

        ' ヘッダー行高さを調整する
        cell.Rows(0).HeightDisplay = cell.Rows(0).HeightDisplay * 3

        ' ヘッダー部文字列を置換
        cell(0, 0) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 0).Replace("|", vbCrLf)
        ' Header texts use resource offsets 0 to 5, and each "|" becomes a line break, which is
        ' why the header row was made three times taller.
        cell(0, 1) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 1).Replace("|", vbCrLf)
        cell(0, 2) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 2).Replace("|", vbCrLf)
        cell(0, 3) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 3).Replace("|", vbCrLf)
        cell(0, 4) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 4).Replace("|", vbCrLf)
        cell(0, 5) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 5).Replace("|", vbCrLf)

        ' The link grid's headers continue the resource offsets at 6 to 10.
        cell = Me.linkFlexGrid

        ' ヘッダー行高さを調整する
        cell.Rows(0).HeightDisplay = cell.Rows(0).HeightDisplay * 3

        ' ヘッダー部文字列を置換
        cell(0, 0) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 6).Replace("|", vbCrLf)
        cell(0, 1) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 7).Replace("|", vbCrLf)
        cell(0, 2) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 8).Replace("|", vbCrLf)
        cell(0, 3) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 9).Replace("|", vbCrLf)
        cell(0, 4) = _root.TextManager.GetText(TextResourceKeys.画面_リンク系統一覧, TestResourceOffsetKeys.Spread, 10).Replace("|", vbCrLf)

        ' Both grids are filled from the same document.TubingSystems collection.
        ReadTubingSystemList()
        ReadLinkSystemList()

        '---------------------------------------
        ' ヘルプファイル設定
        '---------------------------------------
        root.SetHelpTopic(Me, HelpPageKeys.リンク_リンク系統一覧)

    End Sub
#End Region

#Region " FormClosedイベント "
    Private Sub LinkSystemListDialog_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Saves the bounds for every border style; this_FormClosed also saves them for sizable
        ' borders.
        _root.AppConfig.SetFormBounds(Me)
    End Sub
#End Region

#Region " 系統一覧読み込み処理 "
    ''' <summary>
    ''' 系統一覧読み込み処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadTubingSystemList()
        Dim cell As C1.Win.C1FlexGrid.C1FlexGrid = Me.systemFlexGrid
        ' systemNumber is a 1-based display counter in collection order, not a value read from the
        ' system.
        Dim rowIndex As Integer, systemNumber As Integer = 0

        ' Data rows start just below the fixed header rows.
        rowIndex = cell.Rows.Fixed

        ' Painting is suspended while the rows are written and resumed at the end.
        cell.Redraw = False

        For Each _tubingSystem As TubingSystem In Me._document.TubingSystems

            ' リストのインデックス更新時に行数が不足する場合は、行を追加します。
            systemNumber += 1
            ' Adds a row only when the write position reaches the current row count; rows are
            ' never removed here.
            If rowIndex + 1 > cell.Rows.Count Then cell.Rows.Count = rowIndex + 1

            cell(rowIndex, systemColumnKeys.系統番号) = systemNumber.ToString()

            cell(rowIndex, systemColumnKeys.系統名) = _tubingSystem.Text

            cell(rowIndex, systemColumnKeys.室外機台数) = _tubingSystem.OutdoorUnits.Count.ToString()

            cell(rowIndex, systemColumnKeys.室内機台数) = _tubingSystem.IndoorUnits.Count.ToString()

            cell(rowIndex, systemColumnKeys.制御機器台数) = _tubingSystem.ControlDeviceCount.ToString()

            ' A link number of 0 is shown as an empty cell.
            If _tubingSystem.LinkSystemNumber = 0 Then
                cell(rowIndex, systemColumnKeys.リンク系統番号) = ""
            Else
                cell(rowIndex, systemColumnKeys.リンク系統番号) = _tubingSystem.LinkSystemNumber.ToString()
            End If

            rowIndex += 1
        Next _tubingSystem

        cell.Redraw = True

    End Sub
#End Region

#Region " リンク系統一覧読み込み処理 "
    ''' <summary>
    ''' リンク系統一覧読み込み処理
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadLinkSystemList()

        Dim cell As C1.Win.C1FlexGrid.C1FlexGrid = Me.linkFlexGrid
        ' Maps each link number to the number of systems carrying it, and keeps the keys in
        ' ascending order. For example, link numbers 3, 0, 1, 3 give {1:1, 3:2}, so two rows
        ' appear, ordered 1 then 3.
        Dim systemHashList As New System.Collections.Generic.SortedList(Of Integer, Integer)
        Dim rowIndex As Integer

        cell.Redraw = False

        ' リンクしている系統のIndexをまとめる
        For Each _tubingSystem As TubingSystem In Me._document.TubingSystems

            ' Systems with a link number of 0 or less get no row in the link grid.
            If _tubingSystem.LinkSystemNumber > 0 Then
                If systemHashList.ContainsKey(_tubingSystem.LinkSystemNumber) Then
                    systemHashList(_tubingSystem.LinkSystemNumber) += 1
                Else
                    systemHashList.Add(_tubingSystem.LinkSystemNumber, 1)
                End If
            End If
        Next _tubingSystem

        rowIndex = cell.Rows.Fixed

        ' リンク系統で表示
        For i = 0 To systemHashList.Count - 1
            If rowIndex + 1 > cell.Rows.Count Then cell.Rows.Count = rowIndex + 1

            ' 系統番号
            Dim linkNumber As Integer = systemHashList.Keys(i)
            ' Stores the number as an Integer, unlike the string cells;
            ' outdoorUnitAddressSettingsButton_Click reads it back with CInt.
            cell(rowIndex, 0) = linkNumber

            ' 各機器の台数を加算
            Dim uCount As Integer = 0
            Dim iCount As Integer = 0
            Dim cCount As Integer = 0
            Dim lCount As Integer = 0
            ' Rescans every system for each link number and sums the units only from systems with
            ' a matching number.
            For Each _tubingSystem As TubingSystem In Me._document.TubingSystems
                If _tubingSystem.LinkSystemNumber = linkNumber Then
                    uCount += _tubingSystem.OutdoorUnits.Count
                    iCount += _tubingSystem.IndoorUnits.Count
                    cCount += _tubingSystem.ControlDeviceCount
                End If
            Next _tubingSystem
            ' The total is the sum of the three counts; for example, 2 outdoor, 10 indoor and 1
            ' control device give 13.
            lCount = uCount + iCount + cCount

            cell(rowIndex, 1) = uCount.ToString
            cell(rowIndex, 2) = iCount.ToString
            cell(rowIndex, 3) = cCount.ToString
            cell(rowIndex, 4) = lCount.ToString
            rowIndex += 1
        Next i

        cell.Redraw = True
    End Sub
#End Region

#Region " ボタンクリックイベント "
    Private Sub close_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles close_Button.Click
        Me.Close()
    End Sub

    Private Sub outdoorUnitAddressSettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles outdoorUnitAddressSettingsButton.Click
        Dim dialog As OutdoorUnitAddressSettings
        ' A row index below the fixed rows means a header row or no selection, so nothing opens.
        If Me.linkFlexGrid.Row < Me.linkFlexGrid.Rows.Fixed Then Exit Sub
        ' Takes the link number from the first column of the selected row.
        Dim linkSystemNumber As Integer = CInt(Me.linkFlexGrid.Item(Me.linkFlexGrid.Row, linkColumnKeys.リンク番号))

        dialog = New OutdoorUnitAddressSettings(Me._root, linkSystemNumber)
        ' Opens modally, then disposes the dialog once it closes.
        dialog.ShowDialog(Me)
        dialog.Dispose()

    End Sub
#End Region

#Region " フォームの位置とサイズを復元 "
    Private Sub LinkSystemListDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Restores the size first, then the location; SetFormPosInScreen moves the form to the
        ' top-left corner if it is off screen.
        Me.Size = Me._root.AppConfig.GetFormSize(Me)

        ' フォームの位置を復元
        Me.Location = Me._root.AppConfig.GetFormLocation(Me)

        ' フォームがスクリーンに表示されているか確認し，表示されていなければ左上隅へ移動
        Me._root.AppConfig.SetFormPosInScreen(Me)

    End Sub
#End Region

#Region " フォームの設定のための処理を行います。 "
    ''' <summary>
    ''' フォームの設定のための処理を行います。
    ''' </summary>
    Public Sub InitializeForm()
        If Not Me.DesignMode Then
            '最小サイズの設定
            Me._saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)

            'フォームの枠スタイルにより移動、サイズ変更の有無が決まります。
            If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
                ' Only sizable border styles restore a saved size.
                Me.Size = Me._root.AppConfig.GetFormSize(Me)
                Me._root.AppConfig.SetFormPosInScreen(Me)
            End If

        End If
    End Sub
#End Region

#Region " フォームのLoadイベント "

    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not Me.DesignMode Then
            '最小サイズの設定
            Me.MinimumSize = Me._saveSize
            ' Ends the wait cursor that the constructor set on the main window.
            Me._root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'フォームの枠スタイルにより移動、サイズ変更の有無が決まります。
        If Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow Then
            Me._root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

#End Region

#Region " オーバーロード "

    ''' <summary>
    ''' ダイアログの初期化処理を行います。
    ''' </summary>
    ''' <returns></returns>
    Public Overloads Function InitializeOfDialog() As Boolean
        If Not Me.DesignMode = True Then
            ' Passes Nothing, so the other overload falls back to the active document.
            Return Me.InitializeOfDialog(DirectCast(Nothing, Document))
        End If
        Return False
    End Function

    ''' <summary>
    ''' ダイアログの初期化処理を行います。
    ''' </summary>
    ''' <param name="document">ドキュメント</param>
    ''' <returns></returns>
    Public Overloads Function InitializeOfDialog(ByVal document As Lorvolin.DocumentObjects.Document) As Boolean
        If Not Me.DesignMode Then
            Dim result As Boolean = False
            ' Returns False, leaving the form unchanged, when there is no main window.
            If Me._root.MainWindow IsNot Nothing Then
                Me._root.BeginWaitCursor()

                _document = document

                If _document Is Nothing Then
                    _document = _root.ActiveDocument
                End If
                ' Keeps the form from being shrunk below its current size.
                Me.MinimumSize = Me.Size

                result = True
            End If
            Return result
        End If
        Return False
    End Function
#End Region

End Class
End Namespace
