' Stand-in for the DevComponents AdvTree control, which no package registry serves: a TreeView
' with check boxes under a header, showing each node's cells of the visible columns side by side.
' A node's CheckState has three states; AfterCheck is raised whenever it changes, by a click or by
' code. The looks it cannot draw (images, connectors, styles) are only kept.
Imports System.ComponentModel

Namespace DevComponents.AdvTree

    Public Class AdvTree
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly tree As New TreeView With {.Dock = DockStyle.Fill, .CheckBoxes = True, .DrawMode = TreeViewDrawMode.OwnerDrawText, .BorderStyle = BorderStyle.None}
        Private ReadOnly header As New Panel With {.Dock = DockStyle.Top, .Height = 22}

        Public Event AfterCheck(sender As Object, e As AdvTreeCellEventArgs)
        Public Event NodeClick(sender As Object, e As TreeNodeMouseClickEventArgs)

        Public ReadOnly Property Nodes As New NodeCollection(tree.Nodes)
        Public ReadOnly Property Columns As New List(Of ColumnHeader)
        Public ReadOnly Property Styles As New List(Of DotNetBar.ElementStyle)
        Public ReadOnly Property BackgroundStyle As New DotNetBar.ElementStyle
        Public Property NodeStyle As DotNetBar.ElementStyle
        Public Property NodesConnector As NodeConnector
        Public Property DragDropEnabled As Boolean
        Public Property DragDropNodeCopyEnabled As Boolean
        Public Property LicenseKey As String
        Public Property PathSeparator As String
        Public Property ExpandImage As Image
        Public Property ExpandImageCollapse As Image
        Public Property CheckBoxImageUnChecked As Image
        Public Property CheckBoxImageChecked As Image
        Public Property CheckBoxImageIndeterminate As Image

        Public Sub New()
            Controls.Add(tree)
            Controls.Add(header)
            AddHandler header.Paint, AddressOf PaintHeader
            AddHandler tree.DrawNode, AddressOf DrawCells
            ' A click changes TreeNode.Checked; the node's CheckState follows it and raises AfterCheck.
            AddHandler tree.AfterCheck, Sub(sender, e)
                                            If e.Action <> TreeViewAction.Unknown Then CType(e.Node, Node).Checked = e.Node.Checked
                                        End Sub
            ' A click on the expand button or the check box is no click on the node.
            AddHandler tree.NodeMouseClick, Sub(sender, e)
                                                If tree.HitTest(e.Location).Location = TreeViewHitTestLocations.Label Then RaiseEvent NodeClick(Me, e)
                                            End Sub
        End Sub

        Public Property NodeSpacing As Integer
            Get
                Return tree.ItemHeight - Font.Height
            End Get
            Set(value As Integer)
                tree.ItemHeight = Font.Height + value
            End Set
        End Property

        Public Sub ExpandAll()
            tree.ExpandAll()
        End Sub

        Public Sub CollapseAll()
            tree.CollapseAll()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Friend Sub OnAfterCheck(cell As Cell)
            RaiseEvent AfterCheck(Me, New AdvTreeCellEventArgs(cell))
        End Sub

        Private Sub PaintHeader(sender As Object, e As PaintEventArgs)
            Dim left = 0
            For Each column In Columns.Where(Function(c) c.Visible)
                TextRenderer.DrawText(e.Graphics, column.Text, Font, New Rectangle(left + 2, 0, column.Width.Absolute - 4, header.Height), ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                left += column.Width.Absolute
                e.Graphics.DrawLine(SystemPens.ControlDark, left - 1, 0, left - 1, header.Height)
            Next
        End Sub

        Private Sub DrawCells(sender As Object, e As DrawTreeNodeEventArgs)
            Dim node = CType(e.Node, Node)
            Dim color = If(node.Style Is Nothing, ForeColor, node.Style.TextColor)
            Dim left = e.Bounds.X, right = 0
            For i = 0 To Math.Min(Columns.Count, node.Cells.Count) - 1
                If Not Columns(i).Visible Then Continue For
                right += Columns(i).Width.Absolute
                TextRenderer.DrawText(e.Graphics, If(i = 0, node.Text, node.Cells(i).Text), Font, New Rectangle(left, e.Bounds.Y, right - left - 4, e.Bounds.Height), color, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                left = right + 2
            Next
            ' The tree's own check box has two states: the image of the node's state is drawn over it.
            Dim check = {CheckBoxImageUnChecked, CheckBoxImageChecked, CheckBoxImageIndeterminate}(node.CheckState)
            If check IsNot Nothing Then e.Graphics.DrawImage(check, e.Bounds.X - 18, e.Bounds.Y + (e.Bounds.Height - check.Height) \ 2)
        End Sub
    End Class

    Public Class Node
        Inherits TreeNode

        Private state As CheckState

        Public ReadOnly Property Cells As New List(Of Cell)
        Public Property Image As Image
        Public Property Style As DotNetBar.ElementStyle
        Public Property CheckBoxVisible As Boolean
        Public Property CheckBoxThreeState As Boolean

        Public Sub New(Optional text As String = "")
            MyBase.New(text)
            Cells.Add(New Cell With {.Parent = Me})
        End Sub

        Public Shadows ReadOnly Property Nodes As NodeCollection
            Get
                Return New NodeCollection(MyBase.Nodes)
            End Get
        End Property

        Public ReadOnly Property HasChildNodes As Boolean
            Get
                Return MyBase.Nodes.Count > 0
            End Get
        End Property

        Public Shadows Property Checked As Boolean
            Get
                Return state = CheckState.Checked
            End Get
            Set(value As Boolean)
                CheckState = If(value, CheckState.Checked, CheckState.Unchecked)
            End Set
        End Property

        Public Property CheckState As CheckState
            Get
                Return state
            End Get
            Set(value As CheckState)
                If value = state Then Return
                state = value
                MyBase.Checked = value = CheckState.Checked
                TreeView?.Invalidate()
                TryCast(TreeView?.Parent, AdvTree)?.OnAfterCheck(Cells(0))
            End Set
        End Property
    End Class

    Public Class NodeCollection
        Implements IEnumerable

        Private ReadOnly items As TreeNodeCollection

        Friend Sub New(items As TreeNodeCollection)
            Me.items = items
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Node
            Get
                Return CType(items(index), Node)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Sub Add(node As Node)
            items.Add(node)
        End Sub

        Public Sub Clear()
            items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class Cell
        Public Property Text As String
        Public Property Parent As Node

        Public Sub New(Optional text As String = "")
            Me.Text = text
        End Sub

        Public ReadOnly Property CheckState As CheckState
            Get
                Return Parent.CheckState
            End Get
        End Property
    End Class

    Public Class ColumnHeader
        Public Property Name As String
        Public Property Text As String
        Public Property Visible As Boolean = True
        Public ReadOnly Property Width As New ColumnWidth
    End Class

    Public Class ColumnWidth
        Public Property Absolute As Integer
    End Class

    Public Class NodeConnector
        Public Property LineColor As Color
    End Class

    Public Class AdvTreeCellEventArgs
        Inherits EventArgs

        Public ReadOnly Property Cell As Cell

        Public Sub New(cell As Cell)
            Me.Cell = cell
        End Sub
    End Class

End Namespace
