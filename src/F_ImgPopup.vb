''' <summary>
''' Borderless popup that shows a node's large image beside the tree (see MelroFen MouseMove).
''' </summary>
Public Class F_ImgPopup

    ''' <summary>
    ''' Shows Img and sizes the popup to it with the 8 px padding on each side: 24 px give 40 px.
    ''' </summary>
    Public Sub setImg(ByVal Img As Drawing.Image)
        Me.PIC_Img.Image = Img
        Me.ClientSize = New Drawing.Size(Img.Width + Me.Padding.Horizontal, Img.Height + Me.Padding.Vertical)
    End Sub

End Class
