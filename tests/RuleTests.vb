''' <summary>The rules, branches and error paths that the control's features rest on.</summary>
Public Class RuleTests

    <Fact>
    Public Sub CopiesCountOnFromTheHighestSiblingNumber()
        Dim uc = Host.Show()
        Dim n = uc.Nodes(1)
        ' The first copy of Main 2 is "Main 2 [1]". The second gets one more than the highest
        ' sibling number, "[2]", and is inserted directly after Main 2. Copying "Main 2 [2]"
        ' strips its number and continues at "[3]".
        uc.copyNode(n)
        uc.copyNode(n)
        Dim copy = uc.Nodes(2)
        uc.copyNode(copy)
        Assert.Equal("Main 1,Main 2,Main 2 [2],Main 2 [3],Main 2 [1],Main 3,Main 4", Host.Texts(uc.Nodes))
    End Sub

    <Fact>
    Public Sub LabelEditRefusesBlankDisallowedAndSiblingNames()
        Dim uc = Host.Show()
        Dim n = uc.Nodes(0)
        ' Node 1 gets a Name as well as its Text, so "Main 2" matches a sibling on both, while
        ' "Main 3" matches only by Text.
        uc.Nodes(1).Name = "Main 2"
        Dim labels = {"", "a;b", "Main 2", "Main 3"}
        Dim messages = {"The label can not be blank.",
                        "The label contains invalid characters." & vbCrLf & "Disallowed Char's are: '\', ';', '""', '*', '?', '$'",
                        "An item with that name already exists, item was renamed.",
                        "An item with that name already exists, item was renamed."}
        For i = 0 To 3
            ' A blank label or one with a disallowed character leaves the edit open, so editLabel
            ' is only called again once an edit has ended.
            If Not n.IsEditing Then uc.editLabel(n)
            Host.Answer("OK")
            uc.TREE_Main.Controls.OfType(Of TextBox).Single().Text = labels(i)
            n.EndEdit(False)
            Assert.Equal(messages(i), LastMessage)
            ' A duplicate label is refused too, but it ends the edit and keeps the old text.
            Assert.Equal(i < 2, n.IsEditing)
            Assert.Equal("Main 1", n.Text)
        Next
    End Sub

    <Fact>
    Public Sub DropZonesPlaceBeforeAsFirstChildOrAfterButNeverIntoOwnSubtree()
        Dim uc = Host.Show()
        Dim main1 = uc.Nodes(0), main2 = uc.Nodes(1), main4 = uc.Nodes(3)
        ' 1 px below a row's top is the "before" zone; 8 px is the middle, which makes the dragged
        ' node the target's first child.
        Host.Drag(uc, main4, Host.At(uc, main1, 1))
        Assert.Equal("Main 4,Main 1,Main 2,Main 3", Host.Texts(uc.Nodes))
        Host.Drag(uc, uc.Nodes(1), Host.At(uc, uc.Nodes(3), 8))
        Assert.Equal("Main 1", uc.Nodes(2).Nodes(0).Text)
        main2 = uc.Nodes(1)
        Host.Drag(uc, uc.Nodes(0), Host.At(uc, main2, 8), Drop:=False)
        Dim start = DateTime.Now
        ' Holding a drag over Main 2 for about 900 ms while messages are pumped expands it.
        While DateTime.Now < start.AddMilliseconds(900)
            Application.DoEvents()
        End While
        Assert.True(main2.IsExpanded)
        ' Dropping a node into its own subtree is refused and leaves both levels as they were.
        Host.Drag(uc, main2, Host.At(uc, main2.Nodes(0), 8))
        Assert.Equal("Main 4,Main 2,Main 3", Host.Texts(uc.Nodes))
        Assert.Equal("Sub 2A,Sub 2B,Sub 2C", Host.Texts(main2.Nodes))
    End Sub

    <Fact>
    Public Sub OnlyListedTreesMayDropAndTheirNodesAreCopiedWithImage()
        Dim uc = Host.Show()
        Assert.Equal(";;", uc.allowedDropSourceControlNames)
        uc.allowedDropSourceControlNames = " TreeA;otherTREE"
        ' The list is trimmed and wrapped in semicolons, and its names are matched against the
        ' source tree's Name regardless of case.
        Assert.Equal(";TreeA;otherTREE;", uc.allowedDropSourceControlNames)
        Dim images As New ImageList()
        images.Images.Add(New Bitmap(16, 16))
        images.Images.Add(New Bitmap(16, 16))
        Dim other As New TreeView With {.Name = "OtherTree", .ImageList = images}
        Dim stranger As New TreeView With {.Name = "Stranger"}
        other.Nodes.Add("Main 3").ImageIndex = 1
        stranger.Nodes.Add("Alien")
        ' Stranger is not listed, so its drop is ignored. OtherTree's node is copied (the source
        ' keeps it) and renamed "Main 3 [1]" because a sibling is named Main 3.
        Host.Drag(uc, stranger.Nodes(0), Host.At(uc, uc.Nodes(0), 14))
        Host.Drag(uc, other.Nodes(0), Host.At(uc, uc.Nodes(0), 14))
        Assert.Equal("Main 1,Main 3 [1],Main 2,Main 3,Main 4", Host.Texts(uc.Nodes))
        Assert.Equal(1, other.Nodes.Count)
        Dim index = uc.Nodes(1).ImageIndex
        ' The source node's image is appended as a new pair, so the copy points at the last index.
        Assert.Equal(uc.IMGLST_Small.Images.Count - 1, index)
        Assert.Equal(New Size(24, 24), uc.getImagesLarge(index).Size)
    End Sub

    <Fact>
    Public Sub DeleteSelectsNextElseParentAndNeedsASelection()
        Dim uc = Host.Show()
        Dim sub4A = uc.Nodes(3).Nodes(0), sub4B = uc.Nodes(3).Nodes(1)
        uc.SelectedNode = Nothing
        Host.Answer("OK")
        ' With nothing selected, deleting only shows a message.
        uc.CMD_NodeDelete.PerformClick()
        Assert.Equal("No item selected to delete.", LastMessage)
        Host.Answer("No")
        uc.delNode(sub4A)
        Assert.Equal(2, uc.Nodes(3).Nodes.Count)
        Host.Answer("Yes")
        ' Sub 4A has no previous sibling, so the next one is selected. Deleting the last child,
        ' Sub 4B, selects the parent.
        uc.delNode(sub4A)
        Assert.Same(sub4B, uc.SelectedNode)
        Host.Answer("Yes")
        uc.delNode(sub4B)
        Assert.Same(uc.Nodes(3), uc.SelectedNode)
        Assert.Equal(0, uc.Nodes(3).Nodes.Count)
    End Sub
End Class
