' Works out automatic pipe size-ups for one tubing system and writes the results back into the
' drawing. PerformSizeUp drives the sequence. It snapshots tubes and fittings, resets automatic
' sizes, and merges away existing reducers. Next it turns the drawing graph into abstraction
' objects and connectors kept in _datas, keyed by drawing object, and runs every SizeUpTypes check
' against this instance. It then rewrites tube sizes, splitting tubes with new reducers where
' needed. Finally it compares the result with the snapshot to decide messages and undo handling.
' The public walk helpers climb or descend the abstraction graph for the size-up check classes,
' which read Datas and MainConnector.
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.PpgGlobalModule
Imports Lorvolin.Root
Imports Belnedex.CadDrawing.O19_12
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
    ''' <summary>
    ''' Holds the abstraction graph, the check messages and the snapshot for one size-up run.
    ''' PerformSizeUp rebuilds all of this, so one instance can be reused across runs on different
    ''' systems.
    ''' </summary>
    Public Class AutoSizeUp
        ''' <summary>
        ''' Application root, read for ApplicationMode, HRBox support, the main window's drawing
        ''' wrapper (used to create reducer images) and the text manager.
        ''' </summary>
        Protected _root As Root = Nothing
        ''' <summary>
        ''' Abstraction nodes keyed by the drawing object they stand for (tube, branch, unit and so
        ''' on). AddObject and AddConnector store only the first node made for a key, so each
        ''' drawing object maps to at most one entry. Iterating Values visits both AbstructionObject
        ''' and AbstructionConnector entries, so readers type-test each value.
        ''' </summary>
        Protected _datas As Dictionary(Of Object, AbstructionBase) = Nothing
        ''' <summary>
        ''' One message per SizeUpTypes check, filled by SizeUp with Add, which would throw on a
        ''' repeated key. SplitTube writes SizeUpTypes.None through the indexer instead, so repeated
        ''' plan-view valve removals overwrite a single entry.
        ''' </summary>
        Protected _messages As Dictionary(Of SizeUpTypes, String) = Nothing
        ''' <summary>
        ''' Set from the PerformSizeUp argument at the start of each run and only exposed through
        ''' OriginObject; nothing in this class reads it.
        ''' </summary>
        Protected _originObject As Object = Nothing
        ''' <summary>
        ''' Becomes True in PerformSizeUp when a run changed the tubes and at least one connector
        ''' needed a reducer. Clear does not reset it.
        ''' </summary>
        Protected _needResetUndoBuffer As Boolean = False
        ''' <summary>
        ''' Connector built from ts.InMainTube, flagged as main, with the outdoor-side object as its
        ''' InObject; ConvertAbstructionData sets it, and the property setter lets callers replace
        ''' it.
        ''' </summary>
        Protected _mainConnector As AbstructionConnector = Nothing

        ''' <summary>
        ''' Snapshot collections filled by BackupTubeDatas before anything is reset. DataChangeCheck
        ''' and PerformSizeUp compare current tubes against _backupTubes by Key, and GetBackupTube
        ''' reads manual sizes back from it.
        ''' </summary>
        Private _backupTubes As Tubes = Nothing
        Private _backupReducers As Reducers = Nothing
        Private _backupRisers As Risers = Nothing
        Private _backupUpdowns As UpDowns = Nothing

        ''' <summary>
        ''' Only stores the root and creates empty dictionaries; backups and the main connector stay
        ''' Nothing until PerformSizeUp runs.
        ''' </summary>
        Public Sub New(ByVal root As Root)
            _root = root
            _datas = New Dictionary(Of Object, AbstructionBase)
            _messages = New Dictionary(Of SizeUpTypes, String)
        End Sub

        ''' <summary>
        ''' Returns the live dictionary itself, so size-up check classes see and can change the same
        ''' nodes that ReflectionToRealData later reads.
        ''' </summary>
        Public ReadOnly Property Datas As Dictionary(Of Object, AbstructionBase)
            Get
                Return _datas
            End Get
        End Property

        Public ReadOnly Property Messages As Dictionary(Of SizeUpTypes, String)
            Get
                Return _messages
            End Get
        End Property

        Public ReadOnly Property Root As Root
            Get
                Return _root
            End Get
        End Property

        ''' <summary>
        ''' Copies every tube, reducer, riser and up/down of the system into fresh collections under
        ''' the same keys, via Import with False. Keeping the keys is what lets later comparisons
        ''' look a current tube up in the snapshot. This must run before ResetSizeUp, because that
        ''' step zeroes automatic indexes and deletes reducers.
        ''' </summary>
        Private Sub BackupTubeDatas(ts As TubingSystem)
            ' Each collection is created against the system's document and the system itself, but
            ' is kept only in this class.
            _backupTubes = New Tubes(ts.Document, ts)
            For Each tb As Tube In ts.Tubes
                _backupTubes.Add(tb.Key).Import(tb, False)
            Next

            _backupReducers = New Reducers(ts.Document, ts)
            For Each rd As Reducer In ts.Reducers
                _backupReducers.Add(rd.Key).Import(rd, False)
            Next

            _backupRisers = New Risers(ts.Document, ts)
            For Each rs As Riser In ts.Risers
                _backupRisers.Add(rs.Key).Import(rs, False)
            Next

            _backupUpdowns = New UpDowns(ts.Document, ts)
            For Each ud As UpDown In ts.UpDowns
                _backupUpdowns.Add(ud.Key).Import(ud, False)
            Next
        End Sub

        ''' <summary>
        ''' Whatever object the caller passed to the last PerformSizeUp, or Nothing.
        ''' </summary>
        Public ReadOnly Property OriginObject As Object
            Get
                Return _originObject
            End Get
        End Property

        ''' <summary>
        ''' Read by callers after PerformSizeUp to decide whether their undo history must be
        ''' discarded, because tubes were split and reducers added.
        ''' </summary>
        Public ReadOnly Property NeedResetUndoBuffer As Boolean
            Get
                Return _needResetUndoBuffer
            End Get
        End Property

        ''' <summary>
        ''' Returns False when the graph is incomplete, conversion fails, or write-back reports
        ''' failure; returns True otherwise, including the special-system path and runs where
        ''' nothing changed. Steps must run in this order: refresh, backup, clear, reset, reconnect,
        ''' convert, check, write back, compare.
        ''' </summary>
        Public Function PerformSizeUp(ts As TubingSystem, Optional originObject As Object = Nothing, Optional showMessage As Boolean = True, Optional undoBuffer As SdoUndoBuffer = Nothing) As Boolean
            _originObject = originObject

            ' In DrawingModeKeys.系統図 every tube is forced to direct input. SplitTube then divides
            ' a tube's drawn length into equal parts, and SplitTubeToSpecifiedLength assigns piece
            ' lengths from the size-up info rather than measuring geometry.
            If ts.DrawingMode = DrawingModeKeys.系統図 Then
                For Each tb As Tube In ts.Tubes
                    tb.IsDirectInput = True
                Next
            End If

            ' Results are refreshed first, so the snapshot taken next holds current values.
            ts.RefreshResult()

            ' The snapshot is taken before ResetSizeUp and RemoveReducer alter indexes and merge
            ' tubes; it is the only record of the pre-run state.
            BackupTubeDatas(ts)

            ' Reducer count is captured before ResetSizeUp removes every reducer. The later
            ' comparison therefore asks whether the final drawing has a different reducer count
            ' from the start, not from the reset state.
            Dim RdCnt As Integer = ts.Reducers.Count

            '抽象化データをクリアする
            Clear()

            'バックアップデータは取出済み
            ResetSizeUp(ts)

            ' Connections are rebuilt after RemoveReducer merged tubes. RemoveReducer deletes the
            ' second tube without rewiring its neighbours, so the graph walk needs fresh InItems
            ' and OutItems.
            ts.Connection.RefreshConnections()

            ' データ整理
            Select Case ConvertAbstructionData(ts)
                ' Special systems (GHP twin types in 系統図) skip the general checks and only apply
                ' the 90 m length rule in Sizeup_SpecialSystem; the method reports success
                ' whatever that rule did.
                Case convertResult.SpecialSystem
                    Sizeup_SpecialSystem(ts, showMessage)
                    Return True
                ' An incomplete graph ends the run with False. RemoveReducer runs again, but the
                ' tubes already merged by ResetSizeUp stay merged and the snapshot is not
                ' restored.
                Case convertResult.DataIncomplete
                    RemoveReducer(ts)
                    Return False
                ' Conversion failure warns in Japanese or English depending on ApplicationMode,
                ' then behaves like the incomplete case.
                Case convertResult.ConvertError
                    MessageBox.Show(If(_root.ApplicationMode = ApplicationModeKeys.国内, "抽象化データへの変換に失敗しました。", "Failed to convert to abstract data."), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    RemoveReducer(ts)
                    Return False
            End Select

            ' Runs every size-up check; the checks mark connectors (NeedSizeUp, NeedReducer,
            ' reasons, additional tube info) and fill _messages.
            SizeUp(ts)

            ' Applies the connector marks to real tubes, fittings and shapes. On False the run
            ' stops without restoring the snapshot.
            If Not ReflectionToRealData(ts, undoBuffer) Then
                Return False
            End If

            ' The message and undo logic only runs when tube count, keys, indexes or lengths
            ' differ from the snapshot.
            If DataChangeCheck(ts) Then

                ' Any connector that needed a reducer means tubes were split in the drawing, so
                ' the undo buffer is flagged for reset; one such connector is enough.
                For Each obj In _datas.Values
                    If TypeOf (obj) Is AbstructionConnector Then
                        If DirectCast(obj, AbstructionConnector).NeedReducer Then
                            _needResetUndoBuffer = True
                            Exit For
                        End If
                    End If
                Next

                ' With no check messages, nothing is shown, but the selection is still cleared
                ' below.
                If _messages.Count > 0 Then

                    Dim flg As Boolean = False

                    ' A change in tube or reducer count alone is enough to report. Example: 5
                    ' tubes before and one split adds a tube, so 6 against 5 sets flg at once.
                    flg = (ts.Tubes.Count <> _backupTubes.Count OrElse ts.Reducers.Count <> RdCnt)
                    If Not flg Then
                        ' With equal counts, each snapshot tube still present is compared by
                        ' automatic index; the first difference is enough.
                        For Each tb As Tube In _backupTubes
                            If ts.Tubes.Contains(tb.Key) Then
                                If ts.Tubes(tb.Key).SizeUpIndex <> tb.SizeUpIndex Then
                                    flg = True
                                    Exit For
                                End If
                            End If
                        Next

                        ' Runs whenever the counts matched, even if the index loop set flg. It
                        ' copies manual indexes and renewal flags from the snapshot onto tubes
                        ' that sit past reducers, risers or up/downs.
                        ImportBackupData(ts)
                    End If

                    ' Messages appear only when something visible changed and the caller asked for
                    ' them.
                    If flg Then
                        If showMessage Then
                            Dim message As String = ""

                            ' Each message is prefixed with "・" and separated by a blank line. Two
                            ' messages A and B give "・A", two newlines, "・B", in the dictionary's
                            ' enumeration order.
                            For Each msg In _messages.Values
                                If message.Length > 0 Then
                                    message &= vbNewLine & vbNewLine
                                End If

                                message &= "・" & msg
                            Next

                            ' The undo-clear notice is appended in the application's language only
                            ' when a reducer was needed.
                            If _needResetUndoBuffer Then
                                message &= vbNewLine & vbNewLine & If(ts.Root.ApplicationMode = ApplicationModeKeys.国内, "配管サイズアップによりアンドゥバッファはクリアされます。", "Upsizing the pipe clears the undo buffer.")
                            End If

                            MessageBox.Show(message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End If

                End If

                '選択を解除
                Select Case ts.DrawingMode
                    ' Selection is cleared on whichever page the mode uses: the system page for
                    ' 系統図, the active floor's page for 平面図.
                    Case DrawingModeKeys.系統図
                        ts.SdoPage.Selection.Clear()
                    Case DrawingModeKeys.平面図
                        ts.ActiveFloor.Page.Selection.Clear()
                End Select

            Else
                ' When nothing changed, only the snapshot's manual sizes and renewal flags are
                ' copied back; no message is shown.
                ImportBackupData(ts)
            End If

            Return True

        End Function

        ''' <summary>
        ''' Deletes every reducer in the system. Where a reducer's pin joins exactly two tube ends,
        ''' the second tube is merged into the first. Reducers without a shape, or with fewer or
        ''' more than two tubes at the pin, are deleted without any tube change. Connections are not
        ''' rewired here; callers refresh connections afterwards.
        ''' </summary>
        Private Sub RemoveReducer(ts As TubingSystem)

            ' Keys are collected and removed after the loop, because removing from ts.Reducers
            ' while enumerating it would break the For Each.
            Dim removeRd As New List(Of Integer)

            For Each rd As Reducer In ts.Reducers
                Dim t As New List(Of Tube)
                ' Only a reducer with a shape can be located by its pin; without one, t stays
                ' empty and no merge happens.
                If rd.Shape IsNot Nothing Then

                    Select Case ts.DrawingMode
                        Case DrawingModeKeys.系統図
                            ts.SdoPage.Shapes.Remove(rd.Shape.Key, True)
                        Case DrawingModeKeys.平面図
                            rd.Floor.Page.Shapes.Remove(rd.Shape.Key, True)
                    End Select

                    ' A tube counts as joined when its first or last vertex is identical to the
                    ' reducer pin. The scan stops once a third tube is found, since the merge
                    ' below needs exactly two.
                    For Each tb As Tube In ts.Tubes
                        If tb.Shape.Vertexes.Item(0).Identical(rd.Shape.Pin) OrElse tb.Shape.Vertexes.Item(tb.Shape.Vertexes.Count - 1).Identical(rd.Shape.Pin) Then
                            t.Add(tb)
                            If t.Count > 2 Then
                                Exit For
                            End If
                        End If
                    Next

                End If

                ' Every reducer is queued for removal, whether or not a merge happens.
                removeRd.Add(rd.Key)

                ' The first tube found absorbs the second: shapes are combined via MergePolyline,
                ' collinear vertexes are collapsed, and lengths are added before RefreshLength.
                ' Example: 4.5 and 3.0 give 7.5 before the refresh.
                If t.Count = 2 Then

                    Dim tb1 As Tube = t(0)
                    Dim tb2 As Tube = t(1)

                    MergePolyline(tb1.Shape, tb2.Shape)
                    CollectVertexes(tb1)
                    tb1.Length += tb2.Length
                    tb1.RefreshLength()

                    ' Each of the second tube's four text labels is removed both from its page and
                    ' from ts.Comments, so no label is left pointing at a deleted tube.
                    If tb2.SizeText IsNot Nothing Then
                        Select Case ts.DrawingMode
                            Case DrawingModeKeys.系統図
                                ts.SdoPage.Shapes.Remove(tb2.SizeText.Shape, True)
                            Case DrawingModeKeys.平面図
                                tb2.SizeText.Floor.Page.Shapes.Remove(tb2.SizeText.Shape, True)
                        End Select
                        ts.Comments.Remove(tb2.SizeText)
                    End If

                    If tb2.GazSizeText IsNot Nothing Then
                        Select Case ts.DrawingMode
                            Case DrawingModeKeys.系統図
                                ts.SdoPage.Shapes.Remove(tb2.GazSizeText.Shape, True)
                            Case DrawingModeKeys.平面図
                                tb2.GazSizeText.Floor.Page.Shapes.Remove(tb2.GazSizeText.Shape, True)
                        End Select
                        ts.Comments.Remove(tb2.GazSizeText)
                    End If

                    If tb2.DischargeText IsNot Nothing Then
                        Select Case ts.DrawingMode
                            Case DrawingModeKeys.系統図
                                ts.SdoPage.Shapes.Remove(tb2.DischargeText.Shape, True)
                            Case DrawingModeKeys.平面図
                                tb2.DischargeText.Floor.Page.Shapes.Remove(tb2.DischargeText.Shape, True)
                        End Select
                        ts.Comments.Remove(tb2.DischargeText)
                    End If

                    If tb2.LiquidSizeText IsNot Nothing Then
                        Select Case ts.DrawingMode
                            Case DrawingModeKeys.系統図
                                ts.SdoPage.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                            Case DrawingModeKeys.平面図
                                tb2.LiquidSizeText.Floor.Page.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                        End Select
                        ts.Comments.Remove(tb2.LiquidSizeText)
                    End If

                    ' The second tube's shape and record are removed last, after its labels,
                    ' because the label removals read tb2's text properties.
                    Select Case ts.DrawingMode
                        Case DrawingModeKeys.系統図
                            ts.SdoPage.Shapes.Remove(tb2.Shape, True)
                        Case DrawingModeKeys.平面図
                            tb2.Floor.Page.Shapes.Remove(tb2.Shape, True)
                    End Select

                    ts.Tubes.Remove(tb2)

                End If

            Next

            ' Deferred removal of every visited reducer.
            For Each key In removeRd
                ts.Reducers.Remove(key)
            Next

        End Sub

        ''' <summary>
        ''' Returns True when the system's tubes differ from the snapshot in count, key set,
        ''' automatic index or length. Example: snapshot keys 1, 2, 3 and current keys 1, 2, 4 have
        ''' equal counts, but key 4 is missing from the snapshot, so the result is True.
        ''' </summary>
        Private Function DataChangeCheck(ts As TubingSystem) As Boolean

            Dim flg As Boolean = False

            ' A count difference ends the check without comparing individual tubes.
            If _backupTubes.Count <> ts.Tubes.Count Then
                Return True
            Else
                ' Stops at the first tube whose key is new or whose index or length differs.
                For Each tb As Tube In ts.Tubes
                    If _backupTubes.Contains(tb.Key) Then

                        Dim backupTb As Tube = _backupTubes(tb.Key)

                        If tb.SizeUpIndex <> backupTb.SizeUpIndex OrElse tb.Length <> backupTb.Length Then
                            flg = True
                            Exit For
                        End If
                    Else
                        flg = True
                        Exit For
                    End If
                Next

                ' The reverse check looks for snapshot keys that no longer exist; it runs only
                ' when the forward pass found nothing.
                If Not flg Then
                    For Each tb As Tube In _backupTubes
                        If Not ts.Tubes.Contains(tb.Key) Then
                            flg = True
                            Exit For
                        End If
                    Next
                End If

                Return flg

            End If

        End Function

        ''' <summary>
        ''' Restores snapshot data past fittings. Only tubes whose first out item is a reducer,
        ''' riser or up/down start a walk; tubes with no out items are skipped.
        ''' </summary>
        Private Sub ImportBackupData(ts As TubingSystem)

            For Each Tb As Tube In ts.Tubes
                ' Checked before OutItems(0) is read.
                If Tb.OutItems.Count = 0 Then Continue For

                Select Case GetObjectType(Tb.OutItems(0))

                    Case ObjectTypeKeys.レデューサー
                        GetBackupTube(Tb)

                    Case ObjectTypeKeys.ライザー
                        GetBackupTube(Tb)

                    Case ObjectTypeKeys.立上り立下がり
                        GetBackupTube(Tb)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' Walks downstream from a current tube and its same-key snapshot tube in step, through
        ''' matching fittings. At each step both sides must have the same fitting type first and a
        ''' tube after it. The downstream current tube then receives the snapshot tube's manual
        ''' index and renewal flags; the starting tube itself is never changed.
        ''' </summary>
        Private Sub GetBackupTube(tb As Tube)

            ' Despite its name, backupTb starts as the current tube; backupTb2 is the snapshot
            ' tube.
            Dim backupTb As Tube = tb
            Dim backupTb2 As Tube = Nothing
            ' Linear search of the snapshot by key; when no snapshot tube has this key, nothing is
            ' restored.
            For Each tb2 As Tube In _backupTubes
                If backupTb.Key = tb2.Key Then
                    backupTb2 = tb2
                    Exit For
                End If
            Next

            ' Each pass handles one fitting. Continue Do moves both sides one tube further, and
            ' any mismatch reaches Exit Do.
            If backupTb2 IsNot Nothing Then
                Do
                    ' Ends when either side has nothing downstream.
                    If backupTb.OutItems.Count = 0 OrElse backupTb2.OutItems.Count = 0 Then Exit Do
                    Select Case GetObjectType(backupTb.OutItems(0))
                        Case ObjectTypeKeys.レデューサー
                            If GetObjectType(backupTb2.OutItems(0)) = ObjectTypeKeys.レデューサー Then
                                Dim rd As Reducer = backupTb.OutItems(0)
                                Dim rd2 As Reducer = backupTb2.OutItems(0)
                                If rd.OutItems.Count > 0 AndAlso GetObjectType(rd.OutItems(0)) = ObjectTypeKeys.配管 AndAlso rd2.OutItems.Count > 0 AndAlso GetObjectType(rd2.OutItems(0)) = ObjectTypeKeys.配管 Then
                                    backupTb = rd.OutItems(0)
                                    backupTb2 = rd2.OutItems(0)
                                    ' A manual index of 0 means no manual choice, so the automatic
                                    ' SizeUpIndex computed in this run is kept. A positive manual
                                    ' index also becomes the current SizeUpIndex.
                                    If backupTb2.ManualSizeUpIndex > 0 Then
                                        backupTb.ManualSizeUpIndex = backupTb2.ManualSizeUpIndex
                                        backupTb.SizeUpIndex = backupTb.ManualSizeUpIndex
                                    End If
                                    ' Renewal flags are copied whether or not a manual index
                                    ' exists.
                                    backupTb.RenewalGazPipe = backupTb2.RenewalGazPipe
                                    backupTb.RenewalLiquidPipe = backupTb2.RenewalLiquidPipe
                                    backupTb.RenewalDischargePipe = backupTb2.RenewalDischargePipe
                                    Continue Do
                                End If
                            End If

                        Case ObjectTypeKeys.ライザー
                            If GetObjectType(backupTb2.OutItems(0)) = ObjectTypeKeys.ライザー Then
                                Dim rs As Riser = backupTb.OutItems(0)
                                Dim rs2 As Riser = backupTb2.OutItems(0)
                                If rs.OutItems.Count > 0 AndAlso GetObjectType(rs.OutItems(0)) = ObjectTypeKeys.配管 AndAlso rs2.OutItems.Count > 0 AndAlso GetObjectType(rs2.OutItems(0)) = ObjectTypeKeys.配管 Then
                                    backupTb = rs.OutItems(0)
                                    backupTb2 = rs2.OutItems(0)
                                    If backupTb2.ManualSizeUpIndex > 0 Then
                                        backupTb.ManualSizeUpIndex = backupTb2.ManualSizeUpIndex
                                        backupTb.SizeUpIndex = backupTb.ManualSizeUpIndex
                                    End If
                                    backupTb.RenewalGazPipe = backupTb2.RenewalGazPipe
                                    backupTb.RenewalLiquidPipe = backupTb2.RenewalLiquidPipe
                                    backupTb.RenewalDischargePipe = backupTb2.RenewalDischargePipe
                                    Continue Do
                                End If
                            End If

                        Case ObjectTypeKeys.立上り立下がり
                            If GetObjectType(backupTb2.OutItems(0)) = ObjectTypeKeys.立上り立下がり Then
                                Dim ud As UpDown = backupTb.OutItems(0)
                                Dim ud2 As UpDown = backupTb2.OutItems(0)
                                If ud.OutItems.Count > 0 AndAlso GetObjectType(ud.OutItems(0)) = ObjectTypeKeys.配管 AndAlso ud2.OutItems.Count > 0 AndAlso GetObjectType(ud2.OutItems(0)) = ObjectTypeKeys.配管 Then
                                    backupTb = ud.OutItems(0)
                                    backupTb2 = ud2.OutItems(0)
                                    If backupTb2.ManualSizeUpIndex > 0 Then
                                        backupTb.ManualSizeUpIndex = backupTb2.ManualSizeUpIndex
                                        backupTb.SizeUpIndex = backupTb.ManualSizeUpIndex
                                    End If
                                    backupTb.RenewalGazPipe = backupTb2.RenewalGazPipe
                                    backupTb.RenewalLiquidPipe = backupTb2.RenewalLiquidPipe
                                    backupTb.RenewalDischargePipe = backupTb2.RenewalDischargePipe
                                    Continue Do
                                End If
                            End If

                        ' Any other first out item, such as a branch or unit, ends the walk.
                        Case Else
                            Exit Sub
                    End Select
                    ' Reached when the snapshot side has a different fitting type, or either
                    ' fitting does not lead to a tube.
                    Exit Do
                Loop
            End If
        End Sub

        ''' <summary>
        ''' 抽象化データをクリア
        ''' </summary>
        Public Sub Clear()
            ' Only the abstraction nodes and messages are dropped. The main connector, the
            ' snapshot and the undo flag keep their values until PerformSizeUp overwrites them.
            _datas.Clear()
            _messages.Clear()
        End Sub

        ''' <summary>
        ''' Set by ConvertAbstructionData and writable by others; it is the root for downstream
        ''' walks in the checks.
        ''' </summary>
        Public Property MainConnector As AbstructionConnector
            Get
                Return _mainConnector
            End Get
            Set(value As AbstructionConnector)
                _mainConnector = value
            End Set
        End Property

        ''' <summary>
        ''' サイズアップ事前処理
        ''' </summary>
        ''' <param name="ts"></param>
        Private Sub ResetSizeUp(ts As TubingSystem)

            ' Clears automatic size-ups before a run. Tubes with no manual index, a positive index
            ' and no compulsion flag go back to 0. Compulsion tubes at index 9 with no manual
            ' index step down to 8. Manual tubes keep their index. Reducers are then removed so
            ' checks see whole, unsplit tubes.
            For Each tb As Tube In ts.Tubes
                ' Example: manual 0, index 3, compulsion False becomes 0. Manual 2, index 3 is
                ' left alone, as is compulsion True with index 5.
                If tb.ManualSizeUpIndex = 0 AndAlso tb.SizeUpIndex > 0 AndAlso tb.IsCompulsionSizeUp = False Then
                    tb.SizeUpIndex = 0
                    tb.IsCompulsionSizeUp = False
                ElseIf tb.IsCompulsionSizeUp AndAlso tb.SizeUpIndex = 9 AndAlso tb.ManualSizeUpIndex = 0 Then
                    tb.SizeUpIndex = 8
                End If
            Next
            RemoveReducer(ts)
        End Sub

        ''' <summary>
        ''' Applies one size-up to a tube based on the connector's reasons. The hrbFlg path always
        ''' resizes for an HRBox connection and then caps against the main tube, returning early so
        ''' the compulsion flag is kept. Otherwise the solenoid-valve 30 m reason uses the HRBox
        ''' resize. Any other reason uses ChangeSizeUpIndex, unless the HRBox capacity reason is
        ''' present; in that case the tube is left as is for the second pass in
        ''' ReflectionToRealData.
        ''' </summary>
        Private Sub CallSizeUp(ac As AbstructionConnector, tb As Tube, maxSizeUp As Boolean, liquidOnly As Boolean, ts As TubingSystem, Optional hrbFlg As Boolean = False)

            ' Used only by the second pass of ReflectionToRealData, for connectors whose first
            ' reason is the HRBox capacity one.
            If hrbFlg Then
                tb.SizeUpByHRBoxConnectTube()
                'Master再設定
                CheckUpSize_MoreThanMainTube(tb, ts)
                Exit Sub
            Else
                ' The solenoid reason takes priority: a connector holding both it and the HRBox
                ' capacity reason is resized here.
                If ac.SizeUpReasons.Contains(SizeUpTypes.電磁弁上流側配管室内機配管長30m超) Then
                    tb.SizeUpByHRBoxConnectTube()
                ElseIf Not ac.SizeUpReasons.Contains(SizeUpTypes.HRBox接続室内機容量50以上) Then
                    tb.ChangeSizeUpIndex(maxSizeUp, liquidOnly)
                End If
            End If
            ' The compulsion flag is cleared whether or not the tube was resized.
            tb.IsCompulsionSizeUp = False
            'サイズ文字の修正位置のクリア
            tb.SizeUpIndex = tb.SizeUpIndex
        End Sub

        ''' <summary>
        ''' 抽象化データを実データに反映
        ''' </summary>
        ''' <param name="ts"></param>
        ''' <returns></returns>
        Private Function ReflectionToRealData(ts As TubingSystem, undoBuffer As SdoUndoBuffer) As Boolean

            ' Writes connector results into the drawing in three cases. One related tube is
            ' resized or split. Several related objects (tube plus risers, up/downs, reducers,
            ' valve kits) lose their old reducer and get new segments. Connectors needing no
            ' size-up lose any reducer and have their indexes cleared. A second pass then handles
            ' HRBox capacity connectors, and plan view finally removes reducers sitting on very
            ' short tubes. Always returns True.
            For Each obj In _datas.Values
                If TypeOf (obj) Is AbstructionConnector Then
                    Dim ac As AbstructionConnector = DirectCast(obj, AbstructionConnector)
                    ' Connectors with no related objects are skipped entirely, even if marked for
                    ' size-up.
                    If ac.NeedSizeUp AndAlso ac.RelatedObjects.Count > 0 Then
                        ' A single related object is treated as the connector's only tube.
                        If ac.RelatedObjects.Count = 1 Then

                            ' Implicit conversion from the stored object; the connector must hold
                            ' a Tube here.
                            Dim tb As Tube = ac.RelatedObjects(0)

                            Dim maxSizeup As Boolean
                            Dim liquidOnly As Boolean

                            ' The index is cleared before being set again, so the new size-up is
                            ' applied from 0.
                            tb.SizeUpIndex = 0

                            ' NeedReducer means different sizes along the tube. SplitTube cuts it
                            ' by GetRemakeAdditionalTubeInformations and inserts a reducer at each
                            ' cut.
                            If ac.NeedReducer Then
                                SplitTube(ts, tb, ac, undoBuffer)
                            Else
                                Dim sInfo As SizeUpInfoPipeSet = ac.AdditionalTubeInformations(0)

                                ' Example: Gas True, Liquid True gives maxSizeup True. Liquid only
                                ' gives liquidOnly True. Gas only gives both False, which still
                                ' calls ChangeSizeUpIndex.
                                maxSizeup = (sInfo.Gas AndAlso sInfo.Liquid)
                                liquidOnly = False

                                If sInfo.Liquid AndAlso Not sInfo.Gas AndAlso Not sInfo.Discharge Then
                                    liquidOnly = True
                                End If

                                CallSizeUp(ac, tb, maxSizeup, liquidOnly, ts)
                            End If
                        Else

                            ' Several objects and a reducer needed: any reducer already in the
                            ' chain is removed first, merging its two tubes. Then each size-up
                            ' segment is laid along the remaining chain by length.
                            If ac.NeedReducer Then

                                Dim tbRd As New List(Of Object)

                                ' Only the first reducer found in RelatedObjects is removed.
                                Dim rd As Reducer = Nothing
                                For Each obj2 In ac.RelatedObjects
                                    If GetObjectType(obj2) = ObjectTypeKeys.レデューサー Then
                                        rd = obj2
                                        Exit For
                                    End If
                                Next

                                If rd IsNot Nothing Then
                                    ' Tube merging needs both sides of the reducer. Without them
                                    ' only the reducer itself is deleted.
                                    If rd.InItems.Count > 0 AndAlso rd.OutItems.Count > 0 Then
                                        Dim tb1 As Tube = rd.InItems(0)
                                        Dim tb2 As Tube = rd.OutItems(0)

                                        ' The upstream tube takes over the downstream tube's
                                        ' successor. This reads tb2.OutItems(0), so tb2 must lead
                                        ' somewhere.
                                        tb1.OutItems.Clear()
                                        tb1.OutItems.Add(tb2.OutItems(0))
                                        tb1.SizeTextResetFlg = True

                                        ' Lengths are added only in 系統図 or when both tubes are
                                        ' direct input. Otherwise tb1 relies on RefreshLength
                                        ' after the shapes are merged.
                                        If ts.DrawingMode = DrawingModeKeys.系統図 OrElse (tb1.IsDirectInput AndAlso tb2.IsDirectInput) Then
                                            tb1.Length += tb2.Length
                                        End If

                                        ' Shapes are merged before the duplicate collinear
                                        ' vertexes are collapsed.
                                        MergePolyline(tb1.Shape, tb2.Shape)
                                        CollectVertexes(tb1)
                                        tb1.RefreshLength()

                                        ' tb2 leaves RelatedObjects before deletion, so the index
                                        ' walk below never meets a removed tube.
                                        ac.RelatedObjects.Remove(tb2)

                                        ' Label cleanup mirrors RemoveReducer: page shape first,
                                        ' then the Comments entry.
                                        If tb2.SizeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.SizeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.SizeText.Floor.Page.Shapes.Remove(tb2.SizeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.SizeText)
                                        End If

                                        If tb2.GazSizeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.GazSizeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.GazSizeText.Floor.Page.Shapes.Remove(tb2.GazSizeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.GazSizeText)
                                        End If

                                        If tb2.LiquidSizeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.LiquidSizeText.Floor.Page.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.LiquidSizeText)
                                        End If

                                        If tb2.DischargeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.DischargeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.DischargeText.Floor.Page.Shapes.Remove(tb2.DischargeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.DischargeText)
                                        End If

                                        ' Tube shape and record go after the labels; the reducer
                                        ' itself follows once the merge is done.
                                        Select Case ts.DrawingMode
                                            Case DrawingModeKeys.系統図
                                                ts.SdoPage.Shapes.Remove(tb2.Shape, True)
                                            Case DrawingModeKeys.平面図
                                                tb2.Floor.Page.Shapes.Remove(tb2.Shape, True)
                                        End Select
                                        ts.Tubes.Remove(tb2)

                                    End If

                                    ' The reducer is removed from the chain and the drawing even
                                    ' when its tubes could not be merged.
                                    ac.RelatedObjects.Remove(rd)

                                    Select Case ts.DrawingMode
                                        Case DrawingModeKeys.系統図
                                            ts.SdoPage.Shapes.Remove(rd.Shape, True)
                                        Case DrawingModeKeys.平面図
                                            rd.Floor.Page.Shapes.Remove(rd.Shape, True)
                                    End Select
                                    ts.Reducers.Remove(rd)
                                End If

                                Dim sInfo As SizeUpInfoPipeSet = ac.AdditionalTubeInformations(0)

                                Dim startObjectIndex As Integer = 0

                                ' Segments run from the upstream end in order (combined gas and
                                ' liquid first, then the longer single-kind remainder, then any
                                ' plain tail), each with its own length.
                                Dim newUpTubeList As List(Of SizeUpInfoPipeSet) = GetRemakeAdditionalTubeInformations(ac)

                                ' Each segment measures from 0 and walks RelatedObjects from where
                                ' the previous segment stopped. The upEndLength increment at the
                                ' loop end is reset at the next segment's start.
                                For Each up In newUpTubeList

                                    Dim upStartLength As Decimal = 0.0
                                    Dim upEndLength As Decimal = up.Length

                                    ' Length accumulates in upStartLength only for objects passed
                                    ' whole.
                                    For i As Integer = startObjectIndex To ac.RelatedObjects.Count - 1
                                        Dim t As Object = ac.RelatedObjects(i)
                                        Dim tLength As Decimal = 0.0
                                        If TypeOf (t) Is Tube Then
                                            Dim tb As Tube = DirectCast(t, Tube)

                                            tLength = tb.Length

                                            ' The segment ends inside this tube. The tube is split
                                            ' at the remaining length with a copy of the segment
                                            ' info. Example: a 12 m segment over tubes of 5 m and
                                            ' 10 m reaches 5 + 10 = 15 > 12, so the second tube is
                                            ' split at 12 - 5 = 7 m.
                                            If upStartLength + tLength > upEndLength Then
                                                Dim newUpInfo As New SizeUpInfoPipeSet
                                                newUpInfo.Import(up)
                                                newUpInfo.Length = upEndLength - upStartLength
                                                SplitTube(ts, tb, ac, undoBuffer, newUpInfo)
                                                ' After SplitTube the original tube's first out item
                                                ' is the first new reducer, and that reducer's out
                                                ' item is the downstream piece.
                                                Dim splitRd As Reducer = tb.OutItems(0)
                                                ac.RelatedObjects(i) = splitRd.OutItems(0)
                                                ' The downstream piece replaces the tube at index i,
                                                ' so the next segment starts measuring from it.
                                                startObjectIndex = i
                                                Exit For
                                            Else
                                                ' A tube that fits inside the segment takes the
                                                ' segment's size-up whole; segments with no flags
                                                ' (the plain tail) leave it unchanged.
                                                If up.Gas OrElse up.Liquid OrElse up.Discharge Then
                                                    Dim maxSizeup = (up.Gas AndAlso up.Liquid)
                                                    Dim liquidOnly = (Not up.Gas AndAlso up.Liquid)
                                                    CallSizeUp(ac, tb, maxSizeup, liquidOnly, ts)
                                                End If
                                            End If

                                        ElseIf TypeOf (t) Is Riser Then
                                            Dim rs As Riser = DirectCast(t, Riser)
                                            ' Only inside risers contribute length, as the height
                                            ' between the pair; other risers add 0. Their old
                                            ' reducer state is cleared first.
                                            If rs.IsInsideRiser Then
                                                tLength = rs.GetBetweenRiserHeight()
                                                rs.HasReducer = False
                                                rs.UpStreamLength = 0.0
                                                rs.DownStreamLength = 0.0
                                                ' A boundary inside the riser puts the reducer
                                                ' there. Example: upStart 10, height 4, segment end
                                                ' 12 gives upstream 2 and downstream 2. The next
                                                ' segment then starts at the following object.
                                                If upStartLength + tLength > upEndLength Then
                                                    rs.HasReducer = True
                                                    rs.UpStreamLength = upEndLength - upStartLength
                                                    rs.DownStreamLength = upStartLength + tLength - upEndLength
                                                    startObjectIndex = i + 1
                                                    Exit For
                                                End If
                                            End If

                                        ElseIf TypeOf (t) Is UpDown Then
                                            ' Up/downs always contribute the absolute value of
                                            ' their height, so a drop of -3 counts as 3.
                                            Dim ud As UpDown = DirectCast(t, UpDown)
                                            tLength = Math.Abs(ud.UpDownHeight)
                                            ud.HasReducer = False
                                            ud.UpStreamLength = 0.0
                                            ud.DownStreamLength = 0.0
                                            ' Same reducer placement as the riser case, split by
                                            ' the boundary position.
                                            If upStartLength + tLength > upEndLength Then
                                                ud.HasReducer = True
                                                ud.UpStreamLength = upEndLength - upStartLength
                                                ud.DownStreamLength = upStartLength + tLength - upEndLength
                                                startObjectIndex = i + 1
                                                Exit For
                                            End If

                                        ElseIf TypeOf (t) Is SafetyShutoffValveKit Then
                                            ' A valve kit adds no length. When the tubes before it
                                            ' exactly fill the segment, the kit's inlet tube is
                                            ' split with the segment info at that length.
                                            Dim tb = DirectCast(DirectCast(t, SafetyShutoffValveKit).InItems(0), Tube)
                                            ' Exact Decimal equality is needed. Example: 7.5 + 0 =
                                            ' 7.5 matches, while 7.49 does not.
                                            If upStartLength + tLength = upEndLength Then
                                                Dim newUpInfo As New SizeUpInfoPipeSet
                                                newUpInfo.Import(up)
                                                newUpInfo.Length = upStartLength + tLength
                                                SplitTube(ts, tb, ac, undoBuffer, newUpInfo)
                                                startObjectIndex = i
                                                Exit For
                                            End If
                                        End If

                                        ' Objects passed whole add their length before the next
                                        ' object is tested.
                                        upStartLength += tLength

                                    Next

                                    upEndLength += up.Length

                                Next

                            Else

                                ' Several objects and no reducer needed: any existing reducer is
                                ' removed the same way. Then every tube gets the connector's first
                                ' size-up info and fitting reducers are cleared.
                                Dim tbRd As New List(Of Object)

                                Dim rd As Reducer = Nothing
                                For Each obj2 In ac.RelatedObjects
                                    If GetObjectType(obj2) = ObjectTypeKeys.レデューサー Then
                                        rd = obj2
                                        Exit For
                                    End If
                                Next

                                ' Unlike the NeedReducer branch, CollectVertexes runs only after
                                ' tb2 has been deleted.
                                If rd IsNot Nothing Then
                                    If rd.InItems.Count > 0 AndAlso rd.OutItems.Count > 0 Then
                                        Dim tb1 As Tube = rd.InItems(0)
                                        Dim tb2 As Tube = rd.OutItems(0)

                                        tb1.OutItems.Clear()
                                        tb1.OutItems.Add(tb2.OutItems(0))
                                        tb1.SizeTextResetFlg = True

                                        If ts.DrawingMode = DrawingModeKeys.系統図 OrElse (tb1.IsDirectInput AndAlso tb2.IsDirectInput) Then
                                            tb1.Length += tb2.Length
                                        End If

                                        MergePolyline(tb1.Shape, tb2.Shape)
                                        tb1.RefreshLength()

                                        ac.RelatedObjects.Remove(tb2)

                                        If tb2.SizeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.SizeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.SizeText.Floor.Page.Shapes.Remove(tb2.SizeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.SizeText)
                                        End If

                                        If tb2.GazSizeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.GazSizeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.GazSizeText.Floor.Page.Shapes.Remove(tb2.GazSizeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.GazSizeText)
                                        End If

                                        If tb2.LiquidSizeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.LiquidSizeText.Floor.Page.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.LiquidSizeText)
                                        End If

                                        If tb2.DischargeText IsNot Nothing Then
                                            Select Case ts.DrawingMode
                                                Case DrawingModeKeys.系統図
                                                    ts.SdoPage.Shapes.Remove(tb2.DischargeText.Shape, True)
                                                Case DrawingModeKeys.平面図
                                                    tb2.DischargeText.Floor.Page.Shapes.Remove(tb2.DischargeText.Shape, True)
                                            End Select
                                            ts.Comments.Remove(tb2.DischargeText)
                                        End If

                                        Select Case ts.DrawingMode
                                            Case DrawingModeKeys.系統図
                                                ts.SdoPage.Shapes.Remove(tb2.Shape, True)
                                            Case DrawingModeKeys.平面図
                                                tb2.Floor.Page.Shapes.Remove(tb2.Shape, True)
                                        End Select
                                        ts.Tubes.Remove(tb2)

                                        CollectVertexes(tb1)

                                    End If

                                    ac.RelatedObjects.Remove(rd)

                                    Select Case ts.DrawingMode
                                        Case DrawingModeKeys.系統図
                                            ts.SdoPage.Shapes.Remove(rd.Shape, True)
                                        Case DrawingModeKeys.平面図
                                            rd.Floor.Page.Shapes.Remove(rd.Shape, True)
                                    End Select
                                    ts.Reducers.Remove(rd)
                                End If

                                ' Every tube in the chain receives the same resize; risers and
                                ' up/downs lose any reducer setting.
                                For Each t In ac.RelatedObjects
                                    Select Case GetObjectType(t)
                                        Case ObjectTypeKeys.配管
                                            Dim tb As Tube = DirectCast(t, Tube)
                                            tb.SizeUpIndex = 0
                                            ' Flags come only from the first additional info
                                            ' entry, even when the connector has several.
                                            Dim maxSizeUp As Boolean = (ac.AdditionalTubeInformations(0).Gas AndAlso ac.AdditionalTubeInformations(0).Liquid)
                                            Dim liquidOnly As Boolean = False
                                            If ac.AdditionalTubeInformations(0).Liquid AndAlso Not ac.AdditionalTubeInformations(0).Gas AndAlso Not ac.AdditionalTubeInformations(0).Discharge Then
                                                liquidOnly = True
                                            End If
                                            CallSizeUp(ac, tb, maxSizeUp, liquidOnly, ts)
                                        ' Riser reducer state is cleared for every riser in the
                                        ' chain, whatever its position.
                                        Case ObjectTypeKeys.ライザー
                                            Dim rs As Riser = DirectCast(t, Riser)
                                            rs.HasReducer = False
                                            rs.UpStreamLength = 0.0
                                            rs.DownStreamLength = 0.0

                                        Case ObjectTypeKeys.立上り立下がり
                                            Dim ud As UpDown = DirectCast(t, UpDown)
                                            ud.HasReducer = False
                                            ud.UpStreamLength = 0.0
                                            ud.DownStreamLength = 0.0
                                    End Select
                                Next

                            End If

                        End If

                    Else

                        ' Connector needs no size-up: any reducer in its chain is removed and its
                        ' tubes merged, as above.
                        Dim tbRd As New List(Of Object)

                        Dim rd As Reducer = Nothing
                        For Each obj2 In ac.RelatedObjects
                            If GetObjectType(obj2) = ObjectTypeKeys.レデューサー Then
                                rd = obj2
                                Exit For
                            End If
                        Next

                        ' Only the first reducer in RelatedObjects is handled.
                        If rd IsNot Nothing Then
                            If rd.InItems.Count > 0 AndAlso rd.OutItems.Count > 0 Then
                                Dim tb1 As Tube = rd.InItems(0)
                                Dim tb2 As Tube = rd.OutItems(0)

                                tb1.OutItems.Clear()
                                tb1.OutItems.Add(tb2.OutItems(0))
                                tb1.SizeTextResetFlg = True

                                If ts.DrawingMode = DrawingModeKeys.系統図 OrElse (tb1.IsDirectInput AndAlso tb2.IsDirectInput) Then
                                    tb1.Length += tb2.Length
                                End If

                                MergePolyline(tb1.Shape, tb2.Shape)
                                tb1.RefreshLength()

                                ac.RelatedObjects.Remove(tb2)

                                If tb2.SizeText IsNot Nothing Then
                                    Select Case ts.DrawingMode
                                        Case DrawingModeKeys.系統図
                                            ts.SdoPage.Shapes.Remove(tb2.SizeText.Shape, True)
                                        Case DrawingModeKeys.平面図
                                            tb2.SizeText.Floor.Page.Shapes.Remove(tb2.SizeText.Shape, True)
                                    End Select
                                    ts.Comments.Remove(tb2.SizeText)
                                End If

                                If tb2.GazSizeText IsNot Nothing Then
                                    Select Case ts.DrawingMode
                                        Case DrawingModeKeys.系統図
                                            ts.SdoPage.Shapes.Remove(tb2.GazSizeText.Shape, True)
                                        Case DrawingModeKeys.平面図
                                            tb2.GazSizeText.Floor.Page.Shapes.Remove(tb2.GazSizeText.Shape, True)
                                    End Select
                                    ts.Comments.Remove(tb2.GazSizeText)
                                End If

                                If tb2.LiquidSizeText IsNot Nothing Then
                                    Select Case ts.DrawingMode
                                        Case DrawingModeKeys.系統図
                                            ts.SdoPage.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                                        Case DrawingModeKeys.平面図
                                            tb2.LiquidSizeText.Floor.Page.Shapes.Remove(tb2.LiquidSizeText.Shape, True)
                                    End Select
                                    ts.Comments.Remove(tb2.LiquidSizeText)
                                End If

                                If tb2.DischargeText IsNot Nothing Then
                                    Select Case ts.DrawingMode
                                        Case DrawingModeKeys.系統図
                                            ts.SdoPage.Shapes.Remove(tb2.DischargeText.Shape, True)
                                        Case DrawingModeKeys.平面図
                                            tb2.DischargeText.Floor.Page.Shapes.Remove(tb2.DischargeText.Shape, True)
                                    End Select
                                    ts.Comments.Remove(tb2.DischargeText)
                                End If

                                Select Case ts.DrawingMode
                                    Case DrawingModeKeys.系統図
                                        ts.SdoPage.Shapes.Remove(tb2.Shape, True)
                                    Case DrawingModeKeys.平面図
                                        tb2.Floor.Page.Shapes.Remove(tb2.Shape, True)
                                End Select
                                ts.Tubes.Remove(tb2)

                                CollectVertexes(tb1)

                            End If

                            ac.RelatedObjects.Remove(rd)

                            Select Case ts.DrawingMode
                                Case DrawingModeKeys.系統図
                                    ts.SdoPage.Shapes.Remove(rd.Shape, True)
                                Case DrawingModeKeys.平面図
                                    rd.Floor.Page.Shapes.Remove(rd.Shape, True)
                            End Select
                            ts.Reducers.Remove(rd)
                        End If

                        ' Automatic indexes drop to 0 except on compulsion tubes, which keep their
                        ' forced size.
                        For Each t In ac.RelatedObjects
                            Select Case GetObjectType(t)
                                Case ObjectTypeKeys.配管
                                    Dim tb As Tube = DirectCast(t, Tube)
                                    ' Compulsion tubes skip the reset; CallSizeUp is not called
                                    ' here, so their flag also stays set.
                                    If Not tb.IsCompulsionSizeUp Then
                                        tb.SizeUpIndex = 0
                                    End If
                                ' Fitting reducer state is cleared so no size change is drawn
                                ' inside risers or up/downs.
                                Case ObjectTypeKeys.ライザー
                                    Dim rs As Riser = DirectCast(t, Riser)
                                    rs.HasReducer = False
                                    rs.UpStreamLength = 0.0
                                    rs.DownStreamLength = 0.0

                                Case ObjectTypeKeys.立上り立下がり
                                    Dim ud As UpDown = DirectCast(t, UpDown)
                                    ud.HasReducer = False
                                    ud.UpStreamLength = 0.0
                                    ud.DownStreamLength = 0.0
                            End Select
                        Next

                    End If
                End If
            Next

            '雪国モードＳＳＶサイズアップ
            For Each obj In _datas.Values
                ' The second pass runs after every first-pass resize, so the HRBox resize and
                ' main-tube cap are the last word on these tubes.
                If TypeOf (obj) Is AbstructionConnector Then

                    Dim ac As AbstructionConnector = DirectCast(obj, AbstructionConnector)

                    'サイズアップ判定と理由を確認し、理由が"HRBox接続室内機容量50以上"であればサイズアップ
                    If ac.NeedSizeUp AndAlso ac.RelatedObjects.Count > 0 Then
                        ' Only the first recorded reason is examined. A connector whose HRBox
                        ' capacity reason is not first is not handled here.
                        If ac.SizeUpReasons.Count > 0 Then
                            ' In the first pass such a tube was set to 0 and CallSizeUp skipped
                            ' it, because of the HRBox reason. Here it is reset and resized with
                            ' hrbFlg.
                            If ac.SizeUpReasons(0) = SizeUpTypes.HRBox接続室内機容量50以上 Then
                                ' Only single-tube connectors are resized in this pass.
                                If ac.RelatedObjects.Count = 1 Then

                                    'サイズアップをかける
                                    Dim tb As Tube = ac.RelatedObjects(0)

                                    Dim maxSizeup As Boolean
                                    Dim liquidOnly As Boolean

                                    ' Cleared again so the HRBox resize starts from 0.
                                    tb.SizeUpIndex = 0

                                    Dim sInfo As SizeUpInfoPipeSet = ac.AdditionalTubeInformations(0)

                                    maxSizeup = (sInfo.Gas AndAlso sInfo.Liquid)
                                    liquidOnly = False

                                    If sInfo.Liquid AndAlso Not sInfo.Gas AndAlso Not sInfo.Discharge Then
                                        liquidOnly = True
                                    End If

                                    ' maxSizeup and liquidOnly are worked out as in the first pass
                                    ' but are ignored on the hrbFlg path.
                                    CallSizeUp(ac, tb, maxSizeup, liquidOnly, ts, True)
                                End If
                            End If
                        End If
                    End If

                End If
            Next


            ' Short-tube reducer cleanup uses floor pages, so it runs only in plan view.
            If ts.DrawingMode = DrawingModeKeys.平面図 Then
                DeleteReducer(ts)
            End If

            Return True

        End Function

        ''' <summary>
        ''' Cuts one tube into pieces and puts a new reducer between each pair. It finds the
        ''' upstream attachment point, records an undo edit, builds the piece info list and the cut
        ''' positions, and calls SplitTubeToSpecifiedLength. It then wires reducers between
        ''' consecutive pieces and applies each piece's size-up. When no cut is made, the whole tube
        ''' gets the first info.
        ''' </summary>
        Private Sub SplitTube(ts As TubingSystem, tb As Tube, ac As AbstructionConnector, undoBuffer As SdoUndoBuffer, Optional sizeupInfo As SizeUpInfoPipeSet = Nothing)
            ' Stays a default point when the tube has no upstream item, when that item's type is
            ' not listed, or when it has no shape. The split then fails its endpoint test and
            ' falls to the no-split path.
            Dim stPt As New SdoPoint
            ' Every listed upstream type supplies the pin of its own shape; the pin must coincide
            ' with one end of the tube polyline.
            If tb.InItems.Count > 0 Then
                Dim stObj As Object = tb.InItems(0)
                Dim stObjType As PpgGlobalModule.ObjectTypeKeys = GetObjectType(stObj)
                Select Case stObjType
                    Case PpgGlobalModule.ObjectTypeKeys.室外機
                        Dim obj As OutdoorUnit = stObj
                        If obj.Shape IsNot Nothing Then
                            stPt = obj.Shape.Pin
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.分岐菅
                        Dim obj As Branch = stObj
                        If obj.Shape IsNot Nothing Then
                            stPt = obj.Shape.Pin
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.レデューサー
                        Dim obj As Reducer = stObj
                        If obj.Shape IsNot Nothing Then
                            stPt = obj.Shape.Pin
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.電磁弁
                        Dim obj As SolenoidValve = stObj
                        If obj.Shape IsNot Nothing Then
                            stPt = obj.Shape.Pin
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.ライザー
                        Dim obj As Riser = stObj
                        If obj.Shape IsNot Nothing Then
                            stPt = obj.Shape.Pin
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.立上り立下がり
                        Dim obj As UpDown = stObj
                        If obj.Shape IsNot Nothing Then
                            stPt = obj.Shape.Pin
                        End If
                    Case PpgGlobalModule.ObjectTypeKeys.安全しゃ断弁キット
                        Dim obj As SafetyShutoffValveKit = stObj
                        If obj.Shape IsNot Nothing Then
                            stPt = obj.Shape.Pin
                        End If
                End Select
            End If

            ' The page is chosen by drawing mode; other modes leave page Nothing.
            Dim page As SdoPage = Nothing
            Select Case ts.DrawingMode
                Case DrawingModeKeys.系統図
                    page = ts.SdoPage
                Case DrawingModeKeys.平面図
                    page = tb.Floor.Page
            End Select

            ' The edit is recorded only if the tube's shape is on that page, so undo can restore
            ' the pre-split polyline.
            If undoBuffer IsNot Nothing AndAlso page.Shapes.Contains(tb.Shape.Key) Then
                undoBuffer.AddShape(SdoUndoActionTypes.Edit, tb.Shape.Key, False, False)
            End If

            ' One entry per piece, upstream first.
            Dim splitPipeInfo As New List(Of SizeUpInfoPipeSet)

            ' With explicit info, the pieces are the given segment and a plain remainder. Example:
            ' tube 10.00 m and segment 7.25 m give a remainder of 2.75 with no size-up flags.
            If sizeupInfo IsNot Nothing Then
                splitPipeInfo.Add(sizeupInfo)
                Dim addInfo As New SizeUpInfoPipeSet
                addInfo.Length = Math.Round(tb.Length - sizeupInfo.Length, 2)
                splitPipeInfo.Add(addInfo)
            Else
                ' Without explicit info, the connector's own segments are used. This rewrites
                ' lengths on the connector's info objects.
                splitPipeInfo = GetRemakeAdditionalTubeInformations(ac)
            End If

            ' Cut lengths are in drawing units along the polyline, one per piece; the last one is
            ' never used as a cut.
            Dim reducerPosList As New List(Of Double)

            ' Direct-input tubes are cut into equal drawn parts, since their stored length does
            ' not follow the geometry. Example: a 3000-unit polyline with 3 pieces gives 1000
            ' each.
            If tb.IsDirectInput Then
                Dim cnt As Integer = splitPipeInfo.Count
                Dim totalLength As Double = 0
                Dim pts As New List(Of SdoPoint)

                For i As Integer = 1 To tb.Shape.Vertexes.Count - 1
                    totalLength += SdoTools.GetPointDistance(tb.Shape.Vertexes.Item(i - 1), tb.Shape.Vertexes.Item(i))
                Next

                ' Rounded to 2 decimals, so a few pieces may leave a tiny remainder on the last
                ' one.
                Dim perLen As Double = Math.Round(totalLength / cnt, 2)

                For i As Integer = 0 To cnt - 1
                    reducerPosList.Add(perLen)
                Next
            Else
                ' Measured tubes convert metres to drawing units by ×1000. Example: 12.5 m and 7.5
                ' m give 12500 and 7500.
                For Each spInfo In splitPipeInfo
                    reducerPosList.Add(spInfo.Length * 1000)
                Next
            End If

            ' Returns only the new downstream pieces; the original tube object stays as the first
            ' piece.
            Dim splitTs As List(Of Tube) = SplitTubeToSpecifiedLength(ts, tb, stPt, reducerPosList, splitPipeInfo)

            ' Each loop pass handles the piece upstream of cut i (tb1) and the new piece after it
            ' (tb2).
            If splitTs.Count > 0 Then
                Dim tb1 As Tube = tb
                For i As Integer = 0 To splitTs.Count - 1

                    ' Piece i's info sizes the upstream piece; a plain remainder entry leaves it
                    ' unchanged.
                    If splitPipeInfo(i).Gas OrElse splitPipeInfo(i).Liquid OrElse splitPipeInfo(i).Discharge Then
                        Dim maxSizeup = ((splitPipeInfo(i).Gas AndAlso splitPipeInfo(i).Liquid))
                        Dim liquidOnly = ((Not splitPipeInfo(i).Gas AndAlso splitPipeInfo(i).Liquid))

                        tb1.ChangeSizeUpIndex(maxSizeup, liquidOnly)
                    End If

                    ' Old labels on the upstream piece are removed and its text flagged for reset,
                    ' because its length and size changed.
                    DeleteTubeComment(ts, tb1)

                    ' The new piece's length is refreshed before it is wired, so reducer placement
                    ' reads current geometry.
                    Dim tb2 As Tube = splitTs(i)
                    tb2.RefreshLength()

                    Dim rdId As Integer = 0

                    ' New reducer key is one above the highest existing key; with no reducers the
                    ' key is 1.
                    For Each rd As Reducer In ts.Reducers
                        If rd.Key > rdId Then
                            rdId = rd.Key
                        End If
                    Next

                    ' The reducer takes the floor of the upstream piece.
                    Dim newRd As Reducer = ts.Reducers.Add(rdId + 1)
                    newRd.Floor = tb1.Floor
                    Dim newRdShape As SdoImageShape = Nothing
                    Select Case ts.DrawingMode
                        Case DrawingModeKeys.系統図
                            newRdShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(ts.SdoPage.Shapes, New SdoPoint(0, 0), "reducer_top", ObjectTypeKeys.レデューサー, ReservedLayerKeys.Unit)
                        Case DrawingModeKeys.平面図
                            newRdShape = _root.MainWindow.SdoWrapper.SpgAddSdoImageShape(newRd.Floor.Page.Shapes, New SdoPoint(0, 0), "reducer_top", ObjectTypeKeys.レデューサー, ReservedLayerKeys.Unit)
                    End Select

                    ' Created on the Unit layer, then moved to Accessories.
                    newRdShape.LayerKey = ReservedLayerKeys.Accessories

                    ' The reducer sits at the cut, which is the first vertex of the downstream
                    ' piece.
                    newRdShape.Pin = tb2.Shape.Vertexes.Item(0)

                    newRd.Shape = newRdShape

                    '角度修正
                    Dim stPt2 As SdoPoint = If(tb1.Shape.Vertexes.Item(tb1.Shape.Vertexes.Count - 1).Equals(newRdShape.Pin), tb1.Shape.Vertexes.Item(tb1.Shape.Vertexes.Count - 2), tb1.Shape.Vertexes.Item(1))
                    ' stPt2 is the upstream piece's vertex next to the cut: second-to-last if the
                    ' piece ends at the pin, else vertex 1. Plan view turns the line angle from
                    ' radians to degrees and adds 90.
                    If ts.DrawingMode = DrawingModeKeys.平面図 Then
                        newRdShape.Angle = SdoTools.GetLineAngle(stPt2, newRdShape.Pin) * 180 / Math.PI + 90
                    End If

                    newRdShape.Refresh()
                    newRdShape.Tag = newRd

                    ' Wiring order matters: tb2 copies tb1's downstream item before tb1 is pointed
                    ' at the reducer further down.
                    newRd.InItems.Add(tb1)
                    newRd.OutItems.Add(tb2)

                    ' tb2 was imported from tb1, so its inherited connections are replaced.
                    tb2.InItems.Clear()
                    tb2.InItems.Add(newRd)
                    tb2.OutItems.Clear()
                    ' Reads tb1.OutItems(0), so the original tube must lead somewhere.
                    tb2.OutItems.Add(tb1.OutItems(0))

                    '雪国モード用
                    If GetObjectType(DirectCast(tb1.OutItems(0), Object)) = ObjectTypeKeys.安全しゃ断弁キット Then
                        ' A valve kit downstream now takes the new piece as its inlet.
                        Dim k As SafetyShutoffValveKit = DirectCast(DirectCast(tb1.OutItems(0), Object), SafetyShutoffValveKit)
                        k.InItems.Clear()
                        k.InItems.Add(tb2)
                        '又結管構成の場合に分岐管2のBaseMasterを分岐管1と揃える
                        If k.OutItems.Count > 0 AndAlso GetObjectType(DirectCast(k.OutItems(0), Object)) = ObjectTypeKeys.配管 Then
                            ' The tube after the kit follows the new piece's base master.
                            Dim k1 As Tube = DirectCast(k.OutItems(0), Object)
                            k1.BaseMaster = tb2.BaseMaster
                        End If
                    End If
                    '雪国モード用
                    tb1.OutItems.Clear()
                    ' The upstream piece now ends at the reducer.
                    tb1.OutItems.Add(newRd)

                    ' Only domestic plan view removes valve kits near the new reducer, and never
                    ' on direct-input tubes; any removal records one message under
                    ' SizeUpTypes.None.
                    If _root.ApplicationMode = ApplicationModeKeys.国内 AndAlso ts.DrawingMode = DrawingModeKeys.平面図 Then
                        ' DeleteSSV runs before the message check, and its result decides the
                        ' message.
                        If tb1.IsDirectInput = False AndAlso DeleteSSV(ts, newRd, tb1, tb2) Then
                            Dim msg As String = _root.TextManager.GetText(TextResourceKeys.モード_トリプル配管, TestResourceOffsetKeys.Message, 3).Replace("|", vbNewLine)
                            ' The text comes from the text manager, with "|" turned into line
                            ' breaks.
                            _messages(SizeUpTypes.None) = msg
                        End If
                    End If

                    ' The new piece becomes the upstream side for the next cut.
                    tb1 = tb2
                Next

                ' Cuts are never made for the last entry, so a full split leaves one more info
                ' than new pieces. The last info then sizes the final piece. Example: 2 infos give
                ' 1 new piece; info 0 sized the original and info 1 sizes the new one here.
                If splitTs.Count < splitPipeInfo.Count Then
                    Dim isSizeUp As Boolean = True
                    ' A plain final entry (no gas, liquid or discharge) leaves the last piece at
                    ' its current index.
                    If Not splitPipeInfo(splitPipeInfo.Count - 1).Gas AndAlso Not splitPipeInfo(splitPipeInfo.Count - 1).Liquid AndAlso Not splitPipeInfo(splitPipeInfo.Count - 1).Discharge Then
                        isSizeUp = False
                    End If

                    If isSizeUp Then
                        Dim maxSizeup = ((splitPipeInfo(splitPipeInfo.Count - 1).Gas AndAlso splitPipeInfo(splitPipeInfo.Count - 1).Liquid))
                        Dim liquidOnly = ((Not splitPipeInfo(splitPipeInfo.Count - 1).Gas AndAlso splitPipeInfo(splitPipeInfo.Count - 1).Liquid))

                        tb1.ChangeSizeUpIndex(maxSizeup, liquidOnly)
                    End If

                End If

            Else
                ' No cut was made (too short, or start point not at an end), so the whole tube
                ' takes the first info's size-up.
                If splitPipeInfo.Count > 0 Then
                    If splitPipeInfo(0).Gas OrElse splitPipeInfo(0).Liquid OrElse splitPipeInfo(0).Discharge Then
                        Dim maxSizeup = ((splitPipeInfo(0).Gas AndAlso splitPipeInfo(0).Liquid))
                        Dim liquidOnly = ((Not splitPipeInfo(0).Gas AndAlso splitPipeInfo(0).Liquid))

                        tb.ChangeSizeUpIndex(maxSizeup, liquidOnly)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Removes each of the tube's four labels, where present, from the page for the current
        ''' mode and from ts.Comments, refreshing length after each. Only the main size text also
        ''' sets SizeTextResetFlg.
        ''' </summary>
        Private Sub DeleteTubeComment(ts As TubingSystem, tb As Tube)

            ' Plan view uses the tube's floor page; every other mode uses the system page.
            If tb.SizeText IsNot Nothing Then
                If ts.DrawingMode = DrawingModeKeys.平面図 Then
                    tb.Floor.Page.Shapes.Remove(tb.SizeText.Shape, True)
                Else
                    ts.SdoPage.Shapes.Remove(tb.SizeText.Shape, True)
                End If
                ts.Comments.Remove(tb.SizeText)
                ' The flag is set before RefreshLength, so the refresh can rebuild the size text.
                tb.SizeTextResetFlg = True
                tb.RefreshLength()
            End If
            If tb.GazSizeText IsNot Nothing Then
                If ts.DrawingMode = DrawingModeKeys.平面図 Then
                    tb.Floor.Page.Shapes.Remove(tb.GazSizeText.Shape, True)
                Else
                    ts.SdoPage.Shapes.Remove(tb.GazSizeText.Shape, True)
                End If
                ts.Comments.Remove(tb.GazSizeText)
                tb.RefreshLength()
            End If
            If tb.DischargeText IsNot Nothing Then
                If ts.DrawingMode = DrawingModeKeys.平面図 Then
                    tb.Floor.Page.Shapes.Remove(tb.DischargeText.Shape, True)
                Else
                    ts.SdoPage.Shapes.Remove(tb.DischargeText.Shape, True)
                End If
                ts.Comments.Remove(tb.DischargeText)
                tb.RefreshLength()
            End If
            If tb.LiquidSizeText IsNot Nothing Then
                If ts.DrawingMode = DrawingModeKeys.平面図 Then
                    tb.Floor.Page.Shapes.Remove(tb.LiquidSizeText.Shape, True)
                Else
                    ts.SdoPage.Shapes.Remove(tb.LiquidSizeText.Shape, True)
                End If
                ts.Comments.Remove(tb.LiquidSizeText)
                tb.RefreshLength()
            End If

        End Sub

        ''' <summary>
        ''' Plan view only. Removes safety shutoff valve kits made redundant by a new reducer, and
        ''' kits with a tube shorter than 0.2 on either side. Short-tube kits also have their two
        ''' tubes merged into the inlet tube. Returns True when at least one kit was removed. Every
        ''' kit must have a tube as its first in and out item.
        ''' </summary>
        Private Function DeleteSSV(ts As TubingSystem, rd As Reducer, upTb As Tube, downTb As Tube) As Boolean
            DeleteSSV = False
            ' The value is True when the kit's tubes must be merged and False when only the kit
            ' goes.
            Dim ssvRemoveList As New Dictionary(Of SafetyShutoffValveKit, Boolean)
            ' Collected first, then removed, because the loop below alters the kit collection.
            For Each k As SafetyShutoffValveKit In ts.SafetyShutoffValveKits
                Dim ch As Tube = k.InItems(0)
                Dim dh As Tube = k.OutItems(0)
                ' A kit on either side of the new reducer, found by reference, is removed without
                ' merging.
                If k.InItems(0) Is rd.InItems(0) OrElse k.OutItems(0) Is rd.OutItems(0) Then
                    ssvRemoveList.Add(k, False)
                ElseIf ch.Length < 0.2 OrElse dh.Length < 0.2 Then
                    ssvRemoveList.Add(k, True)
                End If
            Next

            ' The kit shape uses its own floor page, so this assumes plan view.
            For Each Kvp In ssvRemoveList
                Dim ss As SafetyShutoffValveKit = Kvp.Key
                Dim c As Tube = ss.InItems(0)
                Dim d As Tube = ss.OutItems(0)
                ss.Floor.Page.Shapes.Remove(ss.Shape, True)
                ts.SafetyShutoffValveKits.Remove(ss)


                ' Only merge entries join tubes; reducer-side kits leave their tubes as they are.
                If Kvp.Value Then
                    ' When the outlet tube feeds a reducer, the reducer is rewired to the inlet
                    ' tube. Other successors are not rewired here.
                    If TypeOf (d.OutItems(0)) Is Reducer Then
                        Dim dr As Reducer = d.OutItems(0)
                        dr.InItems.Clear()
                        dr.InItems.Add(c)
                        c.OutItems.Clear()
                        c.OutItems.Add(dr)
                    End If

                    'ssv+配管統合
                    MergePolyline(c.Shape, d.Shape)

                    ' The outlet tube's shape and record are removed before its labels;
                    ' DeleteTubeComment still reads d's text properties.
                    d.Floor.Page.Shapes.Remove(d.Shape, True)
                    ts.Tubes.Remove(d)
                    DeleteTubeComment(ts, d)
                    c.RefreshLength()
                End If
                ' Set for every removed kit, whichever kind.
                DeleteSSV = True
            Next

        End Function

        ''' <summary>
        ''' Plan view only. Finds reducers whose inlet tube is under 0.2 with a riser or up/down
        ''' before it, or whose outlet tube is under 0.2 with one after it. The fitting takes the
        ''' reducer over its full height, and the short tube and reducer are deleted. The remaining
        ''' tube absorbs the short one's length, shape and connection.
        ''' </summary>
        Private Sub DeleteReducer(ts As TubingSystem)

            ' Maps each reducer to the short tube to drop. The inlet check runs first, and
            ' Continue For keeps a reducer from being added twice.
            Dim removeRd As New Dictionary(Of Reducer, Tube)

            ' Collected first; removal happens after the loop, since it changes ts.Reducers.
            For Each rd As Reducer In ts.Reducers
                If rd.InItems.Count > 0 AndAlso TypeOf (rd.InItems(0)) Is Tube Then
                    Dim tb As Tube = rd.InItems(0)
                    ' 0.2 is the same minimum piece length used when segments are built.
                    If tb.Length < 0.2 AndAlso tb.InItems.Count > 0 Then
                        Select Case GetObjectType(tb.InItems(0))
                            Case ObjectTypeKeys.ライザー
                                ' An inlet riser gives the reducer to its connected partner riser.
                                ' Example: height between risers 4 gives upstream 4 and downstream
                                ' 0.
                                Dim rs As Riser = DirectCast(tb.InItems(0), Riser).ConnectedRiser
                                rs.HasReducer = True
                                rs.UpStreamLength = rs.GetBetweenRiserHeight()
                                rs.DownStreamLength = 0.0
                                removeRd.Add(rd, tb)
                                ' The outlet side is not checked once the inlet qualifies.
                                Continue For

                            Case ObjectTypeKeys.立上り立下がり
                                Dim ud As UpDown = DirectCast(tb.InItems(0), UpDown)
                                ud.HasReducer = True
                                ud.UpStreamLength = Math.Abs(ud.UpDownHeight)
                                ud.DownStreamLength = 0.0
                                removeRd.Add(rd, tb)
                                Continue For
                        End Select

                    End If
                End If

                ' An outlet fitting takes the reducer on its downstream side. Example: an up/down
                ' of -3 gives upstream 0 and downstream 3.
                If rd.OutItems.Count > 0 AndAlso TypeOf (rd.OutItems(0)) Is Tube Then
                    Dim tb As Tube = rd.OutItems(0)
                    ' The outlet check requires the short tube to have an out item.
                    If tb.Length < 0.2 AndAlso tb.OutItems.Count > 0 Then
                        Select Case GetObjectType(tb.OutItems(0))
                            Case ObjectTypeKeys.ライザー
                                Dim rs As Riser = DirectCast(tb.OutItems(0), Riser)
                                rs.HasReducer = True
                                rs.UpStreamLength = 0.0
                                rs.DownStreamLength = rs.GetBetweenRiserHeight()
                                removeRd.Add(rd, tb)
                                Continue For

                            Case ObjectTypeKeys.立上り立下がり
                                Dim ud As UpDown = DirectCast(tb.OutItems(0), UpDown)
                                ud.HasReducer = True
                                ud.UpStreamLength = 0.0
                                ud.DownStreamLength = Math.Abs(ud.UpDownHeight)
                                removeRd.Add(rd, tb)
                                Continue For
                        End Select
                    End If
                End If

            Next

            ' The surviving tube absorbs the dropped one; which one survives depends on whether
            ' the short tube was the inlet.
            For Each Kvp In removeRd
                Dim rd As Reducer = Kvp.Key
                Dim tb1 As Tube = rd.InItems(0)
                Dim tb2 As Tube = rd.OutItems(0)

                ' Short inlet: the outlet tube gains its length and shape and is connected
                ' directly to the upstream riser or up/down.
                If tb1.Key = Kvp.Value.Key Then

                    tb2.Length += tb1.Length

                    MergePolyline(tb2.Shape, tb1.Shape)

                    If tb1.InItems.Count > 0 Then
                        Select Case GetObjectType(tb1.InItems(0))
                            Case ObjectTypeKeys.ライザー
                                Dim rs As Riser = tb1.InItems(0)
                                tb2.InItems.Clear()
                                tb2.InItems.Add(rs)
                                rs.OutItems.Clear()
                                rs.OutItems.Add(tb2)
                            Case ObjectTypeKeys.立上り立下がり
                                Dim ud As UpDown = tb1.InItems(0)
                                tb2.InItems.Clear()
                                tb2.InItems.Add(ud)
                                ud.OutItems.Clear()
                                ud.OutItems.Add(tb2)
                        End Select
                    End If
                Else
                    ' Short outlet: the inlet tube gains its length and shape and connects
                    ' directly to the downstream riser or up/down.
                    tb1.Length += tb2.Length

                    MergePolyline(tb1.Shape, tb2.Shape)

                    If tb2.OutItems.Count > 0 Then
                        Select Case GetObjectType(tb2.OutItems(0))
                            Case ObjectTypeKeys.ライザー
                                Dim rs As Riser = tb2.OutItems(0)
                                tb1.OutItems.Clear()
                                tb1.OutItems.Add(rs)
                                rs.InItems.Clear()
                                rs.InItems.Add(tb1)
                            Case ObjectTypeKeys.立上り立下がり
                                Dim ud As UpDown = tb2.OutItems(0)
                                tb1.OutItems.Clear()
                                tb1.OutItems.Add(ud)
                                ud.InItems.Clear()
                                ud.InItems.Add(tb1)
                        End Select
                    End If
                End If

                ' The short tube and reducer shapes come off the reducer's floor page, then both
                ' records are removed.
                rd.Floor.Page.Shapes.Remove(Kvp.Value.Shape, True)
                ts.Tubes.Remove(Kvp.Value)
                rd.Floor.Page.Shapes.Remove(rd.Shape, True)
                ts.Reducers.Remove(rd)

            Next

        End Sub

        ''' <summary>
        ''' 追加サイズアップ情報作成
        ''' </summary>
        ''' <param name="ac"></param>
        ''' <returns></returns>
        Private Function GetRemakeAdditionalTubeInformations(ac As AbstructionConnector) As List(Of SizeUpInfoPipeSet)
            ' Builds the ordered size-up segments for a connector from its additional infos. It
            ' picks the longest combined gas-and-liquid entry, the longest gas-only and the
            ' longest liquid-only. Combined size-up goes first and any longer single-kind
            ' remainder follows. Pieces under 0.2 are absorbed into their neighbour. A plain tail
            ' covers any leftover connector length. It changes Length on the connector's own info
            ' objects, so a second call sees the rewritten values.
            Dim stList As New List(Of SizeUpInfoPipeSet)

            'ガス、液最大長さ
            Dim gasLiquidMaxLength As Decimal = 0
            Dim gasLiquidPipeInfo As SizeUpInfoPipeSet = Nothing

            'ガス最大長
            Dim gasMaxLength As Decimal = 0
            Dim gasPipeInfo As SizeUpInfoPipeSet = Nothing
            '液最大長
            Dim liquidMaxLength As Decimal = 0
            Dim liquidPipeInfo As SizeUpInfoPipeSet = Nothing

            ' Strict "<" keeps the first of equal-length entries. Entries with neither gas nor
            ' liquid, or with zero length, are ignored.
            For Each js In ac.AdditionalTubeInformations
                Dim jsLen As Decimal = js.Length
                If js.Gas AndAlso js.Liquid AndAlso gasLiquidMaxLength < jsLen Then
                    gasLiquidMaxLength = jsLen
                    gasLiquidPipeInfo = js
                End If
                If js.Gas AndAlso Not js.Liquid AndAlso gasMaxLength < jsLen Then
                    gasMaxLength = jsLen
                    gasPipeInfo = js
                End If
                If Not js.Gas AndAlso js.Liquid AndAlso liquidMaxLength < jsLen Then
                    liquidMaxLength = jsLen
                    liquidPipeInfo = js
                End If
            Next

            ' Total length covered by the segments so far, compared with the connector length at
            ' the end.
            Dim makeInfoLength As Decimal = 0

            ' Combined and gas-only both present; any liquid-only entry is then ignored.
            If gasLiquidMaxLength > 0 AndAlso gasMaxLength > 0 Then
                If gasLiquidMaxLength <= gasMaxLength Then
                    Dim gasRemakeLength As Decimal = gasMaxLength - gasLiquidMaxLength

                    ' Example: combined 10 and gas 14 leave 4 ≥ 0.2, giving [combined 10, gas 4]
                    ' covering 14. Combined 10 and gas 10.1 leave 0.1, so the combined entry grows
                    ' to 10.1.
                    If Convert.ToDouble(gasRemakeLength) >= 0.2 Then
                        gasPipeInfo.Length = Convert.ToDouble(gasRemakeLength)
                        stList.Add(gasLiquidPipeInfo)
                        stList.Add(gasPipeInfo)

                        makeInfoLength = gasMaxLength
                    Else
                        gasLiquidPipeInfo.Length += Convert.ToDouble(gasRemakeLength)
                        stList.Add(gasLiquidPipeInfo)

                        makeInfoLength = gasLiquidPipeInfo.Length
                    End If
                Else
                    stList.Add(gasLiquidPipeInfo)
                    makeInfoLength = gasLiquidMaxLength
                End If
            ElseIf gasLiquidMaxLength > 0 AndAlso liquidMaxLength > 0 Then
                ' Same rule with liquid-only. A remainder under 0.2 is added to the combined
                ' entry.
                If gasLiquidMaxLength <= liquidMaxLength Then
                    Dim liquidRemakeLength As Decimal = liquidMaxLength - gasLiquidMaxLength

                    If liquidRemakeLength >= 0.2 Then
                        ' The liquid entry's length is overwritten with the remainder beyond the
                        ' combined segment.
                        liquidPipeInfo.Length = Convert.ToDouble(liquidMaxLength - gasLiquidMaxLength)
                        stList.Add(gasLiquidPipeInfo)
                        stList.Add(liquidPipeInfo)

                        makeInfoLength = liquidMaxLength
                    Else
                        ' Example: combined 8, liquid 8.15 gives a single combined segment of
                        ' 8.15.
                        gasLiquidPipeInfo.Length += Convert.ToDouble(liquidRemakeLength)
                        stList.Add(gasLiquidPipeInfo)

                        ' makeInfoLength is still 0 here, so this equals an assignment.
                        makeInfoLength += gasLiquidPipeInfo.Length
                    End If
                Else
                    stList.Add(gasLiquidPipeInfo)
                    makeInfoLength = gasLiquidMaxLength
                End If
            ElseIf gasMaxLength > 0 AndAlso liquidMaxLength > 0 Then
                ' With no combined entry, equal gas and liquid lengths become one new combined
                ' segment of that length.
                If gasMaxLength = liquidMaxLength Then
                    Dim addPipeSet As New SizeUpInfoPipeSet
                    addPipeSet.Gas = True
                    addPipeSet.Liquid = True
                    addPipeSet.Length = Convert.ToDouble(gasMaxLength)
                    stList.Add(addPipeSet)

                    makeInfoLength = gasMaxLength
                ElseIf gasMaxLength > liquidMaxLength Then
                    '液少し
                    Dim remakeLength As Decimal = gasMaxLength - liquidMaxLength

                    ' Gas longer: combined for the liquid length, then gas for the rest. Example:
                    ' gas 14, liquid 10 gives [combined 10, gas 4], covering 14.
                    If Convert.ToDouble(remakeLength) >= 0.2 Then
                        Dim remakeGasLiquid As New SizeUpInfoPipeSet
                        remakeGasLiquid.Gas = True
                        remakeGasLiquid.Liquid = True
                        remakeGasLiquid.Length = Convert.ToDouble(liquidMaxLength)
                        stList.Add(remakeGasLiquid)

                        gasPipeInfo.Length = Convert.ToDouble(remakeLength)
                        stList.Add(gasPipeInfo)

                        makeInfoLength = liquidMaxLength + gasPipeInfo.Length
                    Else
                        ' Gas exceeds liquid by under 0.2, so one combined segment at the gas
                        ' length is used.
                        Dim remakeGasLiquid As New SizeUpInfoPipeSet
                        remakeGasLiquid.Gas = True
                        remakeGasLiquid.Liquid = True
                        remakeGasLiquid.Length = Convert.ToDouble(gasMaxLength)
                        stList.Add(remakeGasLiquid)

                        makeInfoLength = gasMaxLength
                    End If
                Else
                    'ガス少し
                    If Convert.ToDouble(liquidMaxLength - gasMaxLength) >= 0.2 Then

                        ' Liquid longer by at least 0.2: combined for the gas length, then liquid
                        ' for the rest.
                        Dim remakeGasLiquid As New SizeUpInfoPipeSet
                        remakeGasLiquid.Gas = True
                        remakeGasLiquid.Liquid = True
                        remakeGasLiquid.Length = Convert.ToDouble(gasMaxLength)
                        stList.Add(remakeGasLiquid)

                        liquidPipeInfo.Length = Convert.ToDouble(liquidMaxLength - gasMaxLength)
                        stList.Add(liquidPipeInfo)

                        makeInfoLength = gasMaxLength + liquidPipeInfo.Length
                    Else
                        ' Liquid exceeds gas by under 0.2, so one combined segment at the liquid
                        ' length is used.
                        Dim remakeGasLiquid As New SizeUpInfoPipeSet
                        remakeGasLiquid.Gas = True
                        remakeGasLiquid.Liquid = True
                        remakeGasLiquid.Length = Convert.ToDouble(liquidMaxLength)
                        stList.Add(remakeGasLiquid)

                        makeInfoLength = liquidMaxLength
                    End If
                End If
            Else
                ' Only one kind is present, and its longest entry is the single segment.
                If gasLiquidMaxLength > 0 Then
                    stList.Add(gasLiquidPipeInfo)
                    makeInfoLength = gasLiquidMaxLength
                ElseIf gasMaxLength > 0 Then
                    stList.Add(gasPipeInfo)
                    makeInfoLength = gasMaxLength
                ElseIf liquidMaxLength > 0 Then
                    stList.Add(liquidPipeInfo)
                    makeInfoLength = liquidMaxLength
                End If
            End If

            ' A plain tail covers connector length beyond the segments. Example: length 20 with 14
            ' covered adds a plain 6.00.
            If ac.Length > Convert.ToDouble(makeInfoLength) Then
                Dim addInfo As New SizeUpInfoPipeSet
                ' Rounded to 2 decimals, so 20.004 - 20 becomes 0.00.
                Dim addLen As Decimal = Math.Round(CDec(ac.Length) - makeInfoLength, 2)

                ' A tail under 0.2 is added to the last segment instead of standing alone.
                If Convert.ToDouble(addLen) >= 0.2 Then
                    addInfo.Length = Convert.ToDouble(addLen)
                    stList.Add(addInfo)
                Else
                    stList(stList.Count - 1).Length += addLen
                End If
            End If

            Return stList

        End Function

        ''' <summary>
        ''' 抽象化データ生成
        ''' </summary>
        ''' <param name="ts"></param>
        ''' <returns></returns>
        Private Function ConvertAbstructionData(ts As TubingSystem) As convertResult
            ' Rebuilds the abstraction graph from scratch. It returns DataIncomplete for listed
            ' structural errors, missing units or no usable main tube, and SpecialSystem for GHP
            ' twin types in 系統図. It returns Success once an upstream object and a downstream
            ' connector are linked at the main tube, and ConvertError otherwise.
            _datas.Clear()

            Dim errorFlg As Boolean = False

            ' The full error check refreshes ts.ErrorLists before it is scanned.
            ts.ErrorCheck(ErrorCheckRangeKeys.All)

            ' Any one of the listed error types is enough to mark the data incomplete; other
            ' errors do not block the run.
            For Each err As ErrorListItem In ts.ErrorLists
                Select Case err.ErrorTypeKey
                    Case ErrorListTypeKeys.室内機接続台数, ErrorListTypeKeys._2分岐管_1分岐管, ErrorListTypeKeys._2分岐管_2分岐管以上, ErrorListTypeKeys._2分岐管_設定器, ErrorListTypeKeys.トリプル, ErrorListTypeKeys.メイン枝別室内機容量オーバー
                        errorFlg = True
                        Exit For
                End Select
            Next

            ' Both an outdoor and an indoor unit are required.
            If errorFlg OrElse ts.OutdoorUnits.Count = 0 OrElse ts.IndoorUnits.Count = 0 Then
                Return convertResult.DataIncomplete
            End If

            ' The special-system test needs a division and comes before the main-tube test, so
            ' special systems skip it.
            If ts.OutdoorUnitDivision IsNot Nothing Then
                If ts.DrawingMode = DrawingModeKeys.系統図 AndAlso (ts.SpecialSystemType = SpecialSystemTypes.GHPTwin OrElse ts.SpecialSystemType = SpecialSystemTypes.GHPDualTwin) Then
                    ' 特殊系統（やりかけ）
                    Return convertResult.SpecialSystem
                End If
            End If

            ' The main tube must exist and have an upstream item to start from.
            If ts.InMainTube Is Nothing OrElse ts.InMainTube.InItems.Count = 0 Then
                Return convertResult.DataIncomplete
            End If

            ' Walks upward from the main tube's upstream item. Only an outdoor unit, branch or ice
            ' unit at that point yields an AbstructionObject.
            Dim uAo As AbstructionBase = AddUpStream(ts, ts.InMainTube.InItems(0))
            ' A Nothing or connector result falls through to ConvertError.
            If uAo IsNot Nothing AndAlso TypeOf (uAo) Is AbstructionObject Then
                Dim uo As AbstructionObject = DirectCast(uAo, AbstructionObject)
                ' Walks downward starting with the main tube itself, so its result is the main
                ' tube's connector.
                Dim dAc As AbstructionBase = AddDownStream(ts, ts.InMainTube)
                If dAc IsNot Nothing Then
                    Dim mainAc As AbstructionConnector = DirectCast(dAc, AbstructionConnector)
                    ' The main connector is linked both ways to the upstream object and kept as
                    ' _mainConnector for the checks.
                    mainAc.IsMainConnector = True
                    _mainConnector = mainAc
                    mainAc.InObject = uo
                    uo.OutConnectors.Add(mainAc)

                    Return convertResult.Success
                End If
            End If

            Return convertResult.ConvertError

        End Function

        ''' <summary>
        ''' Internal outcome of the conversion; PerformSizeUp maps each value to an action, and None
        ''' is never returned here.
        ''' </summary>
        Private Enum convertResult
            None = -1
            Success = 0
            SpecialSystem
            DataIncomplete
            ConvertError
        End Enum

        ''' <summary>
        ''' メイン配管より上流の連結チェーンを構成する
        ''' </summary>
        ''' <param name="obj"></param>
        Private Function AddUpStream(ts As TubingSystem, obj As Object) As AbstructionBase

            ' Builds nodes from an object toward the outdoor unit. An outdoor unit ends the walk.
            ' A branch or ice unit becomes an object with one connector per inlet. A tube becomes
            ' a connector that takes in at most one fitting (riser pair, up/down or reducer) plus
            ' the tube behind it, then links to the object further up.
            Select Case GetObjectType(obj)
                ' The outdoor unit is the top of the chain; AddObject records its cooling
                ' capacity.
                Case ObjectTypeKeys.室外機
                    Return AddObject(ts, obj)

                Case ObjectTypeKeys.室内機
                    Beep()

                ' Each branch inlet is walked separately and linked as an in-connector.
                Case ObjectTypeKeys.分岐菅
                    Dim bran As Branch = obj
                    Dim ao As AbstructionObject = AddObject(ts, bran)
                    For Each iObj In bran.InItems
                        Dim ac As AbstructionConnector = AddUpStream(ts, iObj)
                        ' Assumes each inlet walk returns a connector; a Nothing result would fail
                        ' at the next line.
                        ao.InConnectors.Add(ac)
                        ac.OutObject = ao
                    Next
                    Return ao

                ' The tube's connector is created first, and its length then grows by each fitting
                ' stage taken in.
                Case ObjectTypeKeys.配管
                    Dim tb As Tube = obj
                    Dim ac As AbstructionConnector = AddConnector(ts, tb)
                    ' A tube with no upstream item keeps its connector in _datas, but the method
                    ' returns Nothing.
                    If tb.InItems.Count > 0 Then
                        obj = tb.InItems(0)

                        Select Case GetObjectType(obj)
                            ' A riser counts only with its connected partner, whose inlet must be
                            ' a tube. That tube's length plus the riser height is added. Example:
                            ' tube 3.0 m and height 4.0 m add 7.0.
                            Case ObjectTypeKeys.ライザー
                                Dim rs As Riser = obj
                                ac.RelatedObjects.Add(rs)

                                ' Without a partner riser, the walk stops here.
                                If rs.ConnectedRiser IsNot Nothing Then
                                    Dim rs2 As Riser = rs.ConnectedRiser
                                    ac.RelatedObjects.Add(rs2)

                                    If rs2.InItems.Count > 0 AndAlso GetObjectType(rs2.InItems(0)) = ObjectTypeKeys.配管 Then
                                        Dim rcTube As Tube = rs2.InItems(0)
                                        ac.RelatedObjects.Add(rcTube)
                                        ' Only one fitting stage is taken in per tube here; the
                                        ' downstream walk loops over several.
                                        ac.Length += rcTube.Length + rs2.GetBetweenRiserHeight()

                                        If rcTube.InItems.Count > 0 Then
                                            obj = rcTube.InItems(0)
                                        Else
                                            obj = Nothing
                                        End If
                                    Else
                                        obj = Nothing
                                    End If
                                Else
                                    obj = Nothing
                                End If

                            ' An up/down adds its inlet tube's length plus the absolute height.
                            Case ObjectTypeKeys.立上り立下がり
                                Dim ud As UpDown = obj
                                ac.RelatedObjects.Add(ud)

                                If ud.InItems.Count > 0 AndAlso GetObjectType(ud.InItems(0)) = ObjectTypeKeys.配管 Then
                                    Dim udTube As Tube = ud.InItems(0)
                                    ac.RelatedObjects.Add(udTube)
                                    ac.Length += udTube.Length + Math.Abs(ud.UpDownHeight)

                                    If udTube.InItems.Count > 0 Then
                                        obj = udTube.InItems(0)
                                    Else
                                        obj = Nothing
                                    End If
                                Else
                                    obj = Nothing
                                End If

                            ' A reducer adds only its inlet tube's length.
                            Case ObjectTypeKeys.レデューサー
                                Dim rd As Reducer = obj
                                ac.RelatedObjects.Add(rd)

                                If rd.InItems.Count > 0 AndAlso TypeOf (rd.InItems(0)) Is Tube Then
                                    Dim rdTube As Tube = rd.InItems(0)
                                    ac.RelatedObjects.Add(rdTube)
                                    ac.Length += rdTube.Length

                                    If rdTube.InItems.Count > 0 Then
                                        obj = rdTube.InItems(0)
                                    Else
                                        obj = Nothing
                                    End If
                                Else
                                    obj = Nothing
                                End If

                        End Select

                        ' When a further upstream object exists, it is walked and linked. A dead
                        ' end returns Nothing although the connector stays in _datas.
                        If obj IsNot Nothing Then
                            Dim ao As AbstructionObject = AddUpStream(ts, obj)
                            ac.InObject = ao
                            ao.OutConnectors.Add(ac)
                            Return ac
                        End If
                    End If

                Case ObjectTypeKeys.氷蓄熱ユニット
                    'ここには入れない
                    ' An ice unit in series between the outdoor unit and the main tube passes the
                    ' walk on to its inlet tube, as GetTopConnectedTubeLength reads it.
                    Dim ice As IceThermalStorageUnit = obj
                    Dim ao As AbstructionObject = AddObject(ts, ice)
                    For Each iObj In ice.InItems
                        Dim ac As AbstructionConnector = AddUpStream(ts, iObj)
                        ao.InConnectors.Add(ac)
                        ac.OutObject = ao
                    Next
                    Return ao

                ' Reducers are taken in while walking a tube, so reaching one directly only beeps.
                Case ObjectTypeKeys.レデューサー
                    'ここには入れない
                    Beep()
            End Select

            ' Indoor units, reducers, unlisted types and dead-end tubes all return Nothing.
            Return Nothing

        End Function

        ''' <summary>
        ''' メイン配管より下流の連結チェーンを構成する
        ''' </summary>
        ''' <param name="ts">処理対象の配管システム</param>
        ''' <param name="obj">上流オブジェクト</param>
        Private Function AddDownStream(ts As TubingSystem, obj As Object) As AbstructionBase
            ' Builds nodes from an object toward the indoor units. Tubes become connectors that
            ' take in any run of riser pairs, up/downs, reducers and valve kits, each with the
            ' tube after it. Branches, headers, triples, HRBoxes, solenoid valves and stand-alone
            ' valve kits become objects with one connector per outgoing tube. Indoor units end the
            ' walk.
            Select Case GetObjectType(obj)
                Case ObjectTypeKeys.室外機
                    Beep()

                Case ObjectTypeKeys.室内機
                    Return AddObject(ts, obj)

                ' Branch outlets of every type are walked, but only connector results are linked.
                Case ObjectTypeKeys.分岐菅
                    ' 分岐菅
                    Dim b As Branch = obj
                    Dim ao As AbstructionObject = AddObject(ts, b)
                    For Each oo As Object In b.OutItems
                        Dim ab As AbstructionBase = AddDownStream(ts, oo)
                        ' Non-connector results are dropped; the nodes they made stay in _datas.
                        If TypeOf (ab) Is AbstructionConnector Then
                            Dim ac As AbstructionConnector = DirectCast(ab, AbstructionConnector)
                            ao.OutConnectors.Add(ac)
                            ac.InObject = ao
                        End If
                    Next
                    Return ao

                ' A solenoid valve links only its first outlet, and only if that is a tube.
                Case ObjectTypeKeys.電磁弁
                    ' 電磁弁
                    Dim e As SolenoidValve = obj
                    Dim ao As AbstructionObject = AddObject(ts, e)
                    If e.OutItems.Count > 0 Then
                        If GetObjectType(e.OutItems(0)) = ObjectTypeKeys.配管 Then
                            Dim ac As AbstructionConnector = AddDownStream(ts, e.OutItems(0))
                            ao.OutConnectors.Add(ac)
                            ac.InObject = ao
                        End If
                    End If
                    Return ao

                ' The tube's connector length starts at the tube's own length and grows with each
                ' fitting stage taken in.
                Case ObjectTypeKeys.配管
                    ' 配管
                    Dim tb As Tube = obj
                    Dim ac As AbstructionConnector = AddConnector(ts, tb)
                    ' Without an out item the bare connector is returned, unlinked downstream.
                    If tb.OutItems.Count > 0 Then
                        obj = tb.OutItems(0)
                        Dim ot As ObjectTypeKeys
                        ' Repeats while each fitting leads to another tube. A non-fitting item
                        ' ends the loop with obj set; a dead end leaves obj Nothing.
                        Do
                            ot = GetObjectType(obj)
                            Select Case ot
                                ' Riser pair: both risers and the partner's outlet tube join the
                                ' connector. Example: tube 5.0 m and height 3.0 m add 8.0.
                                Case ObjectTypeKeys.ライザー
                                    Dim r As Riser = obj
                                    ac.RelatedObjects.Add(r)
                                    If r.ConnectedRiser IsNot Nothing Then
                                        Dim cr As Riser = r.ConnectedRiser
                                        ac.RelatedObjects.Add(cr)
                                        If cr.OutItems.Count > 0 Then
                                            If GetObjectType(cr.OutItems(0)) = ObjectTypeKeys.配管 Then
                                                Dim rt As Tube = cr.OutItems(0)
                                                ac.RelatedObjects.Add(rt)
                                                ac.Length += rt.Length + cr.GetBetweenRiserHeight()
                                                If rt.OutItems.Count > 0 Then
                                                    obj = rt.OutItems(0)
                                                Else
                                                    obj = Nothing
                                                End If
                                            Else
                                                obj = Nothing
                                            End If
                                        Else
                                            obj = Nothing
                                        End If
                                    Else
                                        obj = Nothing
                                    End If

                                ' An up/down adds the absolute height, so drops and rises count
                                ' alike.
                                Case ObjectTypeKeys.立上り立下がり
                                    Dim ud As UpDown = obj
                                    ac.RelatedObjects.Add(ud)
                                    If ud.OutItems.Count > 0 Then
                                        If GetObjectType(ud.OutItems(0)) = ObjectTypeKeys.配管 Then
                                            Dim rt As Tube = ud.OutItems(0)
                                            ac.RelatedObjects.Add(rt)
                                            ac.Length += rt.Length + Math.Abs(ud.UpDownHeight)
                                            If rt.OutItems.Count > 0 Then
                                                obj = rt.OutItems(0)
                                            Else
                                                obj = Nothing
                                            End If
                                        Else
                                            obj = Nothing
                                        End If
                                    Else
                                        obj = Nothing
                                    End If

                                ' A reducer adds only the following tube's length.
                                Case ObjectTypeKeys.レデューサー
                                    Dim rd As Reducer = obj
                                    ac.RelatedObjects.Add(rd)
                                    If rd.OutItems.Count > 0 AndAlso TypeOf (rd.OutItems(0)) Is Tube Then
                                        Dim rt As Tube = rd.OutItems(0)
                                        ac.RelatedObjects.Add(rt)
                                        ac.Length += rt.Length
                                        If rt.OutItems.Count > 0 Then
                                            obj = rt.OutItems(0)
                                        Else
                                            obj = Nothing
                                        End If
                                    Else
                                        obj = Nothing
                                    End If

                                ' A valve kit inside a tube run joins the connector instead of
                                ' becoming its own object.
                                Case ObjectTypeKeys.安全しゃ断弁キット
                                    Dim s As SafetyShutoffValveKit = obj
                                    ac.RelatedObjects.Add(s)
                                    If s.OutItems.Count > 0 AndAlso TypeOf (s.OutItems(0)) Is Tube Then
                                        Dim rt As Tube = s.OutItems(0)
                                        ac.RelatedObjects.Add(rt)
                                        ac.Length += rt.Length
                                        If rt.OutItems.Count > 0 Then
                                            obj = rt.OutItems(0)
                                        Else
                                            obj = Nothing
                                        End If
                                    Else
                                        obj = Nothing
                                    End If

                                ' The current item is not a fitting, so it ends the chain and
                                ' becomes the connector's downstream object.
                                Case Else
                                    Exit Do

                            End Select
                        Loop While obj IsNot Nothing

                        ' The item after the run must produce an AbstructionObject; the cast fails
                        ' on any other result.
                        If obj IsNot Nothing Then
                            ' A Nothing result (for example a listed valve type) leaves the
                            ' connector without OutObject.
                            Dim ao As AbstructionObject = DirectCast(AddDownStream(ts, obj), AbstructionObject)
                            If ao IsNot Nothing Then
                                ac.OutObject = ao
                                ao.InConnectors.Add(ac)
                            End If
                        End If
                    End If

                    Return ac

                ' Ice units produce no downstream node, so the walk stops here and returns
                ' Nothing.
                Case ObjectTypeKeys.氷蓄熱ユニット
                    'ここには入れない

                Case ObjectTypeKeys.ヘッダー
                    '「ヘッダーの下流の配管がオブジェクトになる」前提。配管のない場合は上位で Add 対象から外されている
                    Dim h As HeaderJoint = obj
                    ' Only tube outlets of the header become connectors.
                    Dim ao As AbstructionObject = AddObject(ts, h)
                    For Each oo As Object In h.OutItems
                        If GetObjectType(oo) = ObjectTypeKeys.配管 Then
                            Dim ac As AbstructionConnector = AddDownStream(ts, oo)
                            ao.OutConnectors.Add(ac)
                            ac.InObject = ao
                        End If
                    Next
                    Return ao

                ' Triples handle their tube outlets like headers.
                Case ObjectTypeKeys.トリプル
                    Dim tr As TripleBranch = obj
                    Dim ao As AbstructionObject = AddObject(ts, tr)
                    For Each oo As Object In tr.OutItems
                        If GetObjectType(oo) = ObjectTypeKeys.配管 Then
                            Dim ac As AbstructionConnector = AddDownStream(ts, oo)
                            ao.OutConnectors.Add(ac)
                            ac.InObject = ao
                        End If
                    Next
                    Return ao

                ' HRBox outlets that are tubes each become a connector.
                Case ObjectTypeKeys.HRBox
                    Dim hrBox As HRBox = obj
                    Dim ao As AbstructionObject = AddObject(ts, hrBox)
                    For Each oo As Object In hrBox.OutItems
                        If GetObjectType(oo) = ObjectTypeKeys.配管 Then
                            Dim ac As AbstructionConnector = AddDownStream(ts, oo)
                            ao.OutConnectors.Add(ac)
                            ac.InObject = ao
                        End If
                    Next
                    Return ao

                ' A valve kit reached directly, for example from a branch outlet, becomes an
                ' object with at most one tube connector.
                Case ObjectTypeKeys.安全しゃ断弁キット
                    Dim ssv As SafetyShutoffValveKit = obj
                    Dim ao As AbstructionObject = AddObject(ts, ssv)
                    If ssv.OutItems.Count > 0 AndAlso GetObjectType(ssv.OutItems(0)) = ObjectTypeKeys.配管 Then
                        Dim ac As AbstructionConnector = AddDownStream(ts, ssv.OutItems(0))
                        ao.OutConnectors.Add(ac)
                        ac.InObject = ao
                    End If
                    Return ao

                ' These valve types get no node and return Nothing, so any tube ending at them has
                ' no OutObject.
                Case ObjectTypeKeys.集合電磁弁,
                    ObjectTypeKeys.ボールバルブ,
                    ObjectTypeKeys.ガス管弁キット,
                    ObjectTypeKeys.EEEバルブ,
                    ObjectTypeKeys.電動弁

                Case ObjectTypeKeys.レデューサー
                    Beep()
            End Select

            ' Outdoor units, reducers, ice units and listed valves all end here.
            Return Nothing

        End Function


        Private Function AddDownStream_Backup(ts As TubingSystem, obj As Object) As AbstructionBase
            Select Case GetObjectType(obj)
                Case ObjectTypeKeys.室外機
                    Beep()

                Case ObjectTypeKeys.室内機
                    Return AddObject(ts, obj)

                Case ObjectTypeKeys.分岐菅
                    Dim bran As Branch = obj
                    Dim ao As AbstructionObject = AddObject(ts, bran)
                    For Each iObj In bran.OutItems
                        Dim ac As AbstructionConnector = AddDownStream(ts, iObj)
                        ao.OutConnectors.Add(ac)
                        ac.InObject = ao
                    Next
                    Return ao

                Case ObjectTypeKeys.配管
                    Dim tb As Tube = obj
                    Dim ac As AbstructionConnector = AddConnector(ts, tb)
                    If tb.OutItems.Count > 0 Then
                        obj = tb.OutItems(0)

                        Select Case GetObjectType(obj)
                            Case ObjectTypeKeys.ライザー
                                Dim rs As Riser = obj
                                ac.RelatedObjects.Add(rs)

                                If rs.ConnectedRiser IsNot Nothing Then
                                    Dim rs2 As Riser = rs.ConnectedRiser
                                    ac.RelatedObjects.Add(rs2)

                                    If rs2.OutItems.Count > 0 AndAlso GetObjectType(rs2.OutItems(0)) = ObjectTypeKeys.配管 Then
                                        Dim rcTube As Tube = rs2.OutItems(0)
                                        ac.RelatedObjects.Add(rcTube)
                                        ac.Length += rcTube.Length + rs2.GetBetweenRiserHeight()

                                        If rcTube.OutItems.Count > 0 Then
                                            obj = rcTube.OutItems(0)

                                            If GetObjectType(obj) = ObjectTypeKeys.レデューサー Then
                                                ac.RelatedObjects.Add(obj)

                                                Dim rd As Reducer = obj

                                                If rd.OutItems.Count > 0 AndAlso TypeOf (rd.OutItems(0)) Is Tube Then
                                                    Dim rdTube As Tube = rd.OutItems(0)
                                                    ac.RelatedObjects.Add(rdTube)
                                                    ac.Length += rdTube.Length

                                                    If rdTube.OutItems.Count > 0 Then
                                                        obj = rdTube.OutItems(0)
                                                    Else
                                                        obj = Nothing
                                                    End If
                                                Else
                                                    obj = Nothing
                                                End If

                                            End If
                                        Else
                                            obj = Nothing
                                        End If
                                    End If
                                End If

                            Case ObjectTypeKeys.立上り立下がり

                                Dim ud As UpDown = obj
                                ac.RelatedObjects.Add(ud)

                                If ud.OutItems.Count > 0 AndAlso GetObjectType(ud.OutItems(0)) = ObjectTypeKeys.配管 Then
                                    Dim udTube As Tube = ud.OutItems(0)
                                    ac.RelatedObjects.Add(udTube)
                                    ac.Length += udTube.Length + Math.Abs(ud.UpDownHeight)

                                    If udTube.OutItems.Count > 0 Then
                                        obj = udTube.OutItems(0)

                                        If GetObjectType(obj) = ObjectTypeKeys.レデューサー Then
                                            ac.RelatedObjects.Add(obj)

                                            Dim rd As Reducer = obj

                                            If rd.OutItems.Count > 0 AndAlso TypeOf (rd.OutItems(0)) Is Tube Then
                                                Dim rdTube As Tube = rd.OutItems(0)
                                                ac.RelatedObjects.Add(rdTube)
                                                ac.Length += rdTube.Length

                                                If rdTube.OutItems.Count > 0 Then
                                                    obj = rdTube.OutItems(0)
                                                Else
                                                    obj = Nothing
                                                End If
                                            End If
                                        End If
                                    Else
                                        obj = Nothing
                                    End If
                                End If

                            Case ObjectTypeKeys.レデューサー
                                Dim rd As Reducer = obj
                                ac.RelatedObjects.Add(rd)

                                If rd.OutItems.Count > 0 AndAlso TypeOf (rd.OutItems(0)) Is Tube Then
                                    Dim rdTube As Tube = rd.OutItems(0)
                                    ac.RelatedObjects.Add(rdTube)
                                    ac.Length += rdTube.Length

                                    If rdTube.OutItems.Count > 0 Then
                                        obj = rdTube.OutItems(0)
                                    Else
                                        obj = Nothing
                                    End If
                                End If
                        End Select


                        If obj IsNot Nothing Then
                            Dim ao As AbstructionObject = AddDownStream(ts, obj)
                            If ao IsNot Nothing Then
                                ac.OutObject = ao
                                ao.InConnectors.Add(ac)
                            End If
                        End If
                    End If

                    Return ac

                Case ObjectTypeKeys.電磁弁
                    Dim sv As SolenoidValve = obj
                    Dim ao As AbstructionObject = AddObject(ts, sv)
                    If sv.OutItems.Count > 0 AndAlso GetObjectType(sv.OutItems(0)) = ObjectTypeKeys.配管 Then
                        Dim ac As AbstructionConnector = AddDownStream(ts, sv.OutItems(0))
                        ao.OutConnectors.Add(ac)
                        ac.InObject = ao
                    End If

                    Return ao

                Case ObjectTypeKeys.氷蓄熱ユニット

                Case ObjectTypeKeys.トリプル

                Case ObjectTypeKeys.ヘッダー

                Case ObjectTypeKeys.レデューサー
                    Beep()

            End Select

            Return Nothing

        End Function

        ''' <summary>
        ''' リストに追加
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        Private Function AddObject(ts As TubingSystem, obj As Object) As AbstructionObject
            ' Creates an object node with cooling capacity for outdoor and indoor units (0 for
            ' other types, in the document's cycle) and records it under the drawing object.
            Dim ot As ObjectTypeKeys = GetObjectType(obj)
            Dim cap As Double = 0.0

            ' Capacity is always taken for cooling, whatever the operating mode.
            Select Case ot
                Case ObjectTypeKeys.室外機
                    cap = DirectCast(obj, OutdoorUnit).GetCapacity(CoolHeatKeys.冷房, ts.Document.Properties.Cycle)
                Case ObjectTypeKeys.室内機
                    cap = DirectCast(obj, IndoorUnit).GetCapacity(CoolHeatKeys.冷房, ts.Document.Properties.Cycle)
            End Select

            ' The node is built before the key test. On a duplicate the new node is returned but
            ' not stored, so _datas keeps the first.
            Dim obj2 As New AbstructionObject(ot, obj, cap)
            If Not _datas.ContainsKey(obj) Then
                _datas.Add(obj, obj2)
            Else
                Beep()
            End If

            Return obj2

        End Function

        ''' <summary>
        ''' リストに追加（配管）
        ''' </summary>
        ''' <param name="tb"></param>
        ''' <returns></returns>
        Private Function AddConnector(ts As TubingSystem, tb As Tube) As AbstructionConnector
            ' Each tube becomes a connector holding its length and base master; the compulsion
            ' flag is copied so checks can respect forced sizes.
            Dim ac As New AbstructionConnector(ObjectTypeKeys.配管, tb, tb.Length, tb.BaseMaster)
            ac.IsCompulsionSizeUp = tb.IsCompulsionSizeUp

            ' Same duplicate rule as AddObject: the first connector for a tube stays in _datas.
            If Not _datas.ContainsKey(tb) Then
                _datas.Add(tb, ac)
            Else
                Beep()
            End If

            Return ac

        End Function

        ''' <summary>
        ''' サイズアップチェック
        ''' </summary>
        ''' <param name="ts"></param>
        ''' <returns></returns>
        Private Function SizeUp(ts As TubingSystem) As Boolean
            ' Runs each size-up check from SizeUpTypes.First to Last in enum order. Each check is
            ' built with this instance so it can use the graph and helpers. A message is stored
            ' only when the check applies, reports a size-up and supplies non-empty text.
            Dim isSizeUp As Boolean = False

            ' Enum order sets the order in which checks change connectors, so later checks see
            ' earlier marks.
            For i As SizeUpTypes = SizeUpTypes.First To SizeUpTypes.Last
                Dim sui As SizeUpItemBase = Nothing
                Select Case i
                    Case SizeUpTypes.メイン配管長50m超
                        sui = New SizeUp_MainTube50m(Me, i)
                    Case SizeUpTypes.デルタL40m超
                        sui = New SizeUp_DeltaL40m(Me, i)
                    Case SizeUpTypes.相当長90m超
                        sui = New SizeUp_EquivLength90m(Me, i)
                    Case SizeUpTypes.室内機係数1_2超
                        sui = New SizeUp_IndoorUnitCoef1dot2(Me, i)
                    Case SizeUpTypes.室内外機容量比130超
                        sui = New SizeUp_CapacityRatioOver130Per(Me, i)
                    Case SizeUpTypes.電磁弁上流側配管室内機配管長30m超
                        sui = New SizeUp_SolenoidValveToIndoorUnitsOver30m(Me, i)
                    Case SizeUpTypes.室内機接続配管長30m超
                        sui = New SizeUp_IndoorUnitConnectedTubeLengthOver30m(Me, i)
                    Case SizeUpTypes.室内機接続配管長30m超_特定機種
                        sui = New SizeUp_IndoorUnitConnectedTubeLengthOver30m_200_240(Me, i)
                    Case SizeUpTypes.HRBox接続室内機容量50以上
                        sui = New SizeUp_HRBoxConnectedIndoorUnitsCapaOver50Per(Me, i)

                End Select

                ' IsTarget filters out checks that do not apply to this system.
                If sui IsNot Nothing Then
                    If sui.IsTarget(ts) Then
                        If sui.SizeUp(ts) Then
                            Dim msg As String = sui.SizeUpMessage

                            ' An empty message still counts as a size-up but adds no entry.
                            If msg.Length > 0 Then
                                _messages.Add(i, msg)
                            End If
                        End If
                    End If
                End If

                sui.Dispose()

            Next

            Return isSizeUp

        End Function

        ''' <summary>
        ''' チューブを指定した長さで分割して分割結果のチューブリストを返す
        ''' </summary>
        ''' <param name="tb">分割するチューブ</param>
        ''' <param name="stPt">分割するチューブの開始位置</param>
        ''' <param name="splitLengthList">分割する長さのリスト</param>
        Public Overridable Function SplitTubeToSpecifiedLength(ts As TubingSystem, tb As Tube, stPt As SdoPoint, splitLengthList As List(Of Double), splitPipeInfoList As List(Of SizeUpInfoPipeSet)) As List(Of Tube)

            ' Cuts a tube's polyline at the given lengths, measured from the end at stPt. It
            ' returns the new downstream tubes in order; the original tube stays as the first
            ' piece. An empty list is returned when the polyline is missing, too short, has fewer
            ' than two vertexes, or stPt is at neither end. Only the first Count - 1 lengths are
            ' used as cuts.
            Dim splitTbList As New List(Of Tube)
            Dim pline As SdoPolylineShape = tb.Shape
            Dim splitTotalLength As Double = 0.0

            ' Total of all planned piece lengths, used only for the length guard below.
            For i As Integer = 0 To splitLengthList.Count - 1
                splitTotalLength += splitLengthList(i)
            Next

            Dim tbLen As Double = 0

            ' The tube's drawn length is summed over its segments.
            For i As Integer = 1 To tb.Shape.Vertexes.Count - 1
                tbLen += SdoTools.GetPointDistance(tb.Shape.Vertexes.Item(i - 1), tb.Shape.Vertexes.Item(i))
            Next

            ' The guard compares the drawn length with the planned total divided by 1000, rounded
            ' to 2 decimals.
            If pline Is Nothing OrElse tbLen < Math.Round(splitTotalLength / 1000, 2) Then
                Return splitTbList
            End If

            ' A polyline needs at least one segment to be cut.
            If pline.Vertexes.Count < 2 Then
                Return splitTbList
            End If

            ' The cut must start from the tube's upstream end, which has to be one of its two end
            ' points.
            If Not pline.Vertexes.Item(0).Equals(stPt) AndAlso Not pline.Vertexes.Item(pline.Vertexes.Count - 1).Equals(stPt) Then
                Return splitTbList
            End If

            Dim pts As New List(Of SdoPoint)
            Dim startIndex As Integer = 0
            Dim endIndex As Integer = pline.Vertexes.Count - 1
            Dim stepNo As Integer = 1
            ' When stPt is the last vertex, the vertexes are walked in reverse so distances start
            ' at the upstream end.
            If pline.Vertexes.Item(pline.Vertexes.Count - 1).Equals(stPt) Then
                startIndex = pline.Vertexes.Count - 1
                endIndex = 0
                stepNo = -1
            End If
            For i As Integer = startIndex To endIndex Step stepNo
                pts.Add(pline.Vertexes.Item(i))
            Next

            ' splitIndex1 is the segment being measured; splitIndex2 is the first vertex of the
            ' current piece.
            Dim splitIndex1 As Integer = 0
            Dim splitIndex2 As Integer = 0

            Dim tb1 As Tube = tb
            Dim splitTb As Tube = Nothing

            ' Count - 2 leaves out the last length, because the last piece is whatever remains.
            For i As Integer = 0 To splitLengthList.Count - 2

                Dim splitLen As Double = splitLengthList(i)
                Dim totalLen As Double = 0.0
                Dim spInfo As SizeUpInfoPipeSet = splitPipeInfoList(i)

                ' Distance accumulates segment by segment from the current piece's start until the
                ' cut length is reached.
                While splitIndex1 <= pts.Count - 2
                    Dim len As Double = SdoTools.GetPointDistance(pts(splitIndex1), pts(splitIndex1 + 1))

                    ' Compared at 2 decimals, so a segment ending within rounding of the cut
                    ' counts as reaching it.
                    If Math.Round(totalLen + len, 2) >= Math.Round(splitLen, 2) Then
                        ' The new tube copies the current piece's data, then loses the compulsion
                        ' flags, main and outdoor flags and special size-up flags.
                        Dim tb2 As Tube = ts.Tubes.Add

                        tb2.Import(tb1, False)
                        ' The new piece must not inherit a forced size; only its piece info sizes
                        ' it.
                        tb2.IsCompulsionSizeUp = False
                        tb2.IsCompulsionSizeUp2 = False

                        Dim pline2 As SdoPolylineShape
                        ' 系統図 uses a right-angle polyline on the system page; plan view adds a
                        ' plain polyline on the piece's floor page.
                        Select Case ts.DrawingMode
                            Case DrawingModeKeys.系統図
                                tb2.Shape = ts.SdoPage.Shapes.AddRightAnglePolylineShape(-1)
                            Case DrawingModeKeys.平面図
                                tb2.Shape = tb1.Floor.Page.Shapes.AddPolyline(-1)
                        End Select
                        ' Copies the original shape's properties; its vertexes are replaced just
                        ' below.
                        tb2.Shape.Import(tb.Shape)
                        tb2.Floor = tb1.Floor
                        tb2.IsMainTube = False
                        tb2.IsConnectOutdoorUnit = False
                        ' Flags tied to earlier size-up results are cleared on the new piece.
                        ResetTubeSizeupSpecialFlag(tb2)
                        pline2 = tb2.Shape
                        pline2.Tag = tb2

                        ' The cut lands exactly on a vertex. The current piece ends at vertex
                        ' splitIndex1 + 1 and the new piece starts there, with no extra point.
                        If Math.Round(totalLen + len, 2, MidpointRounding.AwayFromZero) = Math.Round(splitLen, 2, MidpointRounding.AwayFromZero) Then
                            tb1.Shape.Vertexes.Clear()
                            ' Vertexes from the piece's start to the cut vertex form the upstream
                            ' piece.
                            For i1 As Integer = splitIndex2 To splitIndex1 + 1
                                tb1.Shape.Vertexes.Add(pts(i1))
                            Next
                            tb1.Shape.Refresh()

                            pline2.Vertexes.Clear()
                            ' 系統図 rounds the new piece's coordinates to whole units; plan view
                            ' keeps them exact.
                            For i1 As Integer = splitIndex1 + 1 To pts.Count - 1
                                ' Rounding matters only in 系統図.
                                If ts.DrawingMode = DrawingModeKeys.平面図 Then
                                    pline2.Vertexes.Add(pts(i1))
                                Else
                                    pline2.Vertexes.Add(New SdoPoint(Math.Round(pts(i1).X), Math.Round(pts(i1).Y)))
                                End If
                            Next
                            pline2.Refresh()
                            totalLen = 0
                            splitIndex1 = splitIndex1 + 1
                            splitIndex2 = splitIndex1
                        Else
                            ' The cut falls inside the segment. A point is placed at the remaining
                            ' distance along it. Example: a segment from (0,0) to (100,0) with 30
                            ' remaining gives (30,0).
                            Dim splitLen1 As Double = splitLen - totalLen
                            ' The offset (splitLen1, 0) is rotated by the segment's angle about
                            ' the origin, then moved to the segment start.
                            Dim lineAngle As Double = SdoTools.GetLineAngle(pts(splitIndex1), pts(splitIndex1 + 1))
                            Dim newPt As SdoPoint = New SdoPoint(splitLen1, 0.0)

                            newPt = SdoTools.GetRotationPoint(newPt, New SdoPoint(0.0, 0.0), lineAngle)
                            newPt.Offset(pts(splitIndex1))
                            ' 系統図 rounds the cut point to whole units, keeping both pieces on
                            ' integer coordinates.
                            If ts.DrawingMode = DrawingModeKeys.系統図 Then
                                newPt = New SdoPoint(Math.Round(newPt.X), Math.Round(newPt.Y))
                            End If
                            tb1.Shape.Vertexes.Clear()
                            For i1 As Integer = splitIndex2 To splitIndex1
                                tb1.Shape.Vertexes.Add(pts(i1))
                            Next
                            tb1.Shape.Vertexes.Add(newPt)
                            tb1.Shape.Refresh()

                            pline2.Vertexes.Clear()
                            pline2.Vertexes.Add(newPt)
                            For i1 As Integer = splitIndex1 + 1 To pts.Count - 1
                                pline2.Vertexes.Add(pts(i1))
                            Next
                            pline2.Refresh()

                            ' The segment start is replaced by the cut point, so the next cut
                            ' measures from it along the same segment.
                            pts(splitIndex1) = newPt

                            ' The next piece starts at the cut point; splitIndex1 is not advanced,
                            ' because part of that segment remains.
                            splitIndex2 = splitIndex1

                        End If

                        ' Measured tubes take both piece lengths from geometry; direct-input tubes
                        ' take the upstream piece length from its info.
                        If Not tb.IsDirectInput Then
                            tb1.RefreshLength()
                            tb2.RefreshLength()
                        Else
                            tb1.Length = spInfo.Length
                        End If

                        splitTbList.Add(tb2)

                        tb1 = tb2
                        splitTb = tb2
                        Exit While
                    End If

                    totalLen += len

                    splitIndex1 += 1
                End While

            Next

            ' The last piece gets its length from geometry, or from the last info entry for direct
            ' input.
            If splitTb IsNot Nothing Then
                If Not tb.IsDirectInput Then
                    splitTb.RefreshLength()
                Else
                    splitTb.Length = splitPipeInfoList(splitPipeInfoList.Count - 1).Length
                End If
            End If

            Return splitTbList

        End Function

        ''' <summary>
        ''' 連続している垂直距離を統合
        ''' </summary>
        ''' <param name="tb"></param>
        Private Sub CollectVertexes(tb As Tube)

            ' Removes interior vertexes where consecutive segments have exactly the same angle,
            ' merging straight runs. Example: (0,0), (10,0), (20,0), (20,5) loses (10,0) and
            ' becomes (0,0), (20,0), (20,5).
            Dim i As Integer = 0
            Dim lineAngle As Double = Double.MaxValue
            Dim isDeleted As Boolean = False

            While i < tb.Shape.Vertexes.Count - 1

                Dim p As SdoPoint = tb.Shape.Vertexes.Item(i)
                Dim p2 As SdoPoint = tb.Shape.Vertexes.Item(i + 1)
                Dim la As Double = SdoTools.GetLineAngle(p, p2)

                ' The first segment only sets the reference angle.
                If lineAngle <> Double.MaxValue Then
                    If la = lineAngle Then
                        ' After a removal i stays put, so the next pass measures from the same
                        ' start vertex to the new next vertex; lineAngle is still the angle of the
                        ' collinear run.
                        tb.Shape.Vertexes.Remove(i)
                        isDeleted = True
                    Else
                        i += 1
                    End If
                Else
                    i += 1
                End If

                lineAngle = la

            End While

            ' The shape is refreshed only when a vertex was removed.
            If isDeleted Then
                tb.Shape.Refresh()
            End If

        End Sub

        ''' <summary>
        ''' Caps a tube's size at the main tube's. From the base master's size-up keys (skipping
        ''' index 5), it keeps fixed tubes no larger than the main tube in gas and liquid (and
        ''' discharge for 3-way). It prefers the smallest candidate strictly larger than the base
        ''' master; otherwise it takes the smallest candidate at least as large. The chosen array
        ''' index becomes SizeUpIndex, or 0 when nothing qualifies, except for the 3-way HRBox
        ''' fallback.
        ''' </summary>
        Public Overridable Sub CheckUpSize_MoreThanMainTube(ByRef chkTube As Tube, ts As TubingSystem)

            ' For this overseas group, a tube already within the main tube's sizes is left
            ' unchanged.
            If _root.ApplicationMode = ApplicationModeKeys.海外版 Then
                If ts.OutdoorUnitDivision.GroupKey = OutdoorUnitGroupKeys.PAC_mini_4_5_6HP_LZ2_R32 Then
                    If chkTube.Master.GasPipeSize <= ts.MainTube.Master.GasPipeSize AndAlso
                       (chkTube.Master.LiquidPipeSize <= ts.MainTube.Master.LiquidPipeSize) AndAlso
                       ((chkTube.Type <> TubeTypes._3Way) OrElse (chkTube.Master.DischargePipeSize <= ts.MainTube.Master.DischargePipeSize)) Then
                        Exit Sub
                    End If
                End If
            End If

            ' Nothing is changed when either master is missing.
            If ts.MainTube IsNot Nothing AndAlso ts.MainTube.Master IsNot Nothing AndAlso chkTube.Master IsNot Nothing Then
                Dim BiggerObj As New Dictionary(Of Integer, FixedTube)
                Dim SmallerObj As New Dictionary(Of Integer, FixedTube)
                ' Index 5 of SizeUpKey is never a candidate.
                Dim hrBoxBaseDivTubeIndex As Integer = 5

                ' A key of 0 and a key not found in FixedDatas.Tubes both mean no candidate at
                ' that index.
                For arIdx As Integer = 0 To chkTube.BaseMaster.SizeUpKey.Length - 1
                    If chkTube.BaseMaster.SizeUpKey(arIdx) > 0 AndAlso (arIdx <> hrBoxBaseDivTubeIndex) Then
                        Dim newKey As Integer = chkTube.BaseMaster.SizeUpKey(arIdx)
                        If FixedDatas.Tubes.Contains(newKey) Then
                            Dim origTube As FixedTube = FixedDatas.Tubes(newKey)
                            Dim isSmaller As Boolean = False

                            ' First test: the candidate must not exceed the main tube in gas and
                            ' liquid, and for 3-way also discharge.
                            If CType(origTube.GasPipeSize, Decimal) <= CType(ts.MainTube.Master.GasPipeSize, Decimal) AndAlso CType(origTube.LiquidPipeSize, Decimal) <= CType(ts.MainTube.Master.LiquidPipeSize, Decimal) Then
                                If chkTube.Type = TubeTypes._3Way Then
                                    If CType(origTube.DischargePipeSize, Decimal) <= CType(ts.MainTube.Master.DischargePipeSize, Decimal) Then
                                        isSmaller = True
                                    End If
                                Else
                                    isSmaller = True

                                End If

                            End If

                            ' Second test: strictly larger than the base master in every compared
                            ' size goes into BiggerObj.
                            If isSmaller Then
                                Dim isBigger As Boolean = False

                                ' Both gas and liquid must be strictly larger, plus discharge for
                                ' 3-way.
                                If CType(origTube.GasPipeSize, Decimal) > CType(chkTube.BaseMaster.GasPipeSize, Decimal) AndAlso CType(origTube.LiquidPipeSize, Decimal) > CType(chkTube.BaseMaster.LiquidPipeSize, Decimal) Then
                                    If chkTube.Type = TubeTypes._3Way Then
                                        If CType(origTube.DischargePipeSize, Decimal) > CType(chkTube.BaseMaster.DischargePipeSize, Decimal) Then
                                            isBigger = True
                                        End If
                                    Else
                                        isBigger = True
                                    End If

                                End If

                                If isBigger Then
                                    ' Keyed by array index, so the chosen key becomes the
                                    ' SizeUpIndex.
                                    BiggerObj.Add(arIdx, origTube)
                                ElseIf CType(origTube.GasPipeSize, Decimal) >= CType(chkTube.BaseMaster.GasPipeSize, Decimal) AndAlso CType(origTube.LiquidPipeSize, Decimal) >= CType(chkTube.BaseMaster.LiquidPipeSize, Decimal) Then
                                    If chkTube.Type = TubeTypes._3Way Then
                                        If CType(origTube.DischargePipeSize, Decimal) >= CType(chkTube.BaseMaster.DischargePipeSize, Decimal) Then
                                            isBigger = True
                                        End If
                                    Else
                                        isBigger = True
                                    End If

                                    ' Despite its name, SmallerObj holds candidates at least equal
                                    ' to the base master in every compared size but not strictly
                                    ' larger in all.
                                    If isBigger Then
                                        SmallerObj.Add(arIdx, origTube)
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

                ' selSizeUpKey stays 0 when no candidate is chosen.
                Dim selMst As FixedTube = Nothing
                Dim selSizeUpKey As Integer = 0

                ' Candidates strictly larger than the base master always win over the merely
                ' not-smaller ones.
                If BiggerObj.Count > 0 Then
                    For Each objKvp In BiggerObj
                        ' The first candidate seeds the choice; later ones replace it when not
                        ' larger in any compared size. Ties go to the later index.
                        If selMst Is Nothing Then
                            selMst = objKvp.Value
                            selSizeUpKey = objKvp.Key
                        Else
                            ' The comparison uses "<=", so an equal-size candidate at a later
                            ' index replaces the earlier one.
                            Dim useFlg As Boolean = False

                            If CType(objKvp.Value.GasPipeSize, Decimal) <= CType(selMst.GasPipeSize, Decimal) AndAlso CType(objKvp.Value.LiquidPipeSize, Decimal) <= CType(selMst.LiquidPipeSize, Decimal) Then
                                If chkTube.Type = TubeTypes._3Way Then
                                    If CType(objKvp.Value.DischargePipeSize, Decimal) <= CType(selMst.DischargePipeSize, Decimal) Then
                                        useFlg = True
                                    End If
                                Else
                                    useFlg = True
                                End If

                            End If

                            If useFlg Then
                                selMst = objKvp.Value
                                selSizeUpKey = objKvp.Key
                            End If
                        End If

                    Next

                ElseIf SmallerObj.Count > 0 Then
                    ' Same smallest-choice rule applied to the fallback set.
                    For Each objKvp In SmallerObj
                        If selMst Is Nothing Then
                            selMst = objKvp.Value
                            selSizeUpKey = objKvp.Key
                        Else
                            Dim useFlg As Boolean = False

                            If CType(objKvp.Value.GasPipeSize, Decimal) <= CType(selMst.GasPipeSize, Decimal) AndAlso CType(objKvp.Value.LiquidPipeSize, Decimal) <= CType(selMst.LiquidPipeSize, Decimal) Then
                                If chkTube.Type = TubeTypes._3Way Then
                                    If CType(objKvp.Value.DischargePipeSize, Decimal) <= CType(selMst.DischargePipeSize, Decimal) Then
                                        useFlg = True
                                    End If
                                Else
                                    useFlg = True
                                End If
                            End If

                            If useFlg Then
                                selMst = objKvp.Value
                                selSizeUpKey = objKvp.Key
                            End If
                        End If
                    Next
                Else
                    ' With no candidate, only a 3-way tube bigger than the main tube in any size
                    ' gets an HRBox master. Its index is kept; other tubes end at 0.
                    If chkTube.Type = TubeTypes._3Way Then
                        If CType(chkTube.Master.GasPipeSize, Decimal) > CType(ts.MainTube.Master.GasPipeSize, Decimal) OrElse CType(chkTube.Master.LiquidPipeSize, Decimal) > CType(ts.MainTube.Master.LiquidPipeSize, Decimal) OrElse CType(chkTube.Master.DischargePipeSize, Decimal) > CType(ts.MainTube.Master.DischargePipeSize, Decimal) Then
                            ' The index is zeroed around SetHRBoxMaster and then restored, and the
                            ' restored value is what gets kept.
                            Dim defSzIdx = chkTube.SizeUpIndex
                            chkTube.SizeUpIndex = 0
                            chkTube.SetHRBoxMaster(chkTube.Master, ts.MainTube.Master, ts.MainTube.SizeUpIndex)
                            chkTube.SizeUpIndex = defSzIdx
                            selSizeUpKey = chkTube.SizeUpIndex
                        End If
                    End If
                End If

                ' The chosen index is written even when it is 0.
                chkTube.SizeUpIndex = selSizeUpKey

            End If

        End Sub

        ''' <summary>
        ''' Special-system rule: each tube feeding the first indoor unit whose top connected length,
        ''' scaled by MeasureCoefficient, exceeds 90 gets a full size-up. Example: 80 × 1.2 = 96
        ''' &gt; 90.
        ''' </summary>
        Private Sub Sizeup_SpecialSystem(ts As TubingSystem, showMessage As Boolean)

            Dim sizeup As Boolean = False

            ' Only the first indoor unit's inlet tubes are checked.
            For Each obj As Object In ts.IndoorUnits.ItemAt(0).InItems
                If TypeOf (obj) Is Tube Then
                    Dim tb As Tube = obj

                    ' Length comes from the connection object's own top-length walk, not from the
                    ' abstraction graph.
                    If ts.Connection.GetTopConnectedTubeLength(tb, Nothing, False, Nothing) * ts.MeasureCoefficient > 90 Then
                        tb.ChangeSizeUpIndex(True, False)
                        sizeup = True
                    End If
                End If
            Next

            ' The notice appears only when a tube was resized and the result differs from the
            ' snapshot.
            If sizeup AndAlso DataChangeCheck(ts) Then
                If showMessage Then
                    MessageBox.Show(If(_root.ApplicationMode = ApplicationModeKeys.国内, "相当長が90ｍを超えています。" & vbNewLine & "メイン配管をサイズアップします。", "The eqiv. tubing length is over 90m." & vbNewLine & "Size up the main pipe."), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Clears flags left by earlier main-50 m and delta-L size-ups, so a freshly split piece
        ''' carries none of them.
        ''' </summary>
        Public Sub ResetTubeSizeupSpecialFlag(ByRef tb As Tube)
            tb.SizeUpedByMain50 = False
            tb.SizeUpedByMain50Length = 0.0
            tb.DoubleAddReducer = False
            tb.SizeUpedByDeltaL = False
            tb.SizeUpedByDelta = False
        End Sub

        ''' <summary>
        ''' Collects connectors from startAC upward to endAC, through branches, reducers, headers,
        ''' solenoid valves and HRBoxes, always via their first in-connector. endAC is added only
        ''' with addEndAC. The walk stops early, keeping the connectors found so far, at any other
        ''' object type, a missing InObject or an object with no inlets.
        ''' </summary>
        Public Sub GetTopConnectedTubeList(startAC As AbstructionConnector, endAC As AbstructionConnector, acList As List(Of AbstructionConnector), Optional addEndAC As Boolean = False)
            ' Reaching endAC ends the recursion; endAC itself is added only on request.
            If startAC Is endAC Then
                If addEndAC Then acList.Add(startAC)
                Exit Sub
            Else
                acList.Add(startAC)
            End If

            Dim ao As AbstructionObject = startAC.InObject
            If ao Is Nothing Then
                Exit Sub
            End If

            If ao.InConnectors.Count = 0 Then
                Exit Sub
            End If

            ' Only the first in-connector is followed, so at a multi-inlet branch one upstream
            ' path is taken.
            Select Case ao.ObjectType
                Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.レデューサー, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.電磁弁, ObjectTypeKeys.HRBox
                    GetTopConnectedTubeList(ao.InConnectors(0), endAC, acList, addEndAC)
                Case Else
                    Exit Sub
            End Select
        End Sub

        ''' <summary>
        ''' Skips past solenoid valves, through each valve's first out-connector, to the first other
        ''' object downstream; each valve must have an out-connector.
        ''' </summary>
        Public Function GetConnectorOutObject(ac As AbstructionConnector) As AbstructionObject
            'ConnectorのOutObjectを取得する
            '電磁弁のOutObjectを展開する
            '上流のエラーの時は、NULL
            If ac.OutObject Is Nothing Then Return Nothing

            ' Chains of several valves are skipped by recursion.
            Select Case ac.OutObject.ObjectType
                Case ObjectTypeKeys.電磁弁
                    Return GetConnectorOutObject(ac.OutObject.OutConnectors(0))

                Case Else
                    Return ac.OutObject
            End Select

        End Function

        ''' <summary>
        ''' Adds connectors upward from startAC until one whose InObject has the given type. It
        ''' returns True when found and False when the top is reached. Other object types end the
        ''' walk through the implicit default return, which is False.
        ''' </summary>
        Public Function GetTubeListUpToSpecifiedObjectType(startAC As AbstructionConnector, objType As ObjectTypeKeys, ByRef acList As List(Of AbstructionConnector)) As Boolean
            'AcListに指定オブジェクトタイプまでの配管リストを取得する
            acList.Add(startAC)
            ' startAC is always added, even when the result is False.
            Dim ao As AbstructionObject = startAC.InObject
            If ao IsNot Nothing AndAlso ao.ObjectType = objType Then
                Return True
            ElseIf ao Is Nothing OrElse ao.InConnectors.Count = 0 Then
                Return False
            End If

            ' Passes only through branches, headers, solenoid valves and HRBoxes, via their first
            ' in-connector.
            Select Case ao.ObjectType
                Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.電磁弁, ObjectTypeKeys.HRBox
                    Return GetTubeListUpToSpecifiedObjectType(ao.InConnectors(0), objType, acList)
            End Select
        End Function

        ''' <summary>
        ''' Sums the cooling capacity of the indoor units below a connector, through branches,
        ''' headers, solenoid valves and HRBoxes. Other object types add 0. Example: a branch
        ''' feeding units of 5.6 and 3.6 returns 9.2.
        ''' </summary>
        Public Function GetBottomConnectedIndoorUnitsCapacity(startAc As AbstructionConnector) As Double
            Dim retCap As Double = 0.0
            Dim ao As AbstructionObject = startAc.OutObject
            If ao Is Nothing Then
                Return retCap
            End If
            ' Every out-connector of a passing object is summed, so all units below are counted.
            Select Case ao.ObjectType
                Case ObjectTypeKeys.室内機
                    Dim iuCap As Double = DirectCast(ao.RelatedObject, IndoorUnit).GetCapacity(CoolHeatKeys.冷房)
                    retCap += iuCap
                Case ObjectTypeKeys.分岐菅, ObjectTypeKeys.ヘッダー, ObjectTypeKeys.電磁弁, ObjectTypeKeys.HRBox
                    For Each ac In ao.OutConnectors
                        retCap += GetBottomConnectedIndoorUnitsCapacity(ac)
                    Next
            End Select
            Return retCap
        End Function

        ''' <summary>
        ''' Returns the first indoor unit, branch or header found by following each other object's
        ''' first out-connector; None when a chain ends without one. ac.OutObject must be set.
        ''' </summary>
        Public Function GetBottomConnectedObjectType(ac As AbstructionConnector) As ObjectTypeKeys
            Dim retObjType As ObjectTypeKeys = ObjectTypeKeys.None
            Select Case ac.OutObject.ObjectType
                Case ObjectTypeKeys.室内機, ObjectTypeKeys.分岐菅, ObjectTypeKeys.ヘッダー
                    retObjType = ac.OutObject.ObjectType
                Case Else
                    If ac.OutObject.OutConnectors.Count > 0 Then
                        retObjType = GetBottomConnectedObjectType(ac.OutObject.OutConnectors(0))
                    Else
                        retObjType = ObjectTypeKeys.None
                    End If
            End Select

            Return retObjType
        End Function

        ''' <summary>
        ''' Lists indoor-unit nodes below a node by walking every out-connector of the passing
        ''' object types. Branch outlets leading to an ice thermal storage unit are skipped, and
        ''' HRBoxes are passed only when the root supports them.
        ''' </summary>
        Public Function GetBottomConnectedIndoorUnits(startObj As AbstructionBase, ts As TubingSystem) As List(Of AbstructionObject)
            Dim ret As New List(Of AbstructionObject)
            Select Case startObj.ObjectType
                Case ObjectTypeKeys.室外機
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.OutConnectors.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(ao.OutConnectors(0), ts))
                    End If

                Case ObjectTypeKeys.配管
                    Dim ac As AbstructionConnector = DirectCast(startObj, AbstructionConnector)
                    If ac.OutObject IsNot Nothing Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(ac.OutObject, ts))
                    End If

                ' At a branch, an outlet whose tube is connected to an ice storage unit is left
                ' out with everything below it.
                Case ObjectTypeKeys.分岐菅
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    For Each ac In ao.OutConnectors
                        Dim chkFlg As Boolean = False
                        ' The connector's related object must be a Tube for this cast.
                        If DirectCast(ac.RelatedObject, Tube).IsConnectIceThermalStorageUnit Then
                            chkFlg = True
                        End If
                        If Not chkFlg Then
                            ret.AddRange(GetBottomConnectedIndoorUnits(ac, ts))
                        End If
                    Next

                Case ObjectTypeKeys.ヘッダー
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    For Each ac As AbstructionConnector In ao.OutConnectors
                        ret.AddRange(GetBottomConnectedIndoorUnits(ac, ts))
                    Next

                Case ObjectTypeKeys.電磁弁
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.OutConnectors.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(ao.OutConnectors(0), ts))
                    End If

                Case ObjectTypeKeys.安全しゃ断弁キット
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.OutConnectors.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(ao.OutConnectors(0), ts))
                    End If

                Case ObjectTypeKeys.レデューサー
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.OutConnectors.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(ao.OutConnectors(0), ts))
                    End If

                Case ObjectTypeKeys.集合電磁弁
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    For Each ac As AbstructionConnector In ao.OutConnectors
                        ret.AddRange(GetBottomConnectedIndoorUnits(ac, ts))
                    Next


                    Dim v3w As Tube = DirectCast(ao.RelatedObject, CompoundSolenoidValve).Out3WayTube
                    If v3w Is Nothing Then
                    End If

                ' Without HRBox support the walk stops at the HRBox, so units below it are not
                ' listed.
                Case ObjectTypeKeys.HRBox
                    'HRBoxの直下にHRBoxがある場合あり
                    If Not ts.Root.HRBoxSupported Then
                        Exit Select
                    End If
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    For Each ac As AbstructionConnector In ao.OutConnectors
                        ret.AddRange(GetBottomConnectedIndoorUnits(ac, ts))
                    Next
                    Dim v3w As Tube = DirectCast(ao.RelatedObject, HRBox).Out3WayTube
                    If v3w Is Nothing Then
                    End If

                Case ObjectTypeKeys.氷蓄熱ユニット
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.OutConnectors.Count > 0 Then
                        ret.AddRange(GetBottomConnectedIndoorUnits(ao.OutConnectors(0), ts))
                    End If

                ' An indoor unit ends its branch of the walk and is added once.
                Case ObjectTypeKeys.室内機
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    ret.Add(ao)

                Case ObjectTypeKeys.トリプル
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    For Each ac As AbstructionConnector In ao.OutConnectors
                        ret.AddRange(GetBottomConnectedIndoorUnits(ac, ts))
                    Next
            End Select
            Return ret
        End Function

        ''' <summary>
        ''' Lists connectors from startObj up to endObj, excluding endObj, always through the first
        ''' in-connector. Ice units and the listed valves end the walk. When endObj is never met,
        ''' the list runs to the top of the graph.
        ''' </summary>
        Public Function GetTopConnectedTubes(startObj As AbstructionBase, endObj As AbstructionBase, ts As TubingSystem) As List(Of AbstructionConnector)

            Dim result As New List(Of AbstructionConnector)

            ' Reaching endObj contributes nothing, which keeps it out of the result.
            If startObj Is endObj Then
                Return result
            End If

            ' Only connectors are added; objects are passed through.
            Select Case startObj.ObjectType

                Case ObjectTypeKeys.配管
                    Dim ac As AbstructionConnector = DirectCast(startObj, AbstructionConnector)
                    result.Add(ac)
                    result.AddRange(GetTopConnectedTubes(ac.InObject, endObj, ts))

                Case ObjectTypeKeys.分岐菅
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                    End If

                Case ObjectTypeKeys.ヘッダー
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                    End If

                Case ObjectTypeKeys.電磁弁, ObjectTypeKeys.安全しゃ断弁キット
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                    End If

                Case ObjectTypeKeys.レデューサー
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                    End If

                Case ObjectTypeKeys.集合電磁弁
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                    End If

                ' Without HRBox support the walk stops at an HRBox.
                Case ObjectTypeKeys.HRBox
                    If ts.Root.HRBoxSupported Then
                        Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                        If ao.InConnectors.Count > 0 Then
                            result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                        End If
                    End If

                Case ObjectTypeKeys.室内機
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                    End If

                Case ObjectTypeKeys.トリプル
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        result.AddRange(GetTopConnectedTubes(ao.InConnectors(0), endObj, ts))
                    End If

                Case ObjectTypeKeys.氷蓄熱ユニット, ObjectTypeKeys.ボールバルブ, ObjectTypeKeys.ガス管弁キット, ObjectTypeKeys.EEEバルブ, ObjectTypeKeys.電動弁

            End Select

            Return result

        End Function

        ''' <summary>
        ''' Sums connector lengths from startObj upward to endObj. At a branch with several inlets
        ''' only the longest path counts. checkedList records visited objects by type and key, so no
        ''' object is counted twice. Each level rounds to 2 decimals away from zero, so 10.004 +
        ''' 5.002 gives 15.01.
        ''' </summary>
        Public Function GetTopConnectedTubeLength(startObj As AbstructionBase, endObj As AbstructionBase, ts As TubingSystem, Optional checkedList As Dictionary(Of PpgGlobalModule.ObjectTypeKeys, List(Of Integer)) = Nothing) As Double
            Dim cLength As Double = 0.0
            If startObj Is endObj Then
                Return cLength
            End If
            ' One list is shared by the whole recursion below; callers may pass their own to carry
            ' visits across calls.
            If checkedList Is Nothing Then
                checkedList = New Dictionary(Of PpgGlobalModule.ObjectTypeKeys, List(Of Integer))
            End If

            Select Case startObj.ObjectType

                Case ObjectTypeKeys.配管
                    Dim ac As AbstructionConnector = DirectCast(startObj, AbstructionConnector)
                    Dim tbl As Double = ac.Length

                    cLength += tbl

                    If ts.Root.HRBoxSupported Then
                        If ac.InObject.ObjectType = ObjectTypeKeys.HRBox Then
                            Dim hrBoxObj As AbstructionObject = ac.InObject
                        End If
                    End If

                    ' Tubes are recorded by key; a tube already counted adds only its own
                    ' connector length, not the path above it.
                    If Not checkedList.ContainsKey(startObj.ObjectType) Then
                        checkedList.Add(startObj.ObjectType, New List(Of Integer))
                    End If
                    If Not checkedList(startObj.ObjectType).Contains(DirectCast(ac.RelatedObject, Tube).Key) Then
                        checkedList(startObj.ObjectType).Add(DirectCast(ac.RelatedObject, Tube).Key)
                        cLength += GetTopConnectedTubeLength(ac.InObject, endObj, ts, checkedList)
                    End If

                Case ObjectTypeKeys.分岐菅
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    ' With several inlets the longest upstream path is kept, not their sum.
                    ' Example: paths of 12.5 and 9.0 add 12.5.
                    If ao.InConnectors.Count > 1 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, Branch).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, Branch).Key)
                            Dim cl As Double = 0.0
                            ' The shared visited list means a later inlet path stops at objects an
                            ' earlier path already counted.
                            For i As Integer = 0 To ao.InConnectors.Count - 1
                                Dim thisLen As Double = GetTopConnectedTubeLength(ao.InConnectors(i), endObj, ts, checkedList)
                                If thisLen > cl Then
                                    cl = thisLen
                                End If
                            Next
                            cLength += cl
                        End If
                    ElseIf ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, Branch).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, Branch).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.ヘッダー
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, HeaderJoint).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, HeaderJoint).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.電磁弁
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, SolenoidValve).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, SolenoidValve).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.安全しゃ断弁キット
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, SafetyShutoffValveKit).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, SafetyShutoffValveKit).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.レデューサー
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, Reducer).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, Reducer).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.集合電磁弁
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, CompoundSolenoidValve).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, CompoundSolenoidValve).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                ' The HRBox case starts a fresh visited list for the walk above it.
                Case ObjectTypeKeys.HRBox
                    If ts.Root.HRBoxSupported Then
                        Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                        If ao.InConnectors.Count > 0 Then
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts)
                        End If
                    End If

                Case ObjectTypeKeys.氷蓄熱ユニット
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, IceThermalStorageUnit).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, IceThermalStorageUnit).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.室内機
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, IndoorUnit).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, IndoorUnit).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.トリプル
                    Dim ao As AbstructionObject = DirectCast(startObj, AbstructionObject)
                    If ao.InConnectors.Count > 0 Then
                        If Not checkedList.ContainsKey(startObj.ObjectType) Then
                            checkedList.Add(startObj.ObjectType, New List(Of Integer))
                        End If
                        If Not checkedList(startObj.ObjectType).Contains(DirectCast(ao.RelatedObject, TripleBranch).Key) Then
                            checkedList(startObj.ObjectType).Add(DirectCast(ao.RelatedObject, TripleBranch).Key)
                            cLength += GetTopConnectedTubeLength(ao.InConnectors(0), endObj, ts, checkedList)
                        End If
                    End If

                Case ObjectTypeKeys.室外機, ObjectTypeKeys.ボールバルブ, ObjectTypeKeys.ガス管弁キット, ObjectTypeKeys.EEEバルブ, ObjectTypeKeys.電動弁
            End Select

            ' Rounding at every level means the result is the sum of rounded sub-results, not a
            ' single rounding of the raw total.
            Return Math.Round(cLength, 2, MidpointRounding.AwayFromZero)

        End Function

    End Class

End Namespace
