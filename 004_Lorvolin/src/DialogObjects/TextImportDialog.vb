' Imports system, outdoor-unit and indoor-unit settings from up to three comma-separated files in
' a chosen folder into the tubing systems of the active document. SetDatas builds each expected
' file name from the document's subject name and shows it in a label. SetEnableState then enables
' only the check boxes whose file exists, and enables OK only while one of them is checked. On OK,
' each checked file goes to its import function, which copies every tubing system into a staging
' collection, applies matching rows to the copies, and finally imports the copies back into the
' document. The three enumerations give the column position of each field in those rows.
Namespace DialogObjects
''' <summary>
''' State is shared through _root: the application config supplies the import folder and the saved
''' window bounds, the text manager supplies every label and message, and ActiveDocument is the
''' target of every import.
''' </summary>
Friend Class TextImportDialog
    Inherits System.Windows.Forms.Form

#Region "Members"
#Region "ProtectedMembers"
    ''' <summary>ルートオブジェクト</summary>
    Protected _root As Root = Nothing
    ''' <summary>
    ''' Set to the active document in the constructor and replaced by InitializeOfDialog, which
    ''' falls back to the active document when it is given Nothing.
    ''' </summary>
    Protected _document As Lorvolin.DocumentObjects.Document = Nothing

    ''' <summary>保存しておくフォームサイズ</summary>
    Private _saveSize As System.Drawing.Size = Nothing
    Protected Const _extName As String = "csv"

    ''' <summary>
    ''' One tooltip instance serves all three file-name labels, so a name too long for its label can
    ''' still be read in full.
    ''' </summary>
    Protected _fileNameToolTip As New ToolTip
#End Region 'ProtectedMembers
#End Region 'Members

#Region "Enumerations"
    ''' <summary>
    ''' Column positions in an indoor-unit row, counting from zero. A row needs more fields than the
    ''' last value, so 12 or more, or it is ignored. Reordering members changes which column feeds
    ''' each property.
    ''' </summary>
    Public Enum IndoorUnitIndexes
        系統番号
        室内機番号
        室名称
        図番
        品番
        夏季DB
        夏季WB
        夏季RH
        冬季DB
        冬季WB
        冬季RH
        高低差
    End Enum
    ''' <summary>
    ''' Column positions in an outdoor-unit row; a row needs at least 6 fields, one more than 水量.
    ''' </summary>
    Public Enum OutdoorUnitIndexes
        系統番号
        図番
        品番
        馬力
        ボールバルブ
        水量
    End Enum
    ''' <summary>
    ''' Column positions in a system row; 水量 is position 17, so a row needs at least 18 fields.
    ''' </summary>
    Public Enum SystemIndexes
        系統番号
        系統名称
        容量比
        夏季DB
        夏季WB
        夏季RH
        冬季DB
        冬季WB
        冬季RH
        夏季水温
        冬期水温
        高低差
        相当長係数
        不凍液濃度
        室寸法縦
        室寸法横
        室寸法高さ
        水量
    End Enum
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Sets a wait cursor on the main window; this_Load resets it to the default once the form has
    ''' loaded.
    ''' </summary>
    Public Sub New(ByVal root As Root)
        MyBase.New()
        root.MainWindow.Cursor = System.Windows.Forms.Cursors.WaitCursor

        _root = root
        _document = root.ActiveDocument

        ' The designer controls must exist before InitializeForm reads the size and border style
        ' and before SetDatas fills the labels.
        Me.InitializeComponent()
        InitializeForm()
        _root.TextManager.InitializeWindow(Me)
        SetDatas()

        root.SetHelpTopic(Me, HelpPageKeys.インポート)
    End Sub
#End Region


#Region "Methods"
    Protected Sub SetDatas()
        ' The import folder starts as the configured text-export folder, so files written by an
        ' export are found without browsing.
        Me.importLocationTextBox.Text = _root.AppConfig.TextExportFolderPath

        Dim subjName As String = _root.ActiveDocument.Properties.SubjectName

        ' Each file name is the subject name, an underscore, a text resource and .csv; for
        ' example, subject P1 and resource text Sys give P1_Sys.csv. SetEnableState and
        ' OK_Button_Click append these label texts to the folder, so each label is the single
        ' source of its path.
        Me.systemFileNameLabel.Text = subjName + "_" + _
            _root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Label, 1) + ".csv"
        Me.outdoorUnitFileNameLabel.Text = subjName + "_" + _
            _root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Label, 2) + ".csv"
        Me.indoorUnitFileNameLabel.Text = subjName + "_" + _
            _root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Label, 3) + ".csv"

        ' A label is shown only while its check box is checked, matching the CheckedChanged
        ' handlers.
        Me.systemFileNameLabel.Visible = Me.systemCheckBox.Checked
        Me.outdoorUnitFileNameLabel.Visible = Me.outdoorUnitCheckBox.Checked
        Me.indoorUnitFileNameLabel.Visible = Me.indoorUnitCheckBox.Checked

        Me._fileNameToolTip.SetToolTip(Me.systemFileNameLabel, Me.systemFileNameLabel.Text)
        Me._fileNameToolTip.SetToolTip(Me.outdoorUnitFileNameLabel, Me.outdoorUnitFileNameLabel.Text)
        Me._fileNameToolTip.SetToolTip(Me.indoorUnitFileNameLabel, Me.indoorUnitFileNameLabel.Text)

        SetEnableState()
    End Sub

    ''' <summary>
    ''' A check box stays enabled only while its file exists in the folder; otherwise it is disabled
    ''' and cleared. OK is enabled and fileNameLabel shown only when at least one remaining box is
    ''' checked.
    ''' </summary>
    Protected Sub SetEnableState()
        Dim targetPath As String = Me.importLocationTextBox.Text

        Dim nowChecked As Boolean = False

        ' Folder and file name are joined by plain concatenation, so a trailing backslash is added
        ' first; for example, C:\data becomes C:\data\ before the name is appended.
        If Not targetPath.EndsWith("\") Then
            targetPath += "\"
        End If

        For Each cnt As System.Windows.Forms.Control In Me.importObjectsGroupBox.Controls

            If TypeOf (cnt) Is System.Windows.Forms.CheckBox Then

                Dim box As System.Windows.Forms.CheckBox = CType(cnt, System.Windows.Forms.CheckBox)
                ' A check box other than the three known ones keeps the bare folder path, for
                ' which File.Exists reports False, so that box ends up disabled.
                Dim filePath As String = targetPath

                If box Is systemCheckBox Then
                    filePath += Me.systemFileNameLabel.Text
                ElseIf box Is outdoorUnitCheckBox Then
                    filePath += Me.outdoorUnitFileNameLabel.Text
                ElseIf box Is indoorUnitCheckBox Then
                    filePath += Me.indoorUnitFileNameLabel.Text
                End If

                If ExistsFile(filePath) Then
                    box.Enabled = True
                    If box.Checked AndAlso Not nowChecked Then
                        nowChecked = True
                    End If
                Else
                    box.Enabled = False
                    ' Clearing Checked raises this box's CheckedChanged handler, which hides its
                    ' label and calls this method again before the loop continues.
                    box.Checked = False
                End If

            End If
        Next

        Me.OK_Button.Enabled = nowChecked
        Me.fileNameLabel.Visible = nowChecked
    End Sub

    ''' <summary>
    ''' An empty path returns False without touching the file system; otherwise the result is
    ''' File.Exists, which also gives False for a directory or an inaccessible path.
    ''' </summary>
    Protected Function ExistsFile(ByVal filePath As String) As Boolean
        Dim exists As Boolean = False
        If filePath.Length <> 0 Then
            exists = System.IO.File.Exists(filePath)
        End If
        Return exists
    End Function

    ''' <summary>
    ''' Takes the current dry-bulb, wet-bulb and relative-humidity values by reference and the
    ''' file's values by value, and decides which one to recompute. If RH changed, with or without
    ''' DB, WB is recomputed from the new DB, WB and RH. If only DB or WB changed, RH is recomputed
    ''' from the new DB and WB. Example: current 26/19/50 and file 26/19/60 differ only in RH, so
    ''' the file's WB is replaced by calc.GetWB(26, 19, 60).
    ''' </summary>
    Protected Sub CompCalcDBWBRH(ByRef db As Double, ByRef wb As Double, ByRef rh As Double, _
                                 ByVal newDB As Double, ByVal newWB As Double, ByVal newRH As Double)
        Dim calc As New Lorvolin.DocumentObjects.CalcTemperature

        Dim dbChanged As Boolean = False
        Dim wbChanged As Boolean = False
        Dim rhChanged As Boolean = False

        ' These are exact Double comparisons, so any difference at all counts as a change; when
        ' nothing differs, the values are stored as given without calculation.
        dbChanged = (db <> newDB)
        wbChanged = (wb <> newWB)
        rhChanged = (rh <> newRH)

        If dbChanged OrElse wbChanged OrElse rhChanged Then
            If dbChanged AndAlso rhChanged Then
                newWB = calc.GetWB(newDB, newWB, newRH)
            ElseIf rhChanged Then
                newWB = calc.GetWB(newDB, newWB, newRH)
            Else
                newRH = calc.GetRH(newDB, newWB)
            End If
        End If
        ' All three are written back even when unchanged; callers pass properties, and VB copies
        ' ByRef property arguments back into them on return.
        db = newDB
        wb = newWB
        rh = newRH
    End Sub

    ''' <summary>
    ''' Updates the name, air temperatures, water temperatures, elevation, coefficients, room
    ''' dimensions and water flow of each tubing system. Returns True only when the whole file was
    ''' read and written back. A missing file shows a message and returns False; any exception is
    ''' caught, reported with its own message, and also returns False.
    ''' </summary>
    Protected Function ImportSystem(ByVal filePath As String) As Boolean
        Dim ret As Boolean = False

        If Not ExistsFile(filePath) Then
            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 5), _
                                                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        Try
            Using reader As New System.IO.StreamReader(filePath, System.Text.Encoding.Default)

            Dim lineList As New List(Of String)
            Dim lineIndex As Integer = 1

            Dim line As String = reader.ReadLine

            ' In 国内 mode the whole file is read into memory and processing starts at the second
            ' line, so the first line acts as a header. In other modes rows are read one at a
            ' time, starting with the first line.
            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                ' VB string comparison treats Nothing and an empty string as equal, so reading
                ' stops at the end of the file or at the first blank line, and later lines are
                ' never seen.
                While line <> vbNullString
                    lineList.Add(line)
                    line = reader.ReadLine
                End While

                ' With one line or none, line is still empty from the reading loop, so the row
                ' loop below does not run.
                If lineList.Count > 1 Then
                    line = lineList(1)
                End If
            End If

            ' Each document system is copied into a staging collection under its own key, rows
            ' change only the copies, and the copies are imported back after the whole file has
            ' been read. An exception while parsing rows therefore leaves the document systems as
            ' they were.
            Dim sysTemp As New Lorvolin.DocumentObjects.TubingSystems(_root.ActiveDocument)

            Dim sys As Lorvolin.DocumentObjects.TubingSystem
            For Each sys In _root.ActiveDocument.TubingSystems
                Dim newSys As Lorvolin.DocumentObjects.TubingSystem = sysTemp.Add(sys.Key, sys.Text)
                newSys.SdoPage = sys.SdoPage
                newSys.Import(sys, False, False, True, False)
            Next


            Do While line <> vbNullString

                Dim stringItems() As String = Split(line, ",")

                ' Rows with too few fields are skipped without a message.
                If stringItems.Length > SystemIndexes.水量 Then

                    '系統番号の取得
                    Dim index As Integer = Lorvolin.Utilitys.ConvertValue.ToInt(stringItems(SystemIndexes.系統番号).Substring(1, 2))
                    ' The system number comes from the second and third characters of the first
                    ' field; for example, X03 gives 3 and selects the third system in collection
                    ' order. Numbers outside 1..Count skip the row, and a field shorter than three
                    ' characters throws and aborts the import.
                    If index >= 1 AndAlso index <= sysTemp.Count Then
                        With sysTemp.ItemAt(index - 1)
                            .Text = stringItems(SystemIndexes.系統名称)

                            ' Summer and winter sets go through CompCalcDBWBRH, so when the file
                            ' changes them, one member of each DB/WB/RH triple is recomputed
                            ' rather than taken verbatim.
                            CompCalcDBWBRH(.Temperature.DB.Summer, .Temperature.WB.Summer, .Temperature.RH.Summer, _
                                           Val(stringItems(SystemIndexes.夏季DB)), Val(stringItems(SystemIndexes.夏季WB)), Val(stringItems(SystemIndexes.夏季RH)))
                            CompCalcDBWBRH(.Temperature.DB.Winter, .Temperature.WB.Winter, .Temperature.RH.Winter, _
                                           Val(stringItems(SystemIndexes.冬季DB)), Val(stringItems(SystemIndexes.冬季WB)), Val(stringItems(SystemIndexes.冬季RH)))

                            ' Val converts the leading numeric part of a field and yields 0 for
                            ' text without one, so a malformed number becomes 0 instead of failing
                            ' the row.
                            .WaterTemp.Summer = Val(stringItems(SystemIndexes.夏季水温))			'夏期水温
                            .WaterTemp.Winter = Val(stringItems(SystemIndexes.冬期水温))			'冬期水温
                            .Elevation = Val(stringItems(SystemIndexes.高低差))								'高低差
                            .MeasureCoefficient = Val(stringItems(SystemIndexes.相当長係数))			'相当長係数
                            .AntiFreezeSolution = Val(stringItems(SystemIndexes.不凍液濃度))			'不凍液濃度
                            .MinRoomDimensionLength = Val(stringItems(SystemIndexes.室寸法縦))		'室寸法(縦)
                            .MinRoomDimensionWidth = Val(stringItems(SystemIndexes.室寸法横))		'室寸法(横)
                            .MinRoomDimensionHeight = Val(stringItems(SystemIndexes.室寸法高さ))		'室寸法(高さ)
                            .WaterFlow = Val(stringItems(SystemIndexes.水量))
                        End With
                    End If
                End If

                ' The next row comes from the in-memory list in 国内 mode, or from the reader
                ' otherwise; in the list case, a lineIndex past the end yields an empty line,
                ' which ends the loop.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    lineIndex += 1
                    If lineIndex < lineList.Count Then
                        line = lineList(lineIndex)
                    Else
                        line = vbNullString
                    End If
                Else
                    line = reader.ReadLine
                End If

            Loop

            ' Each original is paired with its staged copy by key, not by position, and is updated
            ' from it; in 国内 mode the tab caption is also refreshed to show the imported name.
            For Each sys In _root.ActiveDocument.TubingSystems
                sys.Import(sysTemp.Item(sys.Key), True, False, True, False)
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    sys.TabPage.Text = sys.Text
                End If
            Next sys


            ' Reached only after every row and the write-back have succeeded.
            ret = True
            End Using

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 1), _
                                                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)


        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Sets the drawing number, ball valve flag and water flow on outdoor units. Unlike the other
    ''' two files, rows are always read straight from the stream and the first line is always
    ''' treated as data.
    ''' </summary>
    Protected Function ImportOutdoorUnit(ByVal filePath As String) As Boolean
        Dim ret As Boolean = False

        If Not ExistsFile(filePath) Then
            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 5), _
                                                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        Try
            Using reader As New System.IO.StreamReader(filePath, System.Text.Encoding.Default)

            Dim line As String = reader.ReadLine

            Dim sysTemp As New Lorvolin.DocumentObjects.TubingSystems(_root.ActiveDocument)
            Dim tubingSystem As Lorvolin.DocumentObjects.TubingSystem = Nothing

            Dim systemIndex As Integer = 0
            Dim outdoorUnitIndex As Integer = 0


            Dim sys As Lorvolin.DocumentObjects.TubingSystem
            For Each sys In _root.ActiveDocument.TubingSystems
                Dim newSys As Lorvolin.DocumentObjects.TubingSystem = sysTemp.Add(sys.Key, sys.Text)
                newSys.SdoPage = sys.SdoPage
                newSys.Import(sys, False, False, True, False)
            Next


            Do While line <> vbNullString
                Dim stringItems() As String = Split(line, ",")

                ' A row needs at least six fields; shorter rows are skipped and do not advance the
                ' unit counter.
                If stringItems.Length > OutdoorUnitIndexes.水量 Then

                    Dim index As Integer = Lorvolin.Utilitys.ConvertValue.ToInt(stringItems(OutdoorUnitIndexes.系統番号).Substring(1, 2))
                    If index >= 1 AndAlso index <= sysTemp.Count Then

                        ' Rows are matched to units by position: the first row for a system number
                        ' maps to unit 0, and each following row with the same number maps to the
                        ' next unit. Any change of number resets the count, so rows S01, S01, S02,
                        ' S01 address units 0 and 1 of system 1, unit 0 of system 2, then unit 0
                        ' of system 1 again.
                        If (index <> systemIndex) Then
                            tubingSystem = sysTemp.ItemAt(index - 1)
                            systemIndex = index
                            outdoorUnitIndex = 0
                        Else
                            outdoorUnitIndex += 1
                        End If

                        ' Rows beyond the system's unit count are ignored.
                        If outdoorUnitIndex >= 0 AndAlso outdoorUnitIndex <= (tubingSystem.OutdoorUnits.Count - 1) Then
                            With tubingSystem.OutdoorUnits.ItemAt(outdoorUnitIndex)
                                ' A row is applied only when its model name equals the unit's
                                ' master model name exactly; a mismatched row is skipped but still
                                ' uses up a position.
                                If .Master.ModelName = stringItems(OutdoorUnitIndexes.品番) Then
                                    .DrawingNumber = stringItems(OutdoorUnitIndexes.図番)
                                    ' True only for the text true in any letter case; any other
                                    ' value, including a blank, sets False.
                                    .Ballvalve = (stringItems(OutdoorUnitIndexes.ボールバルブ).ToLower = "true")
                                    .WaterFlow = Val(stringItems(OutdoorUnitIndexes.水量))
                                End If
                            End With
                        End If
                    End If
                End If

                line = reader.ReadLine
            Loop



            ' The write-back pairs originals with copies by key, as in ImportSystem.
            For Each sys In _root.ActiveDocument.TubingSystems
                sys.Import(sysTemp.Item(sys.Key), True, False, True, False)
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    sys.TabPage.Text = sys.Text
                End If
            Next sys

            ret = True
            End Using

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 2), _
                                                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Sets the order, room name, drawing number, summer and winter temperatures and elevation on
    ''' indoor units. It combines the 国内 header handling of ImportSystem with the positional unit
    ''' matching of ImportOutdoorUnit.
    ''' </summary>
    Protected Function ImportIndoorUnit(ByVal filePath As String) As Boolean
        Dim ret As Boolean = False

        If Not ExistsFile(filePath) Then
            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 5), _
                                                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Function
        End If

        Try
            Using reader As New System.IO.StreamReader(filePath, System.Text.Encoding.Default)

            Dim lineList As New List(Of String)
            Dim lineIndex As Integer = 1

            Dim line As String = reader.ReadLine

            If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                While line <> vbNullString
                    lineList.Add(line)
                    line = reader.ReadLine
                End While

                If lineList.Count > 1 Then
                    line = lineList(1)
                End If
            End If


            Dim sysTemp As New Lorvolin.DocumentObjects.TubingSystems(_root.ActiveDocument)
            Dim tubingSystem As Lorvolin.DocumentObjects.TubingSystem = Nothing

            Dim systemIndex As Integer = 0
            Dim indoorUnitIndex As Integer = 0

            Dim sys As Lorvolin.DocumentObjects.TubingSystem
            For Each sys In _root.ActiveDocument.TubingSystems
                Dim newSys As Lorvolin.DocumentObjects.TubingSystem = sysTemp.Add(sys.Key, sys.Text)
                newSys.SdoPage = sys.SdoPage
                newSys.Import(sys, False, False, True, False)
            Next

            Do While line <> vbNullString


                Dim stringItems() As String = Split(line, ",")

                ' At least 12 fields are required, one more than 高低差.
                If stringItems.Length > IndoorUnitIndexes.高低差 Then

                    Dim index As Integer = Lorvolin.Utilitys.ConvertValue.ToInt(stringItems(IndoorUnitIndexes.系統番号).Substring(1, 2))
                    If index >= 1 AndAlso index <= sysTemp.Count Then

                        ' Uses the same positional matching as outdoor units: consecutive rows
                        ' with one system number fill that system's indoor units in order,
                        ' starting at 0.
                        If (index <> systemIndex) Then
                            tubingSystem = sysTemp.ItemAt(index - 1)
                            systemIndex = index
                            indoorUnitIndex = 0
                        Else
                            indoorUnitIndex += 1
                        End If

                        If indoorUnitIndex >= 0 AndAlso indoorUnitIndex <= (tubingSystem.IndoorUnits.Count - 1) Then
                            With tubingSystem.IndoorUnits.ItemAt(indoorUnitIndex)
                                ' The model name must match exactly; on a mismatch nothing on that
                                ' unit changes.
                                If .Master.ModelName = stringItems(IndoorUnitIndexes.品番) Then
                                    ' The order comes from the 室内機番号 field through
                                    ' ConvertValue.ToInt.
                                    .Order = Lorvolin.Utilitys.ConvertValue.ToInt(stringItems(IndoorUnitIndexes.室内機番号))
                                    .RoomName = stringItems(IndoorUnitIndexes.室名称)
                                    .DrawingNumber = stringItems(IndoorUnitIndexes.図番)

                                    CompCalcDBWBRH(.Temperature.DB.Summer, .Temperature.WB.Summer, .Temperature.RH.Summer, _
                                                   Val(stringItems(IndoorUnitIndexes.夏季DB)), Val(stringItems(IndoorUnitIndexes.夏季WB)), Val(stringItems(IndoorUnitIndexes.夏季RH)))
                                    CompCalcDBWBRH(.Temperature.DB.Winter, .Temperature.WB.Winter, .Temperature.RH.Winter, _
                                                   Val(stringItems(IndoorUnitIndexes.冬季DB)), Val(stringItems(IndoorUnitIndexes.冬季WB)), Val(stringItems(IndoorUnitIndexes.冬季RH)))

                                    .Elevation = Val(stringItems(IndoorUnitIndexes.高低差))
                                End If
                            End With
                        End If
                    End If
                End If

                ' Rows advance exactly as in ImportSystem.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    lineIndex += 1
                    If lineIndex < lineList.Count Then
                        line = lineList(lineIndex)
                    Else
                        line = vbNullString
                    End If
                Else
                    line = reader.ReadLine
                End If

            Loop

            For Each sys In _root.ActiveDocument.TubingSystems
                sys.Import(sysTemp.Item(sys.Key), True, False, True, False)
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                    sys.TabPage.Text = sys.Text
                End If
            Next sys

            ret = True
            End Using

        Catch ex As Exception

            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 3), _
                                                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Runs the import for each checked box in the order the group box holds its controls, and
    ''' stops at the first import that returns False. The success message appears only when every
    ''' attempted import succeeded; a failure has already shown its own message. The dialog closes
    ''' with DialogResult.OK in both cases.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim targetPath As String = Me.importLocationTextBox.Text
        Dim ret As Boolean = True

        If Not targetPath.EndsWith("\") Then
            targetPath += "\"
        End If

        For Each cnt As System.Windows.Forms.Control In Me.importObjectsGroupBox.Controls

            If TypeOf (cnt) Is System.Windows.Forms.CheckBox Then

                Dim box As System.Windows.Forms.CheckBox = CType(cnt, System.Windows.Forms.CheckBox)

                If box.Checked Then
                    Dim filePath As String = targetPath

                    If box Is systemCheckBox Then
                        filePath += Me.systemFileNameLabel.Text
                        ret = ImportSystem(filePath)
                    ElseIf box Is outdoorUnitCheckBox Then
                        filePath += Me.outdoorUnitFileNameLabel.Text
                        ret = ImportOutdoorUnit(filePath)
                    ElseIf box Is indoorUnitCheckBox Then
                        filePath += Me.indoorUnitFileNameLabel.Text
                        ret = ImportIndoorUnit(filePath)
                    End If

                    ' Later checked imports are not attempted after a failure; earlier ones have
                    ' already been written to the document.
                    If Not ret Then
                        Exit For
                    End If
                End If

            End If
        Next

        If ret Then
            System.Windows.Forms.MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 4), _
                                                 Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Checks every enabled, visible box. Each change raises CheckedChanged, which already calls
    ''' SetEnableState; the final call covers the case where no box changed.
    ''' </summary>
    Private Sub selectAllButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles selectAllButton.Click

        For Each cnt As System.Windows.Forms.Control In Me.importObjectsGroupBox.Controls

            If TypeOf (cnt) Is System.Windows.Forms.CheckBox AndAlso cnt.Enabled = True Then
                Dim box As System.Windows.Forms.CheckBox = DirectCast(cnt, System.Windows.Forms.CheckBox)
                If box.Visible Then
                    box.Checked = True
                End If
            End If
        Next

        SetEnableState()
    End Sub

    Private Sub importLocationRefButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles importLocationRefButton.Click
        Dim refDialog As New FolderBrowserDialog

        refDialog.Description = _root.TextManager.GetText(TextResourceKeys.インポート, TestResourceOffsetKeys.Message, 6)

        ' Browsing starts at the current folder; on cancel the text box keeps its value.
        refDialog.SelectedPath = Me.importLocationTextBox.Text
        If refDialog.ShowDialog = DialogResult.OK Then
            Me.importLocationTextBox.Text = refDialog.SelectedPath
        End If
        ' The folder dialog is created on each click and disposed right after use.
        refDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Each check box handler ties its label's visibility to the box and recomputes whether OK is
    ''' available.
    ''' </summary>
    Private Sub systemCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles systemCheckBox.CheckedChanged
        Me.systemFileNameLabel.Visible = Me.systemCheckBox.Checked
        SetEnableState()
    End Sub

    Private Sub outdoorUnitCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles outdoorUnitCheckBox.CheckedChanged
        Me.outdoorUnitFileNameLabel.Visible = Me.outdoorUnitCheckBox.Checked
        SetEnableState()
    End Sub

    Private Sub indoorUnitCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles indoorUnitCheckBox.CheckedChanged
        Me.indoorUnitFileNameLabel.Visible = Me.indoorUnitCheckBox.Checked
        SetEnableState()
    End Sub

    ''' <summary>フォームサイズの保持</summary>
    Public Sub InitializeForm()
        ' The designer size is stored in _saveSize before a saved size replaces it. this_Load
        ' later makes it the minimum size, so the window can grow but never shrinks below its
        ' designed layout. Only sizable borders restore a saved size and position.
        If Not Me.DesignMode Then
            _saveSize = New System.Drawing.Size(Me.Size.Width, Me.Size.Height)

            If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then

                Me.Size = _root.AppConfig.GetFormSize(Me)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub

    ''' <summary>フォームの読み込み</summary>
    Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.DesignMode Then
            ' Uses the designer size captured by InitializeForm and clears the wait cursor set in
            ' the constructor.
            Me.MinimumSize = _saveSize
            _root.MainWindow.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub

    ''' <summary>フォームクローズ後の復元処理</summary>
    Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Bounds are saved only for sizable borders, matching the restore condition in
        ' InitializeForm.
        If Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse _
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then

            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

    ''' <summary>
    ''' Passes Nothing, so the overload below uses the active document; returns False in design
    ''' mode.
    ''' </summary>
    Public Function InitializeOfDialog() As Boolean
        If Me.DesignMode Then
            Return False
        Else
            Return InitializeOfDialog(Nothing)
        End If
    End Function

    ''' <summary>フォーム表示前の初期処理</summary>
    Public Function InitializeOfDialog(ByVal document As Lorvolin.DocumentObjects.Document) As Boolean
        If Me.DesignMode Then
            Return False
        Else
            Dim ret As Boolean = False

            ' Without a main window nothing is set up and False is returned.
            If _root.MainWindow IsNot Nothing Then
                _root.BeginWaitCursor()

                '編集中の内部データを保持する.
                _document = document
                If _document Is Nothing Then
                    _document = _root.ActiveDocument
                End If

                ' The current size becomes the minimum, replacing any minimum set earlier.
                Me.MinimumSize = Me.Size
                ret = True
            End If
            Return ret
        End If
    End Function

#End Region

End Class
End Namespace
