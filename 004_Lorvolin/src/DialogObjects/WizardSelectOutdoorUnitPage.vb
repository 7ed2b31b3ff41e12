' A wizard page where the user picks a multi outdoor unit division from a tree grouped into PAC
' and GHP and, in multiple-floor mode, the floor for the outdoor unit. The parameterised
' constructor loads images, then builds the tree. A node click writes the chosen division straight
' into the parent dialog and raises RefreshNavigationButtonEnabled. InitializePage refills the
' floor list. On leaving, the indoor unit divisions that fit the chosen outdoor division are
' stored in the parent, and indoor units already chosen are cleared only after the user confirms.
Option Strict On
Option Explicit On

Imports Lorvolin.DocumentObjects

Namespace DialogObjects
Public Class WizardSelectOutdoorUnitPage
    Implements IWizardPage

    ''' <summary>
    ''' 親画面
    ''' </summary>
    Private WithEvents _parentForm As WizardMainDialog = Nothing

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="parentForm">親画面</param>
    Public Sub New(ByVal parentForm As WizardMainDialog)
        ' The parent must be set first, because both calls below read its Root, and the tree build
        ' also resets its OutdoorUnitDivision.
        Me._parentForm = parentForm
        InitializeComponent()
        ' Images are loaded before the tree is built so that the ImageKey values given to nodes
        ' refer to entries already in the list.
        LoadUnitImageList()
        SetOutdoorUnitDivisionTreeView()
    End Sub

    Public Sub BackPage() Implements IWizardPage.BackPage
    End Sub
    ''' <summary>
    ''' 初期化処理
    ''' </summary>
    Public Sub InitializePage() Implements IWizardPage.InitializePage
        ' The floor combo is rebuilt on every initialisation; in Simple floor mode it is only
        ' disabled.
        SetFloorList()
    End Sub

    ''' <summary>
    ''' 子パネル
    ''' </summary>
    Public ReadOnly Property ContentPanel() As System.Windows.Forms.Panel Implements IWizardPage.ContentPanel
        Get
            Return Me._contentPanel
        End Get
    End Property

    ''' <summary>
    ''' 画面を閉じて良いですか
    ''' </summary>
    Public Function CanLeave() As Boolean Implements IWizardPage.CanLeave
        ' Leaving needs an outdoor division, and in Multiple floor mode also a selected floor; if
        ' either is missing the result is False.
        Dim ret As Boolean = True
        If Me._parentForm.OutdoorUnitDivision Is Nothing Then
            ret = False
        End If
        If Me._parentForm.FloorMode = FloorModeType.Multiple AndAlso Me.OutdoorUnitListComboBox.SelectedIndex = -1 Then
            ret = False
        End If
        Return ret
    End Function

    ''' <summary>
    ''' 終了できますか
    ''' </summary>
    Public Function CanFinish() As Boolean Implements IWizardPage.CanFinish
        ' Finishing is never offered from this page.
        Return False
    End Function

    ''' <summary>
    ''' 画面を閉じます
    ''' </summary>
    Public Function LeavePage() As Boolean Implements IWizardPage.LeavePage

        ' typeList holds the indoor divisions for the current outdoor division. The first existing
        ' indoor unit whose chosen type is not in it triggers a single question. Yes empties the
        ' parent's indoor unit list and stops checking. No returns False, so the page stays and
        ' the parent is left unchanged.
        Dim typeList As SortedList = GetIndoorUnitTypeList()
        For Each ieu As EquipmentSelectionIndoorUnit In Me._parentForm.IndoorUnitDatas
            ' Each unit's chosen type is looked up by its own typeindex within its own TypeList.
            Dim iu As Lorvolin.FixedDataObjects.FixedIndoorUnitDivision = CType(ieu.TypeList.Item(ieu.typeindex), Lorvolin.FixedDataObjects.FixedIndoorUnitDivision)
            If Not typeList.ContainsValue(iu) Then
                If MessageBox.Show(_parentForm.Root.TextManager.GetText(TextResourceKeys.画面_系統図作成ウィザード, TextResourceKeys.項目_メッセージ_機器選定_クリア確認), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    Me._parentForm.IndoorUnitDatas = New List(Of EquipmentSelectionIndoorUnit)
                    Exit For
                Else
                    Return False
                End If
            End If
        Next
        ' This is stored even when nothing conflicted, so the parent always holds the list for the
        ' current outdoor division.
        Me._parentForm.IndoorUnitDivisionList = typeList

        If Me._parentForm.FloorMode = FloorModeType.Multiple Then
            ' The floor index is recorded only in Multiple mode; in Simple mode the parent's
            ' earlier value is left untouched.
            Me._parentForm.OutdoorUnitInstallationLevelIndex = Me.OutdoorUnitListComboBox.SelectedIndex
        End If
        Return True
    End Function
    ''' <summary>
    ''' 画像読込み処理
    ''' </summary>
    Private Sub LoadUnitImageList()
        Dim images As ImageList.ImageCollection = Me.unitImageList.Images
        Dim key As String

        ' Every image from the application image manager is copied in, skipping keys the list
        ' already holds.
        For Each key In Me._parentForm.Root.ImageManager.Images.Keys
            If images.ContainsKey(key) = False Then
                images.Add(key, Me._parentForm.Root.ImageManager.GetImage(key))
            End If
        Next

        ' These two icons are added under the keys that the PAC and GHP group nodes use.
        images.Add("toolbox_outdoorunit_pac", Lorvolin.Properties.Resources.toolbox_outdoorunit_pac)
        images.Add("toolbox_outdoorunit_ghp", Lorvolin.Properties.Resources.toolbox_outdoorunit_ghp)

        images = Nothing
        Me.OutdoorUnitDivisionTreeView.ImageList = Me.unitImageList
    End Sub
    ''' <summary>
    ''' 室外機機種ツリー設定処理
    ''' </summary>
    Private Sub SetOutdoorUnitDivisionTreeView()
        ' The selection is cleared along with the tree, so the parent never holds a division that
        ' has no selected node.
        Me._parentForm.OutdoorUnitDivision = Nothing

        Me.SuspendLayout()
        Me.OutdoorUnitDivisionTreeView.BeginUpdate()
        Me.OutdoorUnitDivisionTreeView.Nodes.Clear()
        ' Pass 1 collects PAC divisions and pass 2 GHP divisions, so a PAC group, when present,
        ' comes first. A group node is created only if its pass found at least one division.
        For i As Integer = 1 To 2

            Dim groupNode As TreeNode = Nothing
            Dim unitDivisions As New List(Of Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision)
            For Each unitDivision As Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision In Lorvolin.FixedDataObjects.FixedDatas.OutdoorUnitDivisions
                ' Password-managed divisions are hidden unless the document is in manager mode,
                ' and only multi divisions are listed.
                If unitDivision.PasswordManegement AndAlso _parentForm.Root.ActiveDocument.Properties.ManagerMode = False Then
                    Continue For
                End If
                If Not unitDivision.IsMulti Then
                    Continue For
                End If
                If (CInt(unitDivision.Type) <> If(i = 1, EnergyTypes.PAC, EnergyTypes.GHP)) Then
                    Continue For
                End If
                ' A folder name equal to one of the four listed region keys, with underscores
                ' turned into spaces for the two General area keys, is kept only when it equals
                ' the document's region key after the same replacement. Any other folder name, or
                ' an empty one, is kept. Example: region General_area_50Hz becomes "General area
                ' 50Hz", so a division in that folder is listed and one in "Oceania" is not.
                If 0 < unitDivision.FolderName.Length Then
                    If unitDivision.FolderName = Lorvolin.DocumentObjects.RegionKeys.Europe.ToString() OrElse _
                       unitDivision.FolderName = Lorvolin.DocumentObjects.RegionKeys.General_area_50Hz.ToString().Replace("_", " ") OrElse _
                       unitDivision.FolderName = Lorvolin.DocumentObjects.RegionKeys.Oceania.ToString() OrElse _
                       unitDivision.FolderName = Lorvolin.DocumentObjects.RegionKeys.General_area_60Hz.ToString().Replace("_", " ") Then

                        If Me._parentForm.Root.ActiveDocument.Properties.RegionKey.ToString().Replace("_", " ") = unitDivision.FolderName Then
                            unitDivisions.Add(unitDivision)
                        End If
                    Else
                        unitDivisions.Add(unitDivision)
                    End If
                Else
                    unitDivisions.Add(unitDivision)
                End If
            Next
            If 0 < unitDivisions.Count Then
                If i = 1 Then
                    groupNode = Me.OutdoorUnitDivisionTreeView.Nodes.Add("PAC")
                    groupNode.ImageKey = "toolbox_outdoorunit_pac"
                Else
                    groupNode = Me.OutdoorUnitDivisionTreeView.Nodes.Add("GHP")
                    groupNode.ImageKey = "toolbox_outdoorunit_ghp"
                End If
                ' Using the same key for the selected image keeps the icon from changing when the
                ' node is selected.
                groupNode.SelectedImageKey = groupNode.ImageKey
                groupNode.Expand()

                For Each unitDivision As Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision In unitDivisions
                    Dim imgNode As TreeNode = groupNode.Nodes.Add(unitDivision.Text)
                    ' The Tag carries the division object, which NodeMouseClick reads back.
                    imgNode.Tag = unitDivision
                    imgNode.ImageKey = unitDivision.ImageKey
                    imgNode.SelectedImageKey = imgNode.ImageKey
                Next
            End If
        Next
        Me.OutdoorUnitDivisionTreeView.EndUpdate()
        Me.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Floor選択
    ''' </summary>
    Private Sub SetFloorList()
        ' In Simple mode the combo is disabled and its items are left as they were.
        If Me._parentForm.FloorMode = FloorModeType.Simple Then
            Me.OutdoorUnitListComboBox.Enabled = False
            Exit Sub
        End If
        Me.OutdoorUnitListComboBox.Enabled = True

        If Not (Me._parentForm.Document Is Nothing) Then

            If Not (Me._parentForm.Document.Floors Is Nothing) Then

                ' Items are added in the order of the document's floors, so the selected index is
                ' the floor's position in Floors; the first floor is preselected.
                Me.OutdoorUnitListComboBox.Items.Clear()
                Dim floor As Floor
                For Each floor In Me._parentForm.Document.Floors
                    Me.OutdoorUnitListComboBox.Items.Add(floor.FloorName)
                Next
                Me.OutdoorUnitListComboBox.SelectedIndex = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' 機種分類ノードマウスプレス時発生
    ''' </summary>
    Private Sub OutdoorUnitDivisionTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles OutdoorUnitDivisionTreeView.NodeMouseClick
        ' Only level-1 nodes, the divisions under PAC or GHP, set a division. Clicking a group
        ' node clears it. A level-1 node without a division Tag leaves the current value
        ' unchanged.
        If (e.Node.Level = 1) Then
            If (TypeOf e.Node.Tag Is Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision) Then
                Me._parentForm.OutdoorUnitDivision = CType(e.Node.Tag, Lorvolin.FixedDataObjects.FixedOutdoorUnitDivision)
            End If
        Else
            Me._parentForm.OutdoorUnitDivision = Nothing
        End If
        ' This is raised after every click, so the dialog's navigation buttons can follow the new
        ' selection.
        RaiseEvent RefreshNavigationButtonEnabled()
    End Sub

    ''' <summary>
    ''' 室内機種図を返す
    ''' </summary>
    Public Function GetIndoorUnitTypeList() As SortedList
        ' Keys are consecutive integers from 0, so the SortedList keeps insertion order: PAC
        ' matches first, then GHP, each in fixed-data order. Example: two PAC matches and one GHP
        ' match get keys 0 and 1 (PAC) and 2 (GHP).
        Dim ret As New SortedList()
        Dim i As Integer = 0
        For unitType As Integer = 1 To 2
            For Each iud As Lorvolin.FixedDataObjects.FixedIndoorUnitDivision In Lorvolin.FixedDataObjects.FixedDatas.IndoorUnitDivisons
                If CInt(iud.Type) = If(unitType = 1, EnergyTypes.PAC, EnergyTypes.GHP) Then
                    ' An indoor division matches when its OutdoorUnitDivisions contains the key of
                    ' the outdoor division selected in the parent.
                    If (iud.OutdoorUnitDivisions.ContainsKey(Me._parentForm.OutdoorUnitDivision.Key)) Then
                        ret.Add(i, iud)
                        i += 1
                    End If
                End If
            Next
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Raised by the node click handler after the parent's outdoor division is updated.
    ''' </summary>
    Public Event RefreshNavigationButtonEnabled() Implements IWizardPage.RefreshNavigationButtonEnabled
End Class
End Namespace
