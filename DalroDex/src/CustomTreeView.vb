' Tree view that ignores left double-clicks and keeps check states consistent. Checking a node
' checks all its descendants and ancestors. Unchecking a node unchecks its descendants and each
' ancestor left with no checked child.
Imports System.Windows.Forms

<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class CustomTreeView
    Inherits TreeView

    ''' <summary>
    ''' WndProc swallows this message rather than passing it on, so the base control never handles a
    ''' left double-click.
    ''' </summary>
    Private Const WM_LBUTTONDBLCLK As Integer = 515

    Public Sub New()
        MyBase.New()

    End Sub

    'disable double click
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_LBUTTONDBLCLK Then
            m.Result = IntPtr.Zero
        Else
            MyBase.WndProc(m)
        End If
    End Sub

    ''' <summary>
    ''' The handler unhooks itself while it sets Checked on other nodes, so those changes do not
    ''' re-enter it; it is re-attached afterwards.
    ''' </summary>
    Private Sub Me_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles MyBase.AfterCheck
        RemoveHandler Me.AfterCheck, AddressOf Me_AfterCheck
        CheckAllChildNodes(e.Node, e.Node.Checked)
        CheckParentNodes(e.Node, e.Node.Checked)
        AddHandler Me.AfterCheck, AddressOf Me_AfterCheck
    End Sub

    Private Sub CheckAllChildNodes(ByVal node As TreeNode, ByVal checked As Boolean)
        For Each n As TreeNode In node.Nodes
            n.Checked = checked
            If n.Nodes.Count > 0 Then
                CheckAllChildNodes(n, checked)
            End If
        Next
    End Sub

    Private Sub CheckParentNodes(ByVal node As TreeNode, ByVal checked As Boolean)
        If node.Parent IsNot Nothing Then
            If checked Then
                node.Parent.Checked = True
                CheckParentNodes(node.Parent, True)
            Else
                ' Scans every sibling, the node itself included, which is already unchecked at
                ' this point.
                Dim areAnyNodesChecked As Boolean = False
                For Each n As TreeNode In node.Parent.Nodes
                    If n.Checked Then
                        areAnyNodesChecked = True
                        Exit For
                    End If
                Next
                If Not areAnyNodesChecked Then
                    node.Parent.Checked = False
                    CheckParentNodes(node.Parent, False)
                End If
            End If
        End If
    End Sub

End Class
