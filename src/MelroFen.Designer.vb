<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MelroFen
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MelroFen))
        Me.TREE_Main = New System.Windows.Forms.TreeView
        Me.IMGLST_Small = New System.Windows.Forms.ImageList(Me.components)
        Me.CHK_EditMode = New System.Windows.Forms.CheckBox
        Me.IMGLST_Default = New System.Windows.Forms.ImageList(Me.components)
        Me.CMD_TEST_NodesCreate = New System.Windows.Forms.Button
        Me.PAN_EditButtons = New System.Windows.Forms.Panel
        Me.CMD_NodeNew = New System.Windows.Forms.Button
        Me.CMD_NodeCopy = New System.Windows.Forms.Button
        Me.CMD_NodeDelete = New System.Windows.Forms.Button
        Me.TTMain = New System.Windows.Forms.ToolTip(Me.components)
        Me.TimerNodeExpand = New System.Windows.Forms.Timer(Me.components)
        Me.IMGLST_Large = New System.Windows.Forms.ImageList(Me.components)
        Me.PAN_EditButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'TREE_Main
        '
        Me.TREE_Main.AllowDrop = True
        Me.TREE_Main.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TREE_Main.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TREE_Main.FullRowSelect = True
        Me.TREE_Main.HideSelection = False
        Me.TREE_Main.ImageIndex = 0
        Me.TREE_Main.ImageList = Me.IMGLST_Small
        Me.TREE_Main.Location = New System.Drawing.Point(0, 0)
        Me.TREE_Main.Name = "TREE_Main"
        Me.TREE_Main.SelectedImageIndex = 0
        Me.TREE_Main.ShowNodeToolTips = True
        Me.TREE_Main.Size = New System.Drawing.Size(378, 553)
        Me.TREE_Main.TabIndex = 1
        '
        'IMGLST_Small
        '
        Me.IMGLST_Small.ImageStream = CType(resources.GetObject("IMGLST_Small.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGLST_Small.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGLST_Small.Images.SetKeyName(0, "_EMPTY")
        Me.IMGLST_Small.Images.SetKeyName(1, "Letter_C")
        Me.IMGLST_Small.Images.SetKeyName(2, "Letter_D")
        Me.IMGLST_Small.Images.SetKeyName(3, "Letter_E")
        Me.IMGLST_Small.Images.SetKeyName(4, "LetterYellow_E")
        Me.IMGLST_Small.Images.SetKeyName(5, "Letter_N")
        Me.IMGLST_Small.Images.SetKeyName(6, "ArrowDown")
        Me.IMGLST_Small.Images.SetKeyName(7, "ArrowLeft")
        Me.IMGLST_Small.Images.SetKeyName(8, "ArrowUp")
        Me.IMGLST_Small.Images.SetKeyName(9, "ArrowRight")
        Me.IMGLST_Small.Images.SetKeyName(10, "Search")
        Me.IMGLST_Small.Images.SetKeyName(11, "SearchUnmark")
        '
        'CHK_EditMode
        '
        Me.CHK_EditMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CHK_EditMode.Appearance = System.Windows.Forms.Appearance.Button
        Me.CHK_EditMode.FlatAppearance.BorderSize = 0
        Me.CHK_EditMode.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Window
        Me.CHK_EditMode.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CHK_EditMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CHK_EditMode.ImageKey = "Letter_E"
        Me.CHK_EditMode.ImageList = Me.IMGLST_Default
        Me.CHK_EditMode.Location = New System.Drawing.Point(2, 2)
        Me.CHK_EditMode.Name = "CHK_EditMode"
        Me.CHK_EditMode.Size = New System.Drawing.Size(15, 17)
        Me.CHK_EditMode.TabIndex = 2
        Me.CHK_EditMode.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CHK_EditMode, resources.GetString("CHK_EditMode.ToolTip"))
        Me.CHK_EditMode.UseVisualStyleBackColor = True
        '
        'IMGLST_Default
        '
        Me.IMGLST_Default.ImageStream = CType(resources.GetObject("IMGLST_Default.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGLST_Default.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGLST_Default.Images.SetKeyName(0, "Letter_C")
        Me.IMGLST_Default.Images.SetKeyName(1, "Letter_D")
        Me.IMGLST_Default.Images.SetKeyName(2, "Letter_E")
        Me.IMGLST_Default.Images.SetKeyName(3, "LetterYellow_E")
        Me.IMGLST_Default.Images.SetKeyName(4, "Letter_N")
        Me.IMGLST_Default.Images.SetKeyName(5, "ArrowDown")
        Me.IMGLST_Default.Images.SetKeyName(6, "ArrowLeft")
        Me.IMGLST_Default.Images.SetKeyName(7, "ArrowUp")
        Me.IMGLST_Default.Images.SetKeyName(8, "ArrowRight")
        Me.IMGLST_Default.Images.SetKeyName(9, "Search")
        Me.IMGLST_Default.Images.SetKeyName(10, "SearchUnmark")
        '
        'CMD_TEST_NodesCreate
        '
        Me.CMD_TEST_NodesCreate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_TEST_NodesCreate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_TEST_NodesCreate.Location = New System.Drawing.Point(267, 527)
        Me.CMD_TEST_NodesCreate.Name = "CMD_TEST_NodesCreate"
        Me.CMD_TEST_NodesCreate.Size = New System.Drawing.Size(127, 23)
        Me.CMD_TEST_NodesCreate.TabIndex = 2
        Me.CMD_TEST_NodesCreate.Text = "TEST CreateNodes"
        Me.CMD_TEST_NodesCreate.UseVisualStyleBackColor = True
        Me.CMD_TEST_NodesCreate.Visible = False
        '
        'PAN_EditButtons
        '
        Me.PAN_EditButtons.BackColor = System.Drawing.SystemColors.Window
        Me.PAN_EditButtons.Controls.Add(Me.CHK_EditMode)
        Me.PAN_EditButtons.Controls.Add(Me.CMD_NodeNew)
        Me.PAN_EditButtons.Controls.Add(Me.CMD_NodeCopy)
        Me.PAN_EditButtons.Controls.Add(Me.CMD_NodeDelete)
        Me.PAN_EditButtons.Dock = System.Windows.Forms.DockStyle.Right
        Me.PAN_EditButtons.Location = New System.Drawing.Point(378, 0)
        Me.PAN_EditButtons.Name = "PAN_EditButtons"
        Me.PAN_EditButtons.Size = New System.Drawing.Size(19, 553)
        Me.PAN_EditButtons.TabIndex = 3
        '
        'CMD_NodeNew
        '
        Me.CMD_NodeNew.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_NodeNew.FlatAppearance.BorderSize = 0
        Me.CMD_NodeNew.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_NodeNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_NodeNew.ImageKey = "Letter_N"
        Me.CMD_NodeNew.ImageList = Me.IMGLST_Default
        Me.CMD_NodeNew.Location = New System.Drawing.Point(2, 25)
        Me.CMD_NodeNew.Name = "CMD_NodeNew"
        Me.CMD_NodeNew.Size = New System.Drawing.Size(15, 17)
        Me.CMD_NodeNew.TabIndex = 3
        Me.CMD_NodeNew.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CMD_NodeNew, resources.GetString("CMD_NodeNew.ToolTip"))
        Me.CMD_NodeNew.UseVisualStyleBackColor = True
        '
        'CMD_NodeCopy
        '
        Me.CMD_NodeCopy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_NodeCopy.FlatAppearance.BorderSize = 0
        Me.CMD_NodeCopy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_NodeCopy.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_NodeCopy.ImageKey = "Letter_C"
        Me.CMD_NodeCopy.ImageList = Me.IMGLST_Default
        Me.CMD_NodeCopy.Location = New System.Drawing.Point(2, 48)
        Me.CMD_NodeCopy.Name = "CMD_NodeCopy"
        Me.CMD_NodeCopy.Size = New System.Drawing.Size(15, 17)
        Me.CMD_NodeCopy.TabIndex = 4
        Me.CMD_NodeCopy.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CMD_NodeCopy, resources.GetString("CMD_NodeCopy.ToolTip"))
        Me.CMD_NodeCopy.UseVisualStyleBackColor = True
        '
        'CMD_NodeDelete
        '
        Me.CMD_NodeDelete.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CMD_NodeDelete.FlatAppearance.BorderSize = 0
        Me.CMD_NodeDelete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CMD_NodeDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CMD_NodeDelete.ImageKey = "Letter_D"
        Me.CMD_NodeDelete.ImageList = Me.IMGLST_Default
        Me.CMD_NodeDelete.Location = New System.Drawing.Point(2, 71)
        Me.CMD_NodeDelete.Name = "CMD_NodeDelete"
        Me.CMD_NodeDelete.Size = New System.Drawing.Size(15, 17)
        Me.CMD_NodeDelete.TabIndex = 5
        Me.CMD_NodeDelete.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.TTMain.SetToolTip(Me.CMD_NodeDelete, resources.GetString("CMD_NodeDelete.ToolTip"))
        Me.CMD_NodeDelete.UseVisualStyleBackColor = True
        '
        'TimerNodeExpand
        '
        '
        'IMGLST_Large
        '
        Me.IMGLST_Large.ImageStream = CType(resources.GetObject("IMGLST_Large.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.IMGLST_Large.TransparentColor = System.Drawing.Color.Transparent
        Me.IMGLST_Large.Images.SetKeyName(0, "_EMPTY")
        Me.IMGLST_Large.Images.SetKeyName(1, "Letter_C")
        Me.IMGLST_Large.Images.SetKeyName(2, "Letter_D")
        Me.IMGLST_Large.Images.SetKeyName(3, "Letter_E")
        Me.IMGLST_Large.Images.SetKeyName(4, "LetterYellow_E")
        Me.IMGLST_Large.Images.SetKeyName(5, "Letter_N")
        Me.IMGLST_Large.Images.SetKeyName(6, "ArrowDown")
        Me.IMGLST_Large.Images.SetKeyName(7, "ArrowLeft")
        Me.IMGLST_Large.Images.SetKeyName(8, "ArrowUp")
        Me.IMGLST_Large.Images.SetKeyName(9, "ArrowRight")
        Me.IMGLST_Large.Images.SetKeyName(10, "Search")
        Me.IMGLST_Large.Images.SetKeyName(11, "SearchUnmark")
        '
        'MelroFen
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TREE_Main)
        Me.Controls.Add(Me.PAN_EditButtons)
        Me.Controls.Add(Me.CMD_TEST_NodesCreate)
        Me.Name = "MelroFen"
        Me.Size = New System.Drawing.Size(397, 553)
        Me.PAN_EditButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TREE_Main As System.Windows.Forms.TreeView
    Friend WithEvents CHK_EditMode As System.Windows.Forms.CheckBox
    Friend WithEvents CMD_TEST_NodesCreate As System.Windows.Forms.Button
    Friend WithEvents PAN_EditButtons As System.Windows.Forms.Panel
    Friend WithEvents CMD_NodeDelete As System.Windows.Forms.Button
    Friend WithEvents CMD_NodeNew As System.Windows.Forms.Button
    Friend WithEvents TTMain As System.Windows.Forms.ToolTip
    Friend WithEvents CMD_NodeCopy As System.Windows.Forms.Button
    Friend WithEvents TimerNodeExpand As System.Windows.Forms.Timer
    Friend WithEvents IMGLST_Small As System.Windows.Forms.ImageList
    Friend WithEvents IMGLST_Large As System.Windows.Forms.ImageList
    Friend WithEvents IMGLST_Default As System.Windows.Forms.ImageList

End Class
