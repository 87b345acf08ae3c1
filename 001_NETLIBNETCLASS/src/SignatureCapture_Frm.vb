''' <summary>
''' Signature pad opened by NETOC._DIALOG.CTL_SIGNATURE_CAPTURE. The mouse or pen draws on
''' SIGNATURE_PIC with PROPERTY_PEN_COLOR and PROPERTY_PEN_SIZE. ACCEPT_CMD copies the drawing
''' into PROPERTY_RESULT_IMAGE and closes with DialogResult.Yes; it stays disabled until
''' something is drawn. CANCEL_CMD closes with Cancel.
''' </summary>
Public Class SignatureCapture_Frm
    Inherits Form

    Friend WithEvents SIGNATURE_PIC As PictureBox
    Friend WithEvents ACCEPT_CMD As Button
    Friend WithEvents CANCEL_CMD As Button

    Public Property PROPERTY_IS_FULLSCREEN As Boolean = False
    Public Property PROPERTY_PEN_COLOR As Color = Color.Black
    Public Property PROPERTY_PEN_SIZE As Integer = 3
    Public Property PROPERTY_RESULT_IMAGE As Image = Nothing

    Private LAST_POINT As Point
    Private IS_DRAWING As Boolean = False

    Public Sub New()
        Dim BUTTON_PANEL As New FlowLayoutPanel()
        SIGNATURE_PIC = New PictureBox()
        ACCEPT_CMD = New Button()
        CANCEL_CMD = New Button()

        SIGNATURE_PIC.Name = "SIGNATURE_PIC"
        SIGNATURE_PIC.Dock = DockStyle.Fill
        SIGNATURE_PIC.BackColor = Color.White

        ACCEPT_CMD.Name = "ACCEPT_CMD"
        ACCEPT_CMD.Text = "Accept"
        ACCEPT_CMD.Enabled = False
        CANCEL_CMD.Name = "CANCEL_CMD"
        CANCEL_CMD.Text = "Cancel"
        CANCEL_CMD.DialogResult = DialogResult.Cancel

        BUTTON_PANEL.Dock = DockStyle.Bottom
        BUTTON_PANEL.Height = 36
        BUTTON_PANEL.FlowDirection = FlowDirection.RightToLeft
        BUTTON_PANEL.Controls.AddRange(New Control() {CANCEL_CMD, ACCEPT_CMD})

        Me.Name = "SignatureCapture_Frm"
        Me.Text = "Signature"
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ClientSize = New Size(1000, 570)
        Me.CancelButton = CANCEL_CMD
        Me.Controls.Add(SIGNATURE_PIC)
        Me.Controls.Add(BUTTON_PANEL)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        If PROPERTY_IS_FULLSCREEN Then NETOC._FORM.CTL_FULLSCREEN(Me, True)
        MyBase.OnLoad(e)
        ' A white page the size of the pad.
        Dim PAGE As New Bitmap(Math.Max(SIGNATURE_PIC.ClientSize.Width, 1), Math.Max(SIGNATURE_PIC.ClientSize.Height, 1))
        ' Screen resolution, as Windows gives a new bitmap (libgdiplus leaves it at 0).
        PAGE.SetResolution(96, 96)
        Using G As Graphics = Graphics.FromImage(PAGE)
            G.Clear(Color.White)
        End Using
        SIGNATURE_PIC.Image = PAGE
    End Sub

    Private Sub SIGNATURE_PIC_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SIGNATURE_PIC.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        IS_DRAWING = True
        LAST_POINT = e.Location
        DRAW_TO(e.Location)
    End Sub

    Private Sub SIGNATURE_PIC_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SIGNATURE_PIC.MouseMove
        If IS_DRAWING Then DRAW_TO(e.Location)
    End Sub

    Private Sub SIGNATURE_PIC_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles SIGNATURE_PIC.MouseUp
        IS_DRAWING = False
    End Sub

    ''' <summary>
    ''' Draws a stroke from the last point to TO_POINT in the pen colour and size. A click
    ''' without a move leaves a dot.
    ''' </summary>
    Private Sub DRAW_TO(ByVal TO_POINT As Point)
        Using G As Graphics = Graphics.FromImage(SIGNATURE_PIC.Image), STROKE_PEN As New Pen(PROPERTY_PEN_COLOR, PROPERTY_PEN_SIZE)
            G.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
            STROKE_PEN.StartCap = System.Drawing.Drawing2D.LineCap.Round
            STROKE_PEN.EndCap = System.Drawing.Drawing2D.LineCap.Round
            If TO_POINT = LAST_POINT Then
                Using DOT_BRUSH As New SolidBrush(PROPERTY_PEN_COLOR)
                    G.FillEllipse(DOT_BRUSH, TO_POINT.X - PROPERTY_PEN_SIZE / 2.0F, TO_POINT.Y - PROPERTY_PEN_SIZE / 2.0F, PROPERTY_PEN_SIZE, PROPERTY_PEN_SIZE)
                End Using
            Else
                G.DrawLine(STROKE_PEN, LAST_POINT, TO_POINT)
            End If
        End Using
        LAST_POINT = TO_POINT
        ACCEPT_CMD.Enabled = True
        SIGNATURE_PIC.Invalidate()
    End Sub

    Private Sub ACCEPT_CMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ACCEPT_CMD.Click
        ' A copy, so the pad's own image can be disposed with the form.
        PROPERTY_RESULT_IMAGE = CType(SIGNATURE_PIC.Image.Clone(), Image)
        Me.DialogResult = DialogResult.Yes
    End Sub

End Class
