''' <summary>
''' Wraps a tree view in a user control with an edit mode. The edit mode adds buttons to create,
''' copy and delete nodes, drag-and-drop reordering, validated right-click renaming and a drag
''' auto-expand timer. Outside edit mode, most tree events are only forwarded as UC* events, and
''' hovering left of a node can pop up its large icon. A drag runs from ItemDrag through DragOver,
''' which maps the cursor to a zone of the hovered node and calls drawDragDestObjects, to DragDrop.
''' drawDragDestObjects paints a marker and records pNodeOver and pNodeOverRelPos, and DragDrop
''' reads them to insert a clone. getNodeText keeps sibling texts distinct by appending a " [n]"
''' counter after drops, copies, inserts and renames. The small and large image lists are filled
''' together by addToImgList so one index addresses both.
''' </summary>
Public Class MelroFen

#Region "variables"
    ''' <summary>
    ''' Drop target and zone, recorded during DragOver and read in DragDrop. pNodeOverRelPos is -1, 0
    ''' or 1.
    ''' </summary>
    Private pNodeOver As TreeNode = Nothing
    Private pNodeOverRelPos As Integer = 0
    ''' <summary>
    ''' Color of the drop markers painted by drawDragDestObjects; read and written through
    ''' DragPreviewObjectsColor.
    ''' </summary>
    Private pDragDestObjectsColor As Color = Color.DarkBlue
    ''' <summary>
    ''' Filled in the constructor and checked in AfterLabelEdit; it captures the path separator
    ''' current at construction, so a later change to PathSeparator does not update it.
    ''' </summary>
    Private pTreeNodeName_disallowedChars() As Char
    ''' <summary>
    ''' Readable list of the same characters for the rejection message; it must be kept in step with
    ''' pTreeNodeName_disallowedChars.
    ''' </summary>
    Private pTreeNodeName_disallowedString As String
    ''' <summary>
    ''' Background used outside edit mode; CHK_EditMode_CheckedChanged switches between this and
    ''' pTreeBackColorEditMode.
    ''' </summary>
    Private pTreeBackColorDefault As Color = Color.FromKnownColor(KnownColor.Window)
    Private pTreeBackColorEditMode As Color = Color.LightYellow
    ''' <summary>
    ''' Read only in MouseMove, and only outside edit mode, to decide whether the large-icon popup
    ''' is shown.
    ''' </summary>
    Private pShowTreeIconsLarge As Boolean = False
    ''' <summary>
    ''' Stored wrapped in semicolons so DragDrop can match a whole name as ";NAME;"; the default
    ''' ";;" holds no name, so only drags from this control's own tree pass.
    ''' </summary>
    Private pAllowedDropSourceControlNames As String = ";;"
#End Region

#Region "Events"

    ''' <summary>
    ''' Raised for any drop outside edit mode, and in edit mode for data that is neither a TreeNode
    ''' nor a file list.
    ''' </summary>
    Public Event UCDragDrop(ByVal sender As Object, ByVal e As DragEventArgs)

    ''' <summary>
    ''' Forwarded only outside edit mode; in edit mode the control sets the drag effect itself.
    ''' </summary>
    Public Event UCDragEnter(ByVal sender As Object, ByVal e As DragEventArgs)

    ''' <summary>
    ''' Forwarded only outside edit mode; in edit mode a leave clears the drop marker instead.
    ''' </summary>
    Public Event UCDragLeave(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Forwarded only outside edit mode; in edit mode DragOver computes the drop zone itself.
    ''' </summary>
    Public Event UCDragOver(ByVal sender As Object, ByVal e As DragEventArgs)

    ''' <summary>
    ''' Forwarded only outside edit mode; in edit mode ItemDrag starts the control's own move drag.
    ''' </summary>
    Public Event UCItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs)


    'MouseDown
    Public Event UCMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

    'MouseUp
    Public Event UCMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)

    'MouseMove
    Public Event UCMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

    ''' <summary>
    ''' Raised on every selection change in either mode.
    ''' </summary>
    Public Event UCNodeAfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    ''' <summary>
    ''' Raised only after a label passed the blank and character checks; a rename reverted for a
    ''' duplicate name still raises it.
    ''' </summary>
    Public Event UCNodeAfterLabelEdit(ByVal sender As Object, ByVal e As NodeLabelEditEventArgs)

    ''' <summary>
    ''' Forwarded unchanged for every check change, in either mode.
    ''' </summary>
    Public Event UCNodeAfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    ''' <summary>
    ''' Generic change notice, raised after drops, deletes, copies, inserts, label edits and also
    ''' each time a drop marker is drawn; sender and e may be Nothing.
    ''' </summary>
    Public Event UCItemsChanged(ByVal sender As Object, ByVal e As EventArgs)

    'Add files from the filesystem by DragDrop 
    Public Event UCDragDrop_FromFileSystem(ByRef DestNode As Windows.Forms.TreeNode, ByVal FileSystemNamesStr As String())

    'create node
    Public Event UCCreateNode()
#End Region

#Region "propertys"

#Region "nodes / basic"

    Private Const emptyNodeName As String = "<New Group/Folder>"
    Private Const copyNodePrefix As String = "[copy]"
    ''' <summary>
    ''' Milliseconds the expand timer waits before TimerNodeExpand_Tick checks whether the hovered
    ''' node should open.
    ''' </summary>
    Private Const NodeExpandTimeout As Integer = 750

    'init
    Sub New(Optional ByRef ImgListSmall As System.Windows.Forms.ImageList = Nothing, Optional ByRef ImgListLarge As System.Windows.Forms.ImageList = Nothing)


        InitializeComponent()

        'init treeNodeNames for renaming
        pTreeNodeName_disallowedChars = New Char() {TREE_Main.PathSeparator, ";"c, """"c, "*"c, "?"c, "$"c}
        ' Built from the same characters as the array above, so the message always names the
        ' current separator.
        pTreeNodeName_disallowedString = "'" & TREE_Main.PathSeparator & "', ';', '""', '*', '?', '$'"

        'init image imagelists
        If ImgListSmall IsNot Nothing Then
            ' The caller's list replaces the designer list and is bound to the tree; in the else
            ' branch the designer list keeps its binding and gets a blank image at index 0.
            IMGLST_Small = ImgListSmall
            TREE_Main.ImageList = IMGLST_Small
        Else
            'add empty img
            IMGLST_Small.Images.Add(New Drawing.Bitmap(IMGLST_Small.ImageSize.Width, IMGLST_Small.ImageSize.Height))
        End If
        ' The large list is never bound to the tree; its images are reached through
        ' IMGLST_Default, the hover popup and getImagesLarge.
        If ImgListLarge IsNot Nothing Then
            IMGLST_Large = ImgListLarge
        Else
            'add empty img
            IMGLST_Large.Images.Add(New Drawing.Bitmap(IMGLST_Large.ImageSize.Width, IMGLST_Large.ImageSize.Height))
        End If

        'init NodeExpand on Drag
        Me.TimerNodeExpand.Interval = NodeExpandTimeout

        'set editMode Tooltips
        If System.Globalization.CultureInfo.CurrentCulture.Name.ToUpper.StartsWith("DE") = True Then
            ' Each designer tooltip holds two texts separated by "$$$": index 1 is used for German
            ' cultures and index 0 otherwise, so every one of these tooltips must contain the
            ' separator or index 1 is out of range.
            TTMain.SetToolTip(Me.CHK_EditMode, Split(TTMain.GetToolTip(Me.CHK_EditMode), "$$$")(1))
            TTMain.SetToolTip(Me.CMD_NodeNew, Split(TTMain.GetToolTip(Me.CMD_NodeNew), "$$$")(1))
            TTMain.SetToolTip(Me.CMD_NodeCopy, Split(TTMain.GetToolTip(Me.CMD_NodeCopy), "$$$")(1))
            TTMain.SetToolTip(Me.CMD_NodeDelete, Split(TTMain.GetToolTip(Me.CMD_NodeDelete), "$$$")(1))
        Else
            TTMain.SetToolTip(Me.CHK_EditMode, Split(TTMain.GetToolTip(Me.CHK_EditMode), "$$$")(0))
            TTMain.SetToolTip(Me.CMD_NodeNew, Split(TTMain.GetToolTip(Me.CMD_NodeNew), "$$$")(0))
            TTMain.SetToolTip(Me.CMD_NodeCopy, Split(TTMain.GetToolTip(Me.CMD_NodeCopy), "$$$")(0))
            TTMain.SetToolTip(Me.CMD_NodeDelete, Split(TTMain.GetToolTip(Me.CMD_NodeDelete), "$$$")(0))
        End If

        'init iconsize
        setIconSize()

        'init editMode
        Me.EditMode = False
        ' Called directly because setting EditMode to False raises no CheckedChanged when the box
        ' is already unchecked; this applies the images, button states and back color in every
        ' case.
        CHK_EditMode_CheckedChanged(Me, EventArgs.Empty)

    End Sub


    ''' <summary>
    ''' the nodes of the tree
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Nodes() As TreeNodeCollection
        Get
            ' Returns the tree's live collection, so adding or removing through it changes the
            ' shown tree.
            Return Me.TREE_Main.Nodes
        End Get
    End Property

    ''' <summary>
    ''' show checkboxes
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CheckBoxes() As Boolean
        Get
            Return TREE_Main.CheckBoxes
        End Get
        Set(ByVal value As Boolean)
            TREE_Main.CheckBoxes = value
        End Set
    End Property

    ''' <summary>
    ''' show lines
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowLines() As Boolean
        Get
            Return TREE_Main.ShowLines
        End Get
        Set(ByVal value As Boolean)
            TREE_Main.ShowLines = value
        End Set
    End Property

    ''' <summary>
    ''' show treenode-button (+/-)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowPlusMinus() As Boolean
        Get
            Return TREE_Main.ShowPlusMinus
        End Get
        Set(ByVal value As Boolean)
            TREE_Main.ShowPlusMinus = value
        End Set
    End Property

    ''' <summary>
    ''' show root-lines
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowRootLines() As Boolean
        Get
            Return TREE_Main.ShowRootLines
        End Get
        Set(ByVal value As Boolean)
            TREE_Main.ShowRootLines = value
        End Set
    End Property

    ''' <summary>
    ''' the node-path-separator
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property PathSeparator() As String
        Get
            Return TREE_Main.PathSeparator
        End Get
        Set(ByVal value As String)
            ' Changing the separator here does not refresh the disallowed-character list built in
            ' the constructor.
            TREE_Main.PathSeparator = value
        End Set
    End Property

    ''' <summary>
    ''' if true, the larger icons are shown at mouseOver
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ShowTreeIconsLarge() As Boolean
        Get
            ' Only a flag; the popup itself is created and closed in TREE_Main_MouseMove.
            Return pShowTreeIconsLarge
        End Get
        Set(ByVal value As Boolean)

            pShowTreeIconsLarge = value

        End Set
    End Property

    ''' <summary>
    ''' contains the selected node
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedNode() As TreeNode
        Get
            Return TREE_Main.SelectedNode
        End Get
        Set(ByVal value As TreeNode)
            TREE_Main.SelectedNode = value
        End Set
    End Property

    ''' <summary>
    ''' returns node, if mouse is over a node (return value is used for the tooltip)
    ''' </summary>
    ''' <param name="Pnt"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getNodeAt(ByRef Pnt As Drawing.Point) As TreeNode
        ' Pnt must be in the tree's client coordinates; Nothing is returned when no node is there.
        Return Me.TREE_Main.GetNodeAt(Pnt)
    End Function

#End Region

#Region "Images"
    Public ReadOnly Property IMGLST() As ImageList
        Get
            ' IMGLST_Default is refilled by setIconSize from the small or the large list.
            Return Me.IMGLST_Default
        End Get
    End Property

    Public ReadOnly Property IMGLSTsmall() As ImageList
        Get
            Return Me.IMGLST_Small
        End Get
    End Property

    Public ReadOnly Property IMGLSTlarge() As ImageList
        Get
            Return Me.IMGLST_Large
        End Get
    End Property

    ''' <summary>
    ''' Copies only images that have a key; unkeyed images, such as the blank placeholder or those
    ''' added by addToImgList, are skipped, so indexes in IMGLST_Default need not match the small
    ''' and large lists. Nothing is copied when the size already matches, so repeat calls are cheap.
    ''' </summary>
    Public Sub setIconSize()
        'sets the small or large iconsize, depending of the size of the edit-Button-panel
        If Me.PAN_EditButtons.Width > 24 Then
            ' A panel wider than 24 px selects the large set, e.g. width 30 gives large and width
            ' 24 gives small; the same threshold picks the edit-mode icon size.
            If Me.IMGLST_Default.ImageSize <> Me.IMGLST_Large.ImageSize Then
                Me.IMGLST_Default.ImageSize = Me.IMGLST_Large.ImageSize
                Me.IMGLST_Default.Images.Clear()
                For Each Key As String In Me.IMGLST_Large.Images.Keys
                    If String.IsNullOrEmpty(Key) = False Then
                        Me.IMGLST_Default.Images.Add(Key, Me.IMGLST_Large.Images.Item(Key))
                    End If
                Next
            End If
        Else
            If Me.IMGLST_Default.ImageSize <> Me.IMGLST_Small.ImageSize Then
                Me.IMGLST_Default.ImageSize = Me.IMGLST_Small.ImageSize
                Me.IMGLST_Default.Images.Clear()
                For Each Key As String In Me.IMGLST_Small.Images.Keys
                    If String.IsNullOrEmpty(Key) = False Then
                        Me.IMGLST_Default.Images.Add(Key, Me.IMGLST_Small.Images.Item(Key))
                    End If
                Next
            End If
        End If
    End Sub
#End Region

#Region "EditMode"

    ''' <summary>
    ''' enables or disables the possibility to turn the editMode on/off (EditMode below)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property EditModeEnable() As Boolean
        Get
            ' The getter reports only the panel's visibility, not whether edit mode is on.
            Return Me.PAN_EditButtons.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.PAN_EditButtons.Visible = value
            ' Enabling also turns edit mode on and disabling turns it off, through
            ' CHK_EditMode_CheckedChanged.
            Me.CHK_EditMode.Checked = value
        End Set
    End Property

    ''' <summary>
    ''' select if editMode or selectMode is active
    ''' </summary>
    ''' <value>true..Move-, Copy- and DoubleClick-Questions blocked, Edit enabled</value>
    ''' <returns>true..group-edit mode is active</returns>
    ''' <remarks></remarks>
    Public Property EditMode() As Boolean
        Get
            ' The check box is the only store of the mode, so every handler that tests EditMode
            ' reads it live.
            Return Me.CHK_EditMode.Checked
        End Get
        Set(ByVal value As Boolean)
            ' Raises CheckedChanged only when the value actually changes.
            Me.CHK_EditMode.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' The first statement writes the same value back, so it raises no further CheckedChanged and
    ''' cannot recurse.
    ''' </summary>
    Private Sub CHK_EditMode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_EditMode.CheckedChanged
        'Switch EditMode
        Me.EditMode = Me.CHK_EditMode.Checked

        'enable / disable buttonadd
        Me.CMD_NodeNew.Enabled = Me.CHK_EditMode.Checked
        ' The node buttons work only in edit mode.
        Me.CMD_NodeCopy.Enabled = Me.CHK_EditMode.Checked
        Me.CMD_NodeDelete.Enabled = Me.CHK_EditMode.Checked

        'switch IMG-Type
        If Me.CHK_EditMode.Checked = True Then
            ' The 24 px threshold matches setIconSize, so the toggle icon and the tree icons
            ' change size together.
            If Me.PAN_EditButtons.Width <= 24 Then
                Me.CHK_EditMode.Image = My.Resources.CircleLetter_Eyellow_ZALLEVEL_16x16
            Else
                Me.CHK_EditMode.Image = My.Resources.CircleLetter_Eyellow_ZALLEVEL_24x24
            End If

            'switch Treeview-Backcolor
            Me.TREE_Main.BackColor = pTreeBackColorEditMode


        Else
            If Me.PAN_EditButtons.Width <= 24 Then
                Me.CHK_EditMode.Image = My.Resources.CircleLetter_E_ZALLEVEL_16x16
            Else
                Me.CHK_EditMode.Image = My.Resources.CircleLetter_E_ZALLEVEL_24x24
            End If


            'switch Treeview-Backcolor
            Me.TREE_Main.BackColor = pTreeBackColorDefault
        End If
    End Sub

    ''' <summary>
    ''' the objects-color if a destNode is hover while dragging 
    ''' </summary>
    ''' <value>the new color of the drag-objects</value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property DragPreviewObjectsColor() As Drawing.Color
        Get
            Return pDragDestObjectsColor
        End Get
        Set(ByVal value As Drawing.Color)
            pDragDestObjectsColor = value
        End Set
    End Property

    ''' <summary>
    ''' the Names of the allowed Dnd-sourceControl (seperator by comma)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property allowedDropSourceControlNames() As String
        Get
            ' The stored value always starts with ";" (default and setter), so IndexOf returns 0,
            ' this branch is not taken and the wrapped form is returned; DragDrop relies on that
            ' form for its ";NAME;" match.
            If pAllowedDropSourceControlNames.IndexOf(";") > 0 Then
                Return Microsoft.VisualBasic.Mid(pAllowedDropSourceControlNames, 1, pAllowedDropSourceControlNames.Length - 2)
            Else
                Return pAllowedDropSourceControlNames
            End If
        End Get
        Set(ByVal value As String)
            ' Names must be separated by ";" for DragDrop to match them, e.g. "TreeA;TreeB" is
            ' stored as ";TreeA;TreeB;"; a Nothing value throws on Trim.
            Dim tStr As String = value.Trim()
            If tStr.StartsWith(";") = False Then tStr = ";" & tStr
            If tStr.EndsWith(";") = False Then tStr = tStr & ";"
            pAllowedDropSourceControlNames = tStr
        End Set
    End Property

    ''' <summary>
    ''' Adds a new Image to the Imagelist
    ''' </summary>
    ''' <param name="ImgSmall"></param>
    ''' <param name="ImgLarge"></param>
    ''' <returns>Image-Index pos</returns>
    ''' <remarks></remarks>
    Public Function addToImgList(ByRef ImgSmall As Drawing.Image, ByRef ImgLarge As Drawing.Image) As Integer
        ' Stays 0 when no image was given, so callers get index 0 rather than an error.
        Dim tReturn As Integer = 0
        Dim tImgSmall As Drawing.Image = ImgSmall
        Dim tImgLarge As Drawing.Image = ImgLarge

        ' With both images given, neither is changed and both are appended below.
        If tImgSmall IsNot Nothing AndAlso tImgLarge IsNot Nothing Then
            'add img and return index
        ElseIf tImgSmall IsNot Nothing Then
            'create largeImg from SmallImg
            tImgLarge = resizeImg(tImgSmall, Me.IMGLST_Large.ImageSize)
            ' ImgLarge is ByRef, so the generated image is handed back to the caller.
            ImgLarge = tImgLarge
        ElseIf tImgLarge IsNot Nothing Then
            'create SmallImg from largeImg
            tImgSmall = resizeImg(tImgLarge, Me.IMGLST_Small.ImageSize)
            ' Likewise ImgSmall receives the generated small image.
            ImgSmall = tImgSmall
        Else
            'do nothing - no images given
        End If

        'reset index, if index 0 is the empty img
        If Me.IMGLST_Small.Images.Count = 0 Then tReturn = 0

        ' Appends to both lists in the same call so they stay the same length and one index
        ' addresses both.
        If tImgLarge IsNot Nothing AndAlso tImgSmall IsNot Nothing Then
            Me.IMGLST_Small.Images.Add(tImgSmall)
            Me.IMGLST_Large.Images.Add(tImgLarge)
            ' The index is taken from the small list, e.g. a small list holding a blank and two
            ' images gives 3 for the new pair.
            tReturn = Me.IMGLST_Small.Images.Count - 1
        End If

        Return tReturn
    End Function

    ''' <summary>
    ''' Draws the whole source stretched to newSize, so the aspect ratio is not kept; the caller
    ''' owns the returned bitmap.
    ''' </summary>
    Private Function resizeImg(ByRef Img As Drawing.Image, ByVal newSize As Drawing.Size) As Drawing.Image
        'resize Img
        Dim tBMap As Drawing.Image = New Drawing.Bitmap(newSize.Width, newSize.Height)
        Dim g As Drawing.Graphics = Drawing.Graphics.FromImage(tBMap)
        g.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
        g.DrawImage(Img, 0, 0, newSize.Width, newSize.Height)
        g.Dispose()

        Return tBMap
    End Function

    ''' <summary>
    ''' Return Direct the Small Image with the ImageList Index Index
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks>used for example to fill a PictureBox or for the Tooltip</remarks>
    Public Function getImagesSmall(ByVal Index As Integer) As Drawing.Image
        Dim tReturn As Drawing.Image = Nothing
        ' Index 0 and negative indexes give Nothing, as do indexes at or past the end, so callers
        ' need no range check.
        If Index > 0 Then
            If Index < Me.IMGLST_Small.Images.Count Then
                tReturn = Me.IMGLST_Small.Images.Item(Index)
            End If
        End If
        Return tReturn
    End Function

    ''' <summary>
    ''' Return Direct the Large Image with the ImageList Index Index
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks>used for example to fill a PictureBox or for the Tooltip</remarks>
    Public Function getImagesLarge(ByVal Index As Integer) As Drawing.Image
        Dim tReturn As Drawing.Image = Nothing
        ' Same rules as getImagesSmall, checked against the large list.
        If Index > 0 Then
            If Index < Me.IMGLST_Large.Images.Count Then
                tReturn = Me.IMGLST_Large.Images.Item(Index)
            End If
        End If
        Return tReturn
    End Function

#Region "DragDrop"
    ''' <summary>
    ''' Also handles drops on the control itself. In edit mode, tree-node data is moved to the
    ''' target recorded by the last drawDragDestObjects call, and file lists go to the node under
    ''' the cursor or to a new root node. Anything else is passed on.
    ''' </summary>
    Private Sub TREE_Main_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TREE_Main.DragDrop, Me.DragDrop
        'Do not enable DragDrop events explicit in the events, all events are auto connected and the Filters are active
        If EditMode = True Then
            'drag node from treeview (move)
            If pNodeOver IsNot Nothing AndAlso e.Data.GetDataPresent("System.Windows.Forms.TreeNode", False) = True Then
                'get accepted nodeType
                Dim tnSource As TreeNode
                ' The drop target is pNodeOver, recorded during DragOver.
                tnSource = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
                ' The source must belong to this tree or to a tree whose name appears,
                ' case-insensitive, in allowedDropSourceControlNames.
                If tnSource IsNot Nothing Then
                    If tnSource.TreeView.Name = Me.TREE_Main.Name OrElse Me.allowedDropSourceControlNames.ToUpper.Contains(";" & tnSource.TreeView.Name.ToUpper & ";") = True Then
                    Else
                        ' The fail label still raises UCItemsChanged, so a rejected drop is
                        ' reported like a completed one.
                        GoTo Btn_e_DragDrop_Node_Fail
                    End If
                Else
                    GoTo Btn_e_DragDrop_Node_Fail
                End If

                'Continue move Node
                If (pNodeOver.FullPath & Me.TREE_Main.PathSeparator).StartsWith(tnSource.FullPath & Me.TREE_Main.PathSeparator) = True AndAlso pNodeOver.Level <> tnSource.Level Then
                    'node can not move into higher up path
                    GoTo Btn_e_DragDrop_Node_Fail
                Else
                    ' Reached only when the target is not inside the dragged subtree; the test
                    ' above appends the separator so "Main 2" does not match "Main 22", and
                    ' dragging "Main 2" onto "Main 2\Sub 2A" is rejected because the levels
                    ' differ.
                    Dim nDestDropList As TreeNodeCollection
                    Dim nDestDropIndexPos As Integer = 0
                    Dim nDestDropIndexInsert As Boolean = False

                    ' pNodeOverRelPos as set by drawDragDestObjects: 0 inserts as first child, -1
                    ' inserts before pNodeOver and 1 after it, in the same sibling list.
                    If pNodeOverRelPos = 0 Then
                        'insert to nodeOver
                        nDestDropList = pNodeOver.Nodes
                        ' Zone 0 always inserts as the first child of pNodeOver.
                        nDestDropIndexPos = 0
                    ElseIf pNodeOver.Parent Is Nothing Then
                        'insert into root
                        nDestDropList = Me.TREE_Main.Nodes
                        ' Root-level target: with pNodeOver at index 2, -1 inserts at 2 and 1
                        ' inserts at 3.
                        If pNodeOverRelPos = -1 Then
                            'insert befor Parent
                            nDestDropIndexPos = pNodeOver.Index
                        Else
                            nDestDropIndexPos = pNodeOver.Index + 1
                        End If

                    Else
                        'insert into parent
                        nDestDropList = pNodeOver.Parent.Nodes
                        ' Same index rule as for root, applied to the parent's child list.
                        If pNodeOverRelPos = -1 Then
                            'insert befor Parent
                            nDestDropIndexPos = pNodeOver.Index
                        Else
                            nDestDropIndexPos = pNodeOver.Index + 1
                        End If
                    End If

                    'insert clone of node (no reference trap)
                    Dim tnSourceClone As TreeNode = CType(tnSource.Clone, TreeNode)
                    ' The clone is inserted before the source is removed. For a source at index 0
                    ' and a target at index 2 with zone 1, the clone goes to 3 and then moves to 2
                    ' once the source leaves.
                    nDestDropList.Insert(nDestDropIndexPos, tnSourceClone)

                    'remove source node within the same treeview
                    If tnSource.TreeView.Name = Me.TREE_Main.Name Then
                        'remove source node
                        tnSource.Remove()
                        ' Run after the removal so the source, which has the same text, no longer
                        ' counts as a sibling and no counter is added.
                        tnSourceClone.Text = getNodeText(tnSourceClone, tnSourceClone.Text, tnSourceClone.Text, False)

                    Else
                        'copy img
                        tnSourceClone.Text = getNodeText(tnSourceClone, tnSourceClone.Text, tnSourceClone.Text, False)

                        ' A node from another tree keeps an ImageIndex into that tree's list, so
                        ' its image is copied into this control's lists and the clone is given the
                        ' new index.
                        If tnSource.ImageIndex >= 0 AndAlso tnSource.TreeView.ImageList IsNot Nothing AndAlso tnSourceClone.TreeView.ImageList IsNot Nothing Then
                            'set image to original node
                            Dim nImgSmall, nImgLarge As Drawing.Image
                            nImgSmall = tnSource.TreeView.ImageList.Images.Item(tnSource.ImageIndex)
                            nImgLarge = Nothing
                            Dim nIDX As Integer
                            ' The small image is given, so addToImgList builds the large one and
                            ' returns the index of the new pair.
                            nIDX = addToImgList(nImgSmall, nImgLarge)
                            tnSource.TreeView.ImageList.Images.Item(tnSource.ImageIndex) = nImgSmall

                            ' The clone's index now refers to this control's lists, not the source
                            ' tree's.
                            tnSourceClone.ImageIndex = nIDX
                            tnSourceClone.SelectedImageIndex = nIDX
                        End If

                    End If

                    'show node
                    tnSourceClone.EnsureVisible()
                    ' Selecting the clone raises AfterSelect and therefore UCNodeAfterSelect.
                    Me.TREE_Main.SelectedNode = tnSourceClone
                End If
            ElseIf e.Data.GetDataPresent("FileDrop", False) Then

                'find destination node
                Dim nOverFileSystem As TreeNode
                ' e.X and e.Y are screen coordinates, so they are converted to the tree's client
                ' area before the hit test.
                nOverFileSystem = TREE_Main.GetNodeAt(TREE_Main.PointToClient(New Point(e.X, e.Y)))
                ' Over an existing node, the files are handed to that node and no node is created.
                If nOverFileSystem IsNot Nothing Then
                    TREE_Main.SelectedNode = nOverFileSystem
                Else
                    'no dest node found -> add at root
                    'get filename of first file
                    Dim sFileInfo As New IO.FileInfo(CType(e.Data.GetData("FileDrop", False), String())(0))
                    Dim sNodeText As String
                    ' Strips the extension from the first file only, e.g. "report.txt" gives
                    ' "report"; the other files are named in no node.
                    sNodeText = Microsoft.VisualBasic.Left(sFileInfo.Name, sFileInfo.Name.Length - sFileInfo.Extension.Length)

                    'add new empty node at end
                    Dim nNewNode As TreeNode
                    ' Key and text are both set, so the new node's Name is what AfterLabelEdit's
                    ' ContainsKey sees; a later counter changes only Text.
                    nNewNode = TREE_Main.Nodes.Add(sNodeText, sNodeText)
                    ' With a root sibling already named "report", this returns "report [1]".
                    nNewNode.Text = getNodeText(nNewNode, nNewNode.Text, nNewNode.Text, False)
                    TREE_Main.SelectedNode = nNewNode
                    ' The node passed to the event handler is the one just created.
                    nOverFileSystem = nNewNode
                End If
                'make selected node visible
                TREE_Main.SelectedNode.EnsureVisible()

                'raise event and pass filenames
                RaiseEvent UCDragDrop_FromFileSystem(nOverFileSystem, CType(e.Data.GetData("FileDrop", False), String()))
            Else
                'other data
                RaiseEvent UCDragDrop(sender, e)
            End If

' Every edit-mode branch falls through to this label, so UCItemsChanged follows each edit-mode
' drop.
Btn_e_DragDrop_Node_Fail:
            'raise change event
            RaiseEvent UCItemsChanged(sender, e)
        Else
            'other controls
            RaiseEvent UCDragDrop(sender, e)
        End If
        ' A full repaint also wipes any marker painted with CreateGraphics.
        Me.Refresh()
    End Sub

    Private Sub TREE_Main_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TREE_Main.DragEnter
        ' Any data is allowed in edit mode; the drop effect is settled against what the source
        ' offers, and ItemDrag offers only Move.
        If EditMode = True Then
            'set AllowedDropType
            e.Effect = DragDropEffects.Copy Or DragDropEffects.Move

            Exit Sub
        Else
            'other controls
            RaiseEvent UCDragEnter(sender, e)
            Exit Sub
        End If
    End Sub

    Private Sub TREE_Main_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TREE_Main.DragLeave
        ' Passing Nothing erases the marker strip and clears pNodeOver, so a drop without a new
        ' DragOver has no tree-node target.
        If EditMode = True Then
            'reset zone
            Me.drawDragDestObjects(Nothing, 0)

            Exit Sub
        Else
            'other controls
            RaiseEvent UCDragLeave(sender, e)
            Exit Sub
        End If
    End Sub

    Private Sub TREE_Main_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TREE_Main.DragOver
        If EditMode = True Then
            ' Uses Cursor.Position rather than e.X and e.Y; both are screen coordinates, converted
            ' to the tree's client area here.
            Dim NodeOver As TreeNode = Me.TREE_Main.GetNodeAt(Me.TREE_Main.PointToClient(Cursor.Position))

            Dim nDragNode As TreeNode = TryCast(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            Dim nodeOverExpanded As Boolean = False
            Dim CursorRelPosX = getCursorPosX_OnNode6(NodeOver, Me.TREE_Main.PointToClient(Cursor.Position).X)
            ' Zone 1 to 6 from the top to the bottom of the node, or 0 when no node is under the
            ' cursor.
            Dim CursorRelPosY = getCursorPosY_OnNode6(NodeOver, Me.TREE_Main.PointToClient(Cursor.Position).Y)

            ' Zone 0 leaves pNodeOver as it was, so dropping over empty space uses the last marked
            ' target.
            If e.Data Is Nothing OrElse CursorRelPosY < 1 Then
                'ignore: invalid dropzone
            ElseIf NodeOver IsNot Nothing AndAlso nDragNode IsNot Nothing AndAlso NodeOver.FullPath = nDragNode.FullPath Then
                'ignore: dragging the node over its own item
            Else
                If NodeOver IsNot Nothing Then
                    ' Zones 1-2 insert before, 3-4 make a child and arm the expand timer, and 5-6
                    ' insert after. For a 16 px node, 2 px down gives 2 (before), 9 px gives 4
                    ' (child) and 13 px gives 5 (after).
                    If CursorRelPosY <= 2 Then
                        'insert before
                        drawDragDestObjects(NodeOver, -1)
                    ElseIf CursorRelPosY <= 4 Then
                        'append node
                        'expand Node
                        Me.TimerNodeExpand_Start(NodeOver)

                        ' The timer is armed only for the child zone, so hovering near a node's
                        ' top or bottom edge never expands it.
                        drawDragDestObjects(NodeOver, 0)
                    Else
                        'insert after
                        drawDragDestObjects(NodeOver, 1)
                    End If

                End If

            End If
            Exit Sub
        Else
            'other controls
            RaiseEvent UCDragOver(sender, e)
            Exit Sub
        End If
    End Sub

    ''Handle the drag source node (-ev. copy)
    Private Sub TREE_Main_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TREE_Main.ItemDrag
        ' Only edit mode starts a drag; only Move is offered, so a drop target cannot turn the
        ' drag into a copy.
        If EditMode = True Then
            'DnD in editMode only
            DragDropIsActive = True
            ' DoDragDrop blocks until the drop ends, so DragDropIsActive is True for the whole
            ' drag.
            DoDragDrop(e.Item, DragDropEffects.Move)
            DragDropIsActive = False
        Else
            'other controls
            RaiseEvent UCItemDrag(sender, e)
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Public flag, set only around DoDragDrop in ItemDrag.
    ''' </summary>
    Public DragDropIsActive As Boolean = False
#End Region

    Private Sub TREE_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TREE_Main.MouseDown
        If EditMode = True Then
            'cancel nodeExpand
            Me.TimerNodeExpand_Stop()

            ' While a label edit is open, a click only selects the node under it and is not
            ' forwarded; that node may be Nothing, which clears the selection.
            If TREE_Main.LabelEdit = True Then
                'select node
                TREE_Main.SelectedNode = TREE_Main.GetNodeAt(e.X, e.Y)
                Exit Sub
            End If
            RaiseEvent UCMouseDown(sender, e)
            Exit Sub
        Else
            'other controls
            RaiseEvent UCMouseDown(sender, e)
            Exit Sub
        End If
    End Sub

    Private Sub TREE_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TREE_Main.MouseUp
        If EditMode = True Then
            'cancel nodeExpand
            Me.TimerNodeExpand_Stop()

            ' A right click on the selected node opens a rename only when LabelEditAllowed is set;
            ' in that branch UCMouseUp is not raised.
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso TREE_Main.SelectedNode IsNot Nothing Then
                If LabelEditAllowed = True Then 'this property is set by an other object to allow the Label-Edit with rightClick
                    Dim nClickedNode As TreeNode = TREE_Main.GetNodeAt(e.X, e.Y)
                    ' Paths are compared, so the click must be on the node that is already
                    ' selected.
                    If nClickedNode IsNot Nothing AndAlso nClickedNode.FullPath = TREE_Main.SelectedNode.FullPath Then
                        editLabel(nClickedNode)
                    End If
                Else
                    'other controls
                    RaiseEvent UCMouseUp(sender, e)
                    Exit Sub
                End If
            Else
                'other controls
                RaiseEvent UCMouseUp(sender, e)
                Exit Sub
            End If
        Else
            'other controls
            RaiseEvent UCMouseUp(sender, e)
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' LabelEdit must be on before BeginEdit works; AfterLabelEdit turns it off again.
    ''' </summary>
    Public Sub editLabel(ByRef Node As TreeNode)
        TREE_Main.LabelEdit = True
        Node.BeginEdit()
        ' Raised with the node as sender and no event args.
        RaiseEvent UCItemsChanged(Node, Nothing)
    End Sub

    Private Sub TREE_Main_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TREE_Main.AfterCheck
        RaiseEvent UCNodeAfterCheck(sender, e)
    End Sub

    ''' <summary>
    ''' this property is set by an other object to allow the Label-Edit with rightClick
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LabelEditAllowed() As Boolean
        Get
            ' Only read by TREE_Main_MouseUp.
            Return pLabelEditAllowed
        End Get
        Set(ByVal value As Boolean)
            pLabelEditAllowed = value
        End Set
    End Property
    Private pLabelEditAllowed As Boolean = False

    ''' <summary>
    ''' At most one popup exists; a new one disposes the previous one first.
    ''' </summary>
    Private pImgViewForm As TORTERIO.F_ImgPopup = Nothing
    ''' <summary>
    ''' Path of the node whose popup is shown; it keeps the popup from being rebuilt while the
    ''' cursor stays on the same node.
    ''' </summary>
    Private pImgViewForm_LastNodePath As String = ""
    Private Sub TREE_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TREE_Main.MouseMove

        If EditMode = True Then
        Else
            If ShowTreeIconsLarge = True Then
                Dim tCursorPos As Drawing.Point = Cursor.Position
                Dim tNodeUnderCursor As TreeNode = Me.getNodeAt(Me.TREE_Main.PointToClient(tCursorPos))
                Dim tReloadImg As Boolean = False
                If tNodeUnderCursor IsNot Nothing Then
                    'new node - reload img
                    If tNodeUnderCursor.ImageIndex > 0 AndAlso Me.IMGLST_Large.Images.Count >= tNodeUnderCursor.ImageIndex AndAlso pImgViewForm_LastNodePath <> tNodeUnderCursor.FullPath Then
                        'test if mouse is left to the node
                        Dim nRectAng As Rectangle = tNodeUnderCursor.Bounds
                        ' The hot zone runs from 20 px left of the node's bounds to 5 px inside
                        ' them, where the icon sits; for a node at Left 40 that is X 20 to 45.
                        Dim tCursorRelPos As Point = Me.TREE_Main.PointToClient(tCursorPos)

                        If tCursorRelPos.X >= (nRectAng.Left - 20) AndAlso tCursorRelPos.X <= (nRectAng.Left + 5) Then
                            'test if mouse is within the  node-height
                            If tCursorRelPos.Y >= nRectAng.Top AndAlso tCursorRelPos.Y <= nRectAng.Bottom Then
                                'show img
                                If Me.pImgViewForm IsNot Nothing Then Me.pImgViewForm.Dispose()
                                ' Creating a new form on each hover means the old image never
                                ' stays visible.
                                Me.pImgViewForm = New TORTERIO.F_ImgPopup
                                Me.pImgViewForm.setImg(Me.IMGLST_Large.Images.Item(tNodeUnderCursor.ImageIndex))

                                ' Places the popup just left of the hot zone, vertically centred
                                ' on the node; the division gives a Double that is rounded to
                                ' Integer.
                                Dim nStartPos As New Point(nRectAng.Left - 20 - Me.pImgViewForm.Width, (nRectAng.Top + nRectAng.Bottom - Me.pImgViewForm.Height) / 2)
                                Dim nStartPosScreen As Point
                                nStartPosScreen = Me.PointToScreen(nStartPos)
                                Me.pImgViewForm.Location = nStartPosScreen
                                ' Stored after showing, so the next move over the same node skips
                                ' the rebuild.
                                Me.pImgViewForm_LastNodePath = tNodeUnderCursor.FullPath

                                tReloadImg = True

                                Me.pImgViewForm.Show()

                            End If
                        End If
                    End If
                End If
                ' Closes the popup when the cursor leaves all nodes or reaches a node other than
                ' the one shown.
                If tNodeUnderCursor Is Nothing OrElse pImgViewForm_LastNodePath <> tNodeUnderCursor.FullPath Then
                    'remove image
                    If Me.pImgViewForm IsNot Nothing AndAlso Me.pImgViewForm.IsDisposed = False AndAlso Me.pImgViewForm.Disposing = False Then
                        Me.pImgViewForm.Close()
                        Me.pImgViewForm.Dispose()
                    End If
                    Me.pImgViewForm = Nothing
                End If
                ' Clearing the path lets the next hover on a different node open a fresh popup.
                If tNodeUnderCursor IsNot Nothing AndAlso pImgViewForm_LastNodePath <> tNodeUnderCursor.FullPath Then pImgViewForm_LastNodePath = ""
            End If

        End If

        'further events
        RaiseEvent UCMouseMove(sender, e)
    End Sub

    ''' <summary>
    ''' Node the expand timer is armed for; set by TimerNodeExpand_Start and cleared by
    ''' TimerNodeExpand_Stop.
    ''' </summary>
    Private pNodeUnderCursor As TreeNode = Nothing
    ''' <summary>
    ''' Strip last painted by drawDragDestObjects; Rectangle.Empty means nothing is painted.
    ''' </summary>
    Private pLastRectAng As Rectangle = Rectangle.Empty

    Private Sub TREE_Main_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TREE_Main.AfterSelect
        If EditMode = True Then
        Else
        End If
        ' Forwarded in both modes.
        RaiseEvent UCNodeAfterSelect(sender, e)
    End Sub

    ''' <summary>
    ''' Checks run in order: Nothing (edit cancelled or text unchanged), blank, disallowed
    ''' characters, then duplicates among siblings.
    ''' </summary>
    Private Sub TREE_Main_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles TREE_Main.AfterLabelEdit
        'check for invalid node label
        If e.Label IsNot Nothing Then
            ' A blank label is refused and the editor reopened, so the user cannot leave it empty.
            If e.Label.Length > 0 Then
                If e.Label.IndexOfAny(pTreeNodeName_disallowedChars) = -1 Then
                    'test if nodename allready exists --> if exists then cancel edit
                    Dim nColl As TreeNodeCollection = Nothing
                    ' Siblings are the root collection for a top-level node, otherwise the
                    ' parent's children.
                    If e.Node.Parent Is Nothing Then
                        nColl = Me.TREE_Main.Nodes
                    Else
                        nColl = e.Node.Parent.Nodes
                    End If

                    ' A sibling with the label as its key (Name) or its text cancels the edit;
                    ' getNodeText compares Text and returns another text when a sibling has it.
                    Dim tNodeText As String = getNodeText(e.Node, e.Node.Text, e.Label, True)
                    ' Renaming "Main 3" to "Main 1" when a sibling already shows "Main 1" shows
                    ' the message and returns "Main 3", so the edit is cancelled and the old text
                    ' kept.
                    If nColl.ContainsKey(e.Label) = True OrElse tNodeText <> e.Label Then
                        e.CancelEdit = True
                        e.Node.Text = tNodeText
                    End If

                    'end edit
                    e.Node.EndEdit(False)
                    'reset editLabel
                    Me.TREE_Main.LabelEdit = False

                    ' Both events follow every accepted or reverted rename on this path.
                    RaiseEvent UCNodeAfterLabelEdit(sender, e)
                    RaiseEvent UCItemsChanged(sender, e)
                Else
                    ' Refused characters reopen the editor so the user can correct the text in
                    ' place.
                    e.CancelEdit = True
                    MsgBox("The label contains invalid characters." & vbCrLf & "Disallowed Char's are: " & pTreeNodeName_disallowedString, , "Node Label Edit")
                    e.Node.BeginEdit()
                End If
            Else
                e.CancelEdit = True
                MsgBox("The label can not be blank.", , "Node Label Edit")
                e.Node.BeginEdit()
            End If
        Else
            'reset editLabel
            If Me.TREE_Main.LabelEdit = True Then
                ' A cancelled edit also turns label editing off, so a later click cannot start
                ' one.
                Me.TREE_Main.LabelEdit = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns NewText when no other sibling shows it. Otherwise it returns OldText, or, when a
    ''' sibling also shows OldText, the text before the first "[" plus " [highest counter + 1]". The
    ''' node must already be in a collection, or Node.TreeView is Nothing.
    ''' </summary>
    Private Function getNodeText(ByRef Node As TreeNode, ByVal OldText As String, ByVal NewText As String, ByVal SendMessage As Boolean) As String
        Dim tReturnText As String = NewText

        Dim nColl As TreeNodeCollection = Nothing
        ' Siblings come from the tree's root for a top-level node, otherwise from the parent.
        If Node.Parent Is Nothing Then
            nColl = Node.TreeView.Nodes
        Else
            nColl = Node.Parent.Nodes
        End If

        'test if new nodeText is allready used
        Dim nCollNode As TreeNode
        For Each nCollNode In nColl
            ' The node itself is told apart by index, so its own text never counts as a duplicate.
            If Node.Index <> nCollNode.Index AndAlso nCollNode.Text = NewText Then
                'inform the user if requested
                If SendMessage Then
                    ' Only label edits ask for the message; drops, copies and inserts rename
                    ' silently.
                    MsgBox("An item with that name already exists, item was renamed.", , "Node Label Edit")
                End If

                'return old text
                tReturnText = OldText

                'if it is, add unique counter
                For Each nCollNode2 As TreeNode In nColl
                    ' Second pass: is OldText also taken? Only then is a counter needed.
                    If Node.Index <> nCollNode2.Index AndAlso nCollNode2.Text = OldText Then
                        'get unique name
                        'node count is required to get a name
                        Dim tSplitTxt As String = Split(OldText, "[")(0).Trim
                        ' Holds the highest numeric counter among siblings that start with the
                        ' base text.
                        Dim tSearchPos As Integer = 0
                        For Each nCollNode3 As TreeNode In nColl
                            If nCollNode3.Text.Contains("[") AndAlso nCollNode3.Text.Contains("]") AndAlso nCollNode3.Text.StartsWith(tSplitTxt) Then
                                ' Takes the text between the first "[" and the next "]", e.g.
                                ' "Main 2 [3]" gives "3".
                                Dim tFoundID As String = nCollNode3.Text.Split("["c)(1).Split("]"c)(0).Trim
                                ' Non-numeric brackets are ignored; with siblings "Main 2" and
                                ' "Main 2 [3]", a copy of "Main 2" becomes "Main 2 [4]".
                                If IsNumeric(tFoundID) = True Then
                                    Dim tFoundIDnum As Integer = CInt(tFoundID)
                                    If tFoundIDnum > tSearchPos Then tSearchPos = tFoundIDnum
                                End If
                            End If
                        Next
                        'change after change makes problems with event handle
                        tReturnText = tSplitTxt & " [" & (tSearchPos + 1).ToString & "]"
                        ' One counter is enough; the remaining siblings need not be checked.
                        Exit For
                    End If
                Next

                Exit For
            End If
        Next
        Return tReturnText
    End Function

    ''' <summary>
    ''' Opens pNodeUnderCursor only if it is still under the cursor, still collapsed with children,
    ''' and the cursor is still in zones 3-4.
    ''' </summary>
    Private Sub TimerNodeExpand_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerNodeExpand.Tick
        If Me.EditMode = True Then

            If Me.pNodeUnderCursor IsNot Nothing Then
                'test if it is the destNode
                Dim tPos As Point = Me.TREE_Main.PointToClient(Cursor.Position)
                Dim tNode As TreeNode = Me.TREE_Main.GetNodeAt(tPos)
                If tNode Is Nothing Then
                    'node is not hover --> quit
                Else
                    'test if node is collapesed
                    If tNode.Nodes.Count > 0 AndAlso tNode.IsExpanded = False Then
                        'node is the DragDestNode
                        If tNode.Equals(Me.pNodeUnderCursor) Then
                            Dim tCursorRelPosY = getCursorPosY_OnNode6(tNode, tPos.Y)
                            ' Zones 3-4 are the child zone from DragOver, so moving to a node's
                            ' edge before the tick cancels the expand.
                            If tCursorRelPosY >= 3 AndAlso tCursorRelPosY <= 4 Then
                                Me.TimerNodeExpand_Stop()
                                tNode.Expand()
                            End If
                        End If
                    End If
                End If
            End If
            ' Stopped on every path, so each arming gives exactly one check.
            Me.TimerNodeExpand_Stop()
            Exit Sub
        Else
            'other controls
            Me.TimerNodeExpand_Stop()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Arms the timer only for a real node; Nothing just clears the armed node.
    ''' </summary>
    Private Sub TimerNodeExpand_Start(ByRef Node As TreeNode)
        Me.pNodeUnderCursor = Node
        If Node Is Nothing = False Then
            Me.TimerNodeExpand.Start()
        End If

    End Sub

    ''' <summary>
    ''' Clears the armed node as well, so a tick arriving later finds nothing to expand.
    ''' </summary>
    Private Sub TimerNodeExpand_Stop()
        Me.pNodeUnderCursor = Nothing
        Me.TimerNodeExpand.Stop()
    End Sub

    ''' <summary>
    ''' Markers are painted with CreateGraphics outside the paint cycle, so any repaint erases them.
    ''' pLastRectAng keeps the painted strip so it can be invalidated before the next marker or on
    ''' reset. This call also records the target in pNodeOver and pNodeOverRelPos, which DragDrop
    ''' reads.
    ''' </summary>
    Private Sub drawDragDestObjects(ByVal NodeOver As TreeNode, ByVal relPos As Integer)
        'relPos = 
        '-1 --> befor NodeOVer
        ' 0 --> append to NodeOver
        '+1 --> after NodeOver

        Dim tResetDestObjects As Boolean = True

        'for toolTipLust del
        pNodeOver = NodeOver
        ' Recorded before drawing, so the target is kept even when nothing new is painted.
        pNodeOverRelPos = relPos

        'insert befor NodeOver
        If NodeOver IsNot Nothing Then
            ' Graphics from CreateGraphics draw outside the paint cycle and are disposed at the
            ' end of this block.
            Dim g As System.Drawing.Graphics = Me.TREE_Main.CreateGraphics
            Dim tBrush As New SolidBrush(pDragDestObjectsColor), tPen As New Pen(Me.DragPreviewObjectsColor, 2)
            ' The marker starts 8 px left of the node's icon, so it spans icon and text.
            Dim tHLeft As Integer = NodeOver.Bounds.Left - getNodeImageSmallWidth8(NodeOver)
            ' Runs almost to the tree's right edge.
            Dim tHRight As Integer = Me.TREE_Main.Width - 4
            Dim tPosY As Integer = 0
            Dim tAppendEndPath As Boolean = False
            Dim tAppendToNode As Boolean = False

            'check if parent
            Select Case relPos
                ' Marker on the node's top edge.
                Case -1
                    'append before Node
                    tPosY = NodeOver.Bounds.Top

                    tAppendEndPath = True
                ' A small arrow 6 px right of the node text; tHRight lies 4 px left of tHLeft, so
                ' the arrow points back at the node.
                Case 0
                    'append as Child
                    tHLeft = NodeOver.Bounds.Right + 6
                    tHRight = tHLeft - 4
                    ' Vertical centre of the node; the Double from the division is rounded to
                    ' Integer.
                    tPosY = NodeOver.Bounds.Y + (NodeOver.Bounds.Height / 2)

                    tAppendToNode = True
                ' Marker on the node's bottom edge.
                Case 1
                    'append after Node
                    tPosY = NodeOver.Bounds.Bottom

                    tAppendEndPath = True
            End Select

            If tAppendEndPath = True Then
                'append between nodes
                Dim tRectAng As Rectangle = New Rectangle(New Point(0, tPosY - 5), New Size(Me.TREE_Main.Width, tPosY + 5))
                ' Repaints only when the strip changes, so repeated DragOver events over one zone
                ' do not flicker.
                If tRectAng.Equals(Me.pLastRectAng) = False Then
                    'invalidate last marked rectangle
                    Me.TREE_Main.Invalidate(Me.pLastRectAng)
                    Me.TREE_Main.Update()

                    'draw arrows
                    Dim tDestPolyLeft() As Point = {New Point(tHLeft, tPosY - 4), New Point(tHLeft, tPosY + 4), New Point(tHLeft + 4, tPosY), New Point(tHLeft + 4, tPosY - 1), New Point(tHLeft, tPosY - 5)}
                    Dim tDestPolyRight() As Point = {New Point(tHRight, tPosY - 4), New Point(tHRight, tPosY + 4), New Point(tHRight - 4, tPosY), New Point(tHRight - 4, tPosY - 1), New Point(tHRight, tPosY - 5)}
                    g.FillPolygon(tBrush, tDestPolyLeft)
                    g.FillPolygon(tBrush, tDestPolyRight)

                    'draw Line
                    g.DrawLine(tPen, New Point(tHLeft, tPosY), New Point(tHRight, tPosY))

                    ' Remembered so the next call or the reset can erase exactly this strip.
                    Me.pLastRectAng = tRectAng
                End If
                tResetDestObjects = False

            End If

            'draw destPoly if parent
            If tAppendToNode = True Then
                Dim tRectAng As Rectangle = New Rectangle(New Point(0, tPosY - 5), New Size(Me.TREE_Main.Width, tPosY + 5))
                ' Same change test as the between-nodes marker, so switching from a line to a
                ' child arrow erases the line first.
                If tRectAng.Equals(Me.pLastRectAng) = False Then
                    'invalidate last marked rectangle
                    Me.TREE_Main.Invalidate(Me.pLastRectAng)
                    Me.TREE_Main.Update()

                    Dim tDestPolyLeft() As Point = {New Point(tHLeft, tPosY + 4), New Point(tHLeft, tPosY + 4), New Point(tHRight, tPosY), New Point(tHRight, tPosY - 1), New Point(tHLeft, tPosY - 5)}
                    g.FillPolygon(tBrush, tDestPolyLeft)

                    Me.pLastRectAng = tRectAng
                End If

                tResetDestObjects = False
            End If
            g.Dispose()
            tBrush.Dispose()
            tPen.Dispose()
        End If

        'clear rect
        If tResetDestObjects = True AndAlso (Me.pLastRectAng.Height + Me.pLastRectAng.Width) > 0 Then
            Me.TREE_Main.Invalidate(Me.pLastRectAng)
            Me.TREE_Main.Update()
            Me.pLastRectAng = Rectangle.Empty

        End If

        'update tooltip --> set last element invisible
        If NodeOver IsNot Nothing Then
            ' Raised on every call with a node, so UCItemsChanged handlers see each DragOver that
            ' marks a target.
            RaiseEvent UCItemsChanged(NodeOver.TreeView, Nothing)
        Else

        End If

    End Sub

    ''' <summary>
    ''' Width of the node's image in the tree's image list, or 0 when ImageIndex is negative.
    ''' </summary>
    Private Function getNodeImageSmallWidth(ByRef Node As TreeNode) As Integer
        Dim tNodeWidth As Integer = 0
        If Node.ImageIndex >= 0 Then
            tNodeWidth = Me.TREE_Main.ImageList.Images.Item(Node.ImageIndex).Size.Width
        End If
        Return tNodeWidth
    End Function

    Private Function getNodeImageSmallWidth8(ByRef Node As TreeNode) As Integer
        ' Adds an 8 px gap for the marker's left edge.
        Return getNodeImageSmallWidth(Node) + 8
    End Function

    Private Sub CMD_NodeNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_NodeNew.Click
        newNode(sender, e)
    End Sub

    ''' <summary>
    ''' Inserts a clone of SourceNode right after the selected node in its own list, or at the end
    ''' of the root when nothing is selected. With "Sub 2A" (index 0 under "Main 2") selected, the
    ''' clone goes to index 1 of "Main 2".
    ''' </summary>
    Public Sub addNewNodeAtCurrentPos(ByRef SourceNode As TreeNode)
        Dim tDestColl As TreeNodeCollection
        Dim tDestPos As Integer

        'set defaults to root
        tDestColl = Me.TREE_Main.Nodes
        tDestPos = Me.TREE_Main.Nodes.Count

        'set new collection and pos
        If Me.TREE_Main.SelectedNode IsNot Nothing Then
            tDestPos = Me.TREE_Main.SelectedNode.Index + 1
            If Me.TREE_Main.SelectedNode.Parent IsNot Nothing Then
                tDestColl = Me.TREE_Main.SelectedNode.Parent.Nodes
            End If
        End If

        'Add new node at this position
        Dim nNewNode As TreeNode

        ' A clone is inserted, so the caller's SourceNode stays outside the tree and can be
        ' reused.
        nNewNode = CType(SourceNode.Clone(), TreeNode)
        tDestColl.Insert(tDestPos, nNewNode)
        ' Run after the insert, because getNodeText looks up the node's siblings through its
        ' parent or tree.
        nNewNode.Text = getNodeText(nNewNode, nNewNode.Text, nNewNode.Text, False)


        ' Selecting and focusing the node makes it ready for an immediate rename.
        Me.TREE_Main.SelectedNode = nNewNode
        Me.TREE_Main.Focus()

        'raise event to close as a tab
        RaiseEvent UCItemsChanged(SourceNode, Nothing)
    End Sub

    Public Property TestMode() As Boolean
        Get
            ' Test mode only shows or hides the sample-tree button.
            Return CMD_TEST_NodesCreate.Visible
        End Get
        Set(ByVal value As Boolean)
            CMD_TEST_NodesCreate.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Creates no node itself; a UCCreateNode handler must add it, for example through
    ''' addNewNodeAtCurrentPos.
    ''' </summary>
    Public Sub newNode(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent UCCreateNode()
        RaiseEvent UCItemsChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Selects the node first, then runs the same confirmed delete as the button; sender and e are
    ''' Nothing in the UCItemsChanged that follows.
    ''' </summary>
    Public Sub delNode(ByRef Node As TreeNode)
        If Node IsNot Nothing Then
            'select Node
            If Me.TREE_Main.SelectedNode Is Nothing OrElse Me.TREE_Main.SelectedNode.FullPath <> Node.FullPath Then
                Me.TREE_Main.SelectedNode = Node
            End If

            'delNode
            CMD_NodeDelete_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Selects the node first, then runs the same copy as the button.
    ''' </summary>
    Public Sub copyNode(ByRef Node As TreeNode)
        If Node IsNot Nothing Then
            'select Node
            If Me.TREE_Main.SelectedNode Is Nothing OrElse Me.TREE_Main.SelectedNode.FullPath <> Node.FullPath Then
                Me.TREE_Main.SelectedNode = Node
            End If

            'copyNode
            CMD_NodeCopy_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Clears the whole tree, then builds four roots with children under the second and fourth.
    ''' </summary>
    Private Sub CMD_TEST_NodesCreate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_TEST_NodesCreate.Click
        'delete existing treeItem
        Me.TREE_Main.Nodes.Clear()

        Dim nNode_1 As TreeNode
        Dim nNode_2 As TreeNode
        Dim nNode_3 As TreeNode
        Dim nNode_4 As TreeNode

        nNode_1 = Me.TREE_Main.Nodes.Add("Main 1")
        nNode_2 = Me.TREE_Main.Nodes.Add("Main 2")
        nNode_3 = Me.TREE_Main.Nodes.Add("Main 3")
        nNode_4 = Me.TREE_Main.Nodes.Add("Main 4")

        Dim nNode_2_1 As TreeNode
        Dim nNode_2_2 As TreeNode
        Dim nNode_2_3 As TreeNode
        Dim nNode_4_1 As TreeNode
        Dim nNode_4_2 As TreeNode

        nNode_2_1 = nNode_2.Nodes.Add("Sub 2A")
        nNode_2_2 = nNode_2.Nodes.Add("Sub 2B")
        nNode_2_3 = nNode_2.Nodes.Add("Sub 2C")

        nNode_4_1 = nNode_4.Nodes.Add("Sub 4A")
        nNode_4_2 = nNode_4.Nodes.Add("Sub 4B")

    End Sub


    Private Sub CMD_NodeDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_NodeDelete.Click
        If Me.TREE_Main.SelectedNode IsNot Nothing Then
            ' Nothing is removed unless the user answers Yes.
            If MsgBox("Delete item: '" & Me.TREE_Main.SelectedNode.Text & "'?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                Dim mSelectedNode As TreeNode = Me.TREE_Main.SelectedNode
                Dim mNewSelectNode As TreeNode = Nothing

                'set new selected node
                If mSelectedNode.PrevNode IsNot Nothing Then
                    mNewSelectNode = mSelectedNode.PrevNode
                ElseIf mSelectedNode.NextNode IsNot Nothing Then
                    mNewSelectNode = mSelectedNode.NextNode
                ElseIf mSelectedNode.Parent IsNot Nothing Then
                    mNewSelectNode = mSelectedNode.Parent
                End If

                'modify mewSelect --> same level
                If mNewSelectNode IsNot Nothing Then Me.TREE_Main.SelectedNode = mNewSelectNode

                'remove node
                mSelectedNode.Remove()

                'create event items changed
                RaiseEvent UCItemsChanged(sender, e)
            End If
        Else
            ' The message appears only when nothing is selected.
            MsgBox("No item selected to delete.")
        End If
        ' Focus returns to the tree in every case.
        Me.TREE_Main.Focus()

    End Sub

    ''' <summary>
    ''' Makes a deep copy of the selected subtree by serializing and deserializing it, so the copy
    ''' shares no nodes with the original.
    ''' </summary>
    Private Sub CMD_NodeCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMD_NodeCopy.Click
        If Me.TREE_Main.SelectedNode IsNot Nothing Then
            Dim nSelectedNode As TreeNode = Me.TREE_Main.SelectedNode
            Dim nNode As TreeNode = Nothing
            Try
                Using ms As New IO.MemoryStream()
                    Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    bf.Serialize(ms, nSelectedNode)
                    ms.Position = 0
                    nNode = CType(bf.Deserialize(ms), TreeNode)

                    'copy tagContent manualy
                    If nNode.Tag Is Nothing AndAlso nSelectedNode.Tag IsNot Nothing Then
                        Using ms2 As New IO.MemoryStream()
                            bf.Serialize(ms2, nSelectedNode.Tag)
                            ms2.Position = 0
                            nNode.Tag = bf.Deserialize(ms2)
                        End Using
                    End If


                End Using
            Catch ex As Runtime.Serialization.SerializationException
                ' A Tag that can not be serialized: Clone copies the subtree and shares the Tag.
                nNode = CType(nSelectedNode.Clone, TreeNode)
            End Try
            ' Only a SerializationException is caught; in that case nNode comes from Clone.
            If nNode IsNot Nothing Then
                'copy node into parent
                If nSelectedNode.Parent IsNot Nothing Then
                    ' The copy goes directly after the original in the same list.
                    nSelectedNode.Parent.Nodes.Insert(nSelectedNode.Index + 1, nNode)
                Else
                    nSelectedNode.TreeView.Nodes.Insert(nSelectedNode.Index + 1, nNode)
                End If

                'set New Nodename
                nNode.Text = getNodeText(nNode, nNode.Text, nNode.Text, False)

                'create event items changed
                RaiseEvent UCItemsChanged(sender, e)
            End If
        End If
        Me.TREE_Main.Focus()
    End Sub

    ''' <summary>
    ''' Maps the offset into the node to offset/height*5+1, rounded to the nearest Integer with
    ''' halves to even, which gives 1 to 6, or 0 for Nothing. For a 16 px node: 0 px gives 1, 8 px
    ''' gives 3.5 and so 4, 15 px gives 6.
    ''' </summary>
    Private Function getCursorPosY_OnNode6(ByRef Node As TreeNode, ByVal CursorPosY As Integer) As Integer
        'Returns Node Parts (6): 1,2,3=Above, 4=CenterTop, 5=CenterBottom, 6=after
        Dim tReturn As Integer = 0
        If Node IsNot Nothing Then
            Dim tCursotRelativNodePos As Integer = CursorPosY - Node.Bounds.Top
            tReturn = ((tCursotRelativNodePos / Node.Bounds.Height) * 5) + 1
        End If
        Return tReturn

    End Function

    ''' <summary>
    ''' The same formula across the node's width, counted from its left edge; 0 when Node is
    ''' Nothing.
    ''' </summary>
    Private Function getCursorPosX_OnNode6(ByRef Node As TreeNode, ByVal CursorPosX As Integer) As Integer
        'Returns horizontal Node Parts (6), counted from the left edge of the node
        Dim tReturn As Integer = 0
        If Node IsNot Nothing Then
            Dim tCursotRelativNodePos As Integer = CursorPosX - Node.Bounds.Left
            tReturn = ((tCursotRelativNodePos / Node.Bounds.Width) * 5) + 1
        End If
        Return tReturn

    End Function
#End Region

#End Region

End Class
