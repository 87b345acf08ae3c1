''' <summary>
''' Image preview window opened by NETOC.ImageHelper.CTL_PREVIEW. The image fills the window and
''' is scaled to fit while keeping its shape.
''' </summary>
Public Class ImagePreview_Frm
    Inherits Form

    Friend WithEvents PICTURE_PIC As PictureBox

    Public Sub New()
        PICTURE_PIC = New PictureBox()
        PICTURE_PIC.Name = "PICTURE_PIC"
        PICTURE_PIC.Dock = DockStyle.Fill
        PICTURE_PIC.SizeMode = PictureBoxSizeMode.Zoom
        PICTURE_PIC.BackColor = Color.Black

        Me.Name = "ImagePreview_Frm"
        Me.Text = "Image Preview"
        Me.ClientSize = New Size(800, 600)
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Controls.Add(PICTURE_PIC)
    End Sub

End Class
