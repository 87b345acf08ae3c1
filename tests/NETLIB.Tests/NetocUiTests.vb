Imports System.Reflection

''' <summary>
''' Drives NETOC's windows under Xvfb: modal dialogs are answered by a WinForms timer on the
''' test's own thread, which runs inside the dialog's message loop.
''' </summary>
Friend NotInheritable Class NetocUi
    ''' <summary>Runs each step, in order, on the next new visible form (a dialog or message box).</summary>
    Shared Sub DRIVE(ParamArray STEPS() As Action(Of Form))
        ' Forms open before DRIVE is called are never given to a step, and the 20 s cleanup spares
        ' them.
        Dim BEFORE As New List(Of Form)(Application.OpenForms.Cast(Of Form))
        ' SEEN starts as a copy of BEFORE and gains each form that is handed a step, so no form is
        ' driven twice.
        Dim SEEN As New List(Of Form)(BEFORE)
        Dim CLOCK = Stopwatch.StartNew()
        ' Steps go to new forms in the order those forms appear, and at most one step is handed
        ' out per tick.
        Dim NEXT_STEP As Integer = 0
        ' A WinForms timer ticks on the thread that created it, so it keeps firing inside the
        ' modal loop of the blocking call the test makes next. DRIVE must therefore be called
        ' before that call.
        Dim T As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler T.Tick, Sub()
                               For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   ' a step that never finds its dialog closes what is left after 20 s
                                   If CLOCK.ElapsedMilliseconds > 20000 AndAlso Not BEFORE.Contains(F) Then F.Close() : Continue For
                                   ' Forms not yet visible are skipped and picked up on a later
                                   ' tick.
                                   If Not F.Visible OrElse SEEN.Contains(F) Then Continue For
                                   If NEXT_STEP >= STEPS.Length Then Exit For
                                   SEEN.Add(F)
                                   Dim S = STEPS(NEXT_STEP)
                                   NEXT_STEP += 1
                                   ' posted, so a message box the step opens runs its own loop
                                   F.BeginInvoke(Sub() S(F))
                                   Exit For
                               Next
                               ' The timer stops once every step is handed out or after 25 s,
                               ' which leaves the window from 20 s to 25 s for closing stray
                               ' forms.
                               If NEXT_STEP >= STEPS.Length OrElse CLOCK.ElapsedMilliseconds > 25000 Then T.Stop() : T.Dispose()
                           End Sub
        ' DRIVE returns at once, and nothing runs until the message loop pumps the timer.
        T.Start()
    End Sub

    ''' <summary>
    ''' Polls DONE every 10 ms while DoEvents processes pending window messages. It returns True
    ''' once DONE holds, or False after TIMEOUT_MS, 5 s by default.
    ''' </summary>
    Shared Function PUMP(ByVal DONE As Func(Of Boolean), Optional ByVal TIMEOUT_MS As Integer = 5000) As Boolean
        Dim CLOCK = Stopwatch.StartNew()
        Do Until DONE()
            If CLOCK.ElapsedMilliseconds > TIMEOUT_MS Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    Shared Function FIND(Of T As Control)(ByVal F As Form, ByVal NAME As String) As T
        ' The search includes nested controls. It throws when no control has the name, because
        ' index 0 of an empty result fails, and also when the control is not a T.
        Return CType(F.Controls.Find(NAME, True)(0), T)
    End Function

    Shared Sub TYPE_IN(ByVal F As Form, ByVal NAME As String, ByVal TEXT As String)
        FIND(Of TextBox)(F, NAME).Text = TEXT
    End Sub

    Shared Sub CLICK(ByVal F As Form, ByVal NAME As String)
        FIND(Of Button)(F, NAME).PerformClick()
    End Sub

    ''' <summary>Raises a mouse event through the control's own handler, as a real pointer would.</summary>
    Shared Sub MOUSE(ByVal C As Control, ByVal EVENT_METHOD As String, ByVal X As Integer, ByVal Y As Integer)
        ' Invokes the protected On... method by reflection, so the control's handlers and
        ' overrides run for a left-button event at (X, Y).
        GetType(Control).GetMethod(EVENT_METHOD, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(C, {New MouseEventArgs(MouseButtons.Left, 1, X, Y, 0)})
    End Sub

    Shared Function SOLID(ByVal W As Integer, ByVal H As Integer, ByVal C As Color) As Bitmap
        Dim B As New Bitmap(W, H)
        B.SetResolution(96, 96) ' as an image read from a file carries
        Using G = Graphics.FromImage(B)
            G.Clear(C)
        End Using
        Return B
    End Function
End Class

Public Class NetocUiTests

    <Fact>
    Public Sub FormWindows_BusyFullscreenTopmostAndCoordinates()
        ' REF starts at x = -20, left of the screen, to exercise the pull-back checked below.
        Using F As New Form, REF As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(-20, 30), .Size = New Size(300, 200)}
            ' not shown: without a window manager Xvfb never reports a shown window maximized
            NETOC._FORM.CTL_SET_BUSY(F, True)
            ' Busy disables the form and shows the AppStarting cursor, and clearing it restores
            ' both.
            Assert.False(F.Enabled)
            Assert.Equal(Cursors.AppStarting, F.Cursor)
            NETOC._FORM.CTL_SET_BUSY(F, False)
            Assert.True(F.Enabled)
            Assert.Equal(Cursors.Default, F.Cursor)

            ' Fullscreen removes the border, sets TopMost and maximizes the form. Leaving it
            ' applies the border style passed in, FixedSingle here, and restores the normal state.
            NETOC._FORM.CTL_FULLSCREEN(F, True)
            Assert.Equal(FormBorderStyle.None, F.FormBorderStyle)
            Assert.True(F.TopMost)
            Assert.Equal(FormWindowState.Maximized, F.WindowState)
            NETOC._FORM.CTL_FULLSCREEN(F, False, FormBorderStyle.FixedSingle)
            Assert.Equal(FormBorderStyle.FixedSingle, F.FormBorderStyle)
            Assert.False(F.TopMost)
            Assert.Equal(FormWindowState.Normal, F.WindowState)

            NETOC._FORM.CTL_KEEP_ON_TOP(F)
            Assert.True(F.TopMost)

            ' a reference left of the screen is pulled back to x = 0; the size is copied
            NETOC._FORM.CTL_COPY_COORDINATES(F, REF, True)
            ' Only x is pulled back, and y = 30 is kept.
            Assert.Equal(New Point(0, 30), F.Location)
            Assert.Equal(REF.Size, F.Size)
        End Using
    End Sub

    <Fact>
    Public Sub FormWindows_MdiChildrenShownReplacedAndClosed()
        Using P As New Form With {.IsMdiContainer = True}, A As New Form, B As New Form, LOOSE As New Form
            ' Showing a child throws while the MDI parent itself is not yet shown.
            Assert.ThrowsAny(Of Exception)(Sub() NETOC._FORM.CTL_SHOW_CHILD(P, A))
            P.Show()
            NETOC._FORM.CTL_SHOW_CHILD(P, A)
            Assert.True(NETOC._FORM.CTL_IS_OPEN(A))
            Assert.Same(P, A.MdiParent)

            ' With these flags the previous child A is closed and B opens maximized.
            NETOC._FORM.CTL_SHOW_CHILD(P, B, True, True, True)
            Assert.False(NETOC._FORM.CTL_IS_OPEN(A))
            Assert.Equal(FormWindowState.Maximized, B.WindowState)
            LOOSE.Show()
            ' A form already shown on its own is refused as a child.
            Assert.ThrowsAny(Of Exception)(Sub() NETOC._FORM.CTL_SHOW_CHILD(P, LOOSE))

            ' Closing the children disposes B but leaves the parent and the loose form open.
            NETOC._FORM.CTL_CLOSE_ALL_CHILDREN(P)
            Assert.True(B.IsDisposed)
            Assert.True(NETOC._FORM.CTL_IS_OPEN(P))
            Assert.True(NETOC._FORM.CTL_IS_OPEN(LOOSE))
        End Using
    End Sub

    <Fact>
    Public Sub FormWindows_SwitchCloseAllAndShowDialog()
        Using KEEP As New Form, OLD As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(40, 50), .Size = New Size(320, 240)}, NEW_FORM As New Form
            KEEP.Show()
            OLD.Show()
            ' NEW_FORM takes OLD's place: OLD closes and NEW_FORM takes its size of 320x240.
            NETOC._FORM.CTL_SWITCH(NEW_FORM, OLD)
            Assert.True(NETOC._FORM.CTL_IS_OPEN(NEW_FORM))
            Assert.False(NETOC._FORM.CTL_IS_OPEN(OLD))
            Assert.Equal(New Size(320, 240), NEW_FORM.Size)
            ' This second switch, made with NEW_FORM already open, throws.
            Assert.ThrowsAny(Of Exception)(Sub() NETOC._FORM.CTL_SWITCH(NEW_FORM, KEEP))

            Assert.Contains(KEEP, NETOC._FORM.CTL_OPEN_FORMS())
            ' The listed form is spared, and the call returns True with NEW_FORM disposed.
            Assert.True(NETOC._FORM.CTL_CLOSE_ALL({KEEP}))
            Assert.True(NEW_FORM.IsDisposed)
            Assert.True(NETOC._FORM.CTL_IS_OPEN(KEEP))
            Assert.False(NETOC._FORM.CTL_IS_ANY_OPEN({KEEP}))

            Dim DLG As New Form
            ' DRIVE is armed first because CTL_SHOW_DIALOG blocks. Setting DialogResult on the
            ' modal form ends its loop, and the dialog is disposed afterwards.
            NetocUi.DRIVE(Sub(F) F.DialogResult = DialogResult.Abort)
            Assert.Equal(DialogResult.Abort, NETOC._FORM.CTL_SHOW_DIALOG(DLG))
            Assert.True(DLG.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub Dialog_PasswordAndAuthInput()
        Dim SHOWN As String = ""
        NetocUi.DRIVE(Sub(F)
                          ' The box's text is read before typing, to show that DEFAULT_INPUT
                          ' prefilled it.
                          SHOWN = NetocUi.FIND(Of TextBox)(F, "INPUT_TEXT").Text
                          NetocUi.TYPE_IN(F, "INPUT_TEXT", "s3cret")
                          NetocUi.CLICK(F, "OK_CMD")
                      End Sub)
        Assert.Equal("s3cret", NETOC._DIALOG.CTL_INPUT_PASSWORD("Enter the key", DEFAULT_INPUT:="default"))
        Assert.Equal("default", SHOWN)

        NetocUi.DRIVE(Sub(F) NetocUi.CLICK(F, "CANCEL_CMD"))
        ' Cancel returns an empty string.
        Assert.Equal("", NETOC._DIALOG.CTL_INPUT_PASSWORD("Enter the key"))

        ' a blank entry is refused with a message and the prompt comes back
        NetocUi.DRIVE(Sub(F) NetocUi.CLICK(F, "OK_CMD"), Sub(M) M.Close(),
                      Sub(F)
                          ' Three steps run here: the blank OK, the message box it raises, then
                          ' the prompt shown again, which DRIVE treats as a new form.
                          NetocUi.TYPE_IN(F, "INPUT_TEXT", "again")
                          NetocUi.CLICK(F, "OK_CMD")
                      End Sub)
        ' ALLOW_NULL:=False is what makes the blank entry trigger the message, and the second
        ' entry "again" is the value returned.
        Assert.Equal("again", NETOC._DIALOG.CTL_INPUT_PASSWORD("Enter the key", ALLOW_NULL:=False))

        NetocUi.DRIVE(Sub(F)
                          NetocUi.TYPE_IN(F, "USERNAME_TXT", "bob")
                          NetocUi.TYPE_IN(F, "INPUT_TEXT", "pw1")
                          NetocUi.TYPE_IN(F, "CONFIRM_TXT", "pw1")
                          NetocUi.CLICK(F, "OK_CMD")
                      End Sub)
        ' With CONFIRM_PASSWORD the dialog has a CONFIRM_TXT box, and the result is read by the
        ' USERNAME and PASSWORD keys.
        Dim AUTH = NETOC._DIALOG.CTL_INPUT_AUTH("Sign in", CONFIRM_PASSWORD:=True)
        Assert.Equal("bob", AUTH.VAR_READ("USERNAME"))
        Assert.Equal("pw1", AUTH.VAR_READ("PASSWORD"))

        NetocUi.DRIVE(Sub(F) NetocUi.CLICK(F, "CANCEL_CMD"))
        ' Cancel yields Nothing, not an empty result.
        Assert.Null(NETOC._DIALOG.CTL_INPUT_AUTH("Sign in"))
    End Sub

    <Fact>
    Public Sub Dialog_SignatureCapture()
        NetocUi.DRIVE(Sub(F)
                          Dim PAD = NetocUi.FIND(Of PictureBox)(F, "SIGNATURE_PIC")
                          ' The stroke is drawn as down, move and up from (20, 20) to (200, 120)
                          ' in the pad's coordinates.
                          NetocUi.MOUSE(PAD, "OnMouseDown", 20, 20)
                          NetocUi.MOUSE(PAD, "OnMouseMove", 200, 120)
                          NetocUi.MOUSE(PAD, "OnMouseUp", 200, 120)
                          NetocUi.CLICK(F, "ACCEPT_CMD")
                      End Sub)
        Using SIGN As Bitmap = NETOC._DIALOG.CTL_SIGNATURE_CAPTURE(Nothing, Color.Red, 8)
            ' The pen is red and 8 wide, and the returned bitmap is no larger than 650 on its
            ' longer side.
            Assert.True(Math.Max(SIGN.Width, SIGN.Height) <= 650)
            Dim RED As Integer = 0
            ' Every second pixel is sampled in each direction, and strongly red ones are counted.
            ' More than 20 shows the stroke landed.
            For X = 0 To SIGN.Width - 1 Step 2
                For Y = 0 To SIGN.Height - 1 Step 2
                    Dim C = SIGN.GetPixel(X, Y)
                    If C.R > 200 AndAlso C.G < 90 Then RED += 1
                Next
            Next
            Assert.True(RED > 20, "red stroke pixels: " & RED)
        End Using

        ' cancelled: Nothing comes back
        NetocUi.DRIVE(Sub(F) NetocUi.CLICK(F, "CANCEL_CMD"))
        ' The ImageHelper entry point also returns Nothing, here with FULL_SCREEN set.
        Assert.Null(NETOC.ImageHelper.CTL_SIGNATURE_CAPTURE(FULL_SCREEN:=True))
    End Sub

    <Fact>
    Public Sub Dialog_LoadingSpinnerOverBoundForm()
        Using F As New Form
            F.Show()
            ' Turning the spinner on disables the form at once, but the spinner window appears
            ' later. PUMP therefore processes messages until a visible ProgressCircle_Frm exists,
            ' for up to 5 s.
            NETOC._DIALOG.CTL_LOADING_SPINNER(F, True)
            Assert.False(F.Enabled)
            Dim SPIN As ProgressCircle_Frm = Nothing
            Assert.True(NetocUi.PUMP(Function()
                                         SPIN = Application.OpenForms.OfType(Of ProgressCircle_Frm).FirstOrDefault(Function(S) S.Visible)
                                         Return SPIN IsNot Nothing
                                     End Function))
            ' The spinner holds the form it was raised for.
            Assert.Same(F, SPIN.PARENT_FORM)

            NETOC._DIALOG.CTL_LOADING_SPINNER(F, False)
            Assert.True(F.Enabled)
            Assert.True(SPIN.IsDisposed)
            ' A second off call throws.
            Assert.ThrowsAny(Of Exception)(Sub() NETOC._DIALOG.CTL_LOADING_SPINNER(F, False))
        End Using
    End Sub

    <Fact>
    Public Sub Dialog_FileFolderAndColourDialogsCancelled()
        ' Each step closes the dialog as soon as it appears. A closed file or folder dialog
        ' returns an empty string, and the colour picker returns Color.Empty.
        NetocUi.DRIVE(Sub(F) F.Close())
        Assert.Equal("", NETOC._DIALOG.CTL_FILE_OPEN(NETOC._DIALOG.FLT_IMAGES_DESC, NETOC._DIALOG.FLT_IMAGES_EXT))
        NetocUi.DRIVE(Sub(F) F.Close())
        Assert.Equal("", NETOC._DIALOG.CTL_FILE_SAVE("report.csv", "CSV", "*.csv"))
        NetocUi.DRIVE(Sub(F) F.Close())
        Assert.Equal("", NETOC._DIALOG.CTL_FOLDER_OPEN("/tmp", "Pick a folder"))
        NetocUi.DRIVE(Sub(F) F.Close())
        Assert.Equal(Color.Empty, NETOC._DIALOG.CTL_COLOR_PICKER())
        Using P As New PictureBox
            NetocUi.DRIVE(Sub(F) F.Close())
            ' A closed browse dialog returns Nothing and leaves the picture box without an image.
            Assert.Null(NETOC.ImageHelper.VAR_BROWSE(P))
            Assert.Null(P.Image)
        End Using
    End Sub

    <Fact>
    Public Sub Image_PreviewAndAttributeEdit()
        Using GRAY = NetocUi.SOLID(8, 8, Color.FromArgb(100, 100, 100))
            NETOC.ImageHelper.CTL_PREVIEW(GRAY, Nothing)
            ' Without the third argument the call does not block: the preview is already open on
            ' return, shows the very image passed in, and is closed by hand.
            Dim PREVIEW = Application.OpenForms.OfType(Of ImagePreview_Frm).Single()
            Assert.Same(GRAY, NetocUi.FIND(Of PictureBox)(PREVIEW, "PICTURE_PIC").Image)
            PREVIEW.Close()
            ' With True the preview blocks, so DRIVE is armed to close it.
            NetocUi.DRIVE(Sub(F) F.Close())
            NETOC.ImageHelper.CTL_PREVIEW(GRAY, Nothing, True)
            ' ESCAPE_ON_NULL returns quietly for a Nothing image, while the same call without it
            ' throws.
            NETOC.ImageHelper.CTL_PREVIEW(Nothing, Nothing, ESCAPE_ON_NULL:=True)
            Assert.ThrowsAny(Of Exception)(Sub() NETOC.ImageHelper.CTL_PREVIEW(Nothing, Nothing))

            ' OK and Cancel lie inside the window.
            Dim INSIDE As Boolean() = Nothing
            NetocUi.DRIVE(Sub(F)
                              NetocUi.FIND(Of TrackBar)(F, "BRIGHTNESS_TRK").Value = 150
                              ' Each button's bounds are mapped to the screen and back into the
                              ' form's client coordinates to check that the button lies inside the
                              ' window.
                              INSIDE = {"OK_CMD", "CANCEL_CMD"}.Select(Function(N) F.ClientRectangle.Contains(F.RectangleToClient(NetocUi.FIND(Of Button)(F, N).Parent.RectangleToScreen(NetocUi.FIND(Of Button)(F, N).Bounds)))).ToArray()
                              NetocUi.CLICK(F, "OK_CMD")
                          End Sub)
            Using BRIGHT = NETOC.ImageHelper.CTL_EDIT_ATTRIBUTES(GRAY)
                ' With brightness at 150, the gray of 100 comes back with red above 200 at the
                ' centre pixel.
                Assert.True(BRIGHT.GetPixel(4, 4).R > 200)
            End Using
            Assert.Equal({True, True}, INSIDE)
            ' the caller's image is left as it was
            Assert.Equal(100, GRAY.GetPixel(4, 4).R)

            NetocUi.DRIVE(Sub(F) NetocUi.CLICK(F, "CANCEL_CMD"))
            ' Cancel returns Nothing.
            Assert.Null(NETOC.ImageHelper.CTL_EDIT_ATTRIBUTES(GRAY))
        End Using
    End Sub

    <Fact>
    Public Sub Image_PaintSizeModeAndDispose()
        Using BLUE = NetocUi.SOLID(20, 10, Color.Blue), TARGET As New Bitmap(60, 30), G = Graphics.FromImage(TARGET)
            ' a height of 20 scales the 20x10 image to 40x20
            NETOC.ImageHelper.CTL_PAINT(New PaintEventArgs(G, New Rectangle(0, 0, 60, 30)), BLUE, 0, 0, IMAGE_HEIGHT:=20)
            ' (35, 15) falls inside the 40x20 area drawn at (0, 0), while (45, 5) lies to its
            ' right.
            Assert.Equal(Color.Blue.ToArgb, TARGET.GetPixel(35, 15).ToArgb)
            Assert.NotEqual(Color.Blue.ToArgb, TARGET.GetPixel(45, 5).ToArgb)
        End Using
        ' Mode names are matched ignoring case and spaces, and an unknown name such as "tile"
        ' throws.
        Assert.Equal(PictureBoxSizeMode.StretchImage, NETOC.ImageHelper.CTL_SIZE_MODE(" stretch image "))
        Assert.Equal(PictureBoxSizeMode.Zoom, NETOC.ImageHelper.CTL_SIZE_MODE("zoom"))
        Assert.ThrowsAny(Of Exception)(Sub() NETOC.ImageHelper.CTL_SIZE_MODE("tile"))
        Using P As New PictureBox With {.Image = New Bitmap(2, 2)}
            ' Releasing the resources leaves the picture box with no Image.
            NETOC.ImageHelper.VAR_DISPOSE_RESOURCES(P)
            Assert.Null(P.Image)
        End Using
    End Sub

End Class
