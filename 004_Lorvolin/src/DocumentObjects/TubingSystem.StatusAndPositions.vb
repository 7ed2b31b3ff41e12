' Part of the tubing system class that works out derived state and keeps plan drawings in step
' with edits. Its properties find the outgoing main tube and the first floor, count the document's
' controllers tied to this system, set the operation mode, and report whether password management
' locks editing. SetDefaultValues loads design values from the fixed default table.
' RefreshBackGroundImage copies each floor's page from the document floor with the same number.
' The two position methods snap the tube ends that touched a moved riser or up/down to its new
' pin.
Option Strict Off
Option Explicit On


Imports Lorvolin.DocumentObjects
Imports Lorvolin.BaseObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.Utilitys
Imports Belnedex.DrawingObjects

Namespace DocumentObjects
Partial Public Class TubingSystem
    Inherits DocumentDataCountKeyObjectItemBase(Of TubingSystems, TubingSystem)

    ''' <summary>
    ''' With exactly one main tube that tube is returned. Otherwise the first main tube that passes
    ''' the in-item and out-item tests is returned. With no main tubes, or none passing, the result
    ''' is Nothing.
    ''' </summary>
    Public ReadOnly Property OutMainTube As Tube
        Get
            Dim tb As Tube = Nothing
            If Me.MainTubes.Count = 1 Then
                tb = Me.MainTubes(0)

            Else
                For Each main As Tube In Me.MainTubes
                    If main IsNot Nothing AndAlso main.InItems.Count > 0 Then
                        ' A candidate must start at a riser or up/down and must also have at least
                        ' one out-item before its first out-item is checked.
                        If TypeOf main.InItems(0) Is Riser OrElse TypeOf main.InItems(0) Is UpDown Then
                            If main.OutItems.Count > 0 Then
                                If TypeOf main.OutItems(0) IsNot Riser OrElse TypeOf main.InItems(0) Is UpDown Then
                                    tb = main
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            Return tb
        End Get
    End Property

    ''' <summary>
    ''' The loop assigns the first value of FloorList to fl and leaves at once, so fl is that value.
    ''' An empty FloorList leaves fl as Nothing.
    ''' </summary>
    Public Function GetFirstFloor() As Floor
        Dim fl As Floor = Nothing
        For Each fl In Me.FloorList.Values
            Exit For
        Next
        Return fl
    End Function

    ''' <summary>
    ''' Counts intelligent, multi and system controllers in the owning document whose TubingSystem
    ''' is this exact instance, compared by reference. For example, two intelligent controllers and
    ''' one system controller pointing here give 3.
    ''' </summary>
    Public ReadOnly Property ControlDeviceCount As Integer
        Get
            Dim result As Integer = 0

            For Each con As IntelligentController In _ownerCollection.Document.IntelligentControllers
                If con.TubingSystem Is Me Then
                    result += 1
                End If
            Next
            For Each con As MultiController In _ownerCollection.Document.MultiControllers
                If con.TubingSystem Is Me Then
                    result += 1
                End If
            Next
            For Each con As SystemController In _ownerCollection.Document.SystemControllers
                If con.TubingSystem Is Me Then
                    result += 1
                End If
            Next

            Return result
        End Get
    End Property

    Public ReadOnly Property OperationMode As OperationModeKeys
        Get
            If _root.RenewalSupported Then
                If Me.OutdoorUnits.Count > 0 Then
                    ' The getter also refreshes the cached _operationMode. Renewal maps to リニューアル (新設備),
                    ' otherwise 通常 (入れ替え), and None when there are no outdoor units.
                    _operationMode = If(Me.OutdoorUnitDivision.Renewal, OperationModeKeys.リニューアル, OperationModeKeys.通常)
                Else
                    _operationMode = OperationModeKeys.None
                End If
            Else
                ' Without renewal support the mode is 通常 whatever outdoor units exist.
                _operationMode = OperationModeKeys.通常
            End If

            Return _operationMode
        End Get
    End Property

    ''' <summary>
    ''' These counters are stored as given, with no range check or side effect.
    ''' </summary>
    Public Property TubingSizeErrorCount As Integer
        Get
            Return Me._tubingSizeErrorCount
        End Get
        Set(value As Integer)
            Me._tubingSizeErrorCount = value
        End Set
    End Property

    Public Property TubingSizeCheckCount As Integer
        Get
            Return Me._tubingSizeCheckCount
        End Get
        Set(value As Integer)
            Me._tubingSizeCheckCount = value
        End Set
    End Property

    Public Property SolenoidValvesErrorCount As Integer
        Get
            Return Me._solenoidValvesErrorCount
        End Get
        Set(value As Integer)
            Me._solenoidValvesErrorCount = value
        End Set
    End Property

    Public Property Eq1600TubingSizeErrorCount1 As Integer
        Get
            Return Me._eq1600TubingSizeErrorCount1
        End Get
        Set(value As Integer)
            Me._eq1600TubingSizeErrorCount1 = value
        End Set
    End Property

    Public Property Eq1600TubingSizeErrorCount2 As Integer
        Get
            Return Me._eq1600TubingSizeErrorCount2
        End Get
        Set(value As Integer)
            Me._eq1600TubingSizeErrorCount2 = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the field's dictionary itself, so callers that change it change this system's ranks.
    ''' </summary>
    Public ReadOnly Property Ranks As Dictionary(Of IndoorUnitCategoryKeys, Integer)
        Get
            Return Me._ranks
        End Get
    End Property

    ''' <summary>
    ''' True only when an outdoor unit division exists, it has password management on, and the
    ''' document is not in manager mode. A missing division therefore never locks editing.
    ''' </summary>
    Public ReadOnly Property IsReadOnly As Boolean
        Get
            Dim result As Boolean = False
            If Me.OutdoorUnitDivision IsNot Nothing Then
                If Me.OutdoorUnitDivision.PasswordManegement Then
                    result = Not _ownerCollection.Document.Properties.ManagerMode
                End If
            End If

            Return result
        End Get
    End Property

    Private Sub SetDefaultValues()
        Me._temperature = New Temperature
        With Me._temperature
            .DB.Summer = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.外気夏季_DB))
            .DB.Winter = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.外気冬季_DB))
            .WB.Summer = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.外気夏季_WB))
            .WB.Winter = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.外気冬季_WB))
            .RH.Summer = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.外気夏季_RH))
            .RH.Winter = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.外気冬季_RH))
        End With

        Me._waterTemp = New TemperaturePair(ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.入口水温_夏季)), ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.入口水温_冬季)))

        Me._antiFreezeSolution = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.不凍液濃度))

        Me._elevation = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.最大高低差))

        Me._measureCoefficient = ConvertValue.ToDouble(FixedDatas.DefaultValues(DefaultValueKeys.相当長計算のための係数))

    End Sub

    ''' <summary>
    ''' Runs only in 平面図 mode. Each key in FloorList must also exist in Document.Floors, since that
    ''' floor is looked up by number.
    ''' </summary>
    Public Sub RefreshBackGroundImage()
        If Me.DrawingMode = DrawingModeKeys.平面図 Then

            For Each ent As KeyValuePair(Of Integer, Floor) In Me.FloorList
                Dim no As Integer = ent.Key
                Dim fl As Floor = ent.Value
                Dim oFl As Floor = Me.OwnerCollection.Document.Floors(no)

                ' The page is imported first, so the screen-device update and the Draw that follow
                ' act on the copied content.
                fl.Page.Import(oFl.Page)

                If fl.Page.IsDeviceUpdated Then
                    fl.Page.UpdateScreenDevice()
                End If

                fl.Page.Draw()

                fl.FloorName = oFl.FloorName
                fl.FloorHeight = oFl.FloorHeight
                fl.IsGLFloor = oFl.IsGLFloor
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each moved riser, picks a base riser, gathers the risers linked to it on other floors,
    ''' moves those onto the moved riser's pin and repoints the tube end that met each one.
    ''' ri.ConnectedRiser is dereferenced, so each moved riser needs one.
    ''' </summary>
    Public Sub RefreshRiserPosition(fl As Floor, movedRisers As List(Of Riser), baseOffset As SdoPoint, Optional ByVal baseTubeMoved As Boolean = False)
        For Each ri As Riser In movedRisers
            Dim baseRi As Riser = ri
            Dim baseFl As Floor = fl
            ' A 中間階 riser always defers to its connected riser. Otherwise the riser with the
            ' smaller key of the pair is the base.
            If ri.State = RiserStateKeys.中間階 Then
                baseRi = ri.ConnectedRiser
                baseFl = baseRi.Floor
            Else
                If ri.Key > ri.ConnectedRiser.Key Then
                    baseRi = ri.ConnectedRiser
                    baseFl = baseRi.Floor
                End If
            End If
            Dim movedGroups As New List(Of Riser)
            movedGroups.Add(baseRi)
            ' Collects every riser that is not the base, sits on a floor other than the base's
            ' floor, and is connected to the base in either direction.
            For Each gr As Riser In _risers
                If gr IsNot baseRi AndAlso gr.Floor IsNot baseFl Then
                    If gr Is baseRi.ConnectedRiser OrElse gr.ConnectedRiser Is baseRi Then
                        movedGroups.Add(gr)
                    End If
                End If
            Next
            For Each gr As Riser In movedGroups
                Dim positionOffset As New SdoPoint
                If gr Is ri Then
                    positionOffset = baseOffset
                Else
                    ' This is computed before gr moves, so shifting gr by it lands gr on ri's pin.
                    ' Example: ri at (10,5) and gr at (7,5) give (3,0), and gr moves to (10,5).
                    positionOffset = New SdoPoint(ri.Shape.Pin.X - gr.Shape.Pin.X, ri.Shape.Pin.Y - gr.Shape.Pin.Y)
                End If

                gr.SizeTextResetFlg = True
                ' basePt is where tubes touched the riser before the move. For ri that is its
                ' current pin minus baseOffset. For other risers it is their pin, read here before
                ' MoveOffset.
                Dim basePt As New SdoPoint
                If gr Is ri Then
                    basePt = New SdoPoint(ri.Shape.Pin.X - positionOffset.X, ri.Shape.Pin.Y - positionOffset.Y)
                Else
                    basePt = New SdoPoint(gr.Shape.Pin.X, gr.Shape.Pin.Y)
                End If

                If gr IsNot ri Then
                    gr.Shape.MoveOffset(positionOffset)
                    gr.Shape.Refresh()
                End If

                ' When baseTubeMoved is True, tube ends are not touched for ri itself, but the
                ' other risers in its group are still handled.
                If gr IsNot ri OrElse (baseTubeMoved = False) Then
                    For Each td As Tube In _tubes
                        If td.Floor Is gr.Floor Then
                            Dim pIndex As Integer = -1
                            ' Only a tube's first and last vertexes are compared, so a riser
                            ' position can match only at a tube end.
                            If EqualPoint(td.Shape.Vertexes(0), basePt) Then
                                pIndex = 0
                            ElseIf EqualPoint(td.Shape.Vertexes(td.Shape.Vertexes.Count - 1), basePt) Then
                                pIndex = td.Shape.Vertexes.Count - 1
                            End If

                            If pIndex >= 0 Then
                                td.Shape.Vertexes(pIndex) = gr.Shape.Pin
                                td.Shape.Refresh()
                                td.SizeTextResetFlg = True
                                _root.MainWindow.SdoWrapper.RefreshTubeConnectedUpDown(td)
                                td.RefreshLength()

                                ' Only the first matching tube on the floor is repointed for each
                                ' riser.
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Unlike risers, each up/down is handled alone with no group. Its old position is its pin
    ''' minus baseOffset, and the connected up/down refresh call is not made.
    ''' </summary>
    Public Sub RefreshUpDownPosition(fl As Floor, movedUpDowns As List(Of UpDown), baseOffset As SdoPoint, Optional ByVal baseTubeMoved As Boolean = False)

        For Each ud As UpDown In movedUpDowns
            Dim positionOffset As New SdoPoint

            If ud Is ud Then
                positionOffset = baseOffset
            Else
                positionOffset = New SdoPoint(ud.Shape.Pin.X - ud.Shape.Pin.X, ud.Shape.Pin.Y - ud.Shape.Pin.Y)
            End If

            Dim basePt As New SdoPoint
            If ud Is ud Then
                ' Example: a pin now at (12,8) with baseOffset (2,0) gives an old position of
                ' (10,8). Tube ends at (10,8) are then moved to (12,8).
                basePt = New SdoPoint(ud.Shape.Pin.X - positionOffset.X, ud.Shape.Pin.Y - positionOffset.Y)
            Else
                basePt = New SdoPoint(ud.Shape.Pin.X, ud.Shape.Pin.Y)
            End If

            ' With baseTubeMoved True, the tubes of this up/down are left as they are.
            If ud IsNot ud OrElse (baseTubeMoved = False) Then
                For Each td As Tube In _tubes
                    If td.Floor Is ud.Floor Then
                        Dim pIndex As Integer = -1
                        If EqualPoint(td.Shape.Vertexes(0), basePt) Then
                            pIndex = 0
                        ElseIf EqualPoint(td.Shape.Vertexes(td.Shape.Vertexes.Count - 1), basePt) Then
                            pIndex = td.Shape.Vertexes.Count - 1
                        End If

                        If pIndex >= 0 Then
                            td.Shape.Vertexes(pIndex) = ud.Shape.Pin
                            td.Shape.Refresh()
                            td.SizeTextResetFlg = True
                            td.RefreshLength()
                            ' No Exit For: both tubes that meet at the up/down (tube, up/down, tube) follow it.
                        End If
                    End If
                Next
            End If
        Next

    End Sub

End Class
End Namespace
