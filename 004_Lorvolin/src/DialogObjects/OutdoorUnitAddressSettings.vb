' Shows, in a grid, the outdoor units of every tubing system whose link system number matches the
' one given to the constructor, and lets the user set each unit's system address and outdoor unit
' address. The constructor loads the grid through ReadAddressSettings, which ties each data row to
' its unit through the row's UserData and marks cells the user may not edit with the
' "InformationCellStyle" style. BeforeEdit and the default-numbering button both check that style
' name, so it is the only lock marker. The units are changed only when OK runs
' WriteAddressSettings; Cancel or closing the window leaves them untouched.
Imports Lorvolin.ModuleX
Imports PpgGlobalModule

Namespace DialogObjects
Friend Class OutdoorUnitAddressSettings

    ''' <summary>
    ''' Used as grid column indices, so the order must match the header cells 0 to 5 filled in the
    ''' constructor.
    ''' </summary>
    Private Enum ColumnKeys
        番号
        系統番号
        系統名称
        室外機品番
        系統アドレス
        室外機アドレス
    End Enum

#Region "コンストラクタ"

    ''' <summary>コンストラクタ</summary>
    Public Sub New(ByVal root As Root, ByVal linkSystemNumber As Integer)

        ' The main window's wait cursor stays until this_Load puts back the default cursor.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument

        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        Me.InitializeForm()

        _root.TextManager.InitializeWindow(Me)

        ' The location read from AppConfig only takes effect because StartPosition is Manual.
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = _root.AppConfig.GetFormLocation(Me)

        _root.AppConfig.SetFormPosInScreen(Me)

        ' Cancel is the default, so any close other than the OK button reports Cancel to the
        ' caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        ' This must be set before ReadAddressSettings, which keeps only the tubing systems with
        ' this link system number.
        Me._linkSystemNumber = linkSystemNumber

        With Me.addressFlexGrid

            ' The header row gets double height because each "|" in the header texts becomes a
            ' line break.
            .Rows(0).HeightDisplay *= 2
            .Item(0, 0) = _root.TextManager.GetText(TextResourceKeys.室外機アドレス設定, TestResourceOffsetKeys.Spread, 0).Replace("|", vbCrLf)
            .Item(0, 1) = _root.TextManager.GetText(TextResourceKeys.室外機アドレス設定, TestResourceOffsetKeys.Spread, 1).Replace("|", vbCrLf)
            .Item(0, 2) = _root.TextManager.GetText(TextResourceKeys.室外機アドレス設定, TestResourceOffsetKeys.Spread, 2).Replace("|", vbCrLf)
            .Item(0, 3) = _root.TextManager.GetText(TextResourceKeys.室外機アドレス設定, TestResourceOffsetKeys.Spread, 3).Replace("|", vbCrLf)
            .Item(0, 4) = _root.TextManager.GetText(TextResourceKeys.室外機アドレス設定, TestResourceOffsetKeys.Spread, 4).Replace("|", vbCrLf)
            .Item(0, 5) = _root.TextManager.GetText(TextResourceKeys.室外機アドレス設定, TestResourceOffsetKeys.Spread, 5).Replace("|", vbCrLf)

        End With

        ReadAddressSettings()

    End Sub

#End Region

#Region "データの初期化"

    ''' <summary>室外機のアドレスデータを読み込む</summary>
    Private Sub ReadAddressSettings()

        With Me.addressFlexGrid

            ' Starts one row above the first data row because each unit adds one before it is
            ' written.
            Dim row As Integer = .Rows.Fixed - 1
            Dim cr As New C1.Win.C1FlexGrid.CellRange
            Dim alive As Boolean

            .Redraw = False
            ' Cutting the count back to the fixed rows removes the data rows of any earlier load.
            .Rows.Count = .Rows.Fixed

            For Each _tubingSystem As DocumentObjects.TubingSystem In Me._root.ActiveDocument.TubingSystems

                If _tubingSystem.LinkSystemNumber = Me._linkSystemNumber Then

                    If _tubingSystem.OutdoorUnits.Count > 0 Then
                        ' Marks the first unit of this system, so the system number and name
                        ' appear only on that unit's row.
                        alive = True

                        For Each _unit As DocumentObjects.OutdoorUnit In _tubingSystem.OutdoorUnits

                            row += 1
                            If row + .Rows.Fixed > .Rows.Count Then
                                .Rows.Count += 1
                            End If

                            If alive Then
                                .Item(row, ColumnKeys.系統番号) = (_tubingSystem.IndexOf + 1).ToString
                                .Item(row, ColumnKeys.系統名称) = _tubingSystem.Text
                                alive = False
                            End If

                            ' The number is the grid row index, so it keeps counting across
                            ' systems instead of restarting.
                            .Item(row, ColumnKeys.番号) = row.ToString

                            ' WriteAddressSettings and the default-numbering button find the unit
                            ' through this link.
                            .Rows(row).UserData = _unit

                            .Item(row, ColumnKeys.室外機品番) = _unit.Master.ModelName

                            ' An address of zero or less is shown as an empty cell.
                            If _unit.SystemAddress > 0 Then
                                .Item(row, ColumnKeys.系統アドレス) = _unit.SystemAddress.ToString
                            End If

                            If _unit.OutdoorUnitAddress > 0 Then
                                .Item(row, ColumnKeys.室外機アドレス) = _unit.OutdoorUnitAddress.ToString
                            End If

                            ' For a unit whose MainUnitKey is 0 or whose type is GHP, the outdoor
                            ' unit address is locked. In overseas mode the system address is also
                            ' locked unless UnitNumber is 1. Any other unit has its system address
                            ' locked.
                            If _unit.MasterDivision.MainUnitKey = 0 Or _unit.MasterDivision.Type = EnergyTypes.GHP Then

                                cr = .GetCellRange(row, ColumnKeys.室外機アドレス)
                                cr.Style = .Styles("InformationCellStyle")

                                If _root.ApplicationMode = Root.ApplicationModeKeys.海外版 Then
                                    If _unit.UnitNumber <> 1 Then
                                        cr = .GetCellRange(row, ColumnKeys.系統アドレス)
                                        cr.Style = .Styles("InformationCellStyle")
                                    End If
                                End If

                            Else

                                cr = .GetCellRange(row, ColumnKeys.系統アドレス)
                                cr.Style = .Styles("InformationCellStyle")

                                ' For those other units, the outdoor unit address stays editable
                                ' only when more than one outdoor unit is allowed.
                                If Not _unit.MasterDivision.MaxOutdoorUnits > 1 Then
                                    cr = .GetCellRange(row, ColumnKeys.室外機アドレス)
                                    cr.Style = .Styles("InformationCellStyle")
                                End If

                            End If

                        Next

                    End If

                End If

            Next

            .Redraw = True

        End With

    End Sub

#End Region

    Private Sub WriteAddressSettings()

        With Me.addressFlexGrid

            ' Only rows that carry an OutdoorUnit in UserData are written, so rows without a unit
            ' are ignored.
            For row As Integer = .Rows.Fixed To .Rows.Count - 1

                If .Rows(row).UserData IsNot Nothing AndAlso TypeOf .Rows(row).UserData Is DocumentObjects.OutdoorUnit Then

                    Dim unit As DocumentObjects.OutdoorUnit = DirectCast(.Rows(row).UserData, DocumentObjects.OutdoorUnit)

                    ' A cell that holds Nothing, is empty or is not a whole number becomes 0,
                    ' the same value that loading shows as an empty cell. Locked cells are written
                    ' back too.
                    unit.SystemAddress = ToAddress(.Item(row, ColumnKeys.系統アドレス))
                    unit.OutdoorUnitAddress = ToAddress(.Item(row, ColumnKeys.室外機アドレス))

                End If

            Next

        End With

    End Sub

    ''' <summary>
    ''' Examples: "12" gives 12, " 7" gives 7, "1.5" or "" gives 0, and Nothing gives 0.
    ''' </summary>
    Private Shared Function ToAddress(ByVal value As Object) As Integer
        Dim result As Integer = 0
        If value IsNot Nothing AndAlso Not Integer.TryParse(value.ToString(), result) Then
            result = 0
        End If
        Return result
    End Function

#Region "イベント"

    Private Sub OutdoorUnitAddressSettings_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        _root.AppConfig.SetFormBounds(Me)

    End Sub

    Private Sub ok_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ok_Button.Click

        WriteAddressSettings()

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancel_Button.Click

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Editing is cancelled on any cell with the lock style, which is what makes the styling in
    ''' ReadAddressSettings binding.
    ''' </summary>
    Private Sub addressFlexGrid_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles addressFlexGrid.BeforeEdit

        Dim cr As C1.Win.C1FlexGrid.CellRange = Me.addressFlexGrid.GetCellRange(e.Row, e.Col)

        If Not cr.Style Is Nothing Then

            If cr.Style.Name = "InformationCellStyle" Then
                e.Cancel = True
            End If

        End If

    End Sub

    Private Sub defaultSettingsButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles defaultSettingsButton.Click

        With Me.addressFlexGrid

            .Redraw = False

            ' Over the whole grid, address1 numbers the editable system addresses as 1, 2, 3 and
            ' so on. address2 restarts for each tubing system. For example, two editable units in
            ' system A and one in system B get outdoor addresses 1, 2 and 1.
            Dim address1 As Integer = 0
            Dim address2 As Integer = 0
            Dim tubingSystem As DocumentObjects.TubingSystem = Nothing
            Dim cr As New C1.Win.C1FlexGrid.CellRange

            For row As Integer = .Rows.Fixed To .Rows.Count - 1

                If .Rows(row).UserData IsNot Nothing AndAlso TypeOf .Rows(row).UserData Is DocumentObjects.OutdoorUnit Then

                    Dim _unit As DocumentObjects.OutdoorUnit = _
                        DirectCast(.Rows(row).UserData, DocumentObjects.OutdoorUnit)

                    ' The counter restarts when this row's unit belongs to a different tubing
                    ' system than the previous unit row.
                    If tubingSystem IsNot Nothing AndAlso _unit.OwnerCollection.TubingSystem IsNot tubingSystem Then
                        address2 = 0
                    End If

                    cr = .GetCellRange(row, ColumnKeys.系統アドレス)
                    ' A locked cell keeps its value and does not use up a number.
                    If cr.Style Is Nothing OrElse Not cr.Style.Name = "InformationCellStyle" Then
                        address1 += 1
                        .Item(row, ColumnKeys.系統アドレス) = address1.ToString
                    End If

                    cr = .GetCellRange(row, ColumnKeys.室外機アドレス)
                    If cr.Style Is Nothing OrElse Not cr.Style.Name = "InformationCellStyle" Then
                        address2 += 1
                        .Item(row, ColumnKeys.室外機アドレス) = address2.ToString
                    End If

                    ' This is updated for every unit row, even when both of its cells are locked,
                    ' so the next system change is still detected.
                    tubingSystem = _unit.OwnerCollection.TubingSystem

                End If

            Next

            .Redraw = True

        End With

    End Sub

#End Region

    'Form.Load, フォーム初期化処理, プロパティの設定など
    Public Sub InitializeForm()

        If Not Me.DesignMode Then

            ' Captures the size set by InitializeComponent before a saved size is restored.
            ' this_Load then uses it as the minimum size.
            Me._saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)

            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
                    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                Me.Size = Me._root.AppConfig.GetFormSize(Me)
                Me._root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If

    End Sub

    Private Sub this_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' 本体のデザイナ(Visual Studio)でフォーム表示にエラーが発生するため
        If Not Me.DesignMode Then
            ' フォームサイズを復元後に、最小サイズを現在のサイズで指定
            Me.MinimumSize = Me._saveSize
            ' This restores the cursor that the constructor set to wait.
            Me._root.MainWindow.Cursor = Cursors.Default
        End If

    End Sub

    Private Sub this_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        ' Bounds are saved only for resizable border styles, the same styles whose size
        ' InitializeForm restores.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            Me._root.AppConfig.SetFormBounds(Me)
        End If

    End Sub

    ' ダイアログを開いた時の初期処理
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        End If
        Return InitializeOfDialog(Nothing)
    End Function

    ' ダイアログを開いた時の初期処理
    Public Function InitializeOfDialog(ByVal document As DocumentObjects.Document) As Boolean
        ' Returns False in design mode or when there is no main window. Otherwise it falls back to
        ' the active document when none is given and uses the current size as the minimum size.
        If Me.DesignMode Then
            Return False
        End If
        Dim initialized As Boolean = False
        If Me._root.MainWindow IsNot Nothing Then
            Me._root.BeginWaitCursor()
            Me._document = document
            If Me._document Is Nothing Then
                Me._document = Me._root.ActiveDocument
            End If
            Me.MinimumSize = Me.Size
            initialized = True
        End If
        Return initialized
    End Function

    Protected _root As Root = Nothing
    Protected _document As DocumentObjects.Document = Nothing
    Private _saveSize As New System.Drawing.Size
    ''' <summary>
    ''' Filter applied by ReadAddressSettings. It is set once by the constructor.
    ''' </summary>
    Private _linkSystemNumber As Integer = 0

End Class
End Namespace
