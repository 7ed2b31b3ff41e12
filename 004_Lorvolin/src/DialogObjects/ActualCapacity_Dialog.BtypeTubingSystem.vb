' Fills the system information grid of the actual capacity dialog for a B-type tubing system; this
' is one part of the partial dialog class. SetBtypeTubingSystem reshapes the grid to three fixed
' header rows and two data rows. It then walks the BSystemInformationHeaderColumns values in
' order, styling each column and writing its text. The 冷暖房 and 室外温湿度条件 columns keep two separate
' cells, an upper one for cooling and a lower one for heating, while every other column spans both
' rows as one range. The class fields _item and _item2 carry the current column's ranges from the
' styling step to the data step.
Imports C1.Win.C1FlexGrid
Imports Lorvolin.Calculations
Imports C1.Win.C1FlexGrid.Util
Imports Lorvolin.GraphObjects
Imports Lorvolin.GraphObjects.TubingSystemInformation
Imports Lorvolin.DocumentObjects
Imports Lorvolin.DocumentObjects.PairSelector
Imports Lorvolin.DialogObjects.DialogCommonProcess
Imports Lorvolin.DialogObjects.DisplayPairInformation
Imports Lorvolin.TalvatoCalculations
Imports Lorvolin.DocumentObjects.PairSelector.DisplayGraph
Imports Lorvolin.ViewControls.DisplayGraph


Namespace DialogObjects
Partial Friend Class actualCapacity_Dialog
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' A null ts lays down only blank, styled cells; otherwise each column also gets its text. The
    ''' enum values are used directly as grid column indices, so each one must fall within the five
    ''' columns set below.
    ''' </summary>
    Private Sub SetBtypeTubingSystem(ByVal ts As TubingSystem)

        With systemInformationC1FlexGrid

            .Cols.Count = 5
            .Rows.Count = 5
            ' Rows 0 to 2 are fixed headers, which leaves rows 3 and 4 as the only data rows that
            ' every range below addresses.
            .Rows.Fixed = 3
            .AllowMerging = AllowMergingEnum.Free

            ' The selected index is stored before the null check, so it is updated even when the
            ' grid is left blank.
            _systemCount = systemComboBox.SelectedIndex

            'データがない場合
            If ts Is Nothing Then

                For column As BSystemInformationHeaderColumns = BSystemInformationHeaderColumns.冷暖房 To BSystemInformationHeaderColumns.相当長

                    'タイトル行
                    If column = BSystemInformationHeaderColumns.冷暖房 OrElse column = BSystemInformationHeaderColumns.室外温湿度条件 Then
                        ' Title columns get two single-cell ranges, cyan above and yellow below,
                        ' each cleared to an empty string.
                        _item = .GetCellRange(3, column)
                        _item.StyleNew.BackColor = Color.LightCyan
                        borderColor()
                        _item.Data = ""

                        _item2 = .GetCellRange(4, column)
                        _item2.StyleNew.BackColor = Color.LightYellow
                        _item2.StyleNew.Border.Color = Color.LightGray
                        _item2.StyleNew.Border.Direction = BorderDirEnum.Horizontal

                        _item2.Data = ""

                    Else
                        'その他のカラムの1行目と2行目を結合して2行で1つのカラムと見せる
                        _item = .GetCellRange(3, column, 4, column)
                        _item.StyleNew.BackColor = Color.White
                        borderColor()

                        _item.Data = ""

                    End If

                Next

                ' Returning here skips the data step, so the blank ranges are not added to
                ' MergedRanges.
                Exit Sub
            End If


            For column As BSystemInformationHeaderColumns = BSystemInformationHeaderColumns.冷暖房 To BSystemInformationHeaderColumns.相当長

                'タイトル行
                If column = BSystemInformationHeaderColumns.冷暖房 OrElse column = BSystemInformationHeaderColumns.室外温湿度条件 Then


                    'タイトル行
                    .Cols(column).DataType = GetType(String)
                    .Cols(column).TextAlign = TextAlignEnum.CenterCenter
                    _item = .GetCellRange(3, column)
                    _item.StyleNew.BackColor = Color.LightCyan
                    borderColor()

                    _item2 = .GetCellRange(4, column)
                    _item2.StyleNew.BackColor = Color.LightYellow
                    _item2.StyleNew.Border.Color = Color.LightGray
                    _item2.StyleNew.Border.Direction = BorderDirEnum.Horizontal

                Else
                    'その他のカラムの1行目と2行目を結合して2行で1つのカラムと見せる
                    _item = .GetCellRange(3, column, 4, column)
                    _item.StyleNew.BackColor = Color.White
                    borderColor()

                    If column = BSystemInformationHeaderColumns.相当長 Then
                        '相当長
                        .Cols(column).TextAlign = TextAlignEnum.RightCenter

                    ElseIf column = BSystemInformationHeaderColumns.室外機 Then
                        '機種名
                        .Cols(column).DataType = GetType(String)
                        .Cols(column).TextAlign = TextAlignEnum.LeftCenter

                    Else
                        .Cols(column).TextAlign = TextAlignEnum.CenterCenter
                    End If

                End If

                ' The ranges styled above are reused here; _item2 is written only for the two
                ' split columns, where it was just reassigned in this pass.
                Select Case column

                    Case BSystemInformationHeaderColumns.冷暖房
                        ' Offsets 11 and 12 of the same resource block supply the upper and lower
                        ' captions.
                        _item.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 11)
                        _item2.Data = _root.TextManager.GetText(TextResourceKeys.実能力計算結果確認, TestResourceOffsetKeys.Spread, 12)

                    Case BSystemInformationHeaderColumns.室外機

                        'ModelName
                        With ts.OutdoorUnits.Typical
                            ' With no master unit the cell's Data is not assigned.
                            If Not .Master Is Nothing Then
                                _item.Data = .Master.ModelName
                            End If
                        End With

                    Case BSystemInformationHeaderColumns.室内外能力比

                        Dim format As String = ConvertFormat("0.00")
                        ' Only the cooling ratio is shown: a value of 105 formatted with the
                        ' pattern built from "0.00" becomes "105.00" followed by the percent text.
                        Dim str As String = ts(CoolHeatKeys.冷房).ToString(format)
                        str = str & _root.TextManager.GetText(TextResourceKeys.Percent)
                        _item.Data = str

                    Case BSystemInformationHeaderColumns.室外温湿度条件
                        '室外温湿度条件

                        For coolheatKey As CoolHeatKeys = CoolHeatKeys.冷房 To CoolHeatKeys.暖房
                            ' Cooling fills the upper cell and heating the lower one. With a
                            ' summer dry bulb of 35 and a humidity of 40, the upper cell reads the
                            ' formatted 35, the degree text, a space, "40" and the percent text.
                            ' Humidity uses plain ToString, unlike the dry bulb.
                            Dim str As String
                            If coolheatKey = CoolHeatKeys.冷房 Then
                                '夏データ
                                str = ts.Temperature.DB.Summer.ToString(ConvertFormat("0.0"))
                                str = str & _root.TextManager.GetText(TextResourceKeys.度) & " "
                                str = str & ts.Temperature.RH.Summer.ToString()
                                str = str & _root.TextManager.GetText(TextResourceKeys.Percent)
                                _item.Data = str
                            Else
                                '冬データ
                                str = ts.Temperature.DB.Winter.ToString(ConvertFormat("0.0"))
                                str = str & _root.TextManager.GetText(TextResourceKeys.度) & " "
                                str = str & ts.Temperature.RH.Winter.ToString()
                                str = str & _root.TextManager.GetText(TextResourceKeys.Percent)
                                _item2.Data = str
                            End If

                        Next

                    Case BSystemInformationHeaderColumns.相当長

                        Dim str As String = ts.MeasureCoefficient.ToString(ConvertFormat("0.0"))
                        ' The coefficient, formatted to one decimal, is inserted into the
                        ' Const0314_ text template.
                        _item.Data = _root.TextManager.GetFormattedText(TextResourceKeys.Const0314_, str)

                End Select

                ' Split columns register each of their two single-cell ranges, and the other
                ' columns register their single two-row range.
                If column = BSystemInformationHeaderColumns.冷暖房 OrElse column = BSystemInformationHeaderColumns.室外温湿度条件 Then
                    .MergedRanges.Add(_item)
                    .MergedRanges.Add(_item2)
                Else
                    .MergedRanges.Add(_item)
                End If

            Next
        End With
    End Sub

End Class
End Namespace
