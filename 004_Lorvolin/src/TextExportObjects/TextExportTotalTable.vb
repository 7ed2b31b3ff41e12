' Writes a one-sheet summary table of the active document's refrigerant tubing to a text export
' through the base class's cell setter. The constructor registers every tubing system with a unit
' list manager and updates it once. Export then writes a title row and a site and frequency row,
' puts the system list in columns 1 to 5 from row 4, stacks the tubing, joint and type lists in
' columns 7 onward from row 4, and saves. The stacked lists share the row cursor _row.
' ExportTubingList resets it to 4, so it must run before the joint and type lists, which follow in
' that order.
#Region "Imports"


Imports PpgGlobalModule
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

#End Region

Namespace TextExportObjects

    ''' <summary>
    ''' The system list uses columns 1 to 5 and the other three lists share columns 7 to 10, so
    ''' column 6 is never written and the side-by-side blocks cannot overwrite each other.
    ''' </summary>
    Public Class TextExportTotalTable
        Inherits TextExportObjectBase

#Region "定数"

        ''' <summary>系統一覧項目</summary>
        Public Enum SystemListColumnKeys As Integer
            系統番号 = 1
            系統名称
            室外機台数
            室内機台数
            容量比
        End Enum

        ''' <summary>冷媒管一覧</summary>
        Public Enum TubingListColumnKeys As Integer
            記号 = 7
            配管サイズ
            数量
            チャージ量
        End Enum

        ''' <summary>継手類種類一覧</summary>
        Public Enum JointTypeListColumnKeys As Integer
            継手類種類 = 7
            品番
            数量
        End Enum

        ''' <summary>タイプ一覧</summary>
        Public Enum TypeListColumnKeys As Integer
            タイプ = 7
            品番
            数量
        End Enum

#End Region

#Region "フィールド"

        ''' <summary>
        ''' Row cursor shared by the tubing, joint and type lists; each starts at its current value
        ''' and leaves it where the next list begins.
        ''' </summary>
        Protected _row As Integer = 0

        ''' <summary>
        ''' Only the constructor calls UpdateUnitList here, so every list method reads the lists as
        ''' they stood when this object was created.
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

            ' All systems are added before the single UpdateUnitList call, so the manager sees the
            ' full set when it updates.
            For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
                _ulm.TubingSystems.Add(ts.Key, ts)
            Next
            _ulm.UpdateUnitList()
        End Sub

#End Region

#Region "メソッド"

        ''' <summary>エクスポート処理</summary>
        Public Overrides Function Export() As Boolean
            ' Row only drives the two heading rows; both list blocks start on row 4, leaving row 3
            ' empty.
            Dim Row As Integer = 1

            Dim sts As Boolean = False

            Try
                '-------------------------
                'ファイル名
                '-------------------------
                SetData(Row, 1, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, 0))

                '-------------------------
                '現場名
                '-------------------------
                Row += 1

                ' Row 2 holds two label and value pairs: the site label and subject name in
                ' columns 1 and 2, then the frequency label and value in columns 3 and 4.
                SetData(Row, 1, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図集計表, 2))
                SetData(Row, 2, _root.ActiveDocument.Properties.SubjectName)

                SetData(Row, 3, _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 35))
                ' Any Cycle other than Hz50 is written as 60Hz.
                SetData(Row, 4, If(_root.ActiveDocument.Properties.Cycle = CycleKeys.Hz50, "50Hz", "60Hz"))

                '-------------------------
                '系統一覧
                '-------------------------
                ExportSystemList()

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
                    sts = True


                End If
            Catch ex As Exception
                ' Exceptions from any section or from Save are shown in a message box and
                ' swallowed, so the caller only sees False. A Save that returns False gives no
                ' message.
                MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try

            Return sts
        End Function

        ''' <summary>系統一覧</summary>
        Protected Sub ExportSystemList()
            ' A local counter is used instead of _row, so this list runs down columns 1 to 5 in
            ' parallel with the tubing list, which also starts on row 4.
            Dim Row As Integer = 4
            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表
            Const OFFSET As TestResourceOffsetKeys = TestResourceOffsetKeys.Base

            '-------------------------
            'ヘッダー
            '-------------------------
            SetData(Row, SystemListColumnKeys.系統番号, _root.TextManager.GetText(TextResourceKeys.画面_一覧編集, TestResourceOffsetKeys.Spread, 1))
            SetData(Row, SystemListColumnKeys.系統名称, _root.TextManager.GetText(KEY, OFFSET, 2))
            SetData(Row, SystemListColumnKeys.室外機台数, _root.TextManager.GetText(KEY, OFFSET, 3))
            SetData(Row, SystemListColumnKeys.室内機台数, _root.TextManager.GetText(KEY, OFFSET, 4))
            SetData(Row, SystemListColumnKeys.容量比, _root.TextManager.GetText(KEY, OFFSET, 5))

            Row += 1

            For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
                ' System numbers are one-based and zero-padded: IndexOf 0 gives [01], and IndexOf
                ' 11 gives [12].
                SetData(Row, SystemListColumnKeys.系統番号, "[" & (ts.IndexOf + 1).ToString("00") & "]")
                SetData(Row, SystemListColumnKeys.系統名称, ts.Text)
                SetData(Row, SystemListColumnKeys.室外機台数, ts.OutdoorUnits.Count.ToString("0"))
                SetData(Row, SystemListColumnKeys.室内機台数, ts.IndoorUnits.Count.ToString("0"))
                ' Format 0 rounds the cooling capacity ratio to a whole number, so 98.6 is written
                ' as 99.
                SetData(Row, SystemListColumnKeys.容量比, ts(CoolHeatKeys.冷房).ToString("0"))

                Row += 1
            Next
        End Sub

        ''' <summary>配管書類サマリー</summary>
        Protected Overridable Sub ExportTubingList()
            ' Units is placed between the pipe sizes in the size column, never after the last one.
            Dim Units As String = _root.TextManager.GetText(TextResourceKeys.印刷_冷媒配管系統図, 26)

            Dim GasDia As String = ""

            ' Resetting the shared cursor here is what places the joint and type lists below this
            ' list, so this method must run before them.
            _row = 4

            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表
            Const OFFSET As TestResourceOffsetKeys = TestResourceOffsetKeys.Base
            '-------------------------
            'ヘッダー
            '-------------------------
            SetData(_row, TubingListColumnKeys.記号, _root.TextManager.GetText(KEY, OFFSET, 18))
            SetData(_row, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(KEY, OFFSET, 19))
            SetData(_row + 1, TubingListColumnKeys.配管サイズ, _root.TextManager.GetText(KEY, OFFSET, 20))
            ' The quantity header is a formatted text filled with the first and last system
            ' numbers: with 3 systems the arguments are 01 and 03.
            SetData(_row, TubingListColumnKeys.数量, _root.TextManager.GetFormattedText(KEY + 17, {1.ToString("00"), _root.ActiveDocument.TubingSystems.Count.ToString("00")}))
            SetData(_row + 1, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 9))
            SetData(_row + 1, TubingListColumnKeys.チャージ量, _root.TextManager.GetText(KEY, OFFSET, 10))

            ' The header takes rows 4 and 5, so the first tube is written on row 6.
            _row += 2

            '-------------------------
            '配管・継手一覧
            '-------------------------
            For Each p As KeyValuePair(Of Integer, UnitListItem) In _ulm.TubeList
                ' Each TubeList item is expected to link a FixedTube; any other object makes this
                ' cast throw, which Export catches.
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
                    ' Only 3-way tubes get a third size. For example, gas 15.88 and liquid 9.52
                    ' give 15.88, Units, 9.52, and a 3-way tube appends Units and its discharge
                    ' size.
                    GasDia &= Units & Pipe.DischargePipeSize.ToString("0.00")
                End If
                SetData(_row, TubingListColumnKeys.配管サイズ, GasDia)

                '-------------------------
                '数量
                '-------------------------
                SetData(_row, TubingListColumnKeys.数量, p.Value.LengthTotal.ToString("0.0"))

                '-------------------------
                '追加冷媒量
                '-------------------------
                SetData(_row, TubingListColumnKeys.チャージ量, p.Value.AddChargeTotalText)

                _row += 1
            Next

            '-------------------------
            '合計
            '-------------------------
            SetData(_row, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 28))

            _row += 1

            SetData(_row, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 11))
            SetData(_row + 1, TubingListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 12))
            SetData(_row, TubingListColumnKeys.チャージ量, _ulm.TotalAddCharge.ToString("0.000"))

            ' The trace for two tubes on rows 6 and 7 runs as follows: label 28 goes on row 8,
            ' labels 11 and 12 on rows 9 and 10, and the total charge on row 9. _row ends at 12,
            ' leaving row 11 empty before the joint header.
            _row += 3
        End Sub

        ''' <summary>継手一覧書類サマリー</summary>
        Protected Sub ExportJointTypeList()
            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表
            Const OFFSET As TestResourceOffsetKeys = TestResourceOffsetKeys.Base
            '-------------------------
            'ヘッダー
            '-------------------------
            SetData(_row, JointTypeListColumnKeys.継手類種類, _root.TextManager.GetText(KEY, OFFSET, 13))
            SetData(_row, JointTypeListColumnKeys.品番, _root.TextManager.GetText(KEY, OFFSET, 15))
            SetData(_row, JointTypeListColumnKeys.数量, _root.TextManager.GetFormattedText(KEY + 17, {1.ToString("00"), _root.ActiveDocument.TubingSystems.Count.ToString("00")}))
            SetData(_row + 1, JointTypeListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 16))

            _row += 2

            '-------------------------
            '継手類一覧
            '-------------------------
            Dim PreJoint As String = ""
            ' PreJoint holds the last division name seen in full, while CurJoint is what goes into
            ' the cell.
            Dim CurJoint As String = ""

            For i As Integer = 0 To _ulm.JointList.Count - 1
                Dim Item As UnitListItem = _ulm.JointList.Values(i)

                CurJoint = Item.DivisionName

                ' In domestic mode a division repeated from the previous row becomes the ditto
                ' text while PreJoint keeps the name, so A, A, A prints A, ditto, ditto. In
                ' overseas or any other mode the full name is repeated. Only adjacent rows are
                ' compared, so the result depends on the order of JointList.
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
                SetData(_row, JointTypeListColumnKeys.数量, Item.CountTotal.ToString("0"))

                _row += 1
            Next

            ' Leaves one empty row between the joint list and the type list header.
            _row += 1
        End Sub

        ''' <summary>タイプ一覧</summary>
        Protected Sub ExportTypeList()
            Const KEY As TextResourceKeys = TextResourceKeys.印刷_冷媒配管系統図集計表
            Const OFFSET As TestResourceOffsetKeys = TestResourceOffsetKeys.Base
            '-------------------------
            'ヘッダー
            '-------------------------
            SetData(_row, TypeListColumnKeys.タイプ, _root.TextManager.GetText(KEY, OFFSET, 14))
            SetData(_row, TypeListColumnKeys.品番, _root.TextManager.GetText(KEY, OFFSET, 15))
            SetData(_row, TypeListColumnKeys.数量, _root.TextManager.GetFormattedText(KEY + 17, {1.ToString("00"), _root.ActiveDocument.TubingSystems.Count.ToString("00")}))
            SetData(_row + 1, TypeListColumnKeys.数量, _root.TextManager.GetText(KEY, OFFSET, 16))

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
                SetData(_row, TypeListColumnKeys.数量, Item.CountTotal.ToString("0"))

                _row += 1
            Next
        End Sub

#End Region

#Region "メソッド"

        ''' <summary>
        ''' Each overload turns its enum into the plain column number and forwards it to the base
        ''' setter. Integer literals, as in Export, resolve to the base overload directly.
        ''' </summary>
        Public Overloads Sub SetData(ByVal row As Integer, ByVal col As SystemListColumnKeys, ByVal data As String)
            MyBase.SetData(row, CInt(col), data)
        End Sub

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
