Option Explicit On

Partial Public Class NETOC

#Region "_DIALOG"
    Partial Public Class _DIALOG

        Public Shared Function CTL_SIGNATURE_CAPTURE(Optional ByVal FORM_ICON As System.Drawing.Icon = Nothing, Optional ByVal PEN_COLOR As System.Drawing.Color = Nothing, Optional ByVal PEN_SIZE As Integer = 3, Optional ByVal FULL_SCREEN As Boolean = False) As System.Drawing.Image

            ' PEN_SIZE is checked against 1 and 100 before the Try, so a bad size fails before any
            ' form is created.
            Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(PEN_SIZE, "PEN_SIZE", 1, 100)

            Try

                Dim FORM_SIGNATURE As SignatureCapture_Frm = New SignatureCapture_Frm
                Dim VAR_RESULT As System.Drawing.Image = Nothing

                Toolkit.VariableChecks.VAR_REPLACE_NULL(PEN_COLOR, Color.Black)

                ' An omitted PEN_COLOR arrives as the default Color, which equals Color.Empty, so
                ' it falls back to black here.
                If PEN_COLOR = Color.Empty Then PEN_COLOR = Color.Black

                If FULL_SCREEN = False Then

                    '>  If the user wants to capture signature on split screen 
                    '   mode then we need to set the form to its A4 aspect ratio dimensions

                    Dim REFERENCE_WIDTH As Integer = 1000
                    ' Example: on a primary screen 1080 pixels high, RATIO is 1080 / 570, about
                    ' 1.895. The form becomes about 1895 by 1080, keeping the 1000 to 570 shape at
                    ' full screen height.
                    Dim REFERENCE_HEIGHT As Integer = 570
                    Dim MARGIN As Integer = 20
                    Dim RATIO As Double = 0

                    '>  Workout the resizing ratio
                    RATIO = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height / REFERENCE_HEIGHT

                    '>  Resizing to adjust the form's width according to the dimensions of A4
                    FORM_SIGNATURE.Width = REFERENCE_WIDTH * RATIO

                    FORM_SIGNATURE.Height = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

                Else

                    '>  If the user wants to capture signature in full screen
                    '   mode then toggle the property to true

                    FORM_SIGNATURE.PROPERTY_IS_FULLSCREEN = True
                End If

                '>  Verifying if the form icon was passed to this method
                '   or if we need to customise the application icon
                If Toolkit.VariableChecks.VAR_ISSET(FORM_ICON) Then FORM_SIGNATURE.Icon = FORM_ICON

                '>  Passing the pen color and size specified by the user
                FORM_SIGNATURE.PROPERTY_PEN_COLOR = PEN_COLOR
                FORM_SIGNATURE.PROPERTY_PEN_SIZE = PEN_SIZE

                ' Only DialogResult.Yes counts as a captured signature. Any other result returns
                ' Nothing.
                If FORM_SIGNATURE.ShowDialog = System.Windows.Forms.DialogResult.Yes Then

                    ' The image must be taken and resized before the form is disposed below,
                    ' because that disposal frees the images held by the form's PictureBoxes and
                    ' background images.
                    VAR_RESULT = FORM_SIGNATURE.PROPERTY_RESULT_IMAGE

                    '>  Resizing the signature to fit in both GIF and JPG format
                    VAR_RESULT = Toolkit._IMAGE.VAR_RESIZE(VAR_RESULT, -1, -1, -1, 650, True)

                Else
                    '>  Returning a null object if signature capture was cancelled
                    VAR_RESULT = Nothing

                End If

                '>  Disposing the form
                NETOC._FORM.CTL_DISPOSE_GRAPHICAL_RESOURCES(FORM_SIGNATURE, True)

                Return VAR_RESULT

            Catch ex As Exception
                ' Every method here logs an error and then rethrows it, so callers still receive
                ' the exception.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' No return type is declared, so the colour comes back boxed as Object. Color.Empty means
        ''' the dialog was cancelled.
        ''' </summary>
        Public Shared Function CTL_COLOR_PICKER()

            Try

                Dim FORM_COLOR_PICKER As New ColorDialog
                Dim VAR_COLOR As System.Drawing.Color = Nothing

                '   Setting to empty color
                VAR_COLOR = System.Drawing.Color.Empty

                '   Showing the dialog and checking if the user
                '   has selected a color or not
                If FORM_COLOR_PICKER.ShowDialog = Windows.Forms.DialogResult.OK Then

                    '   Retrieving color from user's selection
                    VAR_COLOR = FORM_COLOR_PICKER.Color

                End If

                '   Disposing the color picker
                FORM_COLOR_PICKER.Dispose()

                '   Return the color
                Return VAR_COLOR

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function
    End Class
#End Region

#Region "_DICTIONARY"
    ''' <summary>
    ''' Converts between Dictionary(Of String, String) and the three supported list controls:
    ''' ComboBox, ListBox and DataGridViewComboBoxColumn.
    ''' </summary>
    Public Class _DICTIONARY

        ''' <summary>
        ''' Generates a list dictionary from controlsLike a combobox, listbox or datagrid combo control
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="LIST_CONTROL">Combobox, listbox or a datagrid combo column</param>
        ''' <para>Required</para>
        ''' <para>Type: Object</para>
        Public Shared Function VAR_GET_BINDED_DICTIONARY(ByVal LIST_CONTROL As Object) As Dictionary(Of String, String)

            '   Check for null objects
            If LIST_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("LIST_CONTROL", False)))

            '   Check if the object is a supported list control
            If TypeOf (LIST_CONTROL) IsNot ComboBox And TypeOf (LIST_CONTROL) IsNot ListBox And TypeOf (LIST_CONTROL) IsNot DataGridViewComboBoxColumn Then Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("LIST_CONTROL", False)))

            Try

                Dim LIST_DICTIONARY As Dictionary(Of String, String) = New Dictionary(Of String, String)
                ' If the helper returns Nothing, this method also returns Nothing rather than an
                ' empty dictionary, so callers must check for it.
                Dim LIST_ARRAY(,) As String = Nothing
                ' Each row of the two-column array gives the key in column 0 and the value in
                ' column 1. Rows whose key or value is Nothing or empty are skipped, since Len of
                ' Nothing is 0. A repeated key makes Dictionary.Add throw, and that error is
                ' logged and rethrown.
                Dim VAR_COUNTER As Integer

                '   Converts the object into a string array depending on the requested list type
                If TypeOf (LIST_CONTROL) Is ComboBox Then
                    LIST_ARRAY = NETOC.ComboBoxHelper.CTL_TO_ARRAY(TryCast(LIST_CONTROL, ComboBox))
                ElseIf TypeOf (LIST_CONTROL) Is ListBox Then
                    LIST_ARRAY = NETOC.ListBoxHelper.CTL_TO_ARRAY(TryCast(LIST_CONTROL, ListBox))
                ElseIf TypeOf (LIST_CONTROL) Is DataGridViewComboBoxColumn Then
                    LIST_ARRAY = NETOC.DataGridViewHelpers.ComboBoxColumns.CTL_TO_ARRAY(TryCast(LIST_CONTROL, DataGridViewComboBoxColumn))
                End If

                '   Check if the array is empty
                If LIST_ARRAY Is Nothing Then
                    '   Show warning
                    Toolkit.Logger.VAR_WARNING(System.Reflection.MethodBase.GetCurrentMethod.Name, "Retrieved dictionary contains nothing")
                    '   terminate
                    Return Nothing
                End If

                '   Converts the array into a dictionary object
                For VAR_COUNTER = 0 To LIST_ARRAY.GetLength(0) - 1

                    '   Only add a new key value pair if non of them is blank
                    If Not Len(LIST_ARRAY(VAR_COUNTER, 0)) > 0 OrElse Not Len(LIST_ARRAY(VAR_COUNTER, 1)) > 0 Then Continue For

                    '   Adds new entry to the dictionary object
                    LIST_DICTIONARY.Add(LIST_ARRAY(VAR_COUNTER, 0), LIST_ARRAY(VAR_COUNTER, 1))

                Next

                '   Return the dictionary object
                Return LIST_DICTIONARY

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Bind a dictionary to a list control such as a combo box, listbox or a datagrid combo column
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="LIST_CONTROL">Required. Combobox, listbox or a datagrid combo column</param>
        ''' <para>Required</para>
        ''' <para>Type: Object</para>
        ''' <param name="LIST_DICTIONARY">Required. System.Collections.Generic.Dictionary(Of String, String) </param>
        ''' <para>Required</para>
        ''' <para>Type: Object</para>
        Public Shared Function VAR_BIND_DICTIONARY(ByVal LIST_CONTROL As Object, ByVal LIST_DICTIONARY As System.Collections.Generic.Dictionary(Of String, String)) As Boolean

            '   Check for null objects
            If LIST_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("LIST_CONTROL", False)))
            If LIST_DICTIONARY Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("LIST_DICTIONARY", False)))
            ' An empty dictionary is rejected, so this method cannot be used to clear a control's
            ' items.
            If LIST_DICTIONARY.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("LIST_DICTIONARY", False)))

            Try

                If TypeOf (LIST_CONTROL) Is ComboBox Then

                    ' A BindingSource over a Dictionary lists KeyValuePair items, so "Value" and
                    ' "Key" below must name those properties, and the selected or cell value is
                    ' the key. The items are read when bound, so changes to the dictionary
                    ' afterwards need a new bind.
                    Dim COMBO_LST As ComboBox = TryCast(LIST_CONTROL, ComboBox)

                    '   Bind the dictionary to the combo
                    COMBO_LST.DataSource = New BindingSource(LIST_DICTIONARY, Nothing)

                    '   The dictionary's value becomes the text to display
                    COMBO_LST.DisplayMember = "Value"

                    '   The dictionary's key as hidden value
                    COMBO_LST.ValueMember = "Key"

                ElseIf TypeOf (LIST_CONTROL) Is ListBox Then

                    Dim LIST_LSTBOX As ListBox = TryCast(LIST_CONTROL, ListBox)

                    '   Bind to the listbox
                    LIST_LSTBOX.DataSource = New BindingSource(LIST_DICTIONARY, Nothing)

                    '   The dictionary's value becomes the text to display
                    LIST_LSTBOX.DisplayMember = "Value"

                    '   The dictionary's key as hidden value
                    LIST_LSTBOX.ValueMember = "Key"

                ElseIf TypeOf (LIST_CONTROL) Is DataGridViewComboBoxColumn Then

                    Dim COMBO_DGV As DataGridViewComboBoxColumn = TryCast(LIST_CONTROL, DataGridViewComboBoxColumn)

                    '   Bind the dictionary to the combo
                    COMBO_DGV.DataSource = New BindingSource(LIST_DICTIONARY, Nothing)

                    '   The dictionary's value becomes the text to display
                    COMBO_DGV.DisplayMember = "Value"

                    '   The dictionary's key as hidden value
                    COMBO_DGV.ValueMember = "Key"

                Else

                    ' Unsupported types are rejected only here, inside the Try, so unlike the null
                    ' checks this error is logged before it is rethrown.
                    Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("LIST_CONTROL", False)))

                End If

                ' Success always returns True. Failures throw rather than return False.
                Return True

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

    End Class
#End Region

#Region "_FORM"
    Partial Public Class _FORM

        ''' <summary>
        ''' Toggles a form's (and all its controls by association) cursor state to busy
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_CONTROL">Specifies the form control to set as busy</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="SET_AS_BUSY">Specifies if the form (and its control) should show as busy or not</param>
        ''' <para>Required</para>
        ''' <para>Type: Boolean</para>
        ''' <param name="DEFAULT_CURSOR">Specifies the default cursor to use when the form state is toggled back to not busy</param>
        ''' <para>Optional</para>
        ''' <para>Type: Windows.Forms.Cursor</para>
        Public Shared Sub CTL_SET_BUSY(ByVal FORM_CONTROL As System.Windows.Forms.Form, ByVal SET_AS_BUSY As Boolean, Optional ByVal DEFAULT_CURSOR As System.Windows.Forms.Cursor = Nothing)

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_CONTROL, "FORM_CONTROL")

            Try

                If Not Toolkit.VariableChecks.VAR_ISSET(DEFAULT_CURSOR) Then DEFAULT_CURSOR = Cursors.Default

                If SET_AS_BUSY = True Then

                    ' Disabling the form blocks input to it and all its child controls while busy.
                    ' DoEvents lets the cursor and the disabled look be drawn before the caller
                    ' continues work on the UI thread. It also runs any other queued events, so
                    ' handlers may fire before this returns.
                    FORM_CONTROL.Enabled = False
                    FORM_CONTROL.Cursor = Cursors.AppStarting
                    Application.DoEvents()

                ElseIf SET_AS_BUSY = False Then

                    FORM_CONTROL.Enabled = True
                    FORM_CONTROL.Cursor = DEFAULT_CURSOR
                    Application.DoEvents()

                End If

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Toggles a form into full screen mode
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_CONTROL">Specifies the form control to toggle</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="DO_FULLSCREEN">Toggle the state of the form (in/out of full screen). True to fullscreen and false to exit fullscreen</param>
        ''' <para>Required</para>
        ''' <para>Type: Boolean</para>
        ''' <param name="DEFAULT_BORDER_STYLE">Specifies the default border style to be used when the form is toggled in and out of fullscreen state</param>
        ''' <para>Optional</para>
        ''' <para>Type: Windows.Forms.FormBorderStyle</para>
        ''' <param name="DEFAULT_WINDOW_STATE">Specifies the windows state style to be used when the form is toggled in and out of fullscreen state</param>
        ''' <para>Optional</para>
        ''' <para>Type: Windows.Forms.FormWindowState</para>
        Public Shared Sub CTL_FULLSCREEN(ByVal FORM_CONTROL As System.Windows.Forms.Form, ByVal DO_FULLSCREEN As Boolean, Optional ByVal DEFAULT_BORDER_STYLE As System.Windows.Forms.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable, Optional ByVal DEFAULT_WINDOW_STATE As System.Windows.Forms.FormWindowState = FormWindowState.Normal)

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_CONTROL, "FORM_CONTROL")

            Try

                If DO_FULLSCREEN = True Then

                    ' TopMost, no border and a maximized state together let the form cover the
                    ' whole screen.
                    FORM_CONTROL.TopMost = True
                    FORM_CONTROL.FormBorderStyle = Windows.Forms.FormBorderStyle.None

                    ' Setting Maximized on a form that is already maximized does nothing. The form
                    ' is first set to Normal and then maximized again, so it takes the new
                    ' borderless bounds.
                    If FORM_CONTROL.WindowState = FormWindowState.Maximized Then FORM_CONTROL.WindowState = FormWindowState.Normal

                    FORM_CONTROL.WindowState = FormWindowState.Maximized

                Else

                    ' Leaving full screen applies the given defaults, not the state the form had
                    ' before. Pass DEFAULT_BORDER_STYLE and DEFAULT_WINDOW_STATE when the form is
                    ' not normally Sizable and Normal. TopMost is always cleared, even if it was
                    ' set before full screen.
                    FORM_CONTROL.TopMost = False
                    FORM_CONTROL.FormBorderStyle = DEFAULT_BORDER_STYLE
                    FORM_CONTROL.WindowState = DEFAULT_WINDOW_STATE

                End If

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Show a form and close the other one. It is used as an alternative to the built-in show & close method
        ''' When using the built-in show & close method, it would be visible to the kind that the first form is closing and the second one is being shown. 
        ''' Using the following would not only show the user it is seamless, but it also mimics a switch to a new page/section
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_CONTROL">Specifies the form control to show</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="CLOSE_FORM">Specifies the form control to close</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        Public Shared Sub CTL_SWITCH(ByVal FORM_CONTROL As System.Windows.Forms.Form, ByVal CLOSE_FORM As System.Windows.Forms.Form)

            '   Check for null objects
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_CONTROL, "FORM_CONTROL")
            ' Both checks run before the Try. An already open FORM_CONTROL or a closed CLOSE_FORM
            ' therefore throws without passing through the logging handler.
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CLOSE_FORM, "CLOSE_FORM")

            '   Check if the form is already open.
            If CTL_IS_OPEN(FORM_CONTROL) Then Throw Toolkit._ERROR.VAR_RAISERROR(New Exception("Requested form is already open : [" & FORM_CONTROL.Name & "]"))

            '   Check if the form is closed. Only open forms should be valid for closing
            If Not CTL_IS_OPEN(CLOSE_FORM) Then Throw Toolkit._ERROR.VAR_RAISERROR(New Exception("Requested form is not open : [" & CLOSE_FORM.Name & "]"))

            Try

                If CTL_IS_OPEN(FORM_CONTROL) Then Exit Sub

                '---------------------------------------------------------------------------------------
                '   Declares the new form var and inci the internal state
                '---------------------------------------------------------------------------------------

                Dim WSTATE As FormWindowState = FormWindowState.Normal

                Dim FORM_TOP As Integer = 0
                Dim FORM_LEFT As Integer = 0
                Dim FORM_WIDTH As Integer = 0
                Dim FORM_HEIGHT As Integer = 0

                ' The old form's Enabled value is kept so it can be put back before Close.
                ' Disabling it in the meantime blocks user input during the switch.
                Dim PREV_ENABLED As Boolean = CLOSE_FORM.Enabled

                CLOSE_FORM.Enabled = False

                ' The new form takes the MDI parent, window state, size and position of the form
                ' being closed, so it appears exactly where the old one was.
                If Toolkit.VariableChecks.VAR_ISSET(CLOSE_FORM) AndAlso CTL_IS_OPEN(CLOSE_FORM) Then

                    '---------------------------------------------------------------------------------------
                    '   Obtains a copy of the original form's position and other form state indicators
                    '---------------------------------------------------------------------------------------

                    FORM_CONTROL.MdiParent = CLOSE_FORM.MdiParent

                    WSTATE = CLOSE_FORM.WindowState
                    FORM_WIDTH = CLOSE_FORM.Width
                    FORM_HEIGHT = CLOSE_FORM.Height
                    FORM_TOP = CLOSE_FORM.Top
                    FORM_LEFT = CLOSE_FORM.Left

                Else

                    FORM_CONTROL.MdiParent = Nothing

                    WSTATE = FORM_CONTROL.WindowState
                    FORM_WIDTH = FORM_CONTROL.Width
                    FORM_HEIGHT = FORM_CONTROL.Height
                    FORM_TOP = FORM_CONTROL.Top
                    FORM_LEFT = FORM_CONTROL.Left

                End If

                '---------------------------------------------------------------------------------------
                '   Displays invisible dummy placeholders until the original form loads.
                '---------------------------------------------------------------------------------------

                FORM_CONTROL.Width = 100
                FORM_CONTROL.Height = 100
                ' A form at -32000, -32000 lies outside any monitor, so it can load and paint here
                ' while the user still sees only the old form. The 100 by 100 size keeps that
                ' hidden window small.
                FORM_CONTROL.Top = -32000
                FORM_CONTROL.Left = -32000

                '---------------------------------------------------------------------------------
                '   Loades the form custom entry codes whoile switching back to the
                '   original form state.
                '---------------------------------------------------------------------------------

                FORM_CONTROL.Show()
                ' DoEvents lets the new form's Load and first paint finish off-screen before it is
                ' moved into place.
                Application.DoEvents()

                '---------------------------------------------------------------------------------
                '   Keeps the original form in front while the new form is being restored
                '---------------------------------------------------------------------------------

                If Toolkit.VariableChecks.VAR_ISSET(CLOSE_FORM) AndAlso CTL_IS_OPEN(CLOSE_FORM) Then

                    ' The old form is shown and brought to the front again so the newly shown form
                    ' cannot cover it while its size and position are still wrong.
                    CLOSE_FORM.Show()
                    CLOSE_FORM.BringToFront()

                End If

                ' The window state is set before the bounds. A maximized form ignores the saved
                ' size and position, so these are restored only for a Normal state.
                FORM_CONTROL.WindowState = WSTATE

                '---------------------------------------------------------------------------------
                '   Restore the new form's original width and size only if the new form is in a normal window state
                '---------------------------------------------------------------------------------

                If FORM_CONTROL.WindowState = FormWindowState.Normal Then

                    ' Hiding the form while it moves stops the four separate size and position
                    ' steps from being drawn one by one.
                    FORM_CONTROL.Visible = False
                    FORM_CONTROL.Width = FORM_WIDTH
                    FORM_CONTROL.Height = FORM_HEIGHT
                    FORM_CONTROL.Top = FORM_TOP
                    FORM_CONTROL.Left = FORM_LEFT
                    FORM_CONTROL.Visible = True

                End If

                ' This lets the new form paint at its final place before the old one disappears,
                ' so there is no moment with neither window on screen.
                Application.DoEvents()

                CLOSE_FORM.Enabled = PREV_ENABLED

                ' The old form is hidden and pushed off-screen before Close, so nothing of it is
                ' seen while its closing handlers run.
                CLOSE_FORM.Visible = False
                CLOSE_FORM.Width = 100
                CLOSE_FORM.Height = 100
                CLOSE_FORM.Top = -32000
                CLOSE_FORM.Left = -32000
                ' If a FormClosing handler cancels this, the old form stays open but hidden and
                ' off-screen. If CLOSE_FORM is the form passed to Application.Run, closing it ends
                ' the application's message loop.
                CLOSE_FORM.Close()

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Sets a form instance to the top of all other open forms
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_CONTROL">Specifies the form control to keep on top</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="SET_TO_TOP_MOST">Specifies if the form should always sit as the top most rather than being sent in the background</param>
        ''' <para>Optional</para>
        ''' <para>Type: Boolean</para>
        Public Shared Sub CTL_KEEP_ON_TOP(ByVal FORM_CONTROL As System.Windows.Forms.Form, Optional ByVal SET_TO_TOP_MOST As Boolean = True)

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_CONTROL, "FORM_CONTROL")

            Try

                ' TopMost keeps the form above all non-topmost windows, including those of other
                ' applications, until it is set back to False.
                FORM_CONTROL.TopMost = SET_TO_TOP_MOST

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Show a form as a modal dialog and can dispose all form's controls resources (Bitmaps, Images, etc) 
        ''' Disposing resources does avoid memory leak whenever reusing the same form. Forms that do not dispose resources and tend to be called multiple times, 
        ''' will stack resources uselly, after a time, when the memory usage gets to high, it start to slow down the system and eventually will crash the application. 
        ''' This will ensure the system does always work smoothely
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_CONTROL">Specifies the form control to show</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="AUTO_DISPOSE">Specifies if the form resources should be disposed after it is closed</param>
        ''' <para>Optional</para>
        ''' <para>Type: Boolean</para>
        ''' <param name="FULL_SCREEN">Specifies if the form should appear in full screen mode</param>
        ''' <para>Optional</para>
        ''' <para>Type: Boolean</para>
        Public Shared Function CTL_SHOW_DIALOG(ByVal FORM_CONTROL As System.Windows.Forms.Form, Optional ByVal AUTO_DISPOSE As Boolean = True, Optional ByVal FULL_SCREEN As Boolean = False) As System.Windows.Forms.DialogResult

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_CONTROL, "FORM_CONTROL")

            Try

                ' This only maximizes the form. The border and TopMost are left untouched, unlike
                ' in CTL_FULLSCREEN.
                If FULL_SCREEN = True Then FORM_CONTROL.WindowState = Windows.Forms.FormWindowState.Maximized

                CTL_SHOW_DIALOG = FORM_CONTROL.ShowDialog()

                ' After auto-dispose the form and its images are freed. Read any results from it
                ' before this call, or pass AUTO_DISPOSE as False.
                If AUTO_DISPOSE = True Then NETOC._FORM.CTL_DISPOSE_GRAPHICAL_RESOURCES(FORM_CONTROL, True)

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Copies the upper left corner coordinate of a secondary form onto the current one. It allows dynamic placement of the current form in respect 
        ''' to the other form. On top of that, if the size copy is set to true, it would also copy the size of the secondary form onto the current form
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_CONTROL">Specifies the form control to alter its position/size</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="REFERENCED_FORM_CONTROL">Specifies the form control to use as a reference for position/size</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="COPY_SIZE">Specifies if the form should copy the size of the referenced form ie. exact height/width</param>
        ''' <para>Optional</para>
        ''' <para>Type: Boolean</para>
        Public Shared Sub CTL_COPY_COORDINATES(ByVal FORM_CONTROL As System.Windows.Forms.Form, ByVal REFERENCED_FORM_CONTROL As System.Windows.Forms.Form, Optional ByVal COPY_SIZE As Boolean = False)

            If FORM_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("FORM_CONTROL", False)))
            If REFERENCED_FORM_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("REFERENCED_FORM_CONTROL", False)))

            Try

                If COPY_SIZE = True Then

                    FORM_CONTROL.Size = REFERENCED_FORM_CONTROL.Size
                    ' Size is capped to the primary screen. For example, a 2500 by 900 reference
                    ' on a 1920 by 1080 primary screen gives 1920 by 900.
                    If FORM_CONTROL.Size.Width > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width Then FORM_CONTROL.Size = New System.Drawing.Size(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width, FORM_CONTROL.Size.Height)
                    If FORM_CONTROL.Size.Height > System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height Then FORM_CONTROL.Size = New System.Drawing.Size(FORM_CONTROL.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height)

                End If

                FORM_CONTROL.Location = REFERENCED_FORM_CONTROL.Location
                ' Negative coordinates are moved to 0, so a reference at (-8, 40) gives (0, 40). A
                ' reference on a monitor to the left of or above the primary one is therefore
                ' moved onto the primary screen.
                If FORM_CONTROL.Location.X < 0 Then FORM_CONTROL.Location = New Point(0, FORM_CONTROL.Location.Y)
                If FORM_CONTROL.Location.Y < 0 Then FORM_CONTROL.Location = New Point(FORM_CONTROL.Location.X, 0)

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Dispose all form's controls resources (Bitmaps, Images, etc..etc) if any. 
        ''' Disposing resources will prevent memory leaks. Forms that do not dispose unused resources freezes up the system and eventually will crash the application 
        ''' specially if its recalled overtime and overtime
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_CONTROL">Specifies the form control whose resources should be disposed</param>
        ''' <para>Required</para>
        ''' <para>Type: Windows.Forms.Form</para>
        ''' <param name="DISPOSE_FORM">Specifies if the form should also be disposed</param>
        ''' <para>Optional</para>
        ''' <para>Type: Boolean</para>
        Public Shared Sub CTL_DISPOSE_GRAPHICAL_RESOURCES(ByVal FORM_CONTROL As System.Windows.Forms.Form, Optional ByVal DISPOSE_FORM As Boolean = False)

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_CONTROL, "FORM_CONTROL")

            Try

                ' CTL_CONTROLS lists nested controls but not the form itself, so the form's own
                ' BackgroundImage is not disposed here.
                Dim CONTROLS() As Windows.Forms.Control = CTL_CONTROLS(FORM_CONTROL)
                Dim PICTURE_BOX As Windows.Forms.PictureBox = Nothing
                Dim VAR_COUNTER As Integer = 0

                ' Images are disposed but left assigned, so the form must not be painted again
                ' afterwards. Any other control or form holding the same Image instance loses it
                ' too.
                While CONTROLS.Count > VAR_COUNTER

                    '   Dispose all background images
                    If Toolkit.VariableChecks.VAR_ISSET(CONTROLS(VAR_COUNTER).BackgroundImage) Then CONTROLS(VAR_COUNTER).BackgroundImage.Dispose()

                    If TypeOf (CONTROLS(VAR_COUNTER)) Is Windows.Forms.PictureBox Then

                        PICTURE_BOX = CType(CONTROLS(VAR_COUNTER), Windows.Forms.PictureBox)

                        '   Dispose all Picture Boxes
                        If Toolkit.VariableChecks.VAR_ISSET(PICTURE_BOX.Image) Then PICTURE_BOX.Image.Dispose()

                    End If

                    VAR_COUNTER += 1
                End While

                If DISPOSE_FORM = True Then
                    FORM_CONTROL.Dispose()
                    ' Collect and WaitForPendingFinalizers block the calling thread until pending
                    ' finalizers have run. This happens on every call with DISPOSE_FORM set to
                    ' True.
                    System.GC.Collect()
                    System.GC.WaitForPendingFinalizers()
                End If

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub


        ''' <summary>
        ''' Returns an array of all open forms within the current application execution path
        ''' <para>[Global function]</para>
        ''' </summary>
        Public Shared Function CTL_OPEN_FORMS() As System.Windows.Forms.Form()

            Try

                ' Starting from an empty array means that when no forms are open the result is an
                ' empty array, never Nothing.
                Dim FORM_LIST(-1) As System.Windows.Forms.Form

                '   Loops through all open form and return a full list of them
                For Each FORM As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms()

                    '   Adds new item to the results array
                    FORM_LIST = Toolkit._ARRAY.VAR_PUSH(FORM_LIST, FORM)

                Next

                '   Return the forms
                Return FORM_LIST

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns a control object based on the specified control name within a form
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_VAR">Form instance</param>
        ''' <para>Required</para>
        ''' <para>Type: Form</para>
        ''' <param name="CONTROL_NAME">Control name as string ie. "Label1"</param>
        ''' <para>Required</para>
        ''' <para>Type: String</para>
        Public Shared Function CTL_FIND_CONTROL(ByVal FORM_VAR As System.Windows.Forms.Form, ByVal CONTROL_NAME As String) As System.Windows.Forms.Control

            Try

                ' Find searches all nested children and matches names without regard to case. It
                ' returns the first match, or Nothing if there is none. A Nothing or empty name
                ' makes Find throw.
                CTL_FIND_CONTROL = FORM_VAR.Controls.Find(CONTROL_NAME, True).FirstOrDefault

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns true if a control with the specified name is found within the form's controls collection.
        ''' Control can be either a variable or a name itself
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_VAR">Form instance</param>
        ''' <para>Required</para>
        ''' <para>Type: Form</para>
        ''' <param name="CONTROL_NAME">Control name as string ie. "Label1"</param>
        ''' <para>Required</para>
        ''' <para>Type: String</para>
        Public Shared Function CTL_CONTAINS(ByVal FORM_VAR As System.Windows.Forms.Form, ByVal CONTROL_NAME As String) As Boolean

            Try

                ' This is the same lookup as CTL_FIND_CONTROL, but only whether a match exists is
                ' returned.
                Dim CTL_VAR As System.Windows.Forms.Control = FORM_VAR.Controls.Find(CONTROL_NAME, True).FirstOrDefault

                If Toolkit.VariableChecks.VAR_ISSET(CTL_VAR) Then Return True

                Return False

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns an array of all the form controls that are of type '_FILLABLE'. These are the controls which are used to contain 
        ''' either a valid string or a numeric value. This includes labels, textboxes, checkboxes, radio buttons, comboboxes, listboxes and date pickers
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_VAR">Form instance</param>
        ''' <para>Required</para>
        ''' <para>Type: Form</para>
        Public Shared Function CTL_CONTROLS_FILLABLE(ByVal FORM_VAR As System.Windows.Forms.Control)

            ' No return type is declared, so the array comes back as Object. Returns Nothing when
            ' the parent has no controls at all, but an empty array when it has controls and none
            ' of them qualify.
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_VAR, "FORM_VAR")

            Try

                Dim VAR_LST_CONTROLS() As System.Windows.Forms.Control = CTL_CONTROLS(FORM_VAR)
                Dim VAR_LST_FILLABLE_CONTROLS(-1) As System.Windows.Forms.Control
                Dim COUNTER As Integer = 0

                '   If there are no controls, terminate
                If Toolkit._ARRAY.VAR_EMPTY(VAR_LST_CONTROLS) Then Return Nothing

                '   Loops through all the controls
                While VAR_LST_CONTROLS.Length > COUNTER

                    ' Unnamed controls are left out. TypeOf also matches subclasses, so a
                    ' LinkLabel counts as a Label and a CheckedListBox as a ListBox.
                    If Toolkit.StringHelper.VAR_IS_BLANK(VAR_LST_CONTROLS(COUNTER).Name, False) = False AndAlso (TypeOf (VAR_LST_CONTROLS(COUNTER)) Is Windows.Forms.Label OrElse TypeOf (VAR_LST_CONTROLS(COUNTER)) Is Windows.Forms.TextBox OrElse TypeOf (VAR_LST_CONTROLS(COUNTER)) Is Windows.Forms.CheckBox OrElse TypeOf (VAR_LST_CONTROLS(COUNTER)) Is Windows.Forms.RadioButton OrElse TypeOf (VAR_LST_CONTROLS(COUNTER)) Is Windows.Forms.ComboBox OrElse TypeOf (VAR_LST_CONTROLS(COUNTER)) Is Windows.Forms.ListBox OrElse TypeOf (VAR_LST_CONTROLS(COUNTER)) Is Windows.Forms.DateTimePicker) Then

                        '   Adds it to the list of fillable controls to return as a result
                        VAR_LST_FILLABLE_CONTROLS = Toolkit._ARRAY.VAR_PUSH(VAR_LST_FILLABLE_CONTROLS, VAR_LST_CONTROLS(COUNTER))

                    End If

                    COUNTER += 1

                End While

                Return VAR_LST_FILLABLE_CONTROLS

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Returns an array of all the child controls of a parent control 
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="FORM_VAR">Form instance</param>
        ''' <para>Required</para>
        ''' <para>Type: Form</para>
        Public Shared Function CTL_CONTROLS(ByVal FORM_VAR As System.Windows.Forms.Control) As System.Windows.Forms.Control()

            ' The result is depth-first: each control is followed by all its descendants. Example:
            ' Panel1 holding TextBox1, followed by Button1, gives Panel1, TextBox1, Button1. The
            ' parent itself is not included.
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_VAR, "FORM_VAR")

            Try

                Dim COLLECTION_CONTROLS As Windows.Forms.Control.ControlCollection = FORM_VAR.Controls
                Dim VAR_LST_CONTROLS(-1) As System.Windows.Forms.Control
                Dim CONTROL_CHILDS() As System.Windows.Forms.Control = New System.Windows.Forms.Control() {}
                Dim COUNTER As Integer = 0
                Dim COUNTER_CHILDS As Integer = 0

                '   Ensure the collection is valid
                If Not Toolkit.VariableChecks.VAR_ISSET(COLLECTION_CONTROLS) Then Return VAR_LST_CONTROLS

                '   Loops through all the controls of the collection
                While COLLECTION_CONTROLS.Count > COUNTER

                    '   Resetting the control's child array
                    CONTROL_CHILDS = Nothing

                    '   Checks if the control has childs within its collection
                    If COLLECTION_CONTROLS(COUNTER).HasChildren Then

                        '   If there are controls with child elements, 
                        '   get a list of those childs and push the items to a list

                        '   Get all the child objects for that controls
                        CONTROL_CHILDS = CTL_CONTROLS(COLLECTION_CONTROLS(COUNTER))

                    End If

                    '   Adds it to the list of controls to return as a result
                    VAR_LST_CONTROLS = Toolkit._ARRAY.VAR_PUSH(VAR_LST_CONTROLS, COLLECTION_CONTROLS(COUNTER))

                    '   Check if we need to add the child elements of that controls
                    If Not Toolkit._ARRAY.VAR_EMPTY(CONTROL_CHILDS) Then

                        COUNTER_CHILDS = 0

                        '   Loops through all the childs 
                        While CONTROL_CHILDS.Count > COUNTER_CHILDS

                            '   Adds it to the list of controls to return as a result
                            VAR_LST_CONTROLS = Toolkit._ARRAY.VAR_PUSH(VAR_LST_CONTROLS, CONTROL_CHILDS(COUNTER_CHILDS))

                            COUNTER_CHILDS += 1

                        End While

                    End If
                    COUNTER += 1

                End While

                '   Return an array of all the controls
                Return VAR_LST_CONTROLS

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Close all open forms (except for excludes)
        ''' <para>[Global function]</para>
        ''' </summary>
        ''' <param name="EXCEPTIONS_FORM">Array of form controls which should not be closed</param>
        ''' <para>Optional</para>
        ''' <para>Type: Form()</para>
        Public Shared Function CTL_CLOSE_ALL(Optional ByVal EXCEPTIONS_FORM() As System.Windows.Forms.Form = Nothing) As Boolean

            ' Forms listed in EXCEPTIONS_FORM are matched by reference and left open. Every other
            ' form is closed and then disposed, even if a FormClosing handler cancelled the close.
            ' Returns True only when no form outside the exceptions is still open.
            Try

                ' The open forms are copied into an array first. Application.OpenForms shrinks as
                ' forms close, and enumerating it while closing forms would fail.
                Dim VAR_LST_FORMS As System.Windows.Forms.Form() = CTL_OPEN_FORMS()

                '   Seeks the form's object instance and closes it
                While VAR_LST_FORMS.Count > 0

                    '   Skips the form if it is part of the exceptions
                    If EXCEPTIONS_FORM Is Nothing OrElse Not EXCEPTIONS_FORM.Contains(VAR_LST_FORMS(0)) Then

                        '   Closing the form
                        VAR_LST_FORMS(0).Close()

                        '   Disposing the form
                        NETOC._FORM.CTL_DISPOSE_GRAPHICAL_RESOURCES(VAR_LST_FORMS(0), True)

                    End If

                    '   Removes the form from the list
                    VAR_LST_FORMS = Toolkit._ARRAY.VAR_SHIFT(VAR_LST_FORMS, 1)

                End While

                '   Checking if any other form is still open beside the
                '   execptions passed to the parameters
                Return Not CTL_IS_ANY_OPEN(EXCEPTIONS_FORM)

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

    End Class
#End Region

End Class
