''' <summary>
''' Busy spinner shown by NETOC._DIALOG.CTL_LOADING_SPINNER over PARENT_FORM. It is owned by that
''' form, sits centred on it and turns while it is visible.
''' </summary>
Public Class ProgressCircle_Frm
    Inherits Form

    Private WithEvents SPIN_TIMER As System.Windows.Forms.Timer
    Private SPIN_ANGLE As Integer = 0
    Private BOUND_FORM As Form = Nothing

    Public Sub New()
        SPIN_TIMER = New System.Windows.Forms.Timer()
        SPIN_TIMER.Interval = 50

        Me.Name = "ProgressCircle_Frm"
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.ClientSize = New Size(80, 80)
        Me.BackColor = Color.White
        Me.DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' The form the spinner covers. The spinner becomes an owned window of it, so it stays above
    ''' it and closes with it.
    ''' </summary>
    Public Property PARENT_FORM As Form
        Get
            Return BOUND_FORM
        End Get
        Set(ByVal value As Form)
            BOUND_FORM = value
            Me.Owner = value
        End Set
    End Property

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        If Me.Visible Then
            ' CENTRE ON THE BOUND FORM, OR ON THE SCREEN WITHOUT ONE
            Dim AREA As Rectangle = If(BOUND_FORM IsNot Nothing, BOUND_FORM.Bounds, Screen.PrimaryScreen.WorkingArea)
            Me.Location = New Point(AREA.Left + (AREA.Width - Me.Width) \ 2, AREA.Top + (AREA.Height - Me.Height) \ 2)
        End If
        SPIN_TIMER.Enabled = Me.Visible
        MyBase.OnVisibleChanged(e)
    End Sub

    Private Sub SPIN_TIMER_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles SPIN_TIMER.Tick
        SPIN_ANGLE = (SPIN_ANGLE + 30) Mod 360
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias
        Using TRACK_PEN As New Pen(Color.Gainsboro, 8), ARC_PEN As New Pen(Color.SteelBlue, 8)
            Dim CIRCLE As New Rectangle(12, 12, Me.ClientSize.Width - 24, Me.ClientSize.Height - 24)
            e.Graphics.DrawEllipse(TRACK_PEN, CIRCLE)
            e.Graphics.DrawArc(ARC_PEN, CIRCLE, SPIN_ANGLE, 90)
        End Using
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then SPIN_TIMER.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
