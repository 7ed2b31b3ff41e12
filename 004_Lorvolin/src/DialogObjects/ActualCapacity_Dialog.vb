Option Strict On

Imports C1.Win.C1FlexGrid
Imports Lorvolin.DocumentObjects
Imports Lorvolin.Miscellaneous.VaporCompressionRefrigerationCycleTools
Imports Talvato.CalculationObjects
Namespace DialogObjects
    <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Friend Class actualCapacity_Dialog
        Inherits System.Windows.Forms.Form

#Region " Fields "

        ''' <summary>
        ''' Assigned only in the constructor, from the root object passed in.
        ''' </summary>
        Protected _root As Root = Nothing
        ''' <summary>
        ''' Holds whichever document was active when the dialog was built; the constructor itself
        ''' reads the document again through _root.ActiveDocument.
        ''' </summary>
        Protected _document As Document = Nothing
        ''' <summary>
        ''' Assigning Nothing to a Size structure gives its default value, a width and height of 0.
        ''' </summary>
        Private _saveSize As System.Drawing.Size = Nothing

        ''' <summary>
        ''' These three start at -1 rather than 0, while the WR fields below start at the Integer
        ''' default of 0.
        ''' </summary>
        Private _systemIndex As Integer = -1
        Private _outdoorIndex As Integer = -1
        Private _indoorIndex As Integer = -1
        Private _systemWR As Integer
        Private _outdoorWR As Integer
        Private _indoorWR As Integer
        Private _headerInitialized As Boolean = False

        Private _item As CellRange
        Private _item2 As CellRange

        Private _systemCount As Integer = 0
        Private _index As Integer = 0
        Private _count As Integer = 0

#End Region ' Fields

#Region " Methods "

#Region " Constructor "

        ''' <summary>
        ''' 実能力計算結果確認のコンストラクタです。
        ''' </summary>
        ''' <param name="root">ルート オブジェクト</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal root As Root)

            ' The wait cursor is set on the main window before any setup and is not restored
            ' anywhere in this constructor.
            root.MainWindow.Cursor = System.Windows.Forms.Cursors.WaitCursor
            _root = root
            _document = root.ActiveDocument
            ' Load and FormClosed are wired here but fire only once the form is shown and closed.
            AddHandler Load, AddressOf Me.this_Load
            AddHandler FormClosed, AddressOf Me.this_FormClosed

            InitializeComponent()
            ' Runs after InitializeComponent, so the designer-created controls already exist when
            ' the form setup code runs.
            InitializeForm()

            ' This runs after InitializeComponent and InitializeForm, so every control already
            ' exists when it is called.
            root.TextManager.InitializeWindow(Me)

            Dim sysCount As Integer = _root.ActiveDocument.TubingSystems.Count
            ' With a count of -1, SetAtypeHeader gets Nothing and the loop below is then empty,
            ' because 0 To -2 has no steps.
            If sysCount = -1 Then
                SetAtypeHeader(Nothing)

            End If

            ' With a count of zero the loop body never runs.
            For index As Integer = 0 To sysCount - 1

                ' ItemAt is reached only for zero-based positions 0 through sysCount - 1; a count
                ' of 3 visits 0, 1 and 2.
                Dim item As TubingSystem = _root.ActiveDocument.TubingSystems.ItemAt(index)

                ' Only systems with an outdoor unit division are listed, so the combo box can hold
                ' fewer items than sysCount. If none qualify, it stays empty.
                If item.OutdoorUnitDivision IsNot Nothing Then
                    Me.systemComboBox.Items.Add(item)
                End If

            Next

            ' The document's active system is preselected when it is listed; otherwise the first
            ' listed system is. With an empty list, nothing is selected.
            If (Me.systemComboBox.Items.Contains(_root.ActiveDocument.ActiveSystem)) Then
                ' The selection is made inside the constructor, before the Load handler runs, so
                ' any change handler on the combo box fires before the form is first shown.
                Me.systemComboBox.SelectedItem = _root.ActiveDocument.ActiveSystem
            ElseIf (Me.systemComboBox.Items.Count > 0) Then
                Me.systemComboBox.SelectedIndex = 0
            End If


            ' The help topic is registered last, after the form and its controls are fully set up.
            root.SetHelpTopic(Me, HelpPageKeys.実能力計算結果確認)

        End Sub

#End Region ' Constructor

#End Region ' Method

#Region "Windows フォーム デザイナで生成されたコード "

        ''' <summary>
        ''' Releases the components container only when disposing is True; the Finally block makes
        ''' sure the base Form cleanup still runs if that call throws.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Protected Overrides Sub Dispose(ByVal disposing As Boolean) 'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
            Try
                If disposing Then
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            Finally
                MyBase.Dispose(disposing)
            End Try
        End Sub

        'Windows フォーム デザイナで必要です。
        Private components As System.ComponentModel.IContainer

        'メモ: 以下のプロシージャは、Windows フォーム デザイナで必要です。
        'Windows フォーム デザイナを使用して変更できます。  
        'コード エディタを使って変更しないでください。
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(actualCapacity_Dialog))
            Me.actualCapacityOfIndoorUnitC1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
            Me.systemInformationC1FlexGrid = New C1.Win.C1FlexGrid.C1FlexGrid()
            Me.systemTitleLabel = New System.Windows.Forms.Label()
            Me.systemComboBox = New System.Windows.Forms.ComboBox()
            Me.closeButton = New System.Windows.Forms.Button()
            CType(Me.actualCapacityOfIndoorUnitC1FlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.systemInformationC1FlexGrid, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'actualCapacityOfIndoorUnitC1FlexGrid
            '
            Me.actualCapacityOfIndoorUnitC1FlexGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
            Me.actualCapacityOfIndoorUnitC1FlexGrid.AllowEditing = False
            Me.actualCapacityOfIndoorUnitC1FlexGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            Me.actualCapacityOfIndoorUnitC1FlexGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.actualCapacityOfIndoorUnitC1FlexGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
            Me.actualCapacityOfIndoorUnitC1FlexGrid.ColumnInfo = resources.GetString("actualCapacityOfIndoorUnitC1FlexGrid.ColumnInfo")
            Me.actualCapacityOfIndoorUnitC1FlexGrid.Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
            Me.actualCapacityOfIndoorUnitC1FlexGrid.Location = New System.Drawing.Point(6, 128)
            Me.actualCapacityOfIndoorUnitC1FlexGrid.Name = "actualCapacityOfIndoorUnitC1FlexGrid"
            Me.actualCapacityOfIndoorUnitC1FlexGrid.Rows.Count = 6
            Me.actualCapacityOfIndoorUnitC1FlexGrid.Rows.DefaultSize = 18
            Me.actualCapacityOfIndoorUnitC1FlexGrid.Size = New System.Drawing.Size(1083, 148)
            Me.actualCapacityOfIndoorUnitC1FlexGrid.StyleInfo = resources.GetString("actualCapacityOfIndoorUnitC1FlexGrid.StyleInfo")
            Me.actualCapacityOfIndoorUnitC1FlexGrid.TabIndex = 0
            '
            'systemInformationC1FlexGrid
            '
            Me.systemInformationC1FlexGrid.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
            Me.systemInformationC1FlexGrid.AllowEditing = False
            Me.systemInformationC1FlexGrid.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
            Me.systemInformationC1FlexGrid.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
            Me.systemInformationC1FlexGrid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.systemInformationC1FlexGrid.AutoClipboard = True
            Me.systemInformationC1FlexGrid.BorderStyle = C1.Win.C1FlexGrid.Util.BaseControls.BorderStyleEnum.Fixed3D
            Me.systemInformationC1FlexGrid.ColumnInfo = resources.GetString("systemInformationC1FlexGrid.ColumnInfo")
            Me.systemInformationC1FlexGrid.Font = New System.Drawing.Font("MS UI Gothic", 9.0!)
            Me.systemInformationC1FlexGrid.Location = New System.Drawing.Point(6, 33)
            Me.systemInformationC1FlexGrid.Name = "systemInformationC1FlexGrid"
            Me.systemInformationC1FlexGrid.Rows.Count = 6
            Me.systemInformationC1FlexGrid.Rows.DefaultSize = 18
            Me.systemInformationC1FlexGrid.ScrollBars = System.Windows.Forms.ScrollBars.None
            Me.systemInformationC1FlexGrid.Size = New System.Drawing.Size(1083, 89)
            Me.systemInformationC1FlexGrid.StyleInfo = resources.GetString("systemInformationC1FlexGrid.StyleInfo")
            Me.systemInformationC1FlexGrid.TabIndex = 1
            '
            'systemTitleLabel
            '
            Me.systemTitleLabel.AutoSize = True
            Me.systemTitleLabel.Location = New System.Drawing.Point(4, 9)
            Me.systemTitleLabel.Name = "systemTitleLabel"
            Me.systemTitleLabel.Size = New System.Drawing.Size(45, 12)
            Me.systemTitleLabel.TabIndex = 3
            Me.systemTitleLabel.Tag = "70310"
            Me.systemTitleLabel.Text = "System:"
            '
            'systemComboBox
            '
            Me.systemComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.systemComboBox.FormattingEnabled = True
            Me.systemComboBox.Location = New System.Drawing.Point(55, 6)
            Me.systemComboBox.MaxDropDownItems = 20
            Me.systemComboBox.Name = "systemComboBox"
            Me.systemComboBox.Size = New System.Drawing.Size(188, 20)
            Me.systemComboBox.TabIndex = 4
            '
            'closeButton
            '
            Me.closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.closeButton.Location = New System.Drawing.Point(1019, 284)
            Me.closeButton.Name = "closeButton"
            Me.closeButton.Size = New System.Drawing.Size(70, 22)
            Me.closeButton.TabIndex = 7
            Me.closeButton.Tag = "70302"
            Me.closeButton.Text = "&Close"
            Me.closeButton.UseVisualStyleBackColor = True
            '
            'actualCapacity_Dialog
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.AutoScroll = True
            Me.ClientSize = New System.Drawing.Size(1096, 312)
            Me.Controls.Add(Me.actualCapacityOfIndoorUnitC1FlexGrid)
            Me.Controls.Add(Me.systemInformationC1FlexGrid)
            Me.Controls.Add(Me.closeButton)
            Me.Controls.Add(Me.systemComboBox)
            Me.Controls.Add(Me.systemTitleLabel)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.MinimizeBox = False
            Me.Name = "actualCapacity_Dialog"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Tag = "50699"
            Me.Text = "Calculation Result of Actual Capacity"
            CType(Me.actualCapacityOfIndoorUnitC1FlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.systemInformationC1FlexGrid, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        ''' <summary>
        ''' These controls are created in InitializeComponent, so the constructor may use them only
        ''' after that call.
        ''' </summary>
        Friend WithEvents actualCapacityOfIndoorUnitC1FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
        Friend WithEvents systemInformationC1FlexGrid As C1.Win.C1FlexGrid.C1FlexGrid
        Friend WithEvents systemTitleLabel As System.Windows.Forms.Label
        Friend WithEvents systemComboBox As System.Windows.Forms.ComboBox
        Friend WithEvents closeButton As System.Windows.Forms.Button
#End Region

    End Class

End Namespace
