<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class F_ImgPopup
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.PIC_Img = New System.Windows.Forms.PictureBox
        CType(Me.PIC_Img, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PIC_Img
        '
        Me.PIC_Img.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PIC_Img.Location = New System.Drawing.Point(8, 8)
        Me.PIC_Img.Name = "PIC_Img"
        Me.PIC_Img.Size = New System.Drawing.Size(24, 24)
        Me.PIC_Img.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PIC_Img.TabIndex = 0
        Me.PIC_Img.TabStop = False
        '
        'F_ImgPopup
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(40, 40)
        Me.Controls.Add(Me.PIC_Img)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "F_ImgPopup"
        Me.Padding = New System.Windows.Forms.Padding(8)
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.TopMost = True
        CType(Me.PIC_Img, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PIC_Img As System.Windows.Forms.PictureBox
End Class
