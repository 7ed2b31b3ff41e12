' Runs a multi-page dialog in which each page implements IWizardPage, is built on its first visit
' and is cached by WizardPageKeys. While a page is current, its ContentPanel is docked into the
' container panel. Back and Next step CurrentPageKey by one, and the property setter drives
' CurrentPageChanged, which swaps the page and refreshes the button states. Pages receive this
' dialog in their constructors and share the state it exposes: the document, a TubingSystem built
' at construction, floor and outdoor unit settings, and the indoor unit rows. Finishing on the
' last page closes with OK, while a confirmed cancel closes with No.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects

Namespace DialogObjects
Public Class WizardMainDialog
    ' -------------------------------------------------------------------
    '   Members
    ' -------------------------------------------------------------------

    Private WithEvents _activePage As IWizardPage = Nothing
    ''' <summary>
    ''' This is the panel of the current page, docked into _containerPanel. CurrentPageChanged
    ''' detaches it before another page is shown.
    ''' </summary>
    Private _activeContent As Panel = Nothing
    Private _currentPageKey As WizardPageKeys = WizardPageKeys.None
    ''' <summary>
    ''' Caches the pages already built, so returning to a page reuses the same instance and whatever
    ''' it holds.
    ''' </summary>
    Private _pageList As New Dictionary(Of WizardPageKeys, IWizardPage)
    Private _document As Document = Nothing
    Private _ts As TubingSystem = Nothing
    Private _root As Root = Nothing

    ' -------------------------------------------------------------------
    '   Constructor
    ' -------------------------------------------------------------------

    Public Sub New(ByVal root As Root, Optional ByVal doc As Document = Nothing)
        ' _root must be set before InitializeForm, which reads its config and main window.
        ' _document must be set before the TubingSystem below is built from it.
        _root = root
        If doc IsNot Nothing Then
            _document = doc
        Else
            ' Without an explicit document, the dialog works on the root's active document.
            _document = _root.ActiveDocument
        End If

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitializeForm()
        AddHandler Me.Load, AddressOf this_Load
        AddHandler Me.FormClosed, AddressOf this_FormClosed
        _ts = New TubingSystem(_document.TubingSystems, 0, DrawingModeKeys.系統図, "")
        ' The field initializer has already created _roomNameList, so key 0 can be added here as
        ' an empty name ahead of any real room.
        _roomNameList.Add(0, "")

    End Sub

    ' -------------------------------------------------------------------
    '   Properties
    ' -------------------------------------------------------------------

    ''' <summary>
    ''' アクティブページ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ActivePage() As IWizardPage
        Get
            Return _activePage
        End Get
    End Property

    ''' <summary>
    ''' 現在のページキー
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CurrentPageKey() As WizardPageKeys
        Get
            Return _currentPageKey
        End Get
        Set(ByVal value As WizardPageKeys)
            ' Only an actual change rebuilds the view, and assigning the current key again does
            ' nothing. The key starts at None, so the Load handler's first assignment always takes
            ' effect.
            If value <> _currentPageKey Then
                _currentPageKey = value
                CurrentPageChanged()
            End If
        End Set
    End Property

    Public ReadOnly Property TubingSystem() As TubingSystem
        Get
            Return _ts
        End Get
    End Property

    Public ReadOnly Property Document() As Document
        Get
            Return _document
        End Get
    End Property

    Public ReadOnly Property Root() As Root
        Get
            Return _root
        End Get
    End Property

#Region "Properties"

#Region "Floor Seclet"

    Private _floorMode As FloorModeType

    Public Property FloorMode() As FloorModeType
        Get
            Return _floorMode
        End Get
        Set(ByVal value As FloorModeType)
            _floorMode = value
        End Set
    End Property

    Private _floorList As SortedList

    Public Property FloorList() As SortedList
        Get
            Return _floorList
        End Get
        Set(ByVal value As SortedList)
            _floorList = value
        End Set
    End Property

#End Region

#Region "Outdoor Unit selct"
    Private _outdoorUnitDivision As FixedOutdoorUnitDivision
    Public Property OutdoorUnitDivision() As FixedOutdoorUnitDivision
        Get
            Return _outdoorUnitDivision
        End Get
        Set(ByVal Value As FixedOutdoorUnitDivision)
            _outdoorUnitDivision = Value
        End Set
    End Property

    Private _outdoorUnitInstallationLevelIndex As Integer
    Public Property OutdoorUnitInstallationLevelIndex() As Integer
        Get
            Return _outdoorUnitInstallationLevelIndex
        End Get
        Set(ByVal value As Integer)
            _outdoorUnitInstallationLevelIndex = value
        End Set
    End Property
#End Region

#Region "Indoor Unit"
    Private _indoorUnitDivisionList As SortedList
    Public Property IndoorUnitDivisionList() As SortedList
        Get
            Return _indoorUnitDivisionList
        End Get
        Set(ByVal value As SortedList)
            _indoorUnitDivisionList = value
        End Set
    End Property

    ''' <summary>
    ''' Const members are implicitly Shared, so these are read through the class name without an
    ''' instance.
    ''' </summary>
    Public Const CoolingDB As Double = 27 '冷房ドライバルブ
    Public Const HeatingDB As Double = 20 '暖房ドライバルブ
    Public Const WB As Double = 19 'ウェットバルブ
    Public Const RatedCapacity As Double = 2.2 '定格能力
    Public Const SensibleCapacity As Double = 2.2 '顕熱能力
    Public Const HeatingCapacity As Double = 2.5 '暖房能力

    Private _indoorUnitDatas As New List(Of EquipmentSelectionIndoorUnit)

    Public Property IndoorUnitDatas() As List(Of EquipmentSelectionIndoorUnit)
        Get
            Return _indoorUnitDatas
        End Get
        Set(ByVal Value As List(Of EquipmentSelectionIndoorUnit))
            _indoorUnitDatas = Value
        End Set
    End Property


    Private _indoorUnitByFloorList As New Dictionary(Of Integer, List(Of Integer))
    Public Property IndoorUnitByFloorList() As Dictionary(Of Integer, List(Of Integer))
        Get
            Return _indoorUnitByFloorList
        End Get
        Set(ByVal Value As Dictionary(Of Integer, List(Of Integer)))
            _indoorUnitByFloorList = Value
        End Set
    End Property

    Private _roomNameList As New SortedList
    Public Property RoomNameList() As SortedList
        Get
            Return _roomNameList
        End Get
        Set(ByVal value As SortedList)
            _roomNameList = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the model choices for one indoor unit division. Key 0 is an empty string. Each
    ''' FixedIndoorUnit that passes the filters then gets the next integer key, in the order
    ''' FixedDatas.IndoorUnits yields them. With three matches, the result has keys 0 to 3 and a
    ''' Count of 4.
    ''' </summary>
    Public Function GetIndoorUnitModel(ByVal iud As FixedIndoorUnitDivision) As SortedList
        Dim modelList As New SortedList
        Dim cnt As Integer = 0
        modelList.Add(cnt, "")
        cnt += 1
        For Each o As FixedIndoorUnit In FixedDatas.IndoorUnits
            ' A FrequencyKey of 0 matches any cycle; otherwise it must equal the document's Cycle.
            If o.FrequencyKey = 0 Or o.FrequencyKey = Me.Document.Properties.Cycle Then
                If o.DivisionKey = iud.Key And o.HideFlg = False Then
                    ' A unit whose exclusion dictionary contains the current outdoor division's
                    ' key is dropped. OutdoorUnitDivision must therefore be set before calling
                    ' whenever any unit has such a dictionary.
                    If o.UnSelectableOutdoorUnitDivisions Is Nothing OrElse (Not o.UnSelectableOutdoorUnitDivisions.ContainsKey(Me.OutdoorUnitDivision.Key)) Then
                        modelList.Add(cnt, o)
                        cnt += 1
                    End If
                End If
            End If
        Next
        Return modelList
    End Function


#End Region


#End Region


    ' -------------------------------------------------------------------
    '   Event Handlers
    ' -------------------------------------------------------------------

    Private Sub WizardMainDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' フロアモード指定ページに移行
        CurrentPageKey = WizardPageKeys.フロアモード

        ' [<戻る][次へ>][完了]ボタンの状態を更新する
        RefreshNavigateButtonState()
    End Sub

    ''' <summary>
    ''' Detaches the old content panel, takes the page for _currentPageKey from _pageList or
    ''' constructs it on first visit, docks its ContentPanel into _containerPanel and recomputes the
    ''' buttons. Only the four keys in the Select produce a page. Assigning the WithEvents
    ''' _activePage also moves the RefreshNavigationButtonEnabled handler to the new page.
    ''' </summary>
    Public Sub CurrentPageChanged()
        ' 現在のコンテントを取り外す
        If _activeContent IsNot Nothing Then
            ' Clearing Parent removes the panel from the container so that only one page shows,
            ' and the cached panel stays unattached until it is reused.
            _activeContent.Parent = Nothing
            _activeContent.Dock = DockStyle.None
        End If
        ' 新しい入力ページとコンテントをコンテナパネルに埋め込む
        If Not _pageList.ContainsKey(_currentPageKey) Then
            ' 新しいページのコンストラクタを実行する
            Dim newPage As IWizardPage = Nothing
            Select Case _currentPageKey
                Case WizardPageKeys.フロアモード
                    newPage = New WizardFloorModePage(Me)
                Case WizardPageKeys.室外機選択
                    newPage = New WizardSelectOutdoorUnitPage(Me)
                Case WizardPageKeys.室内機一覧
                    newPage = New WizardIndoorUnitsPage(Me)
                Case WizardPageKeys.室外機一覧
                    newPage = New WizardOutdoorUnitListPage(Me)
            End Select
            If newPage IsNot Nothing Then
                _pageList.Add(_currentPageKey, newPage)
                _activePage = newPage
            End If
        Else
            ' ディクショナリからインスタンスを取得する
            _activePage = _pageList.Item(_currentPageKey)
        End If
        If _activePage IsNot Nothing Then
            _activeContent = _activePage.ContentPanel
            _activeContent.Parent = _containerPanel
            _activeContent.Dock = DockStyle.Fill
        End If

        ' [<戻る][次へ>][完了]ボタンの状態を更新する
        RefreshNavigateButtonState()
    End Sub

    Private Sub _backButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _backButton.Click
        If _activePage IsNot Nothing Then
            ' [戻る]ボタンのタグに対応するページに移行する
            _activePage.BackPage()
            ' BackPage runs on the page being left. Keys are stepped as integers, so page order is
            ' the numeric order of WizardPageKeys, and the first key after None has no
            ' predecessor. Decrementing through the property raises CurrentPageChanged.
            If _currentPageKey > WizardPageKeys.None + 1 Then
                CurrentPageKey -= 1
            End If
        End If
    End Sub

    Private Sub _nextButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _nextButton.Click
        ' AndAlso means LeavePage runs only when CanLeave is True. A False from LeavePage keeps
        ' the dialog on the current page.
        If _activePage IsNot Nothing AndAlso _activePage.CanLeave AndAlso _activePage.LeavePage Then
            ' [次へ]ボタンのタグに対応するページに移行する
            If _currentPageKey < WizardPageKeys.室外機一覧 Then
                CurrentPageKey += 1
                ' The setter has already replaced _activePage, so InitializePage runs on the page
                ' just entered each time Next reaches it, cached or not. Back never calls it.
                _activePage.InitializePage()
            End If
        End If
    End Sub

    Private Sub _cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _cancelButton.Click
        Const CaptionString As String = "Would you like to cancel?"

        If MessageBox.Show(CaptionString, Application.ProductName, _
          MessageBoxButtons.YesNo, _
          MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = _
          Windows.Forms.DialogResult.Yes Then
            ' A confirmed cancel reports DialogResult.No to the caller. No is the default button,
            ' so pressing Enter keeps the dialog open.
            DialogResult = Windows.Forms.DialogResult.No
            Me.Close()
        End If
    End Sub

    Private Sub _finishButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _finishButton.Click
        ' Finish is accepted only on the last page, and only if that page's LeavePage returns
        ' True.
        If _currentPageKey = WizardPageKeys.室外機一覧 AndAlso _activePage.LeavePage Then
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Back is enabled after the first page even when the page cannot be left. Next needs CanLeave
    ''' and a following page, Finish follows CanFinish alone, and Cancel stays enabled. With no
    ''' active page, every button except Cancel is disabled.
    ''' </summary>
    Private Sub RefreshNavigateButtonState()
        If _activePage IsNot Nothing Then
            If Not _activePage.CanLeave Then
                _backButton.Enabled = (_currentPageKey > WizardPageKeys.None + 1)
                _nextButton.Enabled = False
                _cancelButton.Enabled = True
            Else
                _backButton.Enabled = (_currentPageKey > WizardPageKeys.None + 1)
                _nextButton.Enabled = (_currentPageKey < WizardPageKeys.室外機一覧)
                _cancelButton.Enabled = True
            End If
            If Not _activePage.CanFinish Then
                _finishButton.Enabled = False
            Else
                _finishButton.Enabled = True
            End If
        Else
            _backButton.Enabled = False
            _nextButton.Enabled = False
            _finishButton.Enabled = False
            _cancelButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs when the current page raises RefreshNavigationButtonEnabled, recomputing the buttons
    ''' from its CanLeave and CanFinish.
    ''' </summary>
    Private Sub ActivePageRefreshEnabled() Handles _activePage.RefreshNavigationButtonEnabled
        RefreshNavigateButtonState()
    End Sub


#Region "Form Member"

    ''' <summary>
    ''' At run time with a sizable border, restores the saved size and centers the dialog over the
    ''' main window using integer division. For example, a main window at X 100 and 1000 wide with a
    ''' 600-wide dialog gives X = 100 + (1000 - 600) \ 2 = 300. SetFormPosInScreen is then applied
    ''' to that position.
    ''' </summary>
    Public Sub InitializeForm()
        If Not MyBase.DesignMode Then
            If FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
                Me.Size = _root.AppConfig.GetFormSize(Me)
                Location = New System.Drawing.Point(_root.MainWindow.Location.X + (_root.MainWindow.Width - Size.Width) \ 2, _root.MainWindow.Location.Y + (_root.MainWindow.Height - Size.Height) \ 2)
                _root.AppConfig.SetFormPosInScreen(Me)
            End If
        End If
    End Sub

    Private Sub this_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not MyBase.DesignMode Then
            ' Resets the main window's cursor once the dialog has loaded.
            _root.MainWindow.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub this_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' This uses the same border condition as InitializeForm, so bounds are saved only for
        ' forms whose size was restored there.
        If FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable OrElse FormBorderStyle = Windows.Forms.FormBorderStyle.SizableToolWindow Then
            _root.AppConfig.SetFormBounds(Me)
        End If
    End Sub

#End Region


    Public Event CanLeave(ByVal cancel As Boolean)
End Class
End Namespace
