' Stand-in for ComponentOne's C1TreeView, C1.Framework and C1SuperTooltip, outside libraries that
' cannot be had here. C1TreeView is a Windows Forms TreeView whose nodes carry values, image
' indexes and a column's content presenter; the presenter's text elements are drawn in their
' colours on the node's line. Only the members the project calls.
Namespace C1.Framework

    Public Enum Alignment
        Near
        Far
    End Enum

    ''' <summary>
    ''' Font and RoundedCorners are only stored here, because the tip is a plain Windows Forms
    ''' ToolTip. C1SuperTooltip itself draws its tips with them.
    ''' </summary>
    Public Class Style
        Public Property ForeColor As Color = SystemColors.WindowText
        Public Property BackColor As Color = Color.Empty
        Public Property VerticalAlignment As Alignment
    End Class

    Public MustInherit Class Element
        Public Property Style As Style
    End Class

    Public Class TextElement
        Inherits Element
        Public Property Text As String = ""
    End Class

    Public Class RowPanel
        Inherits Element
        Public ReadOnly Property Children As New List(Of Element)
    End Class

    Public Class GridPanel
        Inherits Element
        Public ReadOnly Property Rows As New GridRowCollection

        ''' <summary>The cell at (row, col); a new one on first use.</summary>
        Default Public ReadOnly Property Item(ByVal row As Integer, ByVal col As Integer) As GridCell
            Get
                Dim cells As List(Of GridCell) = Rows(row).Cells
                While cells.Count <= col
                    cells.Add(New GridCell)
                End While
                Return cells(col)
            End Get
        End Property
    End Class

    Public Class GridRowCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridRow)
        Public Shadows Function Add() As GridRow
            Dim r As New GridRow
            MyBase.Add(r)
            Return r
        End Function
    End Class

    Public Class GridRow
        Public Property Visible As Boolean = True
        Friend ReadOnly Cells As New List(Of GridCell)
    End Class

    Public Class GridCell
        Public Property Element As Element
    End Class

End Namespace

Namespace C1.Win.C1SuperTooltip
    Public Class C1SuperTooltip
        Inherits ToolTip
        Public Property Font As Font
        Public Property RightToLeft As RightToLeft
        Public Property RoundedCorners As Boolean
        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            MyBase.New(container)
        End Sub
    End Class
End Namespace

Namespace C1.Win.TreeView

    Public Class C1TreeViewEventArgs
        Inherits EventArgs
    End Class

    Public Class C1TreeViewItemDragEventArgs
        Inherits EventArgs
        Public ReadOnly Nodes As C1TreeNode()
        Public Sub New(ByVal nodes As C1TreeNode())
            Me.Nodes = nodes
        End Sub
    End Class

    Public Class C1TreeViewToolTipTextEventArgs
        Inherits EventArgs
        Public ReadOnly Node As C1TreeNode
        Public Property ToolTipText As String
        Public Sub New(ByVal node As C1TreeNode, ByVal text As String)
            Me.Node = node
            ToolTipText = text
        End Sub
    End Class

    ''' <summary>Colours of a tree or a column.</summary>
    Public Class TreeStyles
        Public ReadOnly Property [Default] As New C1.Framework.Style
        Public ReadOnly Property Hot As New C1.Framework.Style
        Public ReadOnly Property UnfocusedSelected As New C1.Framework.Style
    End Class

    ''' <summary>Builds what a node of a column shows, from the node's value.</summary>
    Public MustInherit Class CustomContentPresenter
        Public Property Node As C1TreeNode
        Protected Property Child As C1.Framework.Element
        Public Overridable ReadOnly Property ToolTipText As String
            Get
                Return CStr(Node.GetValue(0))
            End Get
        End Property
        Public MustOverride Sub SetValue(ByVal value As Object)
        Public MustOverride Sub SetFormat(ByVal format As String)

        ''' <summary>The text elements of the shown content, in reading order.</summary>
        Friend Iterator Function TextElements(Optional ByVal e As C1.Framework.Element = Nothing) As IEnumerable(Of C1.Framework.TextElement)
            If e Is Nothing Then e = Child
            If TypeOf e Is C1.Framework.TextElement Then
                Yield CType(e, C1.Framework.TextElement)
            ElseIf TypeOf e Is C1.Framework.RowPanel Then
                For Each c As C1.Framework.Element In CType(e, C1.Framework.RowPanel).Children
                    For Each t In TextElements(c)
                        Yield t
                    Next
                Next
            ElseIf TypeOf e Is C1.Framework.GridPanel Then
                For Each r As C1.Framework.GridRow In CType(e, C1.Framework.GridPanel).Rows
                    If Not r.Visible Then Continue For
                    For Each c As C1.Framework.GridCell In r.Cells
                        If c.Element Is Nothing Then Continue For
                        For Each t In TextElements(c.Element)
                            Yield t
                        Next
                    Next
                Next
            End If
        End Function
    End Class

    Public Class C1TreeColumn
        Public Property Name As String
        Public Property HeaderText As String
        Public Property DisplayFieldName As String
        Public Property CustomContentPresenter As CustomContentPresenter
        Public ReadOnly Property Styles As New TreeStyles
    End Class

    ''' <summary>A node: a TreeNode with values per column, image indexes and a Tag of its own.</summary>
    Public Class C1TreeNode
        Friend ReadOnly TreeNode As New TreeNode
        Friend Owner As C1TreeNodeCollection
        Private ReadOnly _values As New Dictionary(Of Integer, Object)
        Public Property Tag As Object
        Public ReadOnly Property Nodes As C1TreeNodeCollection
        Public ReadOnly Property Images As New NodeImageCollection(Me)

        Friend Sub New()
            TreeNode.Tag = Me
            Nodes = New C1TreeNodeCollection(TreeNode.Nodes, Me)
        End Sub

        Public ReadOnly Property ParentCollection As C1TreeNodeCollection
            Get
                Return Owner
            End Get
        End Property
        Public ReadOnly Property HasChildren As Boolean
            Get
                Return TreeNode.Nodes.Count > 0
            End Get
        End Property
        Public Property Selected As Boolean
            Get
                Return TreeNode.TreeView IsNot Nothing AndAlso TreeNode.TreeView.SelectedNode Is TreeNode
            End Get
            Set(value As Boolean)
                If TreeNode.TreeView IsNot Nothing Then TreeNode.TreeView.SelectedNode = If(value, TreeNode, Nothing)
            End Set
        End Property
        Public Sub Expand(Optional ByVal expandChildren As Boolean = False)
            If expandChildren Then TreeNode.ExpandAll() Else TreeNode.Expand()
        End Sub
        Public Sub Collapse(Optional ByVal collapseChildren As Boolean = True)
            TreeNode.Collapse(Not collapseChildren)
        End Sub
        Public Function GetValue(ByVal column As Integer) As Object
            Dim v As Object = Nothing
            _values.TryGetValue(column, v)
            Return v
        End Function
        ''' <summary>Column 0's value is also the node's text.</summary>
        Public Sub SetValue(ByVal value As Object, Optional ByVal column As Integer = 0)
            _values(column) = value
            If column = 0 Then TreeNode.Text = If(value Is Nothing, "", value.ToString())
        End Sub
    End Class

    Public Class NodeImageCollection
        Inherits System.Collections.ObjectModel.Collection(Of Integer)
        Private ReadOnly _node As C1TreeNode
        Friend Sub New(ByVal node As C1TreeNode)
            _node = node
        End Sub
        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Integer)
            MyBase.InsertItem(index, item)
            _node.TreeNode.ImageIndex = Me(0)
            _node.TreeNode.SelectedImageIndex = Me(0)
        End Sub
    End Class

    Public Class C1TreeNodeCollection
        Implements IEnumerable(Of C1TreeNode)
        Private ReadOnly _nodes As TreeNodeCollection
        Public ReadOnly Property Parent As C1TreeNode

        Friend Sub New(ByVal nodes As TreeNodeCollection, ByVal parent As C1TreeNode)
            _nodes = nodes
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _nodes.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As C1TreeNode
            Get
                Return CType(_nodes(index).Tag, C1TreeNode)
            End Get
        End Property
        Public Function Add(ByVal text As String) As C1TreeNode
            Dim n As New C1TreeNode
            n.SetValue(text, 0)
            Insert(_nodes.Count, n)
            Return n
        End Function
        ''' <summary>Puts the node at the index; a node already in a collection moves.</summary>
        Public Sub Insert(ByVal index As Integer, ByVal node As C1TreeNode)
            If node.Owner IsNot Nothing Then node.Owner.Remove(node)
            _nodes.Insert(Math.Min(index, _nodes.Count), node.TreeNode)
            node.Owner = Me
        End Sub
        Public Function Remove(ByVal node As C1TreeNode) As Boolean
            If node.Owner IsNot Me Then Return False
            node.TreeNode.Remove()
            node.Owner = Nothing
            Return True
        End Function
        Public Sub Move(ByVal oldIndex As Integer, ByVal newIndex As Integer)
            Dim n As C1TreeNode = Item(oldIndex)
            Remove(n)
            Insert(newIndex, n)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of C1TreeNode) Implements IEnumerable(Of C1TreeNode).GetEnumerator
            Return _nodes.Cast(Of TreeNode).Select(Function(t) CType(t.Tag, C1TreeNode)).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class C1TreeView
        Inherits System.Windows.Forms.TreeView
        Implements System.ComponentModel.ISupportInitialize

        Public Shadows ReadOnly Property Nodes As C1TreeNodeCollection
        Public ReadOnly Property Columns As New System.Collections.ObjectModel.Collection(Of C1TreeColumn)
        Public ReadOnly Property Styles As New TreeStyles
        Public ReadOnly Property ButtonImageList As New ImageList
        Public ReadOnly Property CheckImageList As New ImageList
        Public Property SuperTooltip As C1.Win.C1SuperTooltip.C1SuperTooltip

        Public Event SelectionChanged As EventHandler(Of C1TreeViewEventArgs)
        Public Shadows Event ItemDrag As EventHandler(Of C1TreeViewItemDragEventArgs)
        Public Event ApplyNodeCellToolTipText As EventHandler(Of C1TreeViewToolTipTextEventArgs)

        Public Sub New()
            Nodes = New C1TreeNodeCollection(MyBase.Nodes, Nothing)
            DrawMode = TreeViewDrawMode.OwnerDrawText
            HideSelection = False
        End Sub

        Public Property ShowToolTips As Boolean
            Get
                Return ShowNodeToolTips
            End Get
            Set(value As Boolean)
                ShowNodeToolTips = value
            End Set
        End Property

        Public ReadOnly Property SelectedNodes As C1TreeNode()
            Get
                If SelectedNode Is Nothing Then Return New C1TreeNode() {}
                Return {CType(SelectedNode.Tag, C1TreeNode)}
            End Get
        End Property

        Public Function GetNodeAtPoint(ByVal pt As Point) As C1TreeNode
            Dim n As TreeNode = GetNodeAt(pt)
            Return If(n Is Nothing, Nothing, CType(n.Tag, C1TreeNode))
        End Function

        ''' <summary>
        ''' Only the first column's presenter is ever consulted, so each node shows just column 0's
        ''' content. C1TreeView itself lays out every column in Columns side by side.
        ''' </summary>
        Private Function Presenter(ByVal node As C1TreeNode) As CustomContentPresenter
            If Columns.Count = 0 OrElse Columns(0).CustomContentPresenter Is Nothing Then Return Nothing
            Dim p As CustomContentPresenter = Columns(0).CustomContentPresenter
            p.Node = node
            p.SetValue(node.GetValue(0))
            Return p
        End Function

        Protected Overrides Sub OnDrawNode(ByVal e As DrawTreeNodeEventArgs)
            MyBase.OnDrawNode(e)
            Dim node As C1TreeNode = TryCast(e.Node.Tag, C1TreeNode)
            Dim p As CustomContentPresenter = If(node Is Nothing, Nothing, Presenter(node))
            If p Is Nothing Then
                e.DrawDefault = True
                Return
            End If
            Dim selected As Boolean = (e.State And TreeNodeStates.Selected) <> 0
            Dim font As Font = If(e.Node.NodeFont, Me.Font)
            Dim x As Single = e.Bounds.X
            Dim parts = p.TextElements().ToList()
            Dim width As Single = parts.Sum(Function(t) e.Graphics.MeasureString(t.Text, font).Width)
            Dim back As New Rectangle(e.Bounds.X, e.Bounds.Y, CInt(width) + 2, e.Bounds.Height)
            ' Colours come only from the text elements' styles and the system highlight. The
            ' Default, Hot and UnfocusedSelected styles of the tree and its columns are never
            ' read, whereas C1TreeView draws its nodes with them.
            e.Graphics.FillRectangle(If(selected, SystemBrushes.Highlight, New SolidBrush(BackColor)), back)
            For Each t As C1.Framework.TextElement In parts
                Using b As New SolidBrush(If(selected, SystemColors.HighlightText, If(t.Style Is Nothing, ForeColor, t.Style.ForeColor)))
                    e.Graphics.DrawString(t.Text, font, b, x, e.Bounds.Y + 1)
                End Using
                x += e.Graphics.MeasureString(t.Text, font).Width
            Next
        End Sub

        ''' <summary>The node's tool tip: the presenter's text, as ApplyNodeCellToolTipText leaves it.</summary>
        Protected Overrides Sub OnNodeMouseHover(ByVal e As TreeNodeMouseHoverEventArgs)
            MyBase.OnNodeMouseHover(e)
            Dim node As C1TreeNode = TryCast(e.Node.Tag, C1TreeNode)
            If node Is Nothing Then Return
            Dim p As CustomContentPresenter = Presenter(node)
            Dim a As New C1TreeViewToolTipTextEventArgs(node, If(p Is Nothing, e.Node.Text, p.ToolTipText))
            RaiseEvent ApplyNodeCellToolTipText(Me, a)
            e.Node.ToolTipText = a.ToolTipText
        End Sub

        Protected Overrides Sub OnAfterSelect(ByVal e As TreeViewEventArgs)
            MyBase.OnAfterSelect(e)
            RaiseEvent SelectionChanged(Me, New C1TreeViewEventArgs)
        End Sub

        Protected Overrides Sub OnItemDrag(ByVal e As ItemDragEventArgs)
            MyBase.OnItemDrag(e)
            Dim n As TreeNode = TryCast(e.Item, TreeNode)
            If n IsNot Nothing Then RaiseEvent ItemDrag(Me, New C1TreeViewItemDragEventArgs({CType(n.Tag, C1TreeNode)}))
        End Sub

        ''' <summary>A tree that allows drops takes a dragged item as a move; a DragOver handler may refuse it.</summary>
        Protected Overrides Sub OnDragOver(ByVal e As DragEventArgs)
            e.Effect = e.AllowedEffect And DragDropEffects.Move
            MyBase.OnDragOver(e)
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub
        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
