''' <summary>
''' Brightness, contrast and gamma editor opened by NETOC.ImageHelper.CTL_EDIT_ATTRIBUTES. The
''' image put in PICTURE_PIC is kept as the source; each slider change shows
''' Toolkit._IMAGE._GRAPHICS.VAR_EDIT_ATTRIBUTES of it in PICTURE_PIC (100 on a slider = 1, no
''' change). OK_CMD closes with DialogResult.OK, leaving the edited image in PICTURE_PIC.
''' </summary>
Public Class ImageAdjutment_Frm
    Inherits Form

    Friend WithEvents PICTURE_PIC As PictureBox
    Friend WithEvents BRIGHTNESS_TRK As TrackBar
    Friend WithEvents CONTRAST_TRK As TrackBar
    Friend WithEvents GAMMA_TRK As TrackBar
    Friend WithEvents OK_CMD As Button
    Friend WithEvents CANCEL_CMD As Button

    Public Property PROPERTY_IS_FULLSCREEN As Boolean = False

    ''' <summary>
    ''' Caller's image, captured in OnLoad. Every slider change is computed from it, not from the
    ''' last result, so settings do not pile up. It stays Nothing until OnLoad, and slider events
    ''' before then are ignored.
    ''' </summary>
    Private SOURCE_IMAGE As Image = Nothing

    Public Sub New()
        Dim TOOL_PANEL As New TableLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 190, .ColumnCount = 2, .RowCount = 4}
        PICTURE_PIC = New PictureBox() With {.Name = "PICTURE_PIC", .Dock = DockStyle.Fill, .SizeMode = PictureBoxSizeMode.Zoom}
        BRIGHTNESS_TRK = NEW_SLIDER("BRIGHTNESS_TRK", 0, 200)
        CONTRAST_TRK = NEW_SLIDER("CONTRAST_TRK", 0, 200)
        ' A slider value divided by 100 becomes the factor. Gamma's minimum of 10 keeps the factor
        ' at 0.1 or more, so it is never zero.
        GAMMA_TRK = NEW_SLIDER("GAMMA_TRK", 10, 500)
        OK_CMD = New Button() With {.Name = "OK_CMD", .Text = "OK"}
        ' Cancel closes the dialog through its DialogResult alone. OK_CMD has none, so its click
        ' handler sets the result.
        CANCEL_CMD = New Button() With {.Name = "CANCEL_CMD", .Text = "Cancel", .DialogResult = DialogResult.Cancel}

        TOOL_PANEL.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 90))
        TOOL_PANEL.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        TOOL_PANEL.Controls.Add(New Label() With {.Text = "Brightness", .Dock = DockStyle.Fill}, 0, 0)
        TOOL_PANEL.Controls.Add(BRIGHTNESS_TRK, 1, 0)
        TOOL_PANEL.Controls.Add(New Label() With {.Text = "Contrast", .Dock = DockStyle.Fill}, 0, 1)
        TOOL_PANEL.Controls.Add(CONTRAST_TRK, 1, 1)
        TOOL_PANEL.Controls.Add(New Label() With {.Text = "Gamma", .Dock = DockStyle.Fill}, 0, 2)
        TOOL_PANEL.Controls.Add(GAMMA_TRK, 1, 2)
        TOOL_PANEL.Controls.Add(OK_CMD, 0, 3)
        TOOL_PANEL.Controls.Add(CANCEL_CMD, 1, 3)

        Me.Name = "ImageAdjutment_Frm"
        Me.Text = "Image Adjustment"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(640, 560)
        Me.AcceptButton = OK_CMD
        Me.CancelButton = CANCEL_CMD
        ' The Fill picture box is added before the bottom panel, so the panel takes its 190 pixels
        ' first and the picture fills the rest.
        Me.Controls.Add(PICTURE_PIC)
        Me.Controls.Add(TOOL_PANEL)
    End Sub

    Private Shared Function NEW_SLIDER(ByVal SLIDER_NAME As String, ByVal MIN_VALUE As Integer, ByVal MAX_VALUE As Integer) As TrackBar
        ' Value is set after Minimum and Maximum because initializers run in order. Against
        ' TrackBar's default maximum of 10, a value of 100 would be out of range.
        Return New TrackBar() With {.Name = SLIDER_NAME, .Minimum = MIN_VALUE, .Maximum = MAX_VALUE, .Value = 100, .TickFrequency = 10, .Dock = DockStyle.Fill}
    End Function

    ''' <summary>
    ''' Keeps the caller's image as the source and shows an unchanged copy, so the caller's image
    ''' is never altered or disposed by the form.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If PROPERTY_IS_FULLSCREEN Then NETOC._FORM.CTL_FULLSCREEN(Me, True)
        SOURCE_IMAGE = PICTURE_PIC.Image
        ' A new image is shown in place of the caller's, so the slider handler's Dispose of the
        ' displayed image never reaches the caller's object.
        If SOURCE_IMAGE IsNot Nothing Then PICTURE_PIC.Image = Toolkit._IMAGE._GRAPHICS.VAR_EDIT_ATTRIBUTES(SOURCE_IMAGE)
        MyBase.OnLoad(e)
    End Sub

    Private Sub SLIDER_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles BRIGHTNESS_TRK.ValueChanged, CONTRAST_TRK.ValueChanged, GAMMA_TRK.ValueChanged
        If SOURCE_IMAGE Is Nothing Then Exit Sub
        Dim OLD_IMAGE As Image = PICTURE_PIC.Image
        ' With sliders at 150, 100 and 50, the factors are 1.5, 1.0 and 0.5.
        PICTURE_PIC.Image = Toolkit._IMAGE._GRAPHICS.VAR_EDIT_ATTRIBUTES(SOURCE_IMAGE, BRIGHTNESS_TRK.Value / 100.0F, CONTRAST_TRK.Value / 100.0F, GAMMA_TRK.Value / 100.0F)
        ' The old image is disposed only after the replacement is shown, so the box never paints a
        ' disposed image.
        If OLD_IMAGE IsNot Nothing Then OLD_IMAGE.Dispose()
    End Sub

    Private Sub OK_CMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_CMD.Click
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
