Imports System.Reflection
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Puts MelroFen on a shown form as a host does, answers its message boxes and raises the
''' tree's protected events.
''' </summary>
Public Module Host
    Public LastMessage As String
    Private pForm As Form

    ''' <summary>Shows the control in test mode with its test nodes (Main 1-4, Sub 2A-4B).</summary>
    Public Function Show(Optional EditMode As Boolean = True, Optional Control As TORTERIO.MelroFen = Nothing) As TORTERIO.MelroFen
        If pForm IsNot Nothing Then pForm.Dispose()
        pForm = New Form With {.Width = 400, .Height = 300}
        If Control Is Nothing Then Control = New TORTERIO.MelroFen()
        Control.Dock = DockStyle.Fill
        pForm.Controls.Add(Control)
        pForm.Show()
        Control.TestMode = True
        Control.CMD_TEST_NodesCreate.PerformClick()
        Control.EditMode = EditMode
        Application.DoEvents()
        Return Control
    End Function

    ''' <summary>Clicks Button in the next message box and keeps its text in LastMessage.</summary>
    Public Sub Answer(ByVal Button As String)
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   Dim b = f.Controls.OfType(Of Button).FirstOrDefault(Function(c) c.Text = Button)
                                   If f.GetType.Name = "MessageBoxForm" AndAlso b IsNot Nothing Then
                                       t.Dispose()
                                       LastMessage = CStr(f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f))
                                       b.PerformClick()
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    Public Sub Raise(ByVal Control As Control, ByVal Name As String, ByVal e As EventArgs)
        Control.GetType.GetMethod(Name, BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {e.GetType}, Nothing).Invoke(Control, {e})
    End Sub

    ''' <summary>A point in the tree, Y px below the top of Node (or of the tree).</summary>
    Public Function At(ByVal uc As TORTERIO.MelroFen, ByVal Node As TreeNode, ByVal Y As Integer) As Point
        If Node Is Nothing Then Return uc.TREE_Main.PointToScreen(New Point(60, 250))
        Return uc.TREE_Main.PointToScreen(New Point(Node.Bounds.Left + 2, Node.Bounds.Top + Y))
    End Function

    ''' <summary>Moves the cursor to the screen point P and raises DragOver (and DragDrop) there.</summary>
    Public Sub Drag(ByVal uc As TORTERIO.MelroFen, ByVal Data As Object, ByVal P As Point, Optional Drop As Boolean = True)
        Cursor.Position = P
        Application.DoEvents()
        Dim e As New DragEventArgs(If(TryCast(Data, IDataObject), New DataObject(Data)), 0, P.X, P.Y, DragDropEffects.All, DragDropEffects.Move)
        Raise(uc.TREE_Main, "OnDragOver", e)
        If Drop Then Raise(uc.TREE_Main, "OnDragDrop", e)
    End Sub

    Public Function Texts(ByVal Nodes As TreeNodeCollection) As String
        Return String.Join(",", Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Function
End Module
