Imports DevComponents.AdvTree
Imports DevComponents.DotNetBar

''' <summary>
''' Behaviour and looks shared by the program's trees.
''' </summary>
Public Module SetAdvTree

    ''' <summary>A click on a node with children opens or closes it.</summary>
    Public Sub Event_Advtree_NodeClick_ExpandChildNodes(sender As Object, e As TreeNodeMouseClickEventArgs)
        If e.Node.Nodes.Count > 0 Then e.Node.Toggle()
    End Sub

    Public Sub SetNodeAsCriticalElementStyle(node As Node)
        node.Style = New ElementStyle With {.TextColor = Color.Red}
    End Sub

    Public Sub SetNodeAsNormalElementStyle(node As Node)
        node.Style = Nothing
    End Sub

End Module
