Imports System.Globalization
Imports System.Threading

''' <summary>One test for each thing the control does, through the control on a shown form.</summary>
Public Class FeatureTests

    <Fact>
    Public Sub LoadShowsTreeEditPanelAndTooltips()
        Dim uc = Host.Show()
        Assert.True(uc.TREE_Main.Visible AndAlso uc.PAN_EditButtons.Visible)
        ' The small list's image at index 11 has the key "SearchUnmark" and the large list's image
        ' there is 24x24, while the default list holds exactly 11 images.
        Assert.Equal("SearchUnmark", uc.IMGLST_Small.Images.Keys(11))
        Assert.Equal(11, uc.IMGLST_Default.Images.Count)
        Assert.Equal(New Size(24, 24), uc.IMGLST_Large.Images(11).Size)
        Assert.Equal("Add a new item", uc.TTMain.GetToolTip(uc.CMD_NodeNew))
        Dim culture = Thread.CurrentThread.CurrentCulture
        ' Tooltip texts follow the thread culture at construction, so a control built under de-DE
        ' gets German tooltips. The culture is saved first and restored in Finally, so a failed
        ' assertion cannot leave later tests running in German.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim small As New ImageList()
            ' The constructor that takes two ImageLists gives the first one to the inner tree as
            ' its ImageList, the same instance and not a copy.
            Dim german As New TORTERIO.MelroFen(small, New ImageList())
            Assert.Equal("Ausgewähltes Element löschen", german.TTMain.GetToolTip(german.CMD_NodeDelete))
            Assert.Same(small, german.TREE_Main.ImageList)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub EditModeSwitchesButtonsColourAndIcon()
        Dim uc = Host.Show(EditMode:=False)
        Assert.False(uc.CMD_NodeNew.Enabled OrElse uc.CMD_NodeCopy.Enabled OrElse uc.CMD_NodeDelete.Enabled)
        ' Checking the edit-mode box alone switches EditMode on, enables all three edit buttons
        ' and tints the tree LightYellow.
        uc.CHK_EditMode.Checked = True
        Assert.True(uc.EditMode AndAlso uc.CMD_NodeNew.Enabled AndAlso uc.CMD_NodeCopy.Enabled AndAlso uc.CMD_NodeDelete.Enabled)
        Assert.Equal(Color.LightYellow, uc.TREE_Main.BackColor)
        Assert.Equal(16, uc.CHK_EditMode.Image.Width)
        ' With the edit panel 30 px wide and edit mode off, the box's icon comes back 24 px wide
        ' instead of 16 px.
        uc.PAN_EditButtons.Width = 30
        uc.EditModeEnable = False
        Assert.False(uc.EditMode OrElse uc.CMD_NodeDelete.Enabled)
        Assert.Equal(SystemColors.Window, uc.TREE_Main.BackColor)
        Assert.Equal(24, uc.CHK_EditMode.Image.Width)
    End Sub

    <Fact>
    Public Sub NewItemLandsAfterSelectionWithUniqueText()
        Dim uc = Host.Show()
        Dim changed = 0
        AddHandler uc.UCItemsChanged, Sub(s, e) changed += 1
        ' New items come from the UCCreateNode handler, which passes a node to
        ' addNewNodeAtCurrentPos, as F_Main does.
        AddHandler uc.UCCreateNode, Sub() uc.addNewNodeAtCurrentPos(New TreeNode("<New Group/Folder>"))
        uc.SelectedNode = uc.Nodes(1).Nodes(0)
        ' The button click and the direct newNode call each insert right after the selection and
        ' select the new node. The second insert therefore follows the first and is renamed " [1]"
        ' because a sibling already has that text. The two inserts raise UCItemsChanged four times
        ' in all.
        uc.CMD_NodeNew.PerformClick()
        uc.newNode(Nothing, Nothing)
        Assert.Equal("Sub 2A,<New Group/Folder>,<New Group/Folder> [1],Sub 2B,Sub 2C", Host.Texts(uc.Nodes(1).Nodes))
        Assert.Same(uc.Nodes(1).Nodes(2), uc.SelectedNode)
        Assert.Equal(4, changed)
        ' With no selection, newNode appends at root level after Main 1-4, so the new node is
        ' Nodes(4) and becomes selected.
        uc.SelectedNode = Nothing
        uc.newNode(Nothing, Nothing)
        Assert.Same(uc.Nodes(4), uc.SelectedNode)
    End Sub

    <Fact>
    Public Sub CopyInsertsNumberedCopyWithTag()
        Dim uc = Host.Show()
        Dim n = uc.Nodes(1)
        n.Tag = "data"
        ' The copy goes directly after the original, gets the first free number " [1]" and carries
        ' the original's Tag.
        uc.copyNode(n)
        Assert.Equal("Main 1,Main 2,Main 2 [1],Main 3,Main 4", Host.Texts(uc.Nodes))
        Assert.Equal("data", uc.Nodes(2).Tag)
        ' A Tag that is an object reaches the copy as the same instance, so the original and the
        ' copy share it.
        Dim plain = uc.Nodes(0), tag As New Label()
        plain.Tag = tag
        uc.copyNode(plain)
        Assert.Same(tag, uc.Nodes(1).Tag)
    End Sub

    <Fact>
    Public Sub DeleteAsksAndSelectsPrevious()
        Dim uc = Host.Show()
        Dim n = uc.Nodes(1).Nodes(1)
        ' The timer must be started before delNode because the confirmation box blocks until it is
        ' answered. LastMessage then holds the question that was asked.
        Host.Answer("Yes")
        uc.delNode(n)
        Assert.Equal("Delete item: 'Sub 2B'?", Host.LastMessage)
        Assert.Equal("Sub 2A,Sub 2C", Host.Texts(uc.Nodes(1).Nodes))
        ' After Sub 2B is deleted its previous sibling, Sub 2A, is selected rather than the next
        ' sibling, Sub 2C.
        Assert.Equal("Sub 2A", uc.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub RightClickRenamesSelectedNode()
        Dim uc = Host.Show()
        Dim events As New List(Of String)
        AddHandler uc.UCNodeAfterLabelEdit, Sub(s, e) events.Add(e.Label)
        AddHandler uc.UCItemsChanged, Sub(s, e) events.Add("changed")
        uc.LabelEditAllowed = True
        Dim n = uc.Nodes(2)
        uc.SelectedNode = n
        ' With LabelEditAllowed on, a right mouse-up over the selected node starts editing its
        ' label.
        Host.Raise(uc.TREE_Main, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, n.Bounds.X + 5, n.Bounds.Y + 5, 0))
        Assert.True(n.IsEditing)
        uc.TREE_Main.Controls.OfType(Of TextBox).Single().Text = "Renamed"
        n.EndEdit(False)
        Assert.Equal("Renamed", n.Text)
        ' UCItemsChanged is raised both before and after UCNodeAfterLabelEdit, which receives the
        ' new label.
        Assert.Equal({"changed", "Renamed", "changed"}, events)
    End Sub

    <Fact>
    Public Sub DragMovesNodeAfterTarget()
        Dim uc = Host.Show()
        ' A point 14 px below a row's top lies in its "after" zone, so Main 1 lands after Main 3
        ' and stays selected.
        Host.Drag(uc, uc.Nodes(0), Host.At(uc, uc.Nodes(2), 14))
        Assert.Equal("Main 2,Main 3,Main 1,Main 4", Host.Texts(uc.Nodes))
        Assert.Equal("Main 1", uc.SelectedNode.Text)
        uc.Nodes(0).Text = "Main 10"
        uc.Nodes(0).Expand()
        ' The same zone works inside an expanded child list, so the dragged node lands among Main
        ' 10's children right after Sub 2A.
        Host.Drag(uc, uc.Nodes(2), Host.At(uc, uc.Nodes(0).Nodes(0), 14))
        Assert.Equal("Sub 2A,Main 1,Sub 2B,Sub 2C", Host.Texts(uc.Nodes(0).Nodes))
    End Sub

    <Fact>
    Public Sub FileDropSelectsTargetOrAddsRootNode()
        Dim uc = Host.Show()
        Dim got As New List(Of String)
        ' The file-drop event takes the node ByRef, so it sees the node it was dropped on, or the
        ' node just created for the drop.
        AddHandler uc.UCDragDrop_FromFileSystem, Sub(ByRef n As TreeNode, f As String()) got.Add(If(n Is Nothing, "-", n.Text) & ":" & f(0))
        AddHandler uc.UCDragDrop, Sub(s, e) got.Add("other")
        Dim files As New DataObject(DataFormats.FileDrop, New String() {"/tmp/Report.final.txt"})
        ' Dropping files on a node selects that node, adds nothing and hands the file list on.
        Host.Drag(uc, files, Host.At(uc, uc.Nodes(2), 8))
        Assert.Equal("Main 3", uc.SelectedNode.Text)
        ' Dropping files on empty space adds a root node named after the file without its last
        ' extension ("Report.final.txt" gives "Report.final") and selects it.
        Host.Drag(uc, files, Host.At(uc, Nothing, 0))
        Assert.Equal("Report.final", uc.Nodes(4).Text)
        Assert.Same(uc.Nodes(4), uc.SelectedNode)
        ' Data that is not a file drop raises UCDragDrop instead.
        Host.Drag(uc, "text", Host.At(uc, Nothing, 0))
        Assert.Equal({"Main 3:/tmp/Report.final.txt", "Report.final:/tmp/Report.final.txt", "other"}, got)
    End Sub

    <Fact>
    Public Sub EventsHandedOnOutsideEditMode()
        ' Outside edit mode, each tree event is passed on as its UC event in the order it
        ' happened. Host.Raise calls the tree's protected On... methods directly.
        Dim uc = Host.Show(EditMode:=False)
        Dim got As New List(Of String)
        AddHandler uc.UCDragDrop, Sub(s, e) got.Add("Drop")
        AddHandler uc.UCDragEnter, Sub(s, e) got.Add("Enter")
        AddHandler uc.UCDragLeave, Sub(s, e) got.Add("Leave")
        AddHandler uc.UCDragOver, Sub(s, e) got.Add("Over")
        AddHandler uc.UCItemDrag, Sub(s, e) got.Add("ItemDrag")
        AddHandler uc.UCMouseDown, Sub(s, e) got.Add("Down")
        AddHandler uc.UCMouseUp, Sub(s, e) got.Add("Up")
        AddHandler uc.UCMouseMove, Sub(s, e) got.Add("Move")
        AddHandler uc.UCNodeAfterSelect, Sub(s, e) got.Add("Select")
        AddHandler uc.UCNodeAfterCheck, Sub(s, e) got.Add("Check")
        Dim drag As New DragEventArgs(New DataObject("x"), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
        Dim mouse As New MouseEventArgs(MouseButtons.Left, 1, 5, 250, 0)
        For Each name In {"OnDragDrop", "OnDragEnter", "OnDragOver"}
            Host.Raise(uc.TREE_Main, name, drag)
        Next
        Host.Raise(uc.TREE_Main, "OnDragLeave", EventArgs.Empty)
        Host.Raise(uc.TREE_Main, "OnItemDrag", New ItemDragEventArgs(MouseButtons.Left, uc.Nodes(0)))
        For Each name In {"OnMouseDown", "OnMouseUp", "OnMouseMove"}
            Host.Raise(uc.TREE_Main, name, mouse)
        Next
        uc.SelectedNode = uc.Nodes(3)
        uc.CheckBoxes = True
        uc.Nodes(3).Checked = True
        Assert.Equal({"Drop", "Enter", "Over", "Leave", "ItemDrag", "Down", "Up", "Move", "Select", "Check"}, got)
    End Sub

    <Fact>
    Public Sub ImagePairsAndIconSize()
        Dim uc = Host.Show()
        Dim small As Image = Nothing
        Dim index = uc.addToImgList(small, New Bitmap(24, 24))
        Assert.Equal(New Size(16, 16), small.Size)
        Assert.Equal(uc.IMGLST_Small.Images.Count - 1, index)
        Assert.Equal(New Size(24, 24), uc.getImagesLarge(index).Size)
        Assert.Equal(New Size(16, 16), uc.getImagesSmall(index).Size)
        Assert.Null(uc.getImagesSmall(0))
        Assert.Null(uc.getImagesLarge(index + 1))
        uc.PAN_EditButtons.Width = 30
        uc.setIconSize()
        Assert.Equal(New Size(24, 24), uc.IMGLST_Default.Images("Letter_N").Size)
    End Sub

    <Fact>
    Public Sub LargeIconPopupOnHover()
        Dim uc = Host.Show(EditMode:=False)
        uc.ShowTreeIconsLarge = True
        Dim n = uc.Nodes(1)
        n.ImageIndex = 3
        ' A point 10 px left of the node's label is over its icon. The event arguments carry zero
        ' coordinates, so the test places Cursor.Position there first.
        Dim p = uc.TREE_Main.PointToScreen(New Point(n.Bounds.Left - 10, n.Bounds.Top + 8))
        Cursor.Position = p
        Host.Raise(uc.TREE_Main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
        Dim popup = Application.OpenForms.OfType(Of TORTERIO.F_ImgPopup).Single()
        Assert.Equal(New Size(24, 24), popup.PIC_Img.Image.Size)
        ' Height 40 is the 24 px large image plus the popup's 8 px padding on each side, and the
        ' popup sits left of the cursor and spans its height.
        Assert.Equal(40, popup.Height)
        Assert.True(popup.Right <= p.X AndAlso popup.Top < p.Y AndAlso popup.Bottom > p.Y)
        Cursor.Position = Host.At(uc, Nothing, 0)
        Host.Raise(uc.TREE_Main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 0))
        ' Hovering over empty space disposes the popup.
        Assert.True(popup.IsDisposed)
    End Sub

    <Fact>
    Public Sub TestModeCreatesTestNodes()
        Dim uc As New TORTERIO.MelroFen()
        ' The node added before Show is gone afterwards, so creating the test nodes replaces
        ' whatever the tree held.
        uc.Nodes.Add("old")
        Host.Show(Control:=uc)
        Assert.True(uc.CMD_TEST_NodesCreate.Visible)
        Assert.Equal("Main 1,Main 2,Main 3,Main 4", Host.Texts(uc.Nodes))
        Assert.Equal("Sub 2A,Sub 2B,Sub 2C", Host.Texts(uc.Nodes(1).Nodes))
        Assert.Equal("Sub 4A,Sub 4B", Host.Texts(uc.Nodes(3).Nodes))
    End Sub
End Class
