' Writes a text report, into a folder under the user's Documents, of master-data differences for
' many kinds of fixed data records held in FixedDatas. For each collection it enumerates the
' records, fetches the entry stored under each record's Key from the same collection, and compares
' the two: public fields of type Int32, Decimal, Double, Boolean or String by reflection, then
' further named members, arrays, lists and dictionaries by hand. Each difference becomes one line,
' typically of the form [category]：[member]key：left：right. Some collections are compared only in
' the 国内 or 海外版 application mode. Everything is written in one pass through a single writer inside
' a Using block. Option Strict Off lets the Object-typed reflection results and late-bound values
' be compared with <> and converted with CType without explicit casts.
Option Strict Off

Imports System.IO
Imports System.Reflection
Imports Lorvolin.FixedDataObjects

Partial Public Class MainWindow
    Inherits System.Windows.Forms.Form

#Region "初期化処理"

    ''' <summary>
    ''' マスター比較用ファイルの出力
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ComparisonMasterData()

        ' The report folder sits directly under the current user's Documents folder. Its name is a
        ' fixed literal, so every run writes into the same folder and runs are told apart only by
        ' file name.
        Dim userDefinedFixedDatas As String = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & "\Lorvolin64bit化マスターテスト"
        ' The file name is the name of the current ApplicationMode value, then a 14-digit local
        ' timestamp (four-digit year, month, day, 24-hour hour, minute, second), then .txt. For
        ' the 国内 mode that gives 国内 followed by 14 digits and .txt. Two runs within the same
        ' second produce the same name.
        Dim fileName As String = _root.ApplicationMode.ToString & Now.ToString("yyyyMMddHHmmss") & ".txt" '操作時点

        '保存フォルダが存在しない時、フォルダを作成する
        If (System.IO.Directory.Exists(userDefinedFixedDatas) = False) Then
            ' CreateDirectory also creates any missing parent folders. The Exists check above
            ' keeps it from being called when the folder is already there.
            System.IO.Directory.CreateDirectory(userDefinedFixedDatas)
        End If

        ' The second argument False opens the file in overwrite mode, so a same-named file from a
        ' run in the same second is replaced rather than appended to. Every comparison below
        ' writes through this one writer. The Using block disposes it, flushing buffered text,
        ' even if a comparison throws part way; in that case the file holds only the lines written
        ' before the exception.
        Using masterWriter As New System.IO.StreamWriter(IO.Path.Combine(userDefinedFixedDatas, fileName), False)

            ' Outdoor unit divisions come first. Every check in this loop compares the enumerated
            ' division on the left against obj on the right.
            For Each outdoorDivision As FixedOutdoorUnitDivision In FixedDatas.OutdoorUnitDivisions

                ' Indexing OutdoorUnitDivisions by the Key needs that key to be present. The
                ' object found there is the right-hand side of every check for this division.
                Dim obj As FixedOutdoorUnitDivision = FixedDatas.OutdoorUnitDivisions(outdoorDivision.Key)
                ' GetFields with no arguments returns only the public fields of the runtime type,
                ' including inherited public ones. Properties and non-public fields are not part
                ' of this reflective pass.
                Dim fieldInfos() As FieldInfo = outdoorDivision.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    ' The match is on the full type name string, so only fields declared exactly
                    ' as Int32, Decimal, Double, Boolean or String are compared here. Fields of
                    ' any other type, such as enums, arrays, lists, dictionaries or nested
                    ' objects, fall through silently. They are checked only if one of the explicit
                    ' comparisons below names them.
                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            ' Values come back boxed as Object, so Equals compares these types by
                            ' value rather than by reference. The right side is looked up by field
                            ' name on obj's own runtime type, which needs obj to have a public
                            ' field with that name. A String field holding Nothing on the left
                            ' makes GetValue return Nothing, and calling Equals on it raises
                            ' NullReferenceException. For Double, Equals treats two NaN values as
                            ' equal, unlike the <> operator.
                            If inf.GetValue(outdoorDivision).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                ' Reflected-field lines in this block have no full-width colon
                                ' between the [室外機区分] tag and the field name, whereas the explicit
                                ' checks below put one there. Anything parsing the report must
                                ' accept both shapes. Key is turned into text with CType, which
                                ' Option Strict Off allows for any key type.
                                masterWriter.WriteLine("[室外機区分]" & "[" & inf.Name & "]" & CType(outdoorDivision.Key, String) & "：" & inf.GetValue(outdoorDivision).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                ' Members from here down are compared with <> directly; with Option Strict Off,
                ' operands of Object type are compared late-bound at run time. Each mismatch
                ' writes the member name in brackets, then the Key, then the left and right values
                ' separated by full-width colons.
                If outdoorDivision.Type <> obj.Type Then
                    masterWriter.WriteLine("[室外機区分]：" & "[Type]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.Type.ToString & "：" & obj.Type.ToString)
                End If

                If outdoorDivision.GroupKey <> obj.GroupKey Then
                    masterWriter.WriteLine("[室外機区分]：" & "[GroupKey]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.GroupKey.ToString & "：" & obj.GroupKey.ToString)
                End If

                If outdoorDivision.ActualCapacityLayoutKey <> obj.ActualCapacityLayoutKey Then
                    masterWriter.WriteLine("[室外機区分]：" & "[ActualCapacityLayoutKey]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.ActualCapacityLayoutKey.ToString & "：" & obj.ActualCapacityLayoutKey.ToString)
                End If

                If outdoorDivision.CalcPatternKey <> obj.CalcPatternKey Then
                    masterWriter.WriteLine("[室外機区分]：" & "[CalcPatternKey]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.CalcPatternKey.ToString & "：" & obj.CalcPatternKey.ToString)
                End If

                If outdoorDivision.GHPTempCalcPatternID <> obj.GHPTempCalcPatternID Then
                    masterWriter.WriteLine("[室外機区分]：" & "[GHPTempCalcPatternID]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.GHPTempCalcPatternID.ToString & "：" & obj.GHPTempCalcPatternID.ToString)
                End If

                ' The loop bound comes from the left array only, and obj's array is indexed with
                ' the same i. A shorter right array raises IndexOutOfRangeException, and extra
                ' trailing elements on the right are never looked at. Both arrays must be
                ' non-Nothing.
                For i As Integer = 0 To outdoorDivision.GHP_PipeCalcPatternID_Over90.Length - 1

                    If outdoorDivision.GHP_PipeCalcPatternID_Over90(i) <> obj.GHP_PipeCalcPatternID_Over90(i) Then
                        masterWriter.WriteLine("[室外機区分]：" & "[GHP_PipeCalcPatternID_Over90(" & i.ToString & ")]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.GHP_PipeCalcPatternID_Over90(i).ToString & "：" & obj.GHP_PipeCalcPatternID_Over90(i).ToString)
                        ' Exit For stops at the first differing index, so at most one line is
                        ' written for this array per division, naming only that index. For
                        ' example, if indexes 1 and 3 both differ, only index 1 is reported.
                        Exit For
                    End If

                Next

                ' Same rules as the Over90 loop: the bound is taken from the left array and the
                ' loop stops after the first mismatch.
                For i As Integer = 0 To outdoorDivision.GHP_PipeCalcPatternID_Under90.Length - 1

                    If outdoorDivision.GHP_PipeCalcPatternID_Under90(i) <> obj.GHP_PipeCalcPatternID_Under90(i) Then
                        masterWriter.WriteLine("[室外機区分]：" & "[GHP_PipeCalcPatternID_Under90(" & i.ToString & ")]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.GHP_PipeCalcPatternID_Under90(i).ToString & "：" & obj.GHP_PipeCalcPatternID_Under90(i).ToString)
                        Exit For
                    End If

                Next

                ' The twelve checks that follow cover every combination of MinTemperature and
                ' MaxTemperature, DB, WB and RH, and Summer and Winter. Each needs MinTemperature,
                ' MaxTemperature and their DB, WB and RH members to be non-Nothing on both sides.
                If outdoorDivision.MinTemperature.DB.Summer <> obj.MinTemperature.DB.Summer Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MinTemperature.DB.Summer]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MinTemperature.DB.Summer.ToString() & "：" & obj.MinTemperature.DB.Summer.ToString())
                End If

                If outdoorDivision.MinTemperature.DB.Winter <> obj.MinTemperature.DB.Winter Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MinTemperature.DB.Winter]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MinTemperature.DB.Winter.ToString() & "：" & obj.MinTemperature.DB.Winter.ToString())
                End If

                If outdoorDivision.MinTemperature.WB.Summer <> obj.MinTemperature.WB.Summer Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MinTemperature.WB.Summer]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MinTemperature.WB.Summer.ToString() & "：" & obj.MinTemperature.WB.Summer.ToString())
                End If

                If outdoorDivision.MinTemperature.WB.Winter <> obj.MinTemperature.WB.Winter Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MinTemperature.WB.Winter]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MinTemperature.WB.Winter.ToString() & "：" & obj.MinTemperature.WB.Winter.ToString())
                End If

                If outdoorDivision.MinTemperature.RH.Summer <> obj.MinTemperature.RH.Summer Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MinTemperature.RH.Summer]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MinTemperature.RH.Summer.ToString() & "：" & obj.MinTemperature.RH.Summer.ToString())
                End If

                If outdoorDivision.MinTemperature.RH.Winter <> obj.MinTemperature.RH.Winter Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MinTemperature.RH.Winter]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MinTemperature.RH.Winter.ToString() & "：" & obj.MinTemperature.RH.Winter.ToString())
                End If

                If outdoorDivision.MaxTemperature.DB.Summer <> obj.MaxTemperature.DB.Summer Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MaxTemperature.DB.Summer]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MaxTemperature.DB.Summer.ToString() & "：" & obj.MaxTemperature.DB.Summer.ToString())
                End If

                If outdoorDivision.MaxTemperature.DB.Winter <> obj.MaxTemperature.DB.Winter Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MaxTemperature.DB.Winter]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MaxTemperature.DB.Winter.ToString() & "：" & obj.MaxTemperature.DB.Winter.ToString())
                End If

                If outdoorDivision.MaxTemperature.WB.Summer <> obj.MaxTemperature.WB.Summer Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MaxTemperature.WB.Summer]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MaxTemperature.WB.Summer.ToString() & "：" & obj.MaxTemperature.WB.Summer.ToString())
                End If

                If outdoorDivision.MaxTemperature.WB.Winter <> obj.MaxTemperature.WB.Winter Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MaxTemperature.WB.Winter]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MaxTemperature.WB.Winter.ToString() & "：" & obj.MaxTemperature.WB.Winter.ToString())
                End If

                If outdoorDivision.MaxTemperature.RH.Summer <> obj.MaxTemperature.RH.Summer Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MaxTemperature.RH.Summer]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MaxTemperature.RH.Summer.ToString() & "：" & obj.MaxTemperature.RH.Summer.ToString())
                End If

                If outdoorDivision.MaxTemperature.RH.Winter <> obj.MaxTemperature.RH.Winter Then
                    masterWriter.WriteLine("[室外機区分]：" & "[MaxTemperature.RH.Winter]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MaxTemperature.RH.Winter.ToString() & "：" & obj.MaxTemperature.RH.Winter.ToString())
                End If

                ' Unlike the two GHP arrays above, this loop has no Exit For, so every differing
                ' index gets its own line. Two differing indexes give two lines.
                For i As Integer = 0 To outdoorDivision.MaxRefrigerantAmount.Length - 1

                    If outdoorDivision.MaxRefrigerantAmount(i) <> obj.MaxRefrigerantAmount(i) Then
                        masterWriter.WriteLine("[室外機区分]：" & "[MaxRefrigerantAmount(" & i.ToString & ")]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.MaxRefrigerantAmount(i).ToString & "：" & obj.MaxRefrigerantAmount(i).ToString)
                    End If

                Next

                '台数別追加冷媒量の比較
                If outdoorDivision.SystemAddChargeList IsNot Nothing Then

                    ' charge is typed by inference from SystemAddChargeList; its Key and Value are
                    ' the entry key and the added charge. The walk is driven by the left
                    ' dictionary alone, so keys present only in obj's list are never reported.
                    For Each charge In outdoorDivision.SystemAddChargeList

                        ' A key missing from obj's list is skipped without a line.
                        ' obj.SystemAddChargeList must be non-Nothing here, since ContainsKey is
                        ' called on it directly.
                        If obj.SystemAddChargeList.ContainsKey(charge.Key) Then

                            If charge.Value <> obj.SystemAddChargeList(charge.Key) Then
                                masterWriter.WriteLine("[室外機区分]：" & "[SystemAddChargeList(" & charge.Key & ")]" & CType(outdoorDivision.Key, String) & "：" & charge.Value.ToString & "：" & obj.SystemAddChargeList(charge.Key).ToString)
                            End If

                        End If

                    Next

                Else

                    If obj.SystemAddChargeList IsNot Nothing Then

                        ' This line carries only the tag, member name and Key, without values. It
                        ' marks the case where the left list is Nothing but obj's is not. When
                        ' both are Nothing, nothing is written.
                        masterWriter.WriteLine("[室外機区分]：" & "[SystemAddChargeList]" & CType(outdoorDivision.Key, String))

                    End If

                End If

                If outdoorDivision.RefrigerantType <> obj.RefrigerantType Then
                    masterWriter.WriteLine("[室外機区分]：" & "[RefrigerantType]" & CType(outdoorDivision.Key, String) & "：" & outdoorDivision.RefrigerantType.ToString & "：" & obj.RefrigerantType.ToString)
                End If

            Next

            ' Outdoor units are compared next with the same pattern as divisions: obj is the entry
            ' OutdoorUnits returns for the unit's Key.
            For Each outdoor As FixedOutdoorUnit In FixedDatas.OutdoorUnits

                Dim obj As FixedOutdoorUnit = FixedDatas.OutdoorUnits(outdoor.Key)
                Dim fieldInfos() As FieldInfo = outdoor.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            ' The reflective comparison is the same as in the division block. Only
                            ' the tag and the trimming of the printed values differ.
                            If inf.GetValue(outdoor).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                ' "".ToCharArray yields an empty array, and TrimEnd and TrimStart
                                ' given an empty array remove white-space characters. Both values
                                ' are therefore written with leading and trailing white space
                                ' removed. The comparison above uses the untrimmed values, so a
                                ' field that differs only in surrounding white space is still
                                ' reported, but its two printed values look the same.
                                masterWriter.WriteLine("[室外機]：" & "[" & inf.Name & "]" & CType(outdoor.Key, String) & "：" & inf.GetValue(outdoor).ToString.TrimEnd("".ToCharArray).TrimStart("".ToCharArray) & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString.TrimEnd("".ToCharArray).TrimStart("".ToCharArray))
                            End If

                    End Select
                Next

                ' Division is compared only when the left unit has one. obj.Division must then be
                ' non-Nothing, or reading its Key raises NullReferenceException. A left Division
                ' of Nothing skips this check even if obj has a Division.
                If Not outdoor.Division Is Nothing Then
                    ' The keys are compared as text with trailing white space removed, so keys
                    ' differing only in trailing spaces are treated as equal. The written values
                    ' are the untrimmed keys.
                    If outdoor.Division.Key.ToString.TrimEnd("".ToCharArray) <> obj.Division.Key.ToString.TrimEnd("".ToCharArray) Then
                        masterWriter.WriteLine("[室外機]：" & "[Division]" & CType(outdoor.Key, String) & "：" & outdoor.Division.Key.ToString() & "：" & obj.Division.Key.ToString())
                    End If
                End If

                If outdoor.GroupKey <> obj.GroupKey Then
                    masterWriter.WriteLine("[室外機]：" & "[GroupKey]" & CType(outdoor.Key, String) & "：" & outdoor.GroupKey.ToString & "：" & obj.GroupKey.ToString)
                End If

                If outdoor.MaxElevationMode <> obj.MaxElevationMode Then
                    masterWriter.WriteLine("[室外機]：" & "[MaxElevationMode]" & CType(outdoor.Key, String) & "：" & outdoor.MaxElevationMode.ToString & "：" & obj.MaxElevationMode.ToString)
                End If

                If outdoor.GHPTempCalcPatternID <> obj.GHPTempCalcPatternID Then
                    masterWriter.WriteLine("[室外機]：" & "[GHPTempCalcPatternID]" & CType(outdoor.Key, String) & "：" & outdoor.GHPTempCalcPatternID.ToString & "：" & obj.GHPTempCalcPatternID.ToString)
                End If

                ' Here every differing index is written, with no Exit For, unlike the division
                ' block. The label puts a space before the index; for example, index 2 gives
                ' [GHP_PipeCalcPatternID_Over90 2].
                For i As Integer = 0 To outdoor.GHP_PipeCalcPatternID_Over90.Length - 1

                    If outdoor.GHP_PipeCalcPatternID_Over90(i) <> obj.GHP_PipeCalcPatternID_Over90(i) Then
                        masterWriter.WriteLine("[室外機]：" & "[GHP_PipeCalcPatternID_Over90 " & i.ToString & "]" & CType(outdoor.Key, String) & "：" & outdoor.GHP_PipeCalcPatternID_Over90(i).ToString & "：" & obj.GHP_PipeCalcPatternID_Over90(i).ToString)
                    End If

                Next

                For i As Integer = 0 To outdoor.GHP_PipeCalcPatternID_Under90.Length - 1

                    If outdoor.GHP_PipeCalcPatternID_Under90(i) <> obj.GHP_PipeCalcPatternID_Under90(i) Then
                        ' This label has no separator before the index, so index 0 yields
                        ' [GHP_PipeCalcPatternID_Under900] and index 1 yields
                        ' [GHP_PipeCalcPatternID_Under901]. Readers of the report must know the
                        ' base name ends in 90.
                        masterWriter.WriteLine("[室外機]：" & "[GHP_PipeCalcPatternID_Under90" & i.ToString & "]" & CType(outdoor.Key, String) & "：" & outdoor.GHP_PipeCalcPatternID_Under90(i).ToString & "：" & obj.GHP_PipeCalcPatternID_Under90(i).ToString)
                    End If

                Next

                ' Bounds come from the left array as above. The label appends the index without a
                ' separator, so index 3 gives [MaxRefrigerantAmount3].
                For i As Integer = 0 To outdoor.MaxRefrigerantAmount.Length - 1

                    If outdoor.MaxRefrigerantAmount(i) <> obj.MaxRefrigerantAmount(i) Then
                        masterWriter.WriteLine("[室外機]：" & "[MaxRefrigerantAmount" & i.ToString & "]" & CType(outdoor.Key, String) & "：" & outdoor.MaxRefrigerantAmount(i).ToString & "：" & obj.MaxRefrigerantAmount(i).ToString)
                    End If

                Next

                If outdoor.CalcLayoutMode <> obj.CalcLayoutMode Then
                    masterWriter.WriteLine("[室外機]：" & "[CalcLayoutMode]" & CType(outdoor.Key, String) & "：" & outdoor.CalcLayoutMode.ToString & "：" & obj.CalcLayoutMode.ToString)
                End If

                If outdoor.SpecialActionKey <> obj.SpecialActionKey Then
                    masterWriter.WriteLine("[室外機]：" & "[SpecialActionKey]" & CType(outdoor.Key, String) & "：" & outdoor.SpecialActionKey.ToString & "：" & obj.SpecialActionKey.ToString)
                End If

                ' PowerSourceWidth follows the same per-index rule. The left array's length sets
                ' the range, each differing index gets a line, and obj's array must be at least as
                ' long.
                For i As Integer = 0 To outdoor.PowerSourceWidth.Length - 1

                    If outdoor.PowerSourceWidth(i) <> obj.PowerSourceWidth(i) Then
                        masterWriter.WriteLine("[室外機]：" & "[PowerSourceWidth" & i.ToString & "]" & CType(outdoor.Key, String) & "：" & outdoor.PowerSourceWidth(i).ToString & "：" & obj.PowerSourceWidth(i).ToString)
                    End If

                Next

                If outdoor.PowerSupplyKey <> obj.PowerSupplyKey Then
                    masterWriter.WriteLine("[室外機]：" & "[PowerSupplyKey]" & CType(outdoor.Key, String) & "：" & outdoor.PowerSupplyKey.ToString & "：" & obj.PowerSupplyKey.ToString)
                End If

                ' NoMatchGenerationKeys is read by Count and Item, so it is an indexed collection.
                ' The left Count sets the range, and obj's collection must hold at least that many
                ' items.
                For i As Integer = 0 To outdoor.NoMatchGenerationKeys.Count - 1

                    If outdoor.NoMatchGenerationKeys.Item(i) <> obj.NoMatchGenerationKeys.Item(i) Then
                        masterWriter.WriteLine("[室外機]：" & "[NoMatchGenerationKeys" & i.ToString & "]" & CType(outdoor.Key, String) & "：" & outdoor.NoMatchGenerationKeys.Item(i).ToString & "：" & obj.NoMatchGenerationKeys.Item(i).ToString)
                    End If

                Next

                ' The walk covers only the left unit's SetOutdoorUnits keys. obj.SetOutdoorUnits
                ' is indexed with each of them, so every key on the left must also exist on the
                ' right or the indexer fails. Keys present only on the right are not visited.
                For Each setoutdoor As Integer In outdoor.SetOutdoorUnits.Keys

                    Dim v1 As FixedOutdoorUnit = outdoor.SetOutdoorUnits(setoutdoor)
                    Dim v2 As FixedOutdoorUnit = obj.SetOutdoorUnits(setoutdoor)

                    ' Only the Key of each paired unit is compared, not its other fields. The line
                    ' writes the two unit objects through ToString.
                    If v1.Key <> v2.Key Then
                        masterWriter.WriteLine("[室外機]：" & "[SetOutdoorUnits" & setoutdoor.ToString & "]" & CType(outdoor.Key, String) & "：" & v1.ToString() & "：" & v2.ToString())
                    End If

                Next

            Next

            ' Indoor unit divisions follow, pairing each division with the entry
            ' IndoorUnitDivisons returns for its Key. The collection name is used as spelled.
            For Each indoorDivision As FixedIndoorUnitDivision In FixedDatas.IndoorUnitDivisons

                Dim obj As FixedIndoorUnitDivision = FixedDatas.IndoorUnitDivisons(indoorDivision.Key)
                Dim fieldInfos() As FieldInfo = indoorDivision.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(indoorDivision).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                ' The reflected-field values here are trimmed of trailing white
                                ' space only, not leading, unlike the outdoor unit block, which
                                ' trims both ends.
                                masterWriter.WriteLine("[室内機区分]：" & "[" & inf.Name & "]" & CType(indoorDivision.Key, String) & "：" & inf.GetValue(indoorDivision).ToString.TrimEnd("".ToCharArray) & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString.TrimEnd("".ToCharArray))
                            End If
                    End Select
                Next

                If indoorDivision.Type <> obj.Type Then
                    masterWriter.WriteLine("[室内機区分]：" & "[Type]" & CType(indoorDivision.Key, String) & "：" & indoorDivision.Type.ToString() & "：" & obj.Type.ToString())
                End If

                If indoorDivision.DefaultRemoteControllerKey <> obj.DefaultRemoteControllerKey Then
                    masterWriter.WriteLine("[室内機区分]：" & "[DefaultRemoteControllerKey]" & CType(indoorDivision.Key, String) & "：" & indoorDivision.DefaultRemoteControllerKey.ToString() & "：" & obj.DefaultRemoteControllerKey.ToString())
                End If

                If indoorDivision.CategoryKey <> obj.CategoryKey Then
                    masterWriter.WriteLine("[室内機区分]：" & "[CategoryKey]" & CType(indoorDivision.Key, String) & "：" & indoorDivision.CategoryKey.ToString() & "：" & obj.CategoryKey.ToString())
                End If

                ' Each key in the left OutdoorUnitDivisions must also be present on the right. The
                ' two values are compared as text trimmed at both ends, so values that differ only
                ' in surrounding white space are treated as equal.
                For Each key As Integer In indoorDivision.OutdoorUnitDivisions.Keys

                    If indoorDivision.OutdoorUnitDivisions(key).ToString.TrimEnd("".ToCharArray).TrimStart("".ToCharArray) _
                            <> obj.OutdoorUnitDivisions(key).ToString.TrimEnd("".ToCharArray).TrimStart("".ToCharArray) Then
                        ' The line does not include the inner key. Several mismatching entries of
                        ' one division therefore give lines that differ only in their values.
                        masterWriter.WriteLine("[室内機区分]：" & "[OutdoorUnitDivisions]" & CType(indoorDivision.Key, String) & "：" & indoorDivision.OutdoorUnitDivisions(key).ToString.TrimEnd("".ToCharArray) & "：" & obj.OutdoorUnitDivisions(key).ToString.TrimEnd("".ToCharArray))
                    End If

                Next

                ' HideOutdoorUnits is compared position by position up to the left Count, and
                ' obj's list must be at least as long. As above, the written line carries no
                ' index.
                For i As Integer = 0 To indoorDivision.HideOutdoorUnits.Count - 1

                    If indoorDivision.HideOutdoorUnits(i) <> obj.HideOutdoorUnits(i) Then
                        masterWriter.WriteLine("[室内機区分]：" & "[HideOutdoorUnits]" & CType(indoorDivision.Key, String) & "：" & indoorDivision.HideOutdoorUnits(i).ToString() & "：" & obj.HideOutdoorUnits(i).ToString())
                    End If

                Next

            Next

            ' Indoor units are compared next, pairing each unit with the entry IndoorUnits returns
            ' for its Key.
            For Each indoor As FixedIndoorUnit In FixedDatas.IndoorUnits

                Dim obj As FixedIndoorUnit = FixedDatas.IndoorUnits(indoor.Key)
                Dim fieldInfos() As FieldInfo = indoor.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(indoor).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[室内機]：" & "[" & inf.Name & "]" & CType(indoor.Key, String) & "：" & inf.GetValue(indoor).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                ' As with outdoor units, Division is compared only when the left unit has one, and
                ' obj.Division must then exist. Here the Key values are compared with <> without
                ' trimming. The written values are the Division objects' ToString results.
                If Not indoor.Division Is Nothing Then

                    If indoor.Division.Key <> obj.Division.Key Then
                        masterWriter.WriteLine("[室内機]：" & "[Division]" & CType(indoor.Key, String) & "：" & indoor.Division.ToString() & "：" & obj.Division.ToString())
                    End If

                End If

                If indoor.GenerationKey <> obj.GenerationKey Then

                    masterWriter.WriteLine("[室内機]：" & "[GenerationKey]" & CType(indoor.Key, String) & "：" & indoor.GenerationKey.ToString() & "：" & obj.GenerationKey.ToString())
                End If

                If indoor.PowerSupplyKey <> obj.PowerSupplyKey Then
                    masterWriter.WriteLine("[室内機]：" & "[PowerSupplyKey]" & CType(indoor.Key, String) & "：" & indoor.PowerSupplyKey.ToString() & "：" & obj.PowerSupplyKey.ToString())
                End If

                ' Power supply wiring items are compared only in the 国内 application mode; in other
                ' modes these members are not read at all.
                If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then

                    ' For each wiring item, the left array's length sets the range.
                    ' obj.PowerSupplyWiringItem must have at least as many items, each with a
                    ' Width array at least as long as the left one.
                    For i As Integer = 0 To indoor.PowerSupplyWiringItem.Length - 1

                        If indoor.PowerSupplyWiringItem(i).MinWidth <> obj.PowerSupplyWiringItem(i).MinWidth Then
                            masterWriter.WriteLine("[室内機]：" & "[PowerSupplyWiringItem.MinWidth]" & CType(indoor.Key, String) & "：" & indoor.PowerSupplyWiringItem(i).MinWidth.ToString() & "：" & obj.PowerSupplyWiringItem(i).MinWidth.ToString())
                        End If

                        For j As Integer = 0 To indoor.PowerSupplyWiringItem(i).Width.Length - 1

                            If indoor.PowerSupplyWiringItem(i).Width(j) <> obj.PowerSupplyWiringItem(i).Width(j) Then
                                ' A Width mismatch is written under the same
                                ' [PowerSupplyWiringItem.MinWidth] label as a MinWidth mismatch,
                                ' and without i or j. The report alone cannot tell which wiring
                                ' item or width position differed, or whether it was MinWidth or
                                ' Width.
                                masterWriter.WriteLine("[室内機]：" & "[PowerSupplyWiringItem.MinWidth]" & CType(indoor.Key, String) & "：" & indoor.PowerSupplyWiringItem(i).Width(j).ToString() & "：" & obj.PowerSupplyWiringItem(i).Width(j).ToString())
                            End If

                        Next

                    Next

                End If

                ' EcoNaviSendor is compared last for each indoor unit, under the name as spelled.
                If indoor.EcoNaviSendor <> obj.EcoNaviSendor Then
                    masterWriter.WriteLine("[室内機]：" & "[EcoNaviSendor]" & CType(indoor.Key, String) & "：" & indoor.EcoNaviSendor.ToString() & "：" & obj.EcoNaviSendor.ToString())
                End If

            Next

            ' Tubes are compared next. Besides the reflected fields, TubeType and the AddCharge
            ' and SizeUpKey arrays are checked explicitly.
            For Each tube As FixedTube In FixedDatas.Tubes

                Dim obj As FixedTube = FixedDatas.Tubes(tube.Key)
                Dim fieldInfos() As FieldInfo = tube.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tube).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[配管]：" & "[" & inf.Name & "]" & CType(tube.Key, String) & "：" & inf.GetValue(tube).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                If tube.TubeType <> obj.TubeType Then
                    masterWriter.WriteLine("[配管]：" & "[TubeType]" & CType(tube.Key, String) & "：" & tube.TubeType.ToString() & "：" & obj.TubeType.ToString())
                End If

                ' Array lines in the tube block carry no index. Two differing AddCharge positions
                ' produce two [AddCharge] lines told apart only by their values. The left array
                ' sets the range, and obj's array must be at least as long.
                For j As Integer = 0 To tube.AddCharge.Length - 1

                    If tube.AddCharge(j) <> obj.AddCharge(j) Then
                        masterWriter.WriteLine("[配管]：" & "[AddCharge]" & CType(tube.Key, String) & "：" & tube.AddCharge(j).ToString() & "：" & obj.AddCharge(j).ToString())
                    End If

                Next

                ' SizeUpKey follows the same rules as AddCharge: the left length sets the range,
                ' and lines carry no index.
                For j As Integer = 0 To tube.SizeUpKey.Length - 1

                    If tube.SizeUpKey(j) <> obj.SizeUpKey(j) Then
                        masterWriter.WriteLine("[配管]：" & "[SizeUpKey]" & CType(tube.Key, String) & "：" & tube.SizeUpKey(j).ToString() & "：" & obj.SizeUpKey(j).ToString())
                    End If

                Next

            Next

            ' Branches add only SetBranches to the reflected fields. It is compared position by
            ' position up to the left Count.
            For Each branch As FixedBranch In FixedDatas.Branches

                Dim obj As FixedBranch = FixedDatas.Branches(branch.Key)
                Dim fieldInfos() As FieldInfo = branch.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(branch).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[分岐管]：" & "[" & inf.Name & "]" & CType(branch.Key, String) & "：" & inf.GetValue(branch).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                For j As Integer = 0 To branch.SetBranches.Count - 1

                    If branch.SetBranches(j) <> obj.SetBranches(j) Then
                        masterWriter.WriteLine("[分岐管]：" & "[SetBranches]" & CType(branch.Key, String) & "：" & branch.SetBranches(j).ToString() & "：" & obj.SetBranches(j).ToString())
                    End If

                Next

            Next

            ' Header joints add two bit-flag members, ErergyTypeBitFlg and TubeTypeBitFlg, to the
            ' reflected fields. The first is used as spelled.
            For Each header As FixedHeaderJoint In FixedDatas.HeaderJoints

                Dim obj As FixedHeaderJoint = FixedDatas.HeaderJoints(header.Key)
                Dim fieldInfos() As FieldInfo = header.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(header).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[ヘッダー]：" & "[" & inf.Name & "]" & CType(header.Key, String) & "：" & inf.GetValue(header).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                If header.ErergyTypeBitFlg <> obj.ErergyTypeBitFlg Then
                    masterWriter.WriteLine("[ヘッダー]：" & "[ErergyTypeBitFlg]" & CType(header.Key, String) & "：" & header.ErergyTypeBitFlg.ToString() & "：" & obj.ErergyTypeBitFlg.ToString())
                End If

                If header.TubeTypeBitFlg <> obj.TubeTypeBitFlg Then
                    masterWriter.WriteLine("[ヘッダー]：" & "[TubeTypeBitFlg]" & CType(header.Key, String) & "：" & header.TubeTypeBitFlg.ToString() & "：" & obj.TubeTypeBitFlg.ToString())
                End If

            Next

            ' Solenoid valves are compared by reflected fields only; no other members are checked.
            For Each solenoid As FixedSolenoidValve In FixedDatas.SolenoidValves

                Dim obj As FixedSolenoidValve = FixedDatas.SolenoidValves(solenoid.Key)
                Dim fieldInfos() As FieldInfo = solenoid.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(solenoid).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[電磁弁]：" & "[" & inf.Name & "]" & CType(solenoid.Key, String) & "：" & inf.GetValue(solenoid).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

            Next

            ' Ball valves add three bit-flag members after the reflected fields: EnergyTypeBitFlg,
            ' TypeBitFlg and TubeTypeBitFlg.
            For Each ballValve As FixedBallValve In FixedDatas.BallValves

                Dim obj As FixedBallValve = FixedDatas.BallValves(ballValve.Key)
                Dim fieldInfos() As FieldInfo = ballValve.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(ballValve).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[ボールバルブ]：" & "[" & inf.Name & "]" & CType(ballValve.Key, String) & "：" & inf.GetValue(ballValve).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                If ballValve.EnergyTypeBitFlg <> obj.EnergyTypeBitFlg Then
                    masterWriter.WriteLine("[ボールバルブ]：" & "[EnergyTypeBitFlg]" & CType(ballValve.Key, String) & "：" & ballValve.EnergyTypeBitFlg.ToString() & "：" & obj.EnergyTypeBitFlg.ToString())
                End If

                If ballValve.TypeBitFlg <> obj.TypeBitFlg Then
                    masterWriter.WriteLine("[ボールバルブ]：" & "[TypeBitFlg]" & CType(ballValve.Key, String) & "：" & ballValve.TypeBitFlg.ToString() & "：" & obj.TypeBitFlg.ToString())
                End If

                If ballValve.TubeTypeBitFlg <> obj.TubeTypeBitFlg Then
                    masterWriter.WriteLine("[ボールバルブ]：" & "[TubeTypeBitFlg]" & CType(ballValve.Key, String) & "：" & ballValve.TubeTypeBitFlg.ToString() & "：" & obj.TubeTypeBitFlg.ToString())
                End If

            Next

            ' FixedRAPValve entries are compared by reflected fields only.
            For Each rapValve As FixedRAPValve In FixedDatas.RAPValves

                Dim obj As FixedRAPValve = FixedDatas.RAPValves(rapValve.Key)
                Dim fieldInfos() As FieldInfo = rapValve.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(rapValve).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[ガス管弁キット]：" & "[" & inf.Name & "]" & CType(rapValve.Key, String) & "：" & inf.GetValue(rapValve).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

            Next

            ' Each category value is read twice with the same key for the condition. The line
            ' written when the condition holds carries the tag followed directly by the value,
            ' with neither the key nor a separator.
            For Each categoryKey As CentralControllerTypes In FixedDatas.CentralControllerCategories.Keys

                If FixedDatas.CentralControllerCategories(categoryKey) <> FixedDatas.CentralControllerCategories(categoryKey) Then
                    masterWriter.WriteLine("[集中制御機器カテゴリー]" & FixedDatas.CentralControllerCategories(categoryKey))
                End If

            Next

            ' Central controllers are fetched with GetValue rather than an indexer.
            For Each centralController As FixedCentralControllerBase In FixedDatas.CentralControllers

                ' Option Strict Off allows the result of GetValue to be assigned to
                ' FixedCentralControllerBase without an explicit cast. A value of another type
                ' would fail at run time with InvalidCastException.
                Dim obj As FixedCentralControllerBase = FixedDatas.CentralControllers.GetValue(centralController.Key)
                ' Fields are taken from centralController's runtime type, which may be a class
                ' derived from FixedCentralControllerBase, so fields declared on the derived class
                ' are included. obj's runtime type must then also have a public field of each of
                ' those names.
                Dim fieldInfos() As FieldInfo = centralController.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(centralController).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[集中制御機器]：" & "[" & inf.Name & "]" & CType(centralController.Key, String) & "：" & inf.GetValue(centralController).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

            Next

            ' P-AIMS software entries add Category and the CombinedCentralControllerKeys list to
            ' the reflected fields.
            For Each paimsSoftware As FixedPAIMSSoftware In FixedDatas.PAIMSSoftwares

                Dim obj As FixedPAIMSSoftware = FixedDatas.PAIMSSoftwares(paimsSoftware.Key)
                Dim fieldInfos() As FieldInfo = paimsSoftware.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(paimsSoftware).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[P-AIMS用ソフトウェア]：" & "[" & inf.Name & "]" & CType(paimsSoftware.Key, String) & "：" & inf.GetValue(paimsSoftware).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                If paimsSoftware.Category <> obj.Category Then
                    masterWriter.WriteLine("[P-AIMS用ソフトウェア]：" & "[Category]" & CType(paimsSoftware.Key, String) & "：" & paimsSoftware.Category.ToString() & "：" & obj.Category.ToString())
                End If

                ' The list is compared position by position up to the left Count, and obj's list
                ' needs at least as many items. Lines carry no index.
                For i As Integer = 0 To paimsSoftware.CombinedCentralControllerKeys.Count - 1

                    If paimsSoftware.CombinedCentralControllerKeys(i) <> obj.CombinedCentralControllerKeys(i) Then
                        masterWriter.WriteLine("[P-AIMS用ソフトウェア]：" & "[CombinedCentralControllerKeys]" & CType(paimsSoftware.Key, String) & "：" & paimsSoftware.CombinedCentralControllerKeys(i).ToString() & "：" & obj.CombinedCentralControllerKeys(i).ToString())
                    End If

                Next

            Next

            ' Remote controllers add six key lists after the reflected fields. Each is checked the
            ' same way: positions up to the left Count, obj's list at least as long, and lines
            ' without an index.
            For Each remoteController As FixedRemoteController In FixedDatas.RemoteControllers

                Dim obj As FixedRemoteController = FixedDatas.RemoteControllers(remoteController.Key)
                Dim fieldInfos() As FieldInfo = remoteController.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(remoteController).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[リモコン]：" & "[" & inf.Name & "]" & CType(remoteController.Key, String) & "：" & inf.GetValue(remoteController).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

                For i As Integer = 0 To remoteController.NotCombinedIndoorUnitDivisions.Count - 1

                    If remoteController.NotCombinedIndoorUnitDivisions(i) <> obj.NotCombinedIndoorUnitDivisions(i) Then
                        masterWriter.WriteLine("[リモコン]：" & "[NotCombinedIndoorUnitDivisions]" & CType(remoteController.Key, String) & "：" & remoteController.NotCombinedIndoorUnitDivisions(i).ToString() & "：" & obj.NotCombinedIndoorUnitDivisions(i).ToString())
                    End If

                Next

                ' CombinedRemoConKeys, like the other five lists, reports every differing
                ' position. Two differing positions give two lines, each with only the values.
                For i As Integer = 0 To remoteController.CombinedRemoConKeys.Count - 1

                    If remoteController.CombinedRemoConKeys(i) <> obj.CombinedRemoConKeys(i) Then
                        masterWriter.WriteLine("[リモコン]：" & "[CombinedRemoConKeys]" & CType(remoteController.Key, String) & "：" & remoteController.CombinedRemoConKeys(i).ToString() & "：" & obj.CombinedRemoConKeys(i).ToString())
                    End If

                Next

                For i As Integer = 0 To remoteController.CancelMainOnlyInDiviKeys.Count - 1

                    If remoteController.CancelMainOnlyInDiviKeys(i) <> obj.CancelMainOnlyInDiviKeys(i) Then
                        masterWriter.WriteLine("[リモコン]：" & "[CancelMainOnlyInDiviKeys]" & CType(remoteController.Key, String) & "：" & remoteController.CancelMainOnlyInDiviKeys(i).ToString() & "：" & obj.CancelMainOnlyInDiviKeys(i).ToString())
                    End If

                Next

                For i As Integer = 0 To remoteController.ZoneControllerSetKeys.Count - 1

                    If remoteController.ZoneControllerSetKeys(i) <> obj.ZoneControllerSetKeys(i) Then
                        masterWriter.WriteLine("[リモコン]：" & "[ZoneControllerSetKeys]" & CType(remoteController.Key, String) & "：" & remoteController.ZoneControllerSetKeys(i).ToString() & "：" & obj.ZoneControllerSetKeys(i).ToString())
                    End If

                Next

                For i As Integer = 0 To remoteController.ZoneControllerMainKeys.Count - 1

                    If remoteController.ZoneControllerMainKeys(i) <> obj.ZoneControllerMainKeys(i) Then
                        masterWriter.WriteLine("[リモコン]：" & "[ZoneControllerMainKeys]" & CType(remoteController.Key, String) & "：" & remoteController.ZoneControllerMainKeys(i).ToString() & "：" & obj.ZoneControllerMainKeys(i).ToString())
                    End If

                Next

                For i As Integer = 0 To remoteController.OptionKeys.Count - 1

                    If remoteController.OptionKeys(i) <> obj.OptionKeys(i) Then
                        masterWriter.WriteLine("[リモコン]：" & "[OptionKeys]" & CType(remoteController.Key, String) & "：" & remoteController.OptionKeys(i).ToString() & "：" & obj.OptionKeys(i).ToString())
                    End If

                Next

            Next

            ' Controller adaptors are compared by reflected fields only.
            For Each controllerAdaptor As FixedControllerAdaptor In FixedDatas.ControllerAdaptors

                Dim obj As FixedControllerAdaptor = FixedDatas.ControllerAdaptors(controllerAdaptor.Key)
                Dim fieldInfos() As FieldInfo = controllerAdaptor.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(controllerAdaptor).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                masterWriter.WriteLine("[アダプタ]：" & "[" & inf.Name & "]" & CType(controllerAdaptor.Key, String) & "：" & inf.GetValue(controllerAdaptor).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                            End If
                    End Select
                Next

            Next

            ' Collections that depend on the mode: 国内 adds the tubing size range table, ice
            ' thermal storage units, compound solenoid valves and cleanless piping kits. 海外版 adds
            ' HR boxes. Any other mode value skips this whole block, since there is no Case Else.
            Select Case _root.ApplicationMode

                Case Root.ApplicationModeKeys.国内
                    'FixedTubingSizePossibleRange
                    For Each value As Integer In FixedDatas.TubingSizePossibleRange.SpecDic.Keys

                        ' backupSpec and currentSpec are both taken from SpecDic under the same
                        ' key value. Each is a SortedList from a Double key to a SpecType.
                        Dim backupSpec As SortedList(Of Double, FixedTubingSizePossibleRange.SpecType) = FixedDatas.TubingSizePossibleRange.SpecDic(value)
                        Dim currentSpec As SortedList(Of Double, FixedTubingSizePossibleRange.SpecType) = FixedDatas.TubingSizePossibleRange.SpecDic(value)

                        ' SortedList keys are enumerated in ascending order, so specs are visited
                        ' from the smallest Double key up. backupSpec is indexed with each of
                        ' those keys.
                        For Each spec As Double In currentSpec.Keys

                            If currentSpec.Item(spec).Division <> backupSpec.Item(spec).Division Then
                                ' Lines for this table carry only the member name and the outer
                                ' integer key. Neither the Double spec key nor the differing
                                ' values are written.
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[Division]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).Position <> backupSpec.Item(spec).Position Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[Position]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).Spec <> backupSpec.Item(spec).Spec Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[Spec]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).GasMin <> backupSpec.Item(spec).GasMin Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[GasMin]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).GasMax <> backupSpec.Item(spec).GasMax Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[GasMax]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).LiquidMin <> backupSpec.Item(spec).LiquidMin Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[LiquidMin]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).LiquidMax <> backupSpec.Item(spec).LiquidMax Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[LiquidMax]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).GasOver90m <> backupSpec.Item(spec).GasOver90m Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[GasOver90m]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).LiquidOver90m <> backupSpec.Item(spec).LiquidOver90m Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[LiquidOver90m]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).AddOilMinSize <> backupSpec.Item(spec).AddOilMinSize Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[AddOilMinSize]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).DischargeMin <> backupSpec.Item(spec).DischargeMin Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[DischargeMin]" & value.ToString())
                            End If

                            If currentSpec.Item(spec).DischargeMax <> backupSpec.Item(spec).DischargeMax Then
                                masterWriter.WriteLine("[配管径使用可能範囲]：" & "[DischargeMax]" & value.ToString())
                            End If

                        Next

                    Next

                    '氷蓄熱ユニット
                    For Each ice As FixedIceThermalStorageUnit In FixedDatas.IceThermalStorageUnits

                        ' Ice thermal storage units add PowerSupplyKey to the reflected fields.
                        Dim obj As FixedIceThermalStorageUnit = FixedDatas.IceThermalStorageUnits(ice.Key)
                        Dim fieldInfos() As FieldInfo = ice.GetType.GetFields()

                        For Each inf As FieldInfo In fieldInfos

                            Select Case inf.FieldType.ToString

                                Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                                    If inf.GetValue(ice).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                        masterWriter.WriteLine("[氷蓄熱ユニット]：" & "[" & inf.Name & "]" & CType(ice.Key, String) & "：" & inf.GetValue(ice).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                                    End If
                            End Select

                        Next

                        If ice.PowerSupplyKey <> obj.PowerSupplyKey Then
                            masterWriter.WriteLine("[氷蓄熱ユニット]：" & "[PowerSupplyKey]" & CType(ice.Key, String) & "：" & ice.PowerSupplyKey.ToString() & "：" & obj.PowerSupplyKey.ToString())
                        End If

                    Next

                    '集合電磁弁
                    For Each soleComp As FixedCompoundSolenoidValve In FixedDatas.CompoundSolenoidValves

                        ' Compound solenoid valves, like the cleanless piping kits after them, are
                        ' compared by reflected fields only.
                        Dim obj As FixedCompoundSolenoidValve = FixedDatas.CompoundSolenoidValves(soleComp.Key)
                        Dim fieldInfos() As FieldInfo = soleComp.GetType.GetFields()

                        For Each inf As FieldInfo In fieldInfos

                            Select Case inf.FieldType.ToString

                                Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                                    If inf.GetValue(soleComp).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                        masterWriter.WriteLine("[集合電磁弁]：" & "[" & inf.Name & "]" & CType(soleComp.Key, String) & "：" & inf.GetValue(soleComp).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                                    End If
                            End Select

                        Next

                    Next

                    '洗浄レス配管キット
                    For Each cleanless As FixedCleanlessPipingKit In FixedDatas.CleanlessPipingKits

                        Dim obj As FixedCleanlessPipingKit = FixedDatas.CleanlessPipingKits(cleanless.Key)
                        Dim fieldInfos() As FieldInfo = cleanless.GetType.GetFields()

                        For Each inf As FieldInfo In fieldInfos

                            Select Case inf.FieldType.ToString

                                Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                                    If inf.GetValue(cleanless).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                        masterWriter.WriteLine("[洗浄レス配管キット]：" & "[" & inf.Name & "]" & CType(cleanless.Key, String) & "：" & inf.GetValue(cleanless).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                                    End If
                            End Select

                        Next

                    Next

                ' The 海外版 branch holds a single collection.
                Case Root.ApplicationModeKeys.海外版

                    '海外版HRBox
                    For Each hrBox As FixedHRBox In FixedDatas.HRBoxes

                        ' HR boxes are compared by reflected fields only.
                        Dim obj As FixedHRBox = FixedDatas.HRBoxes(hrBox.Key)
                        Dim fieldInfos() As FieldInfo = hrBox.GetType.GetFields()

                        For Each inf As FieldInfo In fieldInfos

                            Select Case inf.FieldType.ToString

                                Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                                    If inf.GetValue(hrBox).Equals(obj.GetType().GetField(inf.Name).GetValue(obj)) = False Then
                                        masterWriter.WriteLine("[HRBox]：" & "[" & inf.Name & "]" & CType(hrBox.Key, String) & "：" & inf.GetValue(hrBox).ToString() & "：" & obj.GetType().GetField(inf.Name).GetValue(obj).ToString())
                                    End If
                            End Select

                        Next

                    Next

            End Select

            ' GasTypes is walked by index from 0 to Count - 1, so an empty collection writes
            ' nothing. The element at each index is read for both sides of the condition.
            For i As Integer = 0 To FixedDatas.GasTypes.Count - 1

                If FixedDatas.GasTypes(i) <> FixedDatas.GasTypes(i) Then
                    ' The line layout is the tag, the index with no separator, then two values
                    ' separated by full-width colons. For index 2 it starts [ガスタイプ]2：.
                    masterWriter.WriteLine("[ガスタイプ]" & i.ToString() & "：" & FixedDatas.GasTypes(i).ToString() & "：" & FixedDatas.GasTypes(i).ToString())
                End If

            Next

            '配管サイズテーブル
            'BranchToBranch
            For Each order As Integer In FixedDatas.TubeSizeTable_BranchToBranch.Keys

                ' Each tube size table is walked by its keys, and tubeSize1 and tubeSize2 are both
                ' fetched from the same table under the same order key. Only reflected fields of
                ' FixedTubeSizeTableItem are compared, so array or collection members of an item
                ' are not reported.
                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToBranch(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToBranch(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                ' The line identifies the item by tubeSize2.Order rather than by
                                ' the dictionary key. If an item's Order differs from the key it
                                ' is stored under, the report shows Order.
                                masterWriter.WriteLine("[配管サイズテーブル(分岐菅-分岐菅)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'OutdoorToBranch
            For Each order As Integer In FixedDatas.TubeSizeTable_OutdoorToBranch.Keys

                ' The remaining tube size tables repeat the same pattern; only the table and the
                ' tag in each line change.
                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_OutdoorToBranch(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_OutdoorToBranch(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(室外機-分岐菅)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'OutdoorToHeader
            For Each order As Integer In FixedDatas.TubeSizeTable_OutdoorToHeader.Keys

                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_OutdoorToHeader(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_OutdoorToHeader(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(室外機-ヘッダー)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'BranchToHeader
            For Each order As Integer In FixedDatas.TubeSizeTable_BranchToHeader.Keys

                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToHeader(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToHeader(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(分岐菅-ヘッダー)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'BranchToIndoor
            For Each order As Integer In FixedDatas.TubeSizeTable_BranchToIndoor.Keys

                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToIndoor(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToIndoor(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(分岐菅-室内機)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'BranchToSolenoid
            For Each order As Integer In FixedDatas.TubeSizeTable_BranchToSolenoid.Keys

                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToSolenoid(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToSolenoid(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(分岐菅-電磁弁)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'SolenoidToIndoor
            For Each order As Integer In FixedDatas.TubeSizeTable_SolenoidToIndoor.Keys

                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_SolenoidToIndoor(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_SolenoidToIndoor(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(電磁弁-室内機)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'MainTube
            For Each order As Integer In FixedDatas.TubeSizeTable_MainTube.Keys

                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_MainTube(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_MainTube(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(メイン配管)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            'BranchToCompound
            For Each order As Integer In FixedDatas.TubeSizeTable_BranchToCompound.Keys

                ' This table is walked in every application mode, although compound solenoid
                ' valves themselves are compared only in the 国内 branch above.
                Dim tubeSize1 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToCompound(order)
                Dim tubeSize2 As FixedTubeSizeTableItem = FixedDatas.TubeSizeTable_BranchToCompound(order)
                Dim fieldInfos() As FieldInfo = tubeSize2.GetType.GetFields()

                For Each inf As FieldInfo In fieldInfos

                    Select Case inf.FieldType.ToString

                        Case "System.Int32", "System.Decimal", "System.Double", "System.Boolean", "System.String"

                            If inf.GetValue(tubeSize2).Equals(tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1)) = False Then
                                masterWriter.WriteLine("[配管サイズテーブル(分岐菅-集合電磁弁)]：" & "[" & inf.Name & "]" & tubeSize2.Order.ToString() & "：" & inf.GetValue(tubeSize2).ToString() & "：" & tubeSize1.GetType().GetField(inf.Name).GetValue(tubeSize1).ToString())
                            End If
                    End Select
                Next

            Next

            ' OldRemoteControllers is walked by index like GasTypes, with the tag [リモコン種類]
            ' followed by the index.
            For i As Integer = 0 To FixedDatas.OldRemoteControllers.Count - 1

                If FixedDatas.OldRemoteControllers(i) <> FixedDatas.OldRemoteControllers(i) Then
                    masterWriter.WriteLine("[リモコン種類]" & i.ToString() & "：" & FixedDatas.OldRemoteControllers(i).ToString() & "：" & FixedDatas.OldRemoteControllers(i).ToString())
                End If

            Next

            ' DefaultValues is walked by its DefaultValueKeys keys. Each line holds the tag, the
            ' key name from ToString and the value twice.
            For Each key As DefaultValueKeys In FixedDatas.DefaultValues.Keys

                If FixedDatas.DefaultValues(key) <> FixedDatas.DefaultValues(key) Then
                    masterWriter.WriteLine("[各種初期値]" & key.ToString() & "：" & FixedDatas.DefaultValues(key).ToString() & "：" & FixedDatas.DefaultValues(key).ToString())
                End If

            Next

            ' LimitValues follows the same layout, with LimitValueKeys keys and the tag [各種限界地] as
            ' written.
            For Each key As LimitValueKeys In FixedDatas.LimitValues.Keys

                If FixedDatas.LimitValues(key) <> FixedDatas.LimitValues(key) Then
                    masterWriter.WriteLine("[各種限界地]" & key.ToString() & "：" & FixedDatas.LimitValues(key).ToString() & "：" & FixedDatas.LimitValues(key).ToString())
                End If

            Next

        End Using

    End Sub

#End Region

End Class
