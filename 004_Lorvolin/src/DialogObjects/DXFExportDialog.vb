' Drives the dialog that exports the active document's drawings to DXF files in one of three
' modes: schematic diagrams per tubing system and input mode, floor drawings per tubing system and
' floor, or centralized controller diagrams per root controller. The checked radio button picks
' the mode, and the mode decides how the tree view is filled, which nodes enable the export
' button, which files get an overwrite check, and which export routine runs. Each export routine
' builds a hidden page of shapes and swaps image shapes for vector shapes loaded from XML or unit
' DXF data. It then writes the page through a DXF stream seeded from a template file, one file per
' checked node.
Imports Lorvolin.DocumentObjects
Imports Lorvolin.PrintObjects

Imports Belnedex.DrawingObjects
Imports Lorvolin.Utilitys

Namespace DialogObjects
Partial Friend Class DXFExportDialog

#Region "Variables"

  ''' <summary>
  ''' Application root; it supplies configuration, text resources, the main window and the active
  ''' document for every step of the dialog.
  ''' </summary>
  Protected _root As Root = Nothing
  ''' <summary>
  ''' Document captured at construction and replaced by InitializeOfDialog; the export routines read
  ''' _root.ActiveDocument directly instead.
  ''' </summary>
  Protected _document As Document = Nothing
  ''' <summary>
  ''' Form size recorded in InitializeForm before any stored size is applied; this_Load uses it as
  ''' the minimum size so the user cannot shrink the dialog below its designed size.
  ''' </summary>
  Private _saveSize As Size

#End Region

#Region "Constructor"

  ''' <summary>
  ''' The wait cursor set on the main window here stays until this_Load puts back the default, so it
  ''' covers form setup and tree filling.
  ''' </summary>
  Public Sub New(ByVal root As Root)

    ' この呼び出しは Windows フォーム デザイナで必要です。
    InitializeComponent()

    ' InitializeComponent() 呼び出しの後で初期化を追加します。
    root.MainWindow.Cursor = Cursors.WaitCursor
    ' Stores root and its active document before any handler or helper below reads them.
    _root = root
    _document = root.ActiveDocument

    ' These handlers are attached by hand in addition to the Handles clauses further down, so
    ' closing the form runs both FormClosed handlers.
    AddHandler Me.Load, AddressOf Me.this_Load
    AddHandler Me.FormClosed, AddressOf Me.this_FormClosed

    ' InitializeForm runs while StartPosition still has its designer value, so its resize branch
    ' applies only if the designer already chose Manual.
    Me.InitializeForm()
    _root.TextManager.InitializeWindow(Me)
    ' Manual placement is required for the stored Location below to take effect instead of a
    ' default position.
    Me.StartPosition = FormStartPosition.Manual
    Me.Size = _root.AppConfig.GetFormSize(Me)
    Me.Location = _root.AppConfig.GetFormLocation(Me)
    ' Called after Size and Location are restored so that a saved position can be pulled back onto
    ' a visible screen.
    _root.AppConfig.SetFormPosInScreen(Me)

    ' Places the spinner 6 pixels to the right of its label, so a translated label of any width
    ' does not overlap it.
    Me.scaleUpDown.Left = Me.scaleLabel.Left + Me.scaleLabel.Width + 6

    ' Selecting schematic mode raises CheckedChanged when the value actually changes, and that
    ' handler fills the tree; SetExportButtonEnabled then runs again regardless.
    SchematicModeRadioButton.Checked = True
    SetExportButtonEnabled()

    ' The last used export folder is preloaded; the folder browser and the export paths both start
    ' from this text box.
    exportFolderTextBox.Text = _root.AppConfig.DXFExportFolderPath

    'ヘルプファイル用のトピックIDを設定します
    root.SetHelpTopic(Me, HelpPageKeys.エクスポート_DXF)

  End Sub

#End Region

#Region "Event Hundlers"

  ''' <summary>
  ''' One handler serves all three mode radio buttons. Switching modes raises it for the button
  ''' losing its check and for the one gaining it, and each time the tree is rebuilt from whichever
  ''' button is checked at that moment. Select Case on the constant True runs the first Case whose
  ''' expression is True, i.e. the first checked button in listed order. If none is checked, nothing
  ''' is reloaded but the button state is still refreshed.
  ''' </summary>
  Private Sub SchematicModeRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SchematicModeRadioButton.CheckedChanged, CentralyzedControlModeRadioButton.CheckedChanged, DrawingCaptureModeRadioButton.CheckedChanged

    Const schematic As Boolean = True
    Select Case schematic
      Case Me.SchematicModeRadioButton.Checked
        ReadExportItems_Schematic()
      Case Me.DrawingCaptureModeRadioButton.Checked
        ReadExportItems_Drawing()
      Case Me.CentralyzedControlModeRadioButton.Checked
        ReadExportItems_Centralyzed()
    End Select
    SetExportButtonEnabled()

  End Sub

  Private Sub closeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closeButton.Click

    Me.Close()

  End Sub

  ''' <summary>
  ''' Existing-file confirmation comes first, so a declined overwrite stops the export before any
  ''' file is written. The success message is shown only for the domestic and overseas application
  ''' modes; any other mode returns silently even after a successful export.
  ''' </summary>
  Private Sub exportButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exportButton.Click

    If CheckExitsFile() Then
      If PerformDXFExport() Then
        Dim msg As String
        Select Case _root.ApplicationMode
          Case Root.ApplicationModeKeys.国内
            msg = "DXFエクスポートが正常に終了しました。"
          Case Root.ApplicationModeKeys.海外版
            msg = "Export DXF File Successfully."
          Case Else
            Exit Sub
        End Select
        MessageBox.Show(msg, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
      End If
    End If

  End Sub


  ''' <summary>
  ''' Saves the form bounds unconditionally on close; this_FormClosed also saves them, but only for
  ''' sizable border styles.
  ''' </summary>
  Private Sub DXFExportDialog_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

    _root.AppConfig.SetFormBounds(Me)

  End Sub

  Private Sub DXFExportDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

  End Sub

  ''' <summary>
  ''' The browser opens at the current text box path, and the text box changes only when the user
  ''' confirms with OK. The description stays at its default for application modes other than the
  ''' two handled here.
  ''' </summary>
  Private Sub exportLocationRefButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exportLocationRefButton.Click

    Dim dlg As New FolderBrowserDialog
    dlg.SelectedPath = exportFolderTextBox.Text
    Select Case _root.ApplicationMode
      Case Root.ApplicationModeKeys.国内
        dlg.Description = "フォルダを選択してください。"
      Case Root.ApplicationModeKeys.海外版
        dlg.Description = "Please select a folder."
    End Select
    If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
      exportFolderTextBox.Text = dlg.SelectedPath
    End If

  End Sub

  ''' <summary>
  ''' Checking or unchecking a tubing system node pushes the same state to all its children. Each
  ''' child assignment raises AfterCheck again, but a child's Tag is an input mode or a floor, not a
  ''' TubingSystem, so the cascade stops one level down. The export button state is recomputed on
  ''' every raise.
  ''' </summary>
  Private Sub exportItemTreeView_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles exportItemTreeView.AfterCheck

    If TypeOf e.Node.Tag Is TubingSystem Then
      For Each child As TreeNode In e.Node.Nodes
        child.Checked = e.Node.Checked
      Next
    End If
    SetExportButtonEnabled()

  End Sub

  ''' <summary>
  ''' A missing folder produces a warning with the path and no shell launch. For an existing folder,
  ''' Process.Start with a directory path opens it in the shell's file browser.
  ''' </summary>
  Private Sub openFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles openFolderButton.Click

    If Not System.IO.Directory.Exists(exportFolderTextBox.Text) Then
      MessageBox.Show(_root.TextManager.GetText(TextResourceKeys.画面_DXFエクスポート, 24) & vbCrLf & exportFolderTextBox.Text, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return
    End If
    System.Diagnostics.Process.Start(exportFolderTextBox.Text)

  End Sub

#End Region

#Region "Export Items"

  ''' <summary>
  ''' Fills the tree for schematic mode. Only tubing systems drawn as system diagrams appear, keyed
  ''' by their Key and tagged with the TubingSystem itself. Each gets fixed children keyed "1", "2"
  ''' and optionally "3", labelled from the input mode text resources with the same indices and
  ''' tagged with the matching input mode. The third child exists only when power wiring is
  ''' supported.
  ''' </summary>
  Private Sub ReadExportItems_Schematic()

    Dim tsNode As TreeNode = Nothing
    With exportItemTreeView
      .Nodes.Clear()
      For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
        If ts.DrawingMode = DrawingModeKeys.系統図 Then
          tsNode = .Nodes.Add(ts.Key.ToString(), ts.Text)
          tsNode.Tag = ts
          tsNode.Nodes.Add((1).ToString(), _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 1)).Tag = PpgGlobalModule.InputModeTypes.冷媒配管
          tsNode.Nodes.Add((2).ToString(), _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 2)).Tag = PpgGlobalModule.InputModeTypes.操作配線
          If _root.PowerWiringSupported Then
            tsNode.Nodes.Add((3).ToString(), _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 3)).Tag = PpgGlobalModule.InputModeTypes.電源配線
          End If
          tsNode.Expand()
        End If
      Next
    End With

  End Sub

  ''' <summary>
  ''' Fills the tree for floor drawing mode with tubing systems drawn as plan drawings, one child
  ''' per floor in the system's FloorList, each tagged with its Floor object. A system with no
  ''' floors still gets a node but adds no export targets.
  ''' </summary>
  Private Sub ReadExportItems_Drawing()

    Dim tsNode As TreeNode = Nothing
    With exportItemTreeView
      .Nodes.Clear()
      For Each ts As TubingSystem In _root.ActiveDocument.TubingSystems
        If ts.DrawingMode = DrawingModeKeys.平面図 Then
          tsNode = .Nodes.Add(ts.Key.ToString(), ts.Text)
          tsNode.Tag = ts
          For Each fl As Floor In ts.FloorList.Values
            tsNode.Nodes.Add(fl.FloorName).Tag = fl
          Next
          tsNode.Expand()
        End If
      Next
    End With

  End Sub

  ''' <summary>
  ''' Fills a flat tree for centralized control mode with only top-level controllers, those whose
  ''' Parent is Nothing, each tagged with its CentralizedControllerNode. Child controllers are not
  ''' listed here.
  ''' </summary>
  Private Sub ReadExportItems_Centralyzed()

    With exportItemTreeView
      .Nodes.Clear()
      For Each ccn As CentralizedControllerNode In _root.ActiveDocument.Controllers
        If ccn.Parent Is Nothing Then
          .Nodes.Add(ccn.NodeText).Tag = ccn
        End If
      Next
    End With

  End Sub

  ''' <summary>
  ''' Asks the user about each checked target whose output file already exists, using the same file
  ''' names the export routines build. It returns False at the first answer other than Yes, so with
  ''' two existing files a No to the first ends the check without a second prompt. It returns True
  ''' when nothing exists, nothing is checked, or every prompt is answered Yes.
  ''' </summary>
  Private Function CheckExitsFile() As Boolean

    Const schematic As Boolean = True
    Select Case schematic
      Case Me.SchematicModeRadioButton.Checked
        ' In schematic and floor modes only child nodes count; a checked parent without checked
        ' children produces no check.
        For Each tsNode As TreeNode In exportItemTreeView.Nodes
          If tsNode.Nodes.Count > 0 Then
            For Each modeNode As TreeNode In tsNode.Nodes
              If modeNode.Checked Then
                Dim ts As TubingSystem = CType(tsNode.Tag, TubingSystem)
                Dim mode As PpgGlobalModule.InputModeTypes = CType(modeNode.Tag, PpgGlobalModule.InputModeTypes)
                Dim filePath As String = System.IO.Path.Combine(exportFolderTextBox.Text, GetExportFileName(ts, mode))
                If System.IO.File.Exists(filePath) AndAlso MessageBox.Show(filePath & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 6), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                  Return False
                End If
              End If
            Next
          End If
        Next
      Case Me.DrawingCaptureModeRadioButton.Checked
        For Each tsNode As TreeNode In exportItemTreeView.Nodes
          If tsNode.Nodes.Count > 0 Then
            For Each floorNode As TreeNode In tsNode.Nodes
              If floorNode.Checked Then
                Dim ts As TubingSystem = CType(tsNode.Tag, TubingSystem)
                Dim targetFloor As Floor = CType(floorNode.Tag, Floor)
                Dim filePath As String = System.IO.Path.Combine(exportFolderTextBox.Text, GetExportFileName(ts, targetFloor))
                If System.IO.File.Exists(filePath) AndAlso MessageBox.Show(filePath & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 6), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                  Return False
                End If
              End If
            Next
          End If
        Next
      Case Me.CentralyzedControlModeRadioButton.Checked
        For Each controllerNode As TreeNode In exportItemTreeView.Nodes
          If controllerNode.Checked Then
            Dim ccn As CentralizedControllerNode = CType(controllerNode.Tag, CentralizedControllerNode)
            Dim filePath As String = System.IO.Path.Combine(exportFolderTextBox.Text, GetExportFileName(ccn))
            If System.IO.File.Exists(filePath) AndAlso MessageBox.Show(filePath & vbCrLf & _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 6), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
              Return False
            End If
          End If
        Next
    End Select

    Return True

  End Function

  ''' <summary>
  ''' The export button is enabled once at least one exportable node is checked: a mode or floor
  ''' child in the first two modes, a top-level controller node otherwise. The nested loops stop at
  ''' the first hit. The Case Else branch also covers the state where no radio button is checked.
  ''' </summary>
  Private Sub SetExportButtonEnabled()

    Dim canExport As Boolean = False
    Const schematic As Boolean = True
    Select Case schematic
      Case Me.SchematicModeRadioButton.Checked
        For Each tsNode As TreeNode In exportItemTreeView.Nodes
          For Each modeNode As TreeNode In tsNode.Nodes
            If modeNode.Checked Then
              canExport = True
              Exit For
            End If
          Next
          If canExport Then Exit For
        Next
      Case Me.DrawingCaptureModeRadioButton.Checked
        For Each tsNode As TreeNode In exportItemTreeView.Nodes
          For Each floorNode As TreeNode In tsNode.Nodes
            If floorNode.Checked Then
              canExport = True
              Exit For
            End If
          Next
          If canExport Then Exit For
        Next
      Case Else
        ' With no radio button checked the tree may still hold nodes from an earlier mode, and
        ' their top-level check state is what counts here.
        For Each controllerNode As TreeNode In exportItemTreeView.Nodes
          If controllerNode.Checked Then
            canExport = True
            Exit For
          End If
        Next
    End Select
    exportButton.Enabled = canExport

  End Sub

  ''' <summary>
  ''' Builds "&lt;subject&gt;-&lt;system&gt;-&lt;mode text&gt;.dxf", where the mode's integer value
  ''' is used as the index into the input mode text resources. The whole name is passed through
  ''' GetValidateFileName with the application mode.
  ''' </summary>
  Private Function GetExportFileName(ByVal ts As TubingSystem, ByVal mode As PpgGlobalModule.InputModeTypes) As String

    Return TextTools.GetValidateFileName(_root.ActiveDocument.Properties.SubjectName & "-" & ts.Text & "-" & _root.TextManager.GetText(TextResourceKeys.画面_入力モード, CInt(mode)) & ".dxf", _root.ApplicationMode)

  End Function

  ''' <summary>
  ''' Floor-mode name: "&lt;subject&gt;-&lt;system&gt;-&lt;floor&gt;-&lt;text 4&gt;.dxf", again
  ''' normalized by GetValidateFileName, so two floors with equal names in one system produce the
  ''' same file name.
  ''' </summary>
  Private Function GetExportFileName(ByVal ts As TubingSystem, ByVal fl As Floor) As String

    Return TextTools.GetValidateFileName(_root.ActiveDocument.Properties.SubjectName & "-" & ts.Text & "-" & fl.FloorName & "-" & _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 4) & ".dxf", _root.ApplicationMode)

  End Function

  ''' <summary>
  ''' Controller-mode name: "&lt;subject&gt;-&lt;controller text&gt;-&lt;text 5&gt;.dxf", normalized
  ''' the same way as the other overloads.
  ''' </summary>
  Private Function GetExportFileName(ByVal ccn As CentralizedControllerNode) As String

    Return TextTools.GetValidateFileName(_root.ActiveDocument.Properties.SubjectName & "-" & ccn.NodeText & "-" & _root.TextManager.GetText(TextResourceKeys.画面_入力モード, 5) & ".dxf", _root.ApplicationMode)

  End Function

#End Region

#Region "Dialogインターフェース"

#Region "ダイアログインターフェース"

  'フォームの初期化処理
  Public Sub InitializeForm()

    ' Setup is skipped in the designer, where _root is not available.
    If Me.DesignMode = False Then

      'フォームのサイズを保存しておく
      _saveSize = New Size(Me.Size.Width, Me.Size.Height)

      ' Applies the stored size only to Manual-placed sizable forms; a fixed-border form keeps its
      ' designed size.
      If Me.StartPosition = FormStartPosition.Manual Then
        If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
          Me.Size = _root.AppConfig.GetFormSize(Me)
          _root.AppConfig.SetFormPosInScreen(Me)
        End If
      End If

    End If

  End Sub

  'ロード時
  Private Sub this_Load(ByVal sender As Object, ByVal e As System.EventArgs)

    ' Skipped in the designer, where _saveSize and _root are not set.
    If Me.DesignMode = False Then

      ' _saveSize holds the size captured before any stored size was applied.
      Me.MinimumSize = _saveSize

      ' Ends the wait cursor that the constructor set on the main window.
      _root.MainWindow.Cursor = Cursors.Default

    End If

  End Sub

  'フォームを閉じる時の処理
  Private Sub this_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

    ' Only sizable forms have bounds worth saving, since fixed-border forms always reopen at their
    ' designed size.
    If Me.FormBorderStyle = FormBorderStyle.Sizable OrElse Me.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
      _root.AppConfig.SetFormBounds(Me)
    End If

  End Sub

  'シンプルダイアログの初期処理
  Public Function InitializeOfDialog() As Boolean

    ' In the designer this returns False without touching _root.
    If Me.DesignMode Then
      Return False
    End If
    ' Passing Nothing makes the other overload fall back to the active document.
    Return InitializeOfDialog(Nothing)

  End Function

  ''' <summary>
  ''' Returns True only outside the designer and when the main window exists. In that case it starts
  ''' the root's wait cursor, stores the given document or, for Nothing, the active one, and fixes
  ''' the current size as the minimum size.
  ''' </summary>
  Public Function InitializeOfDialog(ByVal document As Document) As Boolean

    If Me.DesignMode Then
      Return False
    End If

    Dim result As Boolean = False
    If Not _root.MainWindow Is Nothing Then
      _root.BeginWaitCursor()

      _document = document
      If _document Is Nothing Then
        _document = _root.ActiveDocument
      End If

      Me.MinimumSize = Me.Size

      result = True
    End If

    Return result

  End Function

#End Region

#End Region

#Region "Shapes"

  ''' <summary>
  ''' Copies shapes from sourceShapes into shapes, keeping only those on the listed reserved layers
  ''' and skipping circle shapes. Each copy is a new shape filled by Import. Text shapes tagged with
  ''' a Comment owned by an outdoor or indoor unit have their text colour set to white. After all
  ''' copies are made, ZOrder(0) is called on every copied text shape.
  ''' </summary>
  Public Sub InitShapes(ByVal shapes As Belnedex.DrawingObjects.SdoShapeCollection, ByVal sourceShapes As Belnedex.DrawingObjects.SdoShapeCollection)

    Dim layerKeys As New List(Of PpgGlobalModule.ReservedLayerKeys)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.Unit)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.UnitComment)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.Information)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.FreeText)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.RefrigerantTubing)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.TubingLength)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.Accessories)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.Branch)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.RefrigerantInformation)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.TubeAccessories)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.DrawingSchematicBalanceTube)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.FreeText_RefrigerantTubing)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.DrawingCaptureBalanceTube)
    layerKeys.Add(PpgGlobalModule.ReservedLayerKeys.BranchInfomation)

    ' The offset is (0,0), so copied pins keep their source coordinates; the addition below is
    ' kept in a form where a non-zero offset would shift every copy.
    Dim offset As New SdoPoint(0, 0)
    offset.X = 0
    offset.Y = 0

    Dim list As New SdoShapeList()

    For Each sh As SdoShape In sourceShapes

      ' LayerKey is cast to the reserved layer enum so it can be compared with the allowed list;
      ' shapes on other layers, including Grid, are left out.
      If Not layerKeys.Contains(CType(sh.LayerKey, PpgGlobalModule.ReservedLayerKeys)) Then
        Continue For
      End If

      If sh.ShapeType = SdoShapeTypes.円 Then Continue For
      ' Adding with -1 arguments before Import creates an empty shape of the same type on the
      ' target collection, and Import then fills it from the source.
      Dim shape As SdoShape = shapes.Add(sh.ShapeType, -1, -1)
      shape.Import(sh)

      shape.Pin = New SdoPoint(shape.Pin.X + offset.X, shape.Pin.Y + offset.Y)
      If shape.ShapeType = SdoShapeTypes.テキスト Then
        Dim sdoText As SdoTextShape = TryCast(shape, SdoTextShape)
        If Not sdoText.Tag Is Nothing AndAlso TypeOf sdoText.Tag Is Comment Then
          Dim ownerComment As Comment = DirectCast(sdoText.Tag, Comment)
          If Not ownerComment.OwnerObject Is Nothing Then
            If TypeOf ownerComment.OwnerObject Is OutdoorUnit OrElse _
               TypeOf ownerComment.OwnerObject Is IndoorUnit Then
              sdoText.TextColor = Color.White
            End If
          End If
        End If

      End If
      shape.Refresh()
      list.Add(shape)
    Next

    ' The z-order pass runs after the copy loop so it acts on the complete set of copied shapes.
    For Each shape As SdoShape In list
      If shape.ShapeType = SdoShapeTypes.テキスト Then
        shape.ZOrder(0)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Dispatches to the routine for the checked mode with the same Select Case True pattern as the
  ''' radio handler, and returns False when no mode button is checked.
  ''' </summary>
  Private Function PerformDXFExport() As Boolean

    Dim result As Boolean = False
    Const schematic As Boolean = True
    Select Case schematic
      Case Me.SchematicModeRadioButton.Checked
        result = PerformDXFExport_Schematic()
      Case Me.DrawingCaptureModeRadioButton.Checked
        result = PerformDXFExport_Drawing()
      Case Me.CentralyzedControlModeRadioButton.Checked
        result = PerformDXFExport_Centralyzed()
    End Select

    Return result
  End Function

  ''' <summary>
  ''' For each checked input-mode child, builds a print item for that tubing system and mode,
  ''' renders it onto an offscreen page and writes one DXF file. It returns False when the template
  ''' is missing or when any step throws. An exception stops the remaining targets, but files
  ''' already saved stay on disk.
  ''' </summary>
  Private Function PerformDXFExport_Schematic() As Boolean

    Dim result As Boolean = False
    ' Every DXF file starts from this template under the application's MasterData folder; without
    ' it nothing is exported.
    Dim templatePath As String = System.IO.Path.Combine(System.IO.Path.Combine(Application.StartupPath, "MasterData"), "ACLT2000.dxf")
    If Not System.IO.File.Exists(templatePath) Then
      MessageBox.Show("DXF Template File Not found." & vbCrLf & templatePath, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return result
    End If

    Dim dxfStream As DirectDXFStream = Nothing
    Dim printItems As New SystemDiaglamPrintItems(_root.ActiveDocument)
    Dim wrapper As PrintingSdoWrapper = Nothing
    Dim rate As Double = Convert.ToDouble(scaleUpDown.Value)

    Try
      For Each tsNode As TreeNode In exportItemTreeView.Nodes
        If tsNode.Nodes.Count > 0 Then
          For Each modeNode As TreeNode In tsNode.Nodes
            If modeNode.Checked Then
              Dim ts As TubingSystem = CType(tsNode.Tag, TubingSystem)
              Dim mode As PpgGlobalModule.InputModeTypes = CType(modeNode.Tag, PpgGlobalModule.InputModeTypes)
              Dim printItem As SystemDiaglamPrintItem = printItems.Add()
              Dim detail As New PrintItemDetail(ts, mode, New SdoPoint(0, 0))
              printItem.Details.Add(detail)
              ' The 640x480 panel is never shown; it only gives the page an owner container so the
              ' wrapper can initialize it.
              Dim ownerPanel As New Panel
              ownerPanel.Size = New Size(640, 480)
              wrapper = New PrintingSdoWrapper(_root, printItem)
              Dim page As New SdoPage(wrapper.Sdo)
              page.OwnerContainer = ownerPanel
              wrapper.InitializeSdoPage(page)
              page.Activate()
              ' Grid and power information layers and all function points are hidden so they do
              ' not reach the DXF output.
              page.Layers(PpgGlobalModule.ReservedLayerKeys.Grid).Visible = False
              page.Layers(PpgGlobalModule.ReservedLayerKeys.PowerInformation).Visible = False
              For Each layer As SdoLayer In page.Layers
                layer.FunctionPointsVisible = False
              Next
              printItem.InitShapes(page.Shapes, page, 0.0F)

              ' Only in the domestic application mode does a built-in cleanless piping kit on the
              ' system move its image replacement, by the offsetY adjustment below.
              Dim hasBuiltInKit As Boolean = False
              If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                For Each kit As CleanlessPipingKit In ts.CleanlessPipingKits
                  If kit.ObjectType = PpgGlobalModule.ObjectTypeKeys.内蔵式洗浄レス配管キット Then
                    hasBuiltInKit = True
                    Exit For
                  End If
                Next
              End If

              Dim removed As Boolean = False
              Dim filePath As String
              ' Removing a shape inside For Each would break the enumeration, so each pass handles
              ' one image shape, removes it and restarts. The loop ends after a full pass finds no
              ' image. Images without an Image.Tag are removed without replacement.
              Do
                removed = False
                For Each sh As SdoShape In page.Shapes
                  If sh.ShapeType = SdoShapeTypes.イメージ Then
                    Dim imageShape As SdoImageShape = DirectCast(sh, SdoImageShape)
                    If imageShape.Image.Tag IsNot Nothing Then
                      Dim offsetX As Double = sh.Pin.X
                      Dim offsetY As Double = sh.Pin.Y
                      If _root.ApplicationMode = Root.ApplicationModeKeys.国内 Then
                        ' When the built-in kit is present, the replacement for the cleanless kit
                        ' image is placed 13 units lower in Y than the image pin.
                        If hasBuiltInKit AndAlso "cleanless_pipingkit" = imageShape.Image.Tag.ToString() Then
                          offsetY += 13
                        End If
                      End If
                      ' The image's tag names an XML file in ExportDatas. Each child of every
                      ' "Items" element is one shape whose ShapeType value selects the shape class
                      ' before LoadXml fills it.
                      Dim xmlPath As String = System.IO.Path.Combine(Application.StartupPath, "ExportDatas\" & imageShape.Image.Tag.ToString() & ".xml")
                      If System.IO.File.Exists(xmlPath) Then
                        Dim xmlDoc As System.Xml.XmlDocument = XmlTools.LoadXml(xmlPath, _root.ApplicationMode)
                        If xmlDoc IsNot Nothing Then
                          For Each itemsElement As System.Xml.XmlElement In xmlDoc.DocumentElement.ChildNodes
                            If itemsElement.Name = "Items" Then
                              For Each itemElement As System.Xml.XmlElement In itemsElement.ChildNodes
                                Dim itemType As SdoShapeTypes = CType(ConvertValue.ToInt(XmlTools.GetValue(itemElement, "ShapeType")), SdoShapeTypes)
                                Dim newShape As SdoShape = page.Shapes.Add(itemType, -1, -1)
                                newShape.LoadXml(itemElement)
                                ' The replacement shapes take the image's layer, black lines of
                                ' width 10, and are moved by the image pin so they land where the
                                ' image was.
                                newShape.LayerKey = imageShape.LayerKey
                                newShape.LineColor = Color.Black
                                newShape.LineWidth = 10
                                newShape.Refresh()
                                newShape.MoveOffset(offsetX, offsetY)
                                newShape.Refresh()
                              Next
                            End If
                          Next
                        End If
                      Else
                        ' A missing XML file is reported, but the image is still removed and the
                        ' export continues.
                        MessageBox.Show(xmlPath & vbCrLf & "Not Found.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                      End If
                    End If
                    page.Shapes.Remove(sh, True)
                    removed = True
                    Exit For
                  End If
                Next
              Loop While removed

              For Each sh As SdoShape In page.Shapes
                ' Only top-level shapes (ParentShapeKey = -1) are scaled, about the origin.
                ' Example: with rate 10, a pin at (5,2) moves to (50,20).
                If sh.ParentShapeKey = -1 Then
                  sh.ChangeScale(New SdoPoint(0, 0), rate, rate)
                  sh.Refresh()
                End If
              Next

              ' Each file gets a fresh stream loaded from the template. The stream is disposed and
              ' cleared after saving, so the Finally block only disposes a stream left open by an
              ' exception.
              dxfStream = New DirectDXFStream()
              dxfStream.LoadFile(templatePath)
              Dim dxfPage As New DirectDXFforPage()
              filePath = System.IO.Path.Combine(exportFolderTextBox.Text, GetExportFileName(ts, mode))
              dxfPage.Append(page, dxfStream, filePath)
              dxfStream.SaveFile(filePath)
              dxfStream.Dispose()
              dxfStream = Nothing
            End If
          Next
        End If
      Next
      result = True
    Catch ex As Exception
      MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    Finally
      If Not dxfStream Is Nothing Then
        dxfStream.Dispose()
      End If
    End Try

    Return result
  End Function

  ''' <summary>
  ''' For each checked floor, copies that floor's shapes into an offscreen page through InitShapes
  ''' and replaces image shapes with vector data before writing one DXF file. The scale rate is
  ''' applied only to shapes loaded from XML, about the image pin. Unit drawings from DXF data and
  ''' other copied shapes keep their size. Failure handling matches the schematic routine.
  ''' </summary>
  Private Function PerformDXFExport_Drawing() As Boolean

    Dim result As Boolean = False
    Dim templatePath As String = System.IO.Path.Combine(System.IO.Path.Combine(Application.StartupPath, "MasterData"), "ACLT2000.dxf")
    If Not System.IO.File.Exists(templatePath) Then
      MessageBox.Show("DXF Template File Not found." & vbCrLf & templatePath, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return result
    End If

    Dim dxfStream As DirectDXFStream = Nothing
    Dim printItems As New SystemDiaglamPrintItems(_root.ActiveDocument)
    Dim wrapper As PrintCaptureModeSystemDirgramSdoWrapper = Nothing
    Dim rate As Double = Convert.ToDouble(scaleUpDown.Value)
    ' One hidden panel is shared as the owner container for every floor page in this run.
    Dim ownerPanel As New Panel
    ownerPanel.Size = New Size(640, 480)

    Try
      For Each tsNode As TreeNode In exportItemTreeView.Nodes
        If tsNode.Nodes.Count > 0 Then
          Dim ts As TubingSystem = CType(tsNode.Tag, TubingSystem)
          For Each floorNode As TreeNode In tsNode.Nodes
            If floorNode.Checked Then
              Dim targetFloor As Floor = CType(floorNode.Tag, Floor)
              wrapper = New PrintCaptureModeSystemDirgramSdoWrapper(_root)
              Dim page As New SdoPage(wrapper.Sdo)
              page.OwnerContainer = ownerPanel
              wrapper.InitializeSdoPage(page)
              page.Activate()
              ' Copies only the allowed layers from the floor page; Grid is hidden on the export
              ' page in addition.
              InitShapes(page.Shapes, targetFloor.Page.Shapes)
              page.Layers(PpgGlobalModule.ReservedLayerKeys.Grid).Visible = False
              For Each layer As SdoLayer In page.Layers
                layer.FunctionPointsVisible = False
              Next

              Dim removed As Boolean = False
              Dim filePath As String
              Do
                removed = False
                For Each sh As SdoShape In page.Shapes
                  If sh.ShapeType = SdoShapeTypes.イメージ Then
                    Dim imageShape As SdoImageShape = DirectCast(sh, SdoImageShape)
                    Dim offsetX As Double = sh.Pin.X
                    Dim offsetY As Double = sh.Pin.Y
                    Dim cadImageName As String = ""
                    ' Select Case on the constant True picks the Case whose type test holds, so
                    ' cadImageName is filled only for outdoor or indoor unit tags and stays empty
                    ' otherwise.
                    Const isUnit As Boolean = True
                    Select Case isUnit
                      Case TypeOf imageShape.Tag Is OutdoorUnit
                        cadImageName = DirectCast(imageShape.Tag, OutdoorUnit).Master.CadImageName
                      Case TypeOf imageShape.Tag Is IndoorUnit
                        cadImageName = DirectCast(imageShape.Tag, IndoorUnit).Master.CadImageName
                    End Select

                    ' When a unit has a CAD image name, its plan-drawing shapes are loaded into a
                    ' temporary page, rotated by the image angle about the centre of their
                    ' bounding box, then copied onto the export page. The move puts that centre on
                    ' the image pin: with X1=10, X2=30, originOffset.X is -10 and halfSize.X is
                    ' 10, so for pin X=100 shapes move by 80 and span 90..110, centred on 100.
                    If cadImageName.Length > 0 Then
                      Dim unitPage As New SdoPage(_root.MainWindow.SdoWrapper.Sdo)
                      _root.ActiveDocument.ScreenUnitShapeManager.GetFloorDrawingShapesFromDxfData(unitPage, cadImageName, UnitDxfManager.DataOrientationTypes.平面図)
                      Dim rangeRect As SdoRectRegion = unitPage.Shapes.GetAllRangeRect()
                      rangeRect.Optimize()
                      Dim originOffset As New SdoPoint(-rangeRect.X1, -rangeRect.Y1)
                      Dim halfSize As New SdoPoint(rangeRect.Width / 2, rangeRect.Height / 2)
                      Dim rotationCenter As New SdoPoint((rangeRect.X1 + rangeRect.X2) / 2, (rangeRect.Y1 + rangeRect.Y2) / 2)
                      ' Image angles are in degrees; converting here lets the same radian value
                      ' rotate points and shift arc start and end angles.
                      Dim radian As Double = imageShape.Angle * Math.PI / 180
                      For Each unitShape As SdoShape In unitPage.Shapes
                        If imageShape.Angle <> 0 Then
                          ' Arcs rotate their centre and shift both angles, circles only need
                          ' their centre moved, and every other type rotates each vertex.
                          Select Case unitShape.ShapeType
                            Case SdoShapeTypes.円弧
                              Dim arc As SdoArcShape = DirectCast(unitShape, SdoArcShape)
                              arc.Center = SdoTools.GetRotationPoint(arc.Center, rotationCenter, radian)
                              arc.StartAngle += radian
                              arc.EndAngle += radian
                            Case SdoShapeTypes.円
                              unitShape.Center = SdoTools.GetRotationPoint(unitShape.Center, rotationCenter, radian)
                            Case Else
                              For i As Integer = 0 To unitShape.Vertexes.Count - 1
                                unitShape.Vertexes.Item(i) = SdoTools.GetRotationPoint(unitShape.Vertexes.Item(i), rotationCenter, radian)
                              Next
                          End Select
                          unitShape.Refresh()
                        End If
                        Dim newShape As SdoShape = page.Shapes.Add(unitShape.ShapeType, -1, unitShape.LayerKey)
                        newShape.Import(unitShape)
                        newShape.MoveOffset(imageShape.Pin.X + originOffset.X - halfSize.X, imageShape.Pin.Y + originOffset.Y - halfSize.Y)
                        newShape.Refresh()
                      Next
                    ElseIf imageShape.Image.Tag IsNot Nothing Then
                      Dim xmlPath As String = System.IO.Path.Combine(Application.StartupPath, "ExportDatas\" & imageShape.Image.Tag.ToString() & ".xml")
                      If System.IO.File.Exists(xmlPath) Then
                        Dim xmlDoc As System.Xml.XmlDocument = XmlTools.LoadXml(xmlPath, _root.ApplicationMode)
                        If xmlDoc IsNot Nothing Then
                          ' Imported shapes are collected separately so the rotation step touches
                          ' only the replacement for this image.
                          Dim importedShapes As New SdoShapeCollection(page)
                          For Each itemsElement As System.Xml.XmlElement In xmlDoc.DocumentElement.ChildNodes
                            If itemsElement.Name = "Items" Then
                              For Each itemElement As System.Xml.XmlElement In itemsElement.ChildNodes
                                Dim itemType As SdoShapeTypes = CType(ConvertValue.ToInt(XmlTools.GetValue(itemElement, "ShapeType")), SdoShapeTypes)
                                Dim newShape As SdoShape = page.Shapes.Add(itemType, -1, -1)
                                newShape.LoadXml(itemElement)
                                newShape.LayerKey = imageShape.LayerKey
                                newShape.LineColor = Color.Black
                                newShape.LineWidth = 10
                                newShape.Refresh()
                                newShape.MoveOffset(offsetX, offsetY)
                                ' Scaling about the image pin keeps each replacement anchored
                                ' where the image was: with rate 2, a point 5 units right of the
                                ' pin ends 10 units right of it.
                                newShape.ChangeScale(imageShape.Pin, rate, rate)
                                newShape.Refresh()
                                importedShapes.Add(newShape)
                              Next
                            End If
                          Next
                          ' XML replacements rotate about the image pin, while unit DXF shapes
                          ' rotate about their bounding box centre before they are moved.
                          If imageShape.Angle <> 0 Then
                            Dim pin As SdoPoint = imageShape.Pin
                            Dim radian As Double = imageShape.Angle * Math.PI / 180
                            For Each importedShape As SdoShape In importedShapes
                              If imageShape.Angle <> 0 Then
                                Select Case importedShape.ShapeType
                                  Case SdoShapeTypes.円弧
                                    Dim arc As SdoArcShape = DirectCast(importedShape, SdoArcShape)
                                    arc.Center = SdoTools.GetRotationPoint(arc.Center, pin, radian)
                                    arc.StartAngle += radian
                                    arc.EndAngle += radian
                                  Case SdoShapeTypes.円
                                    importedShape.Center = SdoTools.GetRotationPoint(importedShape.Center, pin, radian)
                                  Case Else
                                    For i As Integer = 0 To importedShape.Vertexes.Count - 1
                                      importedShape.Vertexes.Item(i) = SdoTools.GetRotationPoint(importedShape.Vertexes.Item(i), pin, radian)
                                    Next
                                End Select
                                importedShape.Refresh()
                              End If
                            Next
                          End If
                        End If
                      Else
                        MessageBox.Show(xmlPath & vbCrLf & "Not Found.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                      End If
                    End If
                    ' Removed after replacement, or with nothing added when there is neither a CAD
                    ' image name nor an Image.Tag; the pass then restarts.
                    page.Shapes.Remove(sh, True)
                    removed = True
                    Exit For
                  End If
                Next
              Loop While removed

              ' A new template-based stream per floor; the file is named by system and floor.
              dxfStream = New DirectDXFStream()
              dxfStream.LoadFile(templatePath)
              Dim dxfPage As New DirectDXFforPage()
              filePath = System.IO.Path.Combine(exportFolderTextBox.Text, GetExportFileName(ts, targetFloor))
              dxfPage.Append(page, dxfStream, filePath)
              dxfStream.SaveFile(filePath)
              dxfStream.Dispose()
              dxfStream = Nothing
            End If
          Next
        End If
      Next
      result = True
    Catch ex As Exception
      MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    Finally
      If Not dxfStream Is Nothing Then
        dxfStream.Dispose()
      End If
    End Try

    Return result
  End Function

  ''' <summary>
  ''' For each checked top-level controller, generates its diagram on a working page, copies the
  ''' diagram shapes into an export page, replaces images with XML shapes, scales top-level shapes
  ''' by the rate, shrinks text and writes one DXF file. Failure handling matches the other export
  ''' routines.
  ''' </summary>
  Private Function PerformDXFExport_Centralyzed() As Boolean

    Dim result As Boolean = False
    Dim templatePath As String = System.IO.Path.Combine(System.IO.Path.Combine(Application.StartupPath, "MasterData"), "ACLT2000.dxf")
    If Not System.IO.File.Exists(templatePath) Then
      MessageBox.Show("DXF Template File Not found." & vbCrLf & templatePath, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      Return result
    End If

    Dim dxfStream As DirectDXFStream = Nothing
    Dim printItems As New SystemDiaglamPrintItems(_root.ActiveDocument)
    Dim rate As Double = Convert.ToDouble(scaleUpDown.Value)
    ' With 20 blocks of 200 units, both the diagram panel and the export paper are 4000 by 4000.
    Dim blockCount As Integer = 20

    Try
      For Each controllerNode As TreeNode In exportItemTreeView.Nodes
        If controllerNode.Checked Then
          Dim ccn As CentralizedControllerNode = CType(controllerNode.Tag, CentralizedControllerNode)
          Dim diagramWrapper As New CentralControllerDiagramSdoWrapper(_root)
          Dim diagramPanel As New Panel
          diagramPanel.Size = New Size(200 * blockCount, 200 * blockCount)
          diagramWrapper.BlockCount = blockCount
          Dim diagramPage As SdoPage = diagramWrapper.AddSdoPage(diagramPanel)
          diagramPage.Activate()
          ' The draw area, zoom and draw steps prepare the working page before the generator
          ' places shapes on it.
          diagramWrapper.RefreshDrawArea(diagramPage)
          diagramPage.ZoomAll()
          diagramPage.Draw()
          Dim generater As New CentralControllerDiagramGenerater(_root.ActiveDocument.Controllers, _root.ImageManager, _root)
          ' Grid shapes are removed only when generation succeeds; a failed generation still goes
          ' on to the copy and export steps below.
          If generater.Generate(diagramPage, ccn) Then
            diagramWrapper.RemoveShapesByLayerKey(diagramPage, PpgGlobalModule.ReservedLayerKeys.Grid)
            diagramPage.Draw()
          End If

          Dim exportWrapper As New SdoWrapperBase(_root)
          Dim page As New SdoPage(exportWrapper.Sdo)
          Dim ownerPanel As New Panel
          ' A zero-size panel is enough here because the paper size is set explicitly below.
          ownerPanel.Size = New Size()
          page.OwnerContainer = ownerPanel
          exportWrapper.InitializeSdoPage(page)
          exportWrapper.RemoveShapesByLayerKey(page, PpgGlobalModule.ReservedLayerKeys.Grid)
          Dim paperWidth As Double = 200 * blockCount
          Dim paperHeight As Double = 200 * blockCount
          page.PaperOriginalSize = New Size(CInt(paperWidth), CInt(paperHeight))
          page.Layers(PpgGlobalModule.ReservedLayerKeys.Grid).Visible = False
          For Each layer As SdoLayer In page.Layers
            layer.FunctionPointsVisible = False
          Next
          ' diagramWrapper copies the generated diagram from the working page onto the export
          ' page.
          diagramWrapper.InitShapes(page.Shapes, diagramPage)

          Dim removed As Boolean = False
          Dim filePath As String
          Do
            removed = False
            For Each sh As SdoShape In page.Shapes
              If sh.ShapeType = SdoShapeTypes.イメージ Then
                Dim imageShape As SdoImageShape = DirectCast(sh, SdoImageShape)
                If imageShape.Image.Tag IsNot Nothing Then
                  Dim offsetX As Double = sh.Pin.X
                  ' An Integer tag on the image shape is added to the X offset, moving the
                  ' replacement shapes sideways from the pin by that amount.
                  If Not imageShape.Tag Is Nothing AndAlso TypeOf imageShape.Tag Is Integer Then
                    offsetX += CInt(imageShape.Tag)
                  End If
                  Dim offsetY As Double = sh.Pin.Y
                  Dim xmlPath As String = System.IO.Path.Combine(Application.StartupPath, "ExportDatas\" & imageShape.Image.Tag.ToString() & ".xml")
                  If System.IO.File.Exists(xmlPath) Then
                    Dim xmlDoc As System.Xml.XmlDocument = XmlTools.LoadXml(xmlPath, _root.ApplicationMode)
                    If xmlDoc IsNot Nothing Then
                      For Each itemsElement As System.Xml.XmlElement In xmlDoc.DocumentElement.ChildNodes
                        If itemsElement.Name = "Items" Then
                          For Each itemElement As System.Xml.XmlElement In itemsElement.ChildNodes
                            Dim itemType As SdoShapeTypes = CType(ConvertValue.ToInt(XmlTools.GetValue(itemElement, "ShapeType")), SdoShapeTypes)
                            Dim newShape As SdoShape = page.Shapes.Add(itemType, -1, -1)
                            newShape.LoadXml(itemElement)
                            newShape.LayerKey = imageShape.LayerKey
                            newShape.LineColor = Color.Black
                            newShape.LineWidth = 10
                            newShape.Refresh()
                            newShape.MoveOffset(offsetX, offsetY)
                            newShape.Refresh()
                          Next
                        End If
                      Next
                    End If
                  Else
                    MessageBox.Show(xmlPath & vbCrLf & "Not Found.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                  End If
                End If
                ' One image per pass, removed after replacement, then enumeration restarts, as in
                ' the other export routines.
                page.Shapes.Remove(sh, True)
                removed = True
                Exit For
              End If
            Next
          Loop While removed

          For Each sh As SdoShape In page.Shapes
            If sh.ParentShapeKey = -1 Then
              sh.ChangeScale(New SdoPoint(0, 0), rate, rate)
              sh.Refresh()
            End If
            ' Every text shape, including child shapes not scaled above, has its font height cut
            ' to 60 percent after scaling, e.g. 10 becomes 6.
            If sh.ShapeType = SdoShapeTypes.テキスト Then
              Dim textShape As SdoTextShape = DirectCast(sh, SdoTextShape)
              textShape.TextFontHeight *= 0.6F
              sh.Refresh()
            End If
          Next

          ' A fresh template-based stream per controller; it is disposed and cleared after saving
          ' so Finally does not dispose it twice.
          dxfStream = New DirectDXFStream()
          dxfStream.LoadFile(templatePath)
          Dim dxfPage As New DirectDXFforPage()
          filePath = System.IO.Path.Combine(exportFolderTextBox.Text, GetExportFileName(ccn))
          dxfPage.Append(page, dxfStream, filePath)
          dxfStream.SaveFile(filePath)
          dxfStream.Dispose()
          dxfStream = Nothing
        End If
      Next
      ' Reached only after every checked controller was written without an exception.
      result = True
    Catch ex As Exception
      MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    Finally
      If Not dxfStream Is Nothing Then
        dxfStream.Dispose()
      End If
    End Try

    Return result
  End Function

#End Region


End Class
End Namespace
