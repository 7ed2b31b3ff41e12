' Stand-in for ComponentOne's C1Command docking tabs, an outside library that cannot be had here.
' C1DockingTab is a TabControl whose tabs the user can drag into a new order (CanMoveTabs),
' C1DockingTabPage a TabPage with a tab image and caption, C1CommandDock a Panel.
' Only the members the project calls; look settings are kept and not drawn.
Namespace C1.Win.C1Command

    Public Enum VisualStyle
        Custom
        Office2007Silver
        Office2010Blue
    End Enum
    Public Enum DockingStyle
        DockingStyleExtendedSplitting
    End Enum
    Public Enum TabSizeModeEnum
        Fill
    End Enum
    Public Enum TabStyleEnum
        Office2007
    End Enum
    Public Enum TabTextDirectionEnum
        Horizontal
    End Enum

    Public Class C1CommandDock
        Inherits Panel
        Implements System.ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Public Property AllowFloat As Boolean
        Public Property AutoDockBottom As Boolean
        Public Property AutoDockLeft As Boolean
        Public Property AutoDockRight As Boolean
        Public Property AutoDockTop As Boolean
        Public Property DockingStyle As DockingStyle
        Public Property Id As Integer
    End Class

    Public Class C1DockingTabPage
        Inherits TabPage
        Private _image As Image
        Public Property CaptionText As String
        Public Property CaptionVisible As Boolean
        Public Property TabBackColor As Color
        Public Property TabBackColorSelected As Color
        Public Property TabForeColor As Color

        ''' <summary>The tab's image, shown through the owning tab control's image list.</summary>
        Public Property Image As Image
            Get
                Return _image
            End Get
            Set(value As Image)
                _image = value
                Dim owner As TabControl = TryCast(Parent, TabControl)
                If value Is Nothing OrElse owner Is Nothing Then
                    ImageKey = ""
                    Return
                End If
                If owner.ImageList Is Nothing Then owner.ImageList = New ImageList With {.ColorDepth = ColorDepth.Depth32Bit}
                Dim key As String = "C1DockingTabPage" & value.GetHashCode()
                If Not owner.ImageList.Images.ContainsKey(key) Then owner.ImageList.Images.Add(key, value)
                ImageKey = key
            End Set
        End Property

        Public ReadOnly Property TabBounds As Rectangle
            Get
                Dim owner As TabControl = TryCast(Parent, TabControl)
                Return If(owner Is Nothing, Rectangle.Empty, owner.GetTabRect(owner.TabPages.IndexOf(Me)))
            End Get
        End Property
    End Class

    ''' <summary>The pages of a C1DockingTab, typed as its pages.</summary>
    Public Class C1DockingTabPageCollection
        Inherits TabControl.TabPageCollection
        Public Sub New(ByVal owner As TabControl)
            MyBase.New(owner)
        End Sub
        Default Public Shadows ReadOnly Property Item(ByVal index As Integer) As C1DockingTabPage
            Get
                Return CType(MyBase.Item(index), C1DockingTabPage)
            End Get
        End Property
    End Class

    Public Class C1DockingTab
        Inherits TabControl
        Implements System.ComponentModel.ISupportInitialize
        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
        Private _dragPage As TabPage
        Public Shadows ReadOnly Property TabPages As New C1DockingTabPageCollection(Me)
        ''' <summary>The selected page, typed as a docking tab page.</summary>
        Public Shadows Property SelectedTab As C1DockingTabPage
            Get
                Return TryCast(MyBase.SelectedTab, C1DockingTabPage)
            End Get
            Set(ByVal value As C1DockingTabPage)
                MyBase.SelectedTab = value
            End Set
        End Property
        ''' <summary>An index past the last page (as a designer may set) selects the last page.</summary>
        Public Shadows Property SelectedIndex As Integer
            Get
                Return MyBase.SelectedIndex
            End Get
            Set(ByVal value As Integer)
                MyBase.SelectedIndex = Math.Min(value, TabCount - 1)
            End Set
        End Property
        Private _moving As Boolean
        Public Property Animate As Boolean
        Public Property AutoHiding As Boolean
        Public Property BorderStyle As BorderStyle
        Public Property CanAutoHide As Boolean
        Public Property CanMoveTabs As Boolean
        Public Property SelectedTabBold As Boolean
        Public Property ShowCaption As Boolean
        Public Property ShowSingleTab As Boolean
        Public Property ShowTabList As Boolean
        Public Property TabAreaSpacing As Integer
        Public Property TabsCanFocus As Boolean
        Public Property TabsSpacing As Integer
        Public Property TabSizeMode As TabSizeModeEnum
        Public Property TabStyle As TabStyleEnum
        Public Property TextDirection As TabTextDirectionEnum
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBase As VisualStyle

        Public Sub BeginUpdate()
            SuspendLayout()
        End Sub
        Public Sub EndUpdate()
            ResumeLayout()
        End Sub
        Public Sub ScrollToSelectedTab()
            ' In this stub, the method only gives the selected page focus and never scrolls the
            ' tab strip, whereas the library's method scrolls the tab area so the selected tab
            ' comes into view.
            If SelectedTab IsNot Nothing Then SelectedTab.Focus()
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            _dragPage = If(CanMoveTabs AndAlso e.Button = MouseButtons.Left, SelectedTab, Nothing)
        End Sub
        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            _dragPage = Nothing
        End Sub

        ''' <summary>Dragging a tab over another moves it there; SelectedIndexChanged then reports its new place.</summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _dragPage Is Nothing OrElse e.Button <> MouseButtons.Left Then Return
            For i As Integer = 0 To TabPages.Count - 1
                If TabPages(i) IsNot _dragPage AndAlso GetTabRect(i).Contains(e.Location) Then
                    _moving = True
                    TabPages.Remove(_dragPage)
                    TabPages.Insert(i, _dragPage)
                    SelectedTab = _dragPage
                    _moving = False
                    OnSelectedIndexChanged(EventArgs.Empty)
                    Exit For
                End If
            Next
        End Sub
        Protected Overrides Sub OnSelectedIndexChanged(ByVal e As EventArgs)
            If Not _moving Then MyBase.OnSelectedIndexChanged(e)
        End Sub
    End Class

End Namespace
