' A dialog that shows the conditions for reusing existing refrigerant piping, with a read-only
' grid of pipe outer diameters and wall thicknesses. Its load handler fills the grid and notice
' text according to the active system's outdoor unit group key, and the OK button saves the "do
' not show again" choice to the application config. The constructor sets a wait cursor on the main
' window, and this_Load restores it. InitializeForm records the form size, which this_Load then
' applies as the minimum size, so it needs to run before the form loads.
Imports Lorvolin.DocumentObjects
Imports C1.Win.C1FlexGrid

Namespace DialogObjects
Friend Class RenewalInfoDialog
    Protected _root As Root = Nothing
    Protected _document As Document = Nothing
    ''' <summary>
    ''' Stays 0×0 until InitializeForm runs, and this_Load copies it into MinimumSize. A 0×0 minimum
    ''' size places no limit on the form.
    ''' </summary>
    Private _saveSize As Size = New Size
    Public Sub New(root As Root)
        MyBase.New()
        ' The wait cursor set here is set back to the default in this_Load once the form has
        ' loaded.
        root.MainWindow.Cursor = Cursors.WaitCursor
        _root = root
        _document = root.ActiveDocument
        AddHandler Load, AddressOf this_Load
        AddHandler FormClosed, AddressOf this_FormClosed
        ' These flip whatever values the flags hold before InitializeComponent runs, and
        ' InitializeComponent may set them again.
        Me.MaximizeBox = Not MaximizeBox
        Me.MinimizeBox = Not MinimizeBox
        Me.InitializeComponent()
    End Sub
    ''' <summary>
    ''' Both this handler and this_Load, added in the constructor, run on the Load event.
    ''' </summary>
    Private Sub RenewalInfoDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The array's 15 entries, indices 0 to 14, map one-to-one onto grid columns. Entry 0 is
        ' the row header.
        Dim outerDiameters(14) As String
        ' For the listed GHP group keys, only entries 0 to 12 are filled. Entries 13 and 14 stay
        ' Nothing, and their columns are hidden further down.
        If _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1シングル OrElse
            _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル OrElse
            _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル Then
            outerDiameters(0) = "外径(mm)"
            outerDiameters(1) = "6.35"
            outerDiameters(2) = "9.52"
            outerDiameters(3) = "12.70"
            outerDiameters(4) = "15.88"
            outerDiameters(5) = "19.05"
            outerDiameters(6) = "19.05"
            outerDiameters(7) = "22.22"
            outerDiameters(8) = "25.40"
            outerDiameters(9) = "28.58"
            outerDiameters(10) = "31.75"
            outerDiameters(11) = "38.10"
            outerDiameters(12) = "44.45"
        Else
            outerDiameters(0) = "外径(mm)"
            outerDiameters(1) = "6.35"
            outerDiameters(2) = "9.52"
            outerDiameters(3) = "12.70"
            outerDiameters(4) = "15.88"
            outerDiameters(5) = "19.05"
            outerDiameters(6) = "19.05"
            outerDiameters(7) = "22.22"
            outerDiameters(8) = "25.40"
            outerDiameters(9) = "28.58"
            outerDiameters(10) = "31.75"
            outerDiameters(11) = "38.10"
            outerDiameters(12) = "41.28"
            outerDiameters(13) = "44.45"
            outerDiameters(14) = "50.80"
        End If
        ' Each thickness entry pairs with the outer diameter at the same index. For example, under
        ' the GHP keys, column 5 shows 19.05 with 1.20.
        Dim thickness(14) As String
        If _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1シングル OrElse
            _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル OrElse
            _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル Then
            thickness(0) = "肉厚(mm)"
            thickness(1) = "0.80"
            thickness(2) = "0.80"
            thickness(3) = "0.80"
            thickness(4) = "1.00"
            thickness(5) = "1.20"
            thickness(6) = "1.00"
            thickness(7) = "1.00"
            thickness(8) = "1.00"
            thickness(9) = "1.00"
            thickness(10) = "1.10"
            thickness(11) = "1.35"
            thickness(12) = "1.55"
        Else
            thickness(0) = "肉厚(mm)"
            thickness(1) = "0.80"
            thickness(2) = "0.80"
            thickness(3) = "0.80"
            thickness(4) = "1.00"
            thickness(5) = "1.00"
            thickness(6) = "1.00"
            thickness(7) = "1.00"
            thickness(8) = "1.00"
            thickness(9) = "1.00"
            thickness(10) = "1.10"
            thickness(11) = "1.15"
            thickness(12) = "1.20"
            thickness(13) = "1.25"
            thickness(14) = "1.40"
        End If
        Dim rangeObj As CellRange
        ' Row 1 takes the diameters and row 2 the thicknesses. The loop runs once per grid column,
        ' so the column count has to stay within the 15 array entries.
        For i As Integer = 0 To MaterialGrid.Cols.Count - 1
            MaterialGrid(1, i) = outerDiameters(i)
            MaterialGrid(2, i) = thickness(i)
        Next
        ' This is the same group-key test as above, so the hidden columns line up with the array
        ' entries that were left unfilled.
        If _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1シングル OrElse
            _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A1マルチ_リニューアル OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2マルチ_リニューアル OrElse
            _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2シングル_リニューアル OrElse _Root.ActiveDocument.ActiveSystem.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.GHP_A2大容量_リニューアル Then
            MaterialGrid.Cols(13).Visible = False
            MaterialGrid.Cols(14).Visible = False
            ' The grid width shrinks by the width of each hidden column so no empty space is left
            ' at the right edge.
            MaterialGrid.Width -= MaterialGrid.Cols(13).Width
            MaterialGrid.Width -= MaterialGrid.Cols(14).Width
            ' The GHP keys get their own notice text, which replaces the label's existing text.
            InfoLabel1.Text = "■既設ユニットは、冷媒にR410を使用する空調機であること。" & vbCrLf &
                              "  また、既設配管はR410Aの新設用として施工されたものであること。" & vbCrLf &
                              "  注) 空調以外の用途(冷凍機など)やR22/R407Cに使用していた既設配" & vbCrLf &
                              "       管などは、再利用禁止とします。" & vbCrLf & vbCrLf &
                              "■配管にへこみ、割れ、腐食などの異常がないこと。" & vbCrLf &
                              "  注) 既設配管の傷やへこみの有無など、配管強度の信頼性確認は現地施工区分になります。" & vbCrLf &
                              "       当社としては保証しかねますのでご注意ください。" & vbCrLf & vbCrLf &
                              "■分岐管の最高使用圧力は3.3MPa 以上であること。または分岐管は当社純正品であること。" & vbCrLf &
                              "  注) 当社純正品以外の分岐管の配管強度は、当社では保証しかねますのでご注意ください。" & vbCrLf & vbCrLf &
                              "■断熱材に腐食・はがれなどがないこと。" & vbCrLf &
                              "  注) 片断熱仕様(断熱されていない配管が使用されている)は片断熱仕様のままでは" & vbCrLf &
                              "     再利用できません。 断熱工事を行った上で、再利用してください。" & vbCrLf & vbCrLf &
                              "■既設の冷媒配管が使用可能であること。" & vbCrLf &
                              "   (第1種冷媒配管であるか、もしくはそれ以上の設計圧力であること)を確認してください。" & vbCrLf &
                              "    使用可能な冷媒配管の肉厚を示します。"
            ' The grid moves down 10 pixels and the form grows by the same 10, which keeps the gap
            ' below the grid unchanged.
            Dim moveValue = 10
            MaterialGrid.Top += moveValue
            Me.Height += moveValue
        End If
        ' Disabling the grid makes it display-only.
        MaterialGrid.Enabled = False
        ' Row 0 gets two merged header cells: columns 1 to 5 form one group and columns 6 to 14
        ' the other. Column 0 holds the row labels.
        rangeObj = MaterialGrid.GetCellRange(0, 1, 0, 5)
        rangeObj.Data = "O材"
        MaterialGrid.MergedRanges.Add(rangeObj)
        rangeObj = MaterialGrid.GetCellRange(0, 6, 0, 14)
        rangeObj.Data = "1/2H、H材"
        MaterialGrid.MergedRanges.Add(rangeObj)
        ' The checkbox starts from the stored setting, so a user who opts out sees it already
        ' ticked next time.
        NoShowCheckBox.Checked = _root.AppConfig.NotShowRenewalInfo
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        ' The notice appears only when the box is newly ticked, meaning the stored flag was still
        ' False. Closing again with the box ticked does not repeat it.
        If NoShowCheckBox.Checked AndAlso (Not _root.AppConfig.NotShowRenewalInfo) Then
            MessageBox.Show("『既設配管を利用するための基本事項』は、表示メニューからいつでも確認できます。", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Whatever the checkbox shows is saved, so unticking it turns the dialog back on.
        _root.AppConfig.NotShowRenewalInfo = NoShowCheckBox.Checked
        Me.Close()
    End Sub

#Region " ダイアログ初期化 "
    Public Sub InitializeForm()
        If Me.DesignMode Then
            ' デザインモード
            Return
        End If

        ' The size captured here is the one this_Load later applies as MinimumSize. It is taken
        ' before any stored size is applied.
        _saveSize = New Size(Me.Size.Width, Me.Size.Height)
        ' Stored size and position are applied only to resizable border styles. this_FormClosed
        ' uses the same test when it saves the bounds.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            Me.Size = _root.AppConfig.GetFormSize(Me)
            _root.AppConfig.SetFormPosInScreen(Me)
        End If
    End Sub
    Private Sub this_Load(ByVal sender As Object, ByVal e As EventArgs)
        If Me.DesignMode Then
            ' デザインモード
            Return
        End If

        Me.MinimumSize = _saveSize
        _root.MainWindow.Cursor = Cursors.Default
    End Sub
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            ' デザインモード
            Return False
        End If
        ' Passing Nothing makes the overload below fall back to the active document.
        Return InitializeOfDialog(Nothing)
    End Function
    ''' <summary>
    ''' Returns False in design mode or when the main window is Nothing, and in those cases
    ''' _document is left unchanged. Otherwise it sets _document, fixes the current size as the
    ''' minimum size and returns True.
    ''' </summary>
    Public Function InitializeOfDialog(ByVal document As Document) As Boolean
        If Me.DesignMode Then
            ' デザインモード
            Return False
        End If

        Dim ret As Boolean = False

        If _root.MainWindow IsNot Nothing Then
            ' BeginWaitCursor is called only when a main window exists.
            _root.BeginWaitCursor()
            _document = document
            If _document Is Nothing Then
                _document = _root.ActiveDocument
            End If
            Me.MinimumSize = Me.Size
            ret = True
        End If

        Return ret
    End Function
#End Region

End Class
End Namespace
