''' <summary>
''' The example host: one form with a MelroFen filling it, in edit mode, answering N with a new item.
''' </summary>
Public Class F_Main
    Inherits Form

    Private WithEvents TREE As New MelroFen()

    Public Sub New()
        Me.Text = "MelroFen example"
        Me.ClientSize = New Drawing.Size(320, 400)
        TREE.Dock = DockStyle.Fill
        Me.Controls.Add(TREE)
        For Each tText As String In {"Documents", "Pictures", "Music"}
            TREE.Nodes.Add(tText)
        Next
        TREE.Nodes(0).Nodes.Add("Letters")
        TREE.EditModeEnable = True
        TREE.LabelEditAllowed = True
    End Sub

    Private Sub TREE_UCCreateNode() Handles TREE.UCCreateNode
        TREE.addNewNodeAtCurrentPos(New TreeNode("<New Group/Folder>"))
    End Sub

    <STAThread()>
    Public Shared Sub Main()
        Application.Run(New F_Main())
    End Sub
End Class
