' Declares the controls and state of a Windows Forms dialog for an indoor unit and handles its
' disposal. Text boxes and labels sit beside five C1Combo lists, and five Integer-keyed
' dictionaries of FixedRemoteController match those five combos. The dialog also holds the root,
' document, active tubing system and indoor unit it works on. Disposal releases the component
' container before the base form cleans up.
Imports Lorvolin.MathUtilities
Imports Lorvolin.DocumentObjects
Imports Lorvolin.FixedDataObjects
Imports Lorvolin.TextObjects
Imports Lorvolin.AddOns
Imports Lorvolin.DrawingObjects
Imports Lorvolin.DataBaseFields
Imports Lorvolin.LabelObjects
Imports Lorvolin.FixedDataObjects.TextAttributes
Imports C1.Win.C1List
Imports Lorvolin.Units
Imports Lorvolin.Units.LengthUnit

Namespace DialogObjects
  <Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
  Partial Friend Class IndoorUnitProperty
  Inherits System.Windows.Forms.Form

  'Form 重写 Dispose，以清理组件列表。
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The Finally block makes sure the base form is disposed even if disposing the component
    ' container throws.
    Try
      ' Managed components are released only on an explicit Dispose call, not on the finalizer
      ' path, and only if the designer created a container.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Windows 窗体设计器所必需的
  Private components As System.ComponentModel.IContainer

  ''' <summary>
  ''' WithEvents lets event handlers bind to these controls through Handles clauses.
  ''' </summary>
  Friend WithEvents abobeFloorLabel As System.Windows.Forms.Label
  Friend WithEvents DiffOULabel As System.Windows.Forms.Label
  Friend WithEvents aboveGroundLabel As System.Windows.Forms.Label
  Friend WithEvents mLabel1 As System.Windows.Forms.Label
  Friend WithEvents mLabel3 As System.Windows.Forms.Label
  Friend WithEvents mLabel2 As System.Windows.Forms.Label
  Friend WithEvents differenceOUTextBox As System.Windows.Forms.TextBox
  Friend WithEvents aboveFloorTextBox As System.Windows.Forms.TextBox
  Friend WithEvents aboveGroundTextBox As System.Windows.Forms.TextBox

  Friend WithEvents rmMainLabel As System.Windows.Forms.Label
  Friend WithEvents rmSubLabel As System.Windows.Forms.Label
  Friend WithEvents rmSubOptionLabel As System.Windows.Forms.Label
  Friend WithEvents rmMainOptionLabel As System.Windows.Forms.Label
  Friend WithEvents _zoneConBoxCheckBox As System.Windows.Forms.CheckBox
  Friend WithEvents _mainRmC1Combo As C1.Win.C1List.C1Combo
  Friend WithEvents _subRmC1Combo As C1.Win.C1List.C1Combo
  Friend WithEvents _subRmOptionC1Combo As C1.Win.C1List.C1Combo
  Friend WithEvents _mainRmOptionC1Combo As C1.Win.C1List.C1Combo
  Friend WithEvents _testLabel As System.Windows.Forms.Label
  Friend WithEvents _panelC1Combo As C1.Win.C1List.C1Combo
  Friend WithEvents PanelLabel As System.Windows.Forms.Label

  ''' <summary>
  ''' The root and document are Protected, so derived forms can reach them.
  ''' </summary>
  Protected _root As Root
  Protected _document As Document
  Private _saveSize As System.Drawing.Size
  Private _activeSystem As TubingSystem
  Private _indoorUnit As IndoorUnit
  'Multi edita maincombos
  'List
  Private _panelList As Dictionary(Of Integer, FixedRemoteController)
  ''' <summary>
  ''' Each dictionary is keyed by an Integer and holds FixedRemoteController entries.
  ''' </summary>
  Private _mainRmList As Dictionary(Of Integer, FixedRemoteController)
  Private _subRmList As Dictionary(Of Integer, FixedRemoteController)
  Private _mainRmOptionList As Dictionary(Of Integer, FixedRemoteController)
  Private _subRmOptionList As Dictionary(Of Integer, FixedRemoteController)
  'List Width
End Class
End Namespace
