' Windows Forms helpers for reading control values, handling images, list boxes and a paging bar.
' CTL_FETCH_VALUE reads a control's value by its type; ImageHelper previews, loads, frees, paints
' and adjusts PictureBox images and turns size-mode text into a PictureBoxSizeMode. ListBoxHelper
' exports items to an array, adds plain or keyed entries and selects items; keyed adds share one
' cached dictionary across calls, and CTL_SET_VALUE falls back to CTL_ADD when a value is missing.
' CTL_ATTACH_TO_PANEL builds the paging controls and passes them to CTL_BIND_CONTROLS for wiring.
' Most methods log failures at LOW level and rethrow; CTL_TO_ARRAY logs at MODERATE and returns
' Nothing instead.
Partial Public Class NETOC


#Region "FORM"

    Partial Public Class _FORM
        ''' <summary>
        ''' Type tests run in order and the first match wins, so a subclass such as LinkLabel is
        ''' read as a Label; an unmatched control gives Nothing. CheckBox and RadioButton give a
        ''' Boolean. With a two-element CUSTOM_BOOLEAN_VALUE, the result instead says whether CBool
        ''' of element 0 equals Checked; element 1 is never read. For example, {"False", "x"} on an
        ''' unchecked box gives True. A non-Boolean string makes CBool throw, and that error is
        ''' logged and rethrown.
        ''' </summary>
        Private Shared Function CTL_FETCH_VALUE(ByVal CONTROL_OBJECT As Control, ByVal CUSTOM_BOOLEAN_VALUE As String()) As Object
            Dim VAR_CHECK_BOX As CheckBox
            Dim VAR_RADIO_BUTTON As RadioButton
            Dim VAR_COMBO_BOX As ComboBox
            Dim VAR_LIST_BOX As ListBox
            Dim VAR_DATE_PICKER As DateTimePicker
            Dim VAR_PICTURE_BOX As PictureBox
            Dim VAR_TEXT_BOX As TextBox
            Dim VAR_LABEL As Label
            Try
                If TypeOf CONTROL_OBJECT Is CheckBox Then
                    VAR_CHECK_BOX = TryCast(CONTROL_OBJECT, CheckBox)
                    ' A null array, or any length other than two, falls back to the raw Checked
                    ' state.
                    If CUSTOM_BOOLEAN_VALUE Is Nothing OrElse CUSTOM_BOOLEAN_VALUE.Count() <> 2 Then Return VAR_CHECK_BOX.Checked
                    If CBool(CUSTOM_BOOLEAN_VALUE(0)) = VAR_CHECK_BOX.Checked Then Return True
                    Return False
                End If
                If TypeOf CONTROL_OBJECT Is RadioButton Then
                    VAR_RADIO_BUTTON = TryCast(CONTROL_OBJECT, RadioButton)
                    If CUSTOM_BOOLEAN_VALUE Is Nothing OrElse CUSTOM_BOOLEAN_VALUE.Count() <> 2 Then Return VAR_RADIO_BUTTON.Checked
                    If CBool(CUSTOM_BOOLEAN_VALUE(0)) = VAR_RADIO_BUTTON.Checked Then Return True
                    Return False
                End If
                If TypeOf CONTROL_OBJECT Is ComboBox Then
                    VAR_COMBO_BOX = TryCast(CONTROL_OBJECT, ComboBox)
                    Return VAR_COMBO_BOX.SelectedValue
                End If
                If TypeOf CONTROL_OBJECT Is ListBox Then
                    VAR_LIST_BOX = TryCast(CONTROL_OBJECT, ListBox)
                    Return VAR_LIST_BOX.SelectedValue
                End If
                If TypeOf CONTROL_OBJECT Is DateTimePicker Then
                    VAR_DATE_PICKER = TryCast(CONTROL_OBJECT, DateTimePicker)
                    Return VAR_DATE_PICKER.Value
                End If
                If TypeOf CONTROL_OBJECT Is PictureBox Then
                    VAR_PICTURE_BOX = TryCast(CONTROL_OBJECT, PictureBox)
                    Return VAR_PICTURE_BOX.Image
                End If
                If TypeOf CONTROL_OBJECT Is TextBox Then
                    VAR_TEXT_BOX = TryCast(CONTROL_OBJECT, TextBox)
                    Return VAR_TEXT_BOX.Text
                End If
                If TypeOf CONTROL_OBJECT Is Label Then
                    VAR_LABEL = TryCast(CONTROL_OBJECT, Label)
                    Return VAR_LABEL.Text
                End If
                Return Nothing
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class

#End Region

#Region "IMG"

    Public Class ImageHelper
        Private Shared CACHE_IMAGE_PREVIEW_FORM As ImagePreview_Frm = Nothing
        ''' <summary>
        ''' The parameter PICTURE_BOX is an Image, not a PictureBox. Each call builds a new preview
        ''' form holding that same Image object. Without LOAD_AS_DIALOG the form is shown modelessly
        ''' and the call returns at once; with it, the call blocks until the form closes, owned by
        ''' DIALOG_PARENT_FORM.
        ''' </summary>
        Public Shared Sub CTL_PREVIEW(ByVal PICTURE_BOX As Image, ByVal FORM_ICON As Icon, Optional ByVal LOAD_AS_DIALOG As Boolean = False, Optional ByVal DIALOG_PARENT_FORM As Form = Nothing, Optional ByVal ESCAPE_ON_NULL As Boolean = False)
            Dim VAR_NEW_PREVIEW_FORM As ImagePreview_Frm
            ' This check must come before validation, so that with ESCAPE_ON_NULL set, a missing
            ' image returns quietly and never reaches VAR_VALIDATE_NULL.
            If ESCAPE_ON_NULL AndAlso Not Toolkit.VariableChecks.VAR_ISSET(PICTURE_BOX) Then Exit Sub
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PICTURE_BOX, "PICTURE_BOX")
            Try
                VAR_NEW_PREVIEW_FORM = New ImagePreview_Frm()
                VAR_NEW_PREVIEW_FORM.PICTURE_PIC.Image = PICTURE_BOX
                VAR_NEW_PREVIEW_FORM.Icon = FORM_ICON
                If Not LOAD_AS_DIALOG Then
                    VAR_NEW_PREVIEW_FORM.Show()
                ElseIf LOAD_AS_DIALOG Then
                    VAR_NEW_PREVIEW_FORM.ShowDialog(DIALOG_PARENT_FORM)
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' A blank file name from the open dialog, as after a cancel, returns Nothing and leaves
        ''' the PictureBox as it was. On success, one Bitmap object is both assigned to the control
        ''' and returned, so caller and control share it. The previous Image is replaced without
        ''' being disposed here; VAR_DISPOSE_RESOURCES releases it if called first.
        ''' </summary>
        Public Shared Function VAR_BROWSE(ByVal PICTURE_BOX As PictureBox, Optional ByVal SHOW_ERROR_MESSAGE As Boolean = True) As Bitmap
            Dim VAR_FILE_NAME As String
            Dim VAR_BITMAP_IMAGE As Bitmap
            Dim VAR_EX As Exception
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PICTURE_BOX, "PICTURE_BOX")
            Try
                VAR_FILE_NAME = NETOC._DIALOG.CTL_FILE_OPEN("Image files (*.jpg, *.jpeg, *.jpe, *.jfif, *.gif, *.ico, *.bmp, *.png)", "*.jpg; *.jpeg; *.jpe; *.jfif; *.gif; *.ico; *.bmp; *.png")
                VAR_BITMAP_IMAGE = Nothing
                If Toolkit.StringHelper.VAR_IS_BLANK(VAR_FILE_NAME, False) Then Return Nothing

                ' Load errors are kept from the outer handler: they are neither logged nor
                ' rethrown. They only show an optional message box and return Nothing, so the
                ' control keeps its old image.
                Try
                    VAR_BITMAP_IMAGE = Toolkit._IMAGE.VAR_LOAD_FILE(VAR_FILE_NAME)
                Catch VAR_EX
                    If SHOW_ERROR_MESSAGE Then MsgBox("Request failed: " & VAR_EX.Message, MsgBoxStyle.Exclamation)
                    Return Nothing
                End Try

                PICTURE_BOX.Image = VAR_BITMAP_IMAGE
                Return VAR_BITMAP_IMAGE
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' The image is disposed before the reference is cleared, and clearing it keeps the control
        ''' from painting a disposed image. With no image set, nothing happens.
        ''' </summary>
        Public Shared Sub VAR_DISPOSE_RESOURCES(ByVal PICTURE_BOX As PictureBox)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PICTURE_BOX, "PICTURE_BOX")
            Try
                If Toolkit.VariableChecks.VAR_ISSET(PICTURE_BOX.Image) Then
                    PICTURE_BOX.Image.Dispose()
                    PICTURE_BOX.Image = Nothing
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' A positive IMAGE_WIDTH that differs from the image's width triggers one VAR_RESIZE; a
        ''' positive IMAGE_HEIGHT then resizes the result again. With a 200x100 image, IMAGE_WIDTH
        ''' 100 and IMAGE_HEIGHT 0, only the width resize runs. Zero skips a resize. The resized
        ''' copies stay local to this call. The CType casts throw when the image is not a Bitmap.
        ''' The whole surface is cleared to transparent before the image is drawn at its own size at
        ''' (COORD_LEFT, COORD_TOP).
        ''' </summary>
        Public Shared Sub CTL_PAINT(ByVal PAINT_E As PaintEventArgs, ByVal IMAGE_TO_DRAW As Image, ByVal COORD_LEFT As Integer, ByVal COORD_TOP As Integer, Optional ByVal IMAGE_WIDTH As Integer = 0, Optional ByVal IMAGE_HEIGHT As Integer = 0, Optional ByVal KEEP_RATIO As Boolean = True)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PAINT_E, "PAINT_E")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_TO_DRAW, "IMAGE_TO_DRAW")
            Try
                If IMAGE_WIDTH > 0 AndAlso IMAGE_TO_DRAW.Width <> IMAGE_WIDTH Then IMAGE_TO_DRAW = Toolkit._IMAGE.VAR_RESIZE(CType(IMAGE_TO_DRAW, Bitmap), IMAGE_WIDTH, -1, -1, -1, True)
                If IMAGE_HEIGHT > 0 AndAlso IMAGE_TO_DRAW.Height <> IMAGE_HEIGHT Then IMAGE_TO_DRAW = Toolkit._IMAGE.VAR_RESIZE(CType(IMAGE_TO_DRAW, Bitmap), -1, IMAGE_HEIGHT, -1, -1, True)

                PAINT_E.Graphics.Clear(Color.Transparent)
                PAINT_E.Graphics.DrawImage(IMAGE_TO_DRAW, COORD_LEFT, COORD_TOP)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Passes straight through to NETOC._DIALOG. A PEN_COLOR of Nothing reaches it as
        ''' Color.Empty, since Color is a structure.
        ''' </summary>
        Public Shared Function CTL_SIGNATURE_CAPTURE(Optional ByVal FORM_ICON As Icon = Nothing, Optional ByVal PEN_COLOR As Color = Nothing, Optional ByVal PEN_SIZE As Integer = 3, Optional FULL_SCREEN As Boolean = False) As Image
            Return NETOC._DIALOG.CTL_SIGNATURE_CAPTURE(FORM_ICON, PEN_COLOR, PEN_SIZE, FULL_SCREEN)
        End Function
        ''' <summary>
        ''' Shows the adjustment form modally with IMAGE_DATA. Only an OK result yields a Bitmap;
        ''' any other close returns Nothing.
        ''' </summary>
        Public Shared Function CTL_EDIT_ATTRIBUTES(ByVal IMAGE_DATA As Image, Optional ByVal FORM_ICON As Icon = Nothing, Optional ByVal IS_FULLSCREEN As Boolean = False) As Bitmap
            Dim VAR_BITMAP_DATA As Bitmap
            Dim VAR_IMAGE_ADJ_FRM As ImageAdjutment_Frm
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_DATA, "IMAGE_DATA")
            Try
                VAR_BITMAP_DATA = Nothing

                VAR_IMAGE_ADJ_FRM = New ImageAdjutment_Frm
                Try
                    If Toolkit.VariableChecks.VAR_ISSET(FORM_ICON) Then VAR_IMAGE_ADJ_FRM.Icon = FORM_ICON
                    VAR_IMAGE_ADJ_FRM.PICTURE_PIC.Image = IMAGE_DATA
                    VAR_IMAGE_ADJ_FRM.PROPERTY_IS_FULLSCREEN = IS_FULLSCREEN
                    ' The clone is taken while the form is still alive, before its graphical
                    ' resources are released and it is disposed. The returned Bitmap is therefore
                    ' a separate object from the form's image. The cast fails if the edited image
                    ' is not a Bitmap.
                    If VAR_IMAGE_ADJ_FRM.ShowDialog() = DialogResult.OK Then VAR_BITMAP_DATA = CType(VAR_IMAGE_ADJ_FRM.PICTURE_PIC.Image.Clone(), Bitmap)
                    NETOC._FORM.CTL_DISPOSE_GRAPHICAL_RESOURCES(VAR_IMAGE_ADJ_FRM, False)
                Finally
                    If Not VAR_IMAGE_ADJ_FRM Is Nothing Then VAR_IMAGE_ADJ_FRM.Dispose()
                End Try


                Return VAR_BITMAP_DATA
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Input is trimmed and upper-cased first, so matching ignores case and outer spaces. For
        ''' example, " Stretch_Image " becomes "STRETCH_IMAGE" and maps to StretchImage. The
        ''' compound names accept a hyphen, an underscore, a space or no separator.
        ''' </summary>
        Public Shared Function CTL_SIZE_MODE(ByVal SIZE_MODE_STRING As String) As PictureBoxSizeMode
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(SIZE_MODE_STRING, "SIZE_MODE_STRING")
            Try
                SIZE_MODE_STRING = UCase(Toolkit.StringHelper.VAR_TRIM(SIZE_MODE_STRING))

                If SIZE_MODE_STRING = "AUTO-SIZE" OrElse SIZE_MODE_STRING = "AUTO_SIZE" OrElse SIZE_MODE_STRING = "AUTO SIZE" OrElse SIZE_MODE_STRING = "AUTOSIZE" Then
                    Return PictureBoxSizeMode.AutoSize
                ElseIf SIZE_MODE_STRING = "CENTER-IMAGE" OrElse SIZE_MODE_STRING = "CENTER_IMAGE" OrElse SIZE_MODE_STRING = "CENTER IMAGE" OrElse SIZE_MODE_STRING = "CENTERIMAGE" Then
                    Return PictureBoxSizeMode.CenterImage
                ElseIf SIZE_MODE_STRING = "NORMAL" Then
                    Return PictureBoxSizeMode.Normal
                ElseIf SIZE_MODE_STRING = "STRETCH-IMAGE" OrElse SIZE_MODE_STRING = "STRETCH_IMAGE" OrElse SIZE_MODE_STRING = "STRETCH IMAGE" OrElse SIZE_MODE_STRING = "STRETCHIMAGE" Then
                    Return PictureBoxSizeMode.StretchImage
                ElseIf SIZE_MODE_STRING = "ZOOM" Then
                    Return PictureBoxSizeMode.Zoom
                End If

                '    THROW UNSUPPORTED
                Toolkit.ArgumentValidator.VAR_UNSUPPORTED_TYPE(SIZE_MODE_STRING, "SIZE_MODE_STRING")
                ' This guarantees the function ends in an exception, never a missing return, even
                ' if VAR_UNSUPPORTED_TYPE returns normally.
                Throw New Exception("System Error")
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class

#End Region

#Region "LST"
    Public Class ListBoxHelper
        ''' <summary>
        ''' The dictionary last committed by CTL_ADD in keyed mode. It is Shared, so one instance
        ''' serves every list box, not one per control.
        ''' </summary>
        Private Shared CASHED_DICTIONARY As Dictionary(Of String, String)
        ''' <summary>
        ''' VB array bounds are upper limits, so New String(Count, 2) has Count + 1 rows and three
        ''' columns. With two items the array is 3x3: rows 0 and 1 are filled, and row 2 and column
        ''' 2 stay Nothing. Column 0 holds the index, or the item's key when VAR_GET_KEY finds one;
        ''' column 1 holds the display text. A null LIST_BOX throws before the Try, so that error is
        ''' not swallowed.
        ''' </summary>
        Public Shared Function CTL_TO_ARRAY(ByVal LIST_BOX As ListBox) As String(,)
            Dim VAR_ARRAY_VALUE As String(,)
            Dim VAR_KEY_VALUE As String
            Dim i As Integer
            If LIST_BOX Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("LIST_BOX ", False)))
            Try
                VAR_ARRAY_VALUE = New String(LIST_BOX.Items.Count, 2) {}
                VAR_KEY_VALUE = ""
                i = 0
                While i < LIST_BOX.Items.Count
                    VAR_ARRAY_VALUE(i, 0) = CStr(i)
                    VAR_ARRAY_VALUE(i, 1) = LIST_BOX.Items(i).ToString()

                    VAR_KEY_VALUE = Toolkit._DICTIONARY.VAR_GET_KEY(LIST_BOX.Items(i))
                    If Len(VAR_KEY_VALUE) > 0 Then
                        VAR_ARRAY_VALUE(i, 0) = VAR_KEY_VALUE
                        ' For a KeyValuePair with key "5" and value "Apple", ToString gives "[5,
                        ' Apple]". Removing "5, " leaves "[Apple]", which VAR_FIX then receives
                        ' together with the bracket tokens.
                        VAR_ARRAY_VALUE(i, 1) = Replace(VAR_ARRAY_VALUE(i, 1), VAR_KEY_VALUE & ", ", "")
                        VAR_KEY_VALUE = ""
                    End If

                    VAR_ARRAY_VALUE(i, 1) = Toolkit.StringHelper.VAR_FIX(VAR_ARRAY_VALUE(i, 1), New String() {"[]", "[", "]"}, -1, -1, "0", False)
                    ' An empty text becomes a single space, so every filled row has a non-empty
                    ' display string.
                    If Len(VAR_ARRAY_VALUE(i, 1)) <= 0 Then
                        VAR_ARRAY_VALUE(i, 1) = " "
                    End If
                    i += 1
                End While

                Return VAR_ARRAY_VALUE
            Catch VAR_EX As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(VAR_EX, eLOG_LEVEL.MODERATE, False)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Len of Nothing is 0, so both a null and an empty ITEM_VAL are rejected. In plain mode
        ''' only ITEM_VAL is added, and ITEM_KEY is checked but unused. In keyed mode the entry goes
        ''' into a dictionary that is then rebound to the control. That dictionary is either read
        ''' fresh from the control or, with USE_CASHED_DICTIONARY, the shared cache.
        ''' </summary>
        Public Shared Function CTL_ADD(ByVal LISTBOX_CONTROL As ListBox, ByVal ITEM_KEY As String, ByVal ITEM_VAL As String, Optional ByVal ADD_AS_DICTIONARY As Boolean = False, Optional ByVal USE_CASHED_DICTIONARY As Boolean = False) As Boolean
            Dim VAR_ARRAY_DICTIONARY As Dictionary(Of String, String)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LISTBOX_CONTROL, "LISTBOX_CONTROL")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(ITEM_KEY, "ITEM_KEY")
            If Len(ITEM_VAL) <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("ITEM_VAL", False)))
            Try
                ' ADD THE VALUE
                If Not ADD_AS_DICTIONARY Then
                    LISTBOX_CONTROL.Items.Add(ITEM_VAL)
                    Return True
                End If

                VAR_ARRAY_DICTIONARY = Nothing
                If Not USE_CASHED_DICTIONARY Then
                    ' The cache is cleared before the fresh read, so a failed read cannot leave an
                    ' older dictionary cached.
                    CASHED_DICTIONARY = Nothing
                    VAR_ARRAY_DICTIONARY = NETOC._DICTIONARY.VAR_GET_BINDED_DICTIONARY(LISTBOX_CONTROL)
                Else : VAR_ARRAY_DICTIONARY = CASHED_DICTIONARY
                End If
                ' Covers a control with no bound dictionary, and a cache that is still empty.
                If VAR_ARRAY_DICTIONARY Is Nothing Then VAR_ARRAY_DICTIONARY = New Dictionary(Of String, String)

                ' COMMIT VALUES
                ITEM_KEY = Toolkit.StringHelper.VAR_FIX(ITEM_KEY, Nothing, -1, -1, "0", False)
                ITEM_VAL = Toolkit.StringHelper.VAR_FIX(ITEM_VAL, Nothing, -1, -1, "0", False)

                ' Dictionary.Add throws on a duplicate key. That error is logged and rethrown, and
                ' neither the cache nor the binding is updated.
                VAR_ARRAY_DICTIONARY.Add(ITEM_KEY, ITEM_VAL)
                CASHED_DICTIONARY = VAR_ARRAY_DICTIONARY
                NETOC._DICTIONARY.VAR_BIND_DICTIONARY(LISTBOX_CONTROL, VAR_ARRAY_DICTIONARY)
                Return True
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Selection is tried in priority order. An in-range index is used directly; an index of 10
        ''' on three items falls through. Next, a non-empty SELECTED_VALUE is selected when it
        ''' matches an item. If it does not match and SELECTED_TEXT is given, the pair is added as a
        ''' dictionary entry read fresh, not cached, and selected. For example, value "7" with text
        ''' "Seven" adds "7" mapped to "Seven".
        ''' </summary>
        Public Shared Sub CTL_SET_VALUE(ByVal LISTBOX_CONTROL As ListBox, Optional ByVal SELECTED_INDEX As Integer = -1, Optional ByVal SELECTED_VALUE As String = "", Optional ByVal SELECTED_TEXT As String = "")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LISTBOX_CONTROL, "LISTBOX_CONTROL")
            Try
                If SELECTED_INDEX >= 0 AndAlso SELECTED_INDEX < LISTBOX_CONTROL.Items.Count Then
                    LISTBOX_CONTROL.SelectedIndex = SELECTED_INDEX
                    Exit Sub
                End If
                If Len(SELECTED_VALUE) > 0 Then
                    LISTBOX_CONTROL.SelectedValue = SELECTED_VALUE
                    If LISTBOX_CONTROL.SelectedIndex >= 0 Then Exit Sub
                    If Len(SELECTED_TEXT) > 0 Then
                        CTL_ADD(LISTBOX_CONTROL, SELECTED_VALUE, SELECTED_TEXT, True, False)
                        LISTBOX_CONTROL.SelectedValue = SELECTED_VALUE
                        Exit Sub
                    End If
                End If
                ' When text was supplied, nothing more is changed. Otherwise the first item is
                ' chosen as a default, if any exists.
                If Len(SELECTED_TEXT) > 0 Then Exit Sub
                If LISTBOX_CONTROL.Items.Count > 0 Then LISTBOX_CONTROL.SelectedIndex = 0
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
    End Class
#End Region

#Region "SQL"
    Partial Public Class SqlHelper
        Partial Public Class _PAGING
            ''' <summary>
            ''' The panel's existing controls are cleared first, so repeated calls replace the bar
            ''' instead of stacking a second one. A single-row, six-column table is docked on the
            ''' right. In column order it holds first, previous, a page combo, a page label, next
            ''' and last. PAGED_DGV and SQLPAGE_HANDLE are not checked here and go on to
            ''' CTL_BIND_CONTROLS unchanged.
            ''' </summary>
            Public Shared Sub CTL_ATTACH_TO_PANEL(ByVal PARENT_PANEL As Panel, ByVal PAGED_DGV As DataGridView, ByVal SQLPAGE_HANDLE As NETRC.SqlHelpers._PAGING, Optional ByVal OMMIT_FROM_COLUMN_NAME_HEADER As String = "")
                Dim VAR_FIRST_BUTTON As Button
                Dim VAR_LAST_BUTTON As Button
                Dim VAR_NEXT_BUTTON As Button
                Dim VAR_PAGE_COMBO As ComboBox
                Dim VAR_PAGE_LABEL As Label
                Dim VAR_PREV_BUTTON As Button
                Dim VAR_TABLE_LAYOUT As TableLayoutPanel
                If PARENT_PANEL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("PARENT_PANEL", False)))
                Try
                    PARENT_PANEL.Controls.Clear()
                    VAR_TABLE_LAYOUT = New TableLayoutPanel()
                    VAR_FIRST_BUTTON = New Button()
                    VAR_PREV_BUTTON = New Button()
                    VAR_PAGE_COMBO = New ComboBox()
                    VAR_PAGE_LABEL = New Label()
                    VAR_NEXT_BUTTON = New Button()
                    VAR_LAST_BUTTON = New Button()
                    PARENT_PANEL.Padding = New Padding(5)
                    VAR_TABLE_LAYOUT.Padding = New Padding(5)
                    ' The column widths 50+50+100+100+50+50 total 400; adding 5 of padding on each
                    ' side gives this 410.
                    VAR_TABLE_LAYOUT.Width = 410
                    PARENT_PANEL.Controls.Add(VAR_TABLE_LAYOUT)
                    VAR_TABLE_LAYOUT.Dock = DockStyle.Right
                    VAR_TABLE_LAYOUT.ColumnCount = 6
                    VAR_TABLE_LAYOUT.RowCount = 1
                    ' The default styles are cleared so that the six styles added below line up
                    ' with columns 0 to 5, in the same order as the controls.
                    VAR_TABLE_LAYOUT.ColumnStyles.Clear()

                    VAR_FIRST_BUTTON.Name = "FIRST_BUTTON"
                    VAR_FIRST_BUTTON.Text = "<<"
                    VAR_FIRST_BUTTON.Font = New Font("Arial", 10)
                    VAR_FIRST_BUTTON.Height = 26
                    VAR_FIRST_BUTTON.TextAlign = ContentAlignment.MiddleCenter
                    VAR_TABLE_LAYOUT.Controls.Add(VAR_FIRST_BUTTON, 0, 0)
                    VAR_TABLE_LAYOUT.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50))
                    VAR_FIRST_BUTTON.Dock = DockStyle.Top

                    VAR_PREV_BUTTON.Name = "PREV_CMD"
                    VAR_PREV_BUTTON.Text = "<"
                    VAR_PREV_BUTTON.Font = New Font("Arial", 10)
                    VAR_PREV_BUTTON.Height = 26
                    VAR_PREV_BUTTON.TextAlign = ContentAlignment.MiddleCenter
                    VAR_TABLE_LAYOUT.Controls.Add(VAR_PREV_BUTTON, 1, 0)
                    VAR_TABLE_LAYOUT.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50))
                    VAR_PREV_BUTTON.Dock = DockStyle.Top

                    VAR_PAGE_COMBO.DropDownStyle = ComboBoxStyle.DropDownList
                    VAR_PAGE_COMBO.Font = New Font("Arial", 10)
                    VAR_TABLE_LAYOUT.Controls.Add(VAR_PAGE_COMBO, 2, 0)
                    VAR_TABLE_LAYOUT.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100))
                    VAR_PAGE_COMBO.Dock = DockStyle.Top

                    ' With AutoSize off, the label fills its 100-pixel cell through Dock.Fill
                    ' instead of shrinking to its text. It starts empty until the bound paging
                    ' code sets it.
                    VAR_PAGE_LABEL.AutoSize = False
                    VAR_PAGE_LABEL.Text = ""
                    VAR_PAGE_LABEL.Font = New Font("Arial", 10)
                    VAR_PAGE_LABEL.Height = 26
                    VAR_PAGE_LABEL.TextAlign = ContentAlignment.MiddleCenter
                    VAR_TABLE_LAYOUT.Controls.Add(VAR_PAGE_LABEL, 3, 0)
                    VAR_TABLE_LAYOUT.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 100))
                    VAR_PAGE_LABEL.Dock = DockStyle.Fill

                    VAR_NEXT_BUTTON.Text = ">"
                    VAR_NEXT_BUTTON.Font = New Font("Arial", 10)
                    VAR_NEXT_BUTTON.Height = 26
                    VAR_NEXT_BUTTON.TextAlign = ContentAlignment.MiddleCenter
                    VAR_TABLE_LAYOUT.Controls.Add(VAR_NEXT_BUTTON, 4, 0)
                    VAR_TABLE_LAYOUT.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50))
                    VAR_NEXT_BUTTON.Dock = DockStyle.Top

                    VAR_LAST_BUTTON.Text = ">>"
                    VAR_LAST_BUTTON.Font = New Font("Arial", 10)
                    VAR_LAST_BUTTON.Height = 26
                    VAR_LAST_BUTTON.TextAlign = ContentAlignment.MiddleCenter
                    VAR_TABLE_LAYOUT.Controls.Add(VAR_LAST_BUTTON, 5, 0)
                    VAR_TABLE_LAYOUT.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 50))
                    VAR_LAST_BUTTON.Dock = DockStyle.Top

                    ' The arguments follow role order (first, previous, next, last, combo, label),
                    ' which is not the column order of the layout.
                    CTL_BIND_CONTROLS(VAR_FIRST_BUTTON, VAR_PREV_BUTTON, VAR_NEXT_BUTTON, VAR_LAST_BUTTON, VAR_PAGE_COMBO, VAR_PAGE_LABEL, PAGED_DGV, SQLPAGE_HANDLE, OMMIT_FROM_COLUMN_NAME_HEADER)
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
        End Class
    End Class
#End Region
End Class
