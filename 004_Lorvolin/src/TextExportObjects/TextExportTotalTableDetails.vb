' Writes a detailed version of the tubing summary in which quantities are split per tubing system
' instead of totalled. The constructor registers every tubing system of the active document with a
' unit list manager and updates it once. Export writes the title row and the site and frequency
' row, then the tubing, joint and type lists one below another from row 4 starting at column 1,
' and saves. The three lists share the _row cursor, which ExportTubingList resets to 4, so they
' must run in that order. Systems map to columns by their position in the manager's TubingSystems:
' two columns each in the tubing list, and one each in the joint and type lists.
#Region "Imports"


Imports PpgGlobalModule
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

#End Region

Namespace TextExportObjects

    ''' <summary>
    ''' The column enums name only the leading columns; per-system columns are computed from
    ''' position. 数量 and チャージ量 (3 and 4) coincide with the first system's columns.
    ''' </summary>
    Public Class TextExportTotalTableDetails

        Inherits TextExportObjectBase

#Region "定数"


        ''' <summary>冷媒管一覧</summary>
        Public Enum TubingListColumnKeys As Integer
            記号 = 1
            配管サイズ
            数量
            チャージ量
        End Enum

        ''' <summary>継手類種類一覧</summary>
        Public Enum JointTypeListColumnKeys As Integer
            継手類種類 = 1
            品番
            数量
        End Enum

        ''' <summary>タイプ一覧</summary>
        Public Enum TypeListColumnKeys As Integer
            タイプ = 1
            品番
            数量
        End Enum

#End Region

#Region "フィールド"

        ''' <summary>
        ''' Row cursor shared by the three lists; each list advances it past its own rows.
        ''' </summary>
        Protected _row As Integer = 0

        ''' <summary>
        ''' Only the constructor calls UpdateUnitList here, so the lists reflect the document as it
        ''' was when this object was created.
        ''' </summary>
        Protected _ulm As UnitListManager = Nothing

#End Region

#Region "コンストラクタ"

        Public Sub New(root As Root, fileName As String)
            MyBase.New(root, fileName)

            '-------------------------
            '一覧項目取得
            '-------------------------
            _ulm = _root.ObjectCreator.CreateUnitListManager(_root)

            For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
                _ulm.TubingSystems.Add(ts.Key, ts)
            Next
            _ulm.UpdateUnitList()
        End Sub

#End Region

#Region "メソッド"

        ''' <summary>エクスポート処理</summary>
        Public Overrides Function Export() As Boolean
            ' Row only drives the heading rows; the lists start on row 4, leaving row 3 empty.
            Dim Row As Integer = 1

            ' Stays False unless every list is written and Save reports success.
            Dim Sts As Boolean = False

            Try
                '-------------------------
                'ファイル名
                '-------------------------
                SetData(Row, 1, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, 0))

                '-------------------------
                '現場名
                '-------------------------
                Row += 1

                SetData(Row, 1, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表_詳細, 1))
                SetData(Row, 2, _root.ActiveDocument.Properties.SubjectName)

                SetData(Row, 3, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 35))
                ' Any Cycle other than Hz50 is written as 60Hz.
                SetData(Row, 4, If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, "50Hz", "60Hz"))

                '-------------------------
                '冷媒配管一覧
                '-------------------------
                ExportTubingList()

                '-------------------------
                '継手一覧
                '-------------------------
                ExportJointTypeList()

                '-------------------------
                'タイプ一覧
                '-------------------------
                ExportTypeList()

                '-------------------------
                '保存
                '-------------------------
                If Save() Then
                    Sts = True


                End If
            Catch ex As Exception
                ' Exceptions from writing or saving are shown in a message box and swallowed, so
                ' the caller only sees False.
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            Return Sts
        End Function

        ''' <summary>配管書類サマリー</summary>
        Public Overridable Sub ExportTubingList()
            Dim Units As String = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 26)
            Dim GasDia As String = ""

            ' Resetting the shared cursor here is what positions the joint and type lists, so this
            ' method must run first.
            _row = 4

            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表_詳細
            Const OFFSET As TestResourceOffsetKeys = TestResourceOffsetKeys.Base
            '-------------------------
            'ヘッダー
            '-------------------------
            SetData(_row, TubingListColumnKeys.記号, _root.TextManager.GetText(KEY, OFFSET, 11))
            SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(KEY, OFFSET, 12))
            SetData(_row + 1, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(KEY, OFFSET, 13))
            SetData(_row, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 3))

            For i As Integer = 0 To _ulm.TubingSystems.Count - 1
                ' Each system takes a pair of columns, length then additional charge, so its label
                ' sits over the first of the pair: with 3 systems, [01], [02] and [03] land in
                ' columns 3, 5 and 7. Labels follow position in TubingSystems, not the system's
                ' key.
                SetData(_row + 1, 3 + i * 2, "[" & (i + 1).ToString("00") & "]")
            Next

            ' The header takes two rows, so the first tube goes directly below them.
            _row += 2

            '-------------------------
            '配管・継手一覧
            '-------------------------
            For Each p As KeyValuePair(Of Integer, UnitListItem) In _ulm.TubeList
                Dim Pipe As FixedTube = CType(p.Value.LinkObject, FixedTube)

                '-------------------------
                '型式
                '-------------------------
                SetData(_row, TubingListColumnKeys.記号, Pipe.Text)

                '-------------------------
                'ガス配管サイズ
                '-------------------------
                GasDia = Pipe.GasPipeSize.ToString("0.00") & Units

                '-------------------------
                '液配管サイズ
                '-------------------------
                GasDia &= Pipe.LiquidPipeSize.ToString("0.00")

                '-------------------------
                'ホットガス配管サイズ
                '-------------------------
                If Pipe.TubeType = TubeTypes._3Way Then
                    ' Only 3-way tubes append Units and the discharge size as a third figure.
                    GasDia &= Units & Pipe.DischargePipeSize.ToString("0.00")
                End If
                SetData(_row, TubingListColumnKeys.配管サイズ, GasDia)

                '-------------------------
                '冷房または暖房数量、追加冷媒量
                '-------------------------
                For i As Integer = 0 To _ulm.TubingSystems.Count - 1
                    ' The key picks this system's figures from the item, while the position i
                    ' picks the column pair 3+2i and 4+2i.
                    Dim SystemKey As Integer = _ulm.TubingSystems.Values(i).Key

                    ' Systems where this tube has no positive length get neither a length nor a
                    ' charge, leaving both cells of the pair empty.
                    If p.Value.Length(SystemKey) > 0 Then
                        SetData(_row, 3 + i * 2, p.Value.Length(SystemKey).ToString(ConvertFormat("0.0")))
                        SetData(_row, 4 + i * 2, p.Value.AddCharge(SystemKey).ToString(ConvertFormat("0.000")))
                    End If
                Next

                _row += 1
            Next

            '-------------------------
            '合計
            '-------------------------
            SetData(_row, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 4))
            _row += 1
            SetData(_row, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 5))
            SetData(_row + 1, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 6))

            ' With the last tube on row 10, the labels sit on rows 11, 12 and 13. Row 14 stays
            ' empty and the joint header begins on row 15.
            _row += 3
        End Sub

        ''' <summary>継手一覧書類サマリー</summary>
        Protected Sub ExportJointTypeList()
            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表_詳細
            Const OFFSET As TestResourceOffsetKeys = TestResourceOffsetKeys.Base
            '-------------------------
            'ヘッダー
            '-------------------------
            SetData(_row, JointTypeListColumnKeys.継手類種類, _root.TextManager.GetText(KEY, OFFSET, 7))
            SetData(_row, JointTypeListColumnKeys.品番, _root.TextManager.GetText(KEY, OFFSET, 9))
            SetData(_row, JointTypeListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 10))
            For i As Integer = 0 To _ulm.TubingSystems.Count - 1
                ' Unlike the tubing list, each system gets a single count column here: with 3
                ' systems the labels go to columns 3, 4 and 5.
                SetData(_row + 1, 3 + i, "[" & (i + 1).ToString("00") & "]")
            Next

            _row += 2

            '-------------------------
            '継手類一覧
            '-------------------------
            Dim PreJoint As String = ""
            Dim CurJoint As String = ""

            For i As Integer = 0 To _ulm.JointList.Count - 1
                Dim Item As UnitListItem = _ulm.JointList.Values(i)

                CurJoint = Item.DivisionName

                ' In domestic mode a division repeated from the previous row becomes the ditto
                ' text while PreJoint keeps the name, so A, A, A prints A, ditto, ditto. Other
                ' modes repeat the full name.
                If CurJoint = PreJoint Then
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            CurJoint = _root.TextManager.GetText(TextResourceKeys.Ditto)
                        Case Root.ApplicationModeKeys.海外版
                            PreJoint = Item.DivisionName
                    End Select
                Else
                    PreJoint = Item.DivisionName
                End If

                '-------------------------
                '継手類種類
                '-------------------------
                SetData(_row, JointTypeListColumnKeys.継手類種類, CurJoint)

                '-------------------------
                '品番
                '-------------------------
                SetData(_row, JointTypeListColumnKeys.品番, Item.ModelName)

                '-------------------------
                '数量
                '-------------------------
                For j As Integer = 0 To _ulm.TubingSystems.Count - 1
                    Dim SystemKey As Integer = _ulm.TubingSystems.Values(j).Key

                    ' Item(SystemKey) is the count for that system; counts of zero or less leave
                    ' the cell empty, so only systems using the part show a number.
                    If Item(SystemKey) > 0 Then SetData(_row, 3 + j, Item(SystemKey).ToString("0"))
                Next

                _row += 1
            Next

            ' Leaves one empty row before the type list header.
            _row += 1
        End Sub

        ''' <summary>タイプ一覧</summary>
        Protected Sub ExportTypeList()
            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表_詳細
            Const OFFSET As TestResourceOffsetKeys = TestResourceOffsetKeys.Base
            '-------------------------
            'ヘッダー
            '-------------------------
            SetData(_row, TypeListColumnKeys.タイプ, _root.TextManager.GetText(KEY, OFFSET, 8))
            SetData(_row, TypeListColumnKeys.品番, _root.TextManager.GetText(KEY, OFFSET, 9))
            SetData(_row, TypeListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 10))
            For i As Integer = 0 To _ulm.TubingSystems.Count - 1
                SetData(_row + 1, 3 + i, "[" & (i + 1).ToString("00") & "]")
            Next

            _row += 2

            '-------------------------
            'タイプ一覧
            '-------------------------
            Dim PreKind = ""
            Dim CurKind = ""

            For i As Integer = 0 To _ulm.UnitList.Count - 1
                Dim Item As UnitListItem = _ulm.UnitList.Values(i)

                CurKind = Item.DivisionName

                ' Uses the same ditto rule as the joint list, applied to UnitList division names.
                If CurKind = PreKind Then
                    Select Case _root.ApplicationMode
                        Case Root.ApplicationModeKeys.国内
                            CurKind = _root.TextManager.GetText(TextResourceKeys.Ditto)
                        Case Root.ApplicationModeKeys.海外版
                            PreKind = Item.DivisionName
                    End Select
                Else
                    PreKind = Item.DivisionName
                End If

                '-------------------------
                'タイプ
                '-------------------------
                SetData(_row, TypeListColumnKeys.タイプ, CurKind)

                '-------------------------
                '品番
                '-------------------------
                SetData(_row, TypeListColumnKeys.品番, Item.ModelName)

                '-------------------------
                '数量
                '-------------------------
                For j As Integer = 0 To _ulm.TubingSystems.Count - 1
                    Dim SystemKey As Integer = _ulm.TubingSystems.Values(j).Key

                    ' Writes only positive per-system counts, in column 3 plus the system's
                    ' position.
                    If Item(SystemKey) > 0 Then SetData(_row, 3 + j, Item(SystemKey).ToString("0"))
                Next

                _row += 1
            Next
        End Sub

        ''' <summary>
        ''' Each overload turns its enum into the plain column number for the base setter. Computed
        ''' per-system columns use the base integer overload directly.
        ''' </summary>
        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As TubingListColumnKeys, ByVal data As String)
            MyBase.SetData(row, CInt(col), data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As JointTypeListColumnKeys, ByVal data As String)
            MyBase.SetData(row, CInt(col), data)
        End Sub

        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As TypeListColumnKeys, ByVal data As String)
            MyBase.SetData(row, CInt(col), data)
        End Sub

#End Region
    End Class
End Namespace
