' Shared helpers for Windows Forms MDI windows and for moving values between a form's input
' controls and data sources. The close, open-check and show methods work on arrays of open forms
' from CTL_OPEN_FORMS and compare forms by reference against Application.OpenForms. CTL_SHOW_CHILD
' relies on CTL_IS_OPEN to validate the parent and to decide whether the child must be shown.
' CTL_TO_DATASET copies control values out into a one-row DataSet. The CTL_ADD_FROM_QUERY
' overloads go the other way: each builds parallel arrays that pair a column or key name with a
' control, then hands each pair's text to CTL_ADD_FROM_QUERY_INSERT_DATA, and the DataSet overload
' simply wraps the DataTableReader one.
Partial Public Class NETOC
    Partial Public Class _FORM

        ''' <summary>
        ''' Closes every open MDI child of MDI_PARENT except the forms listed in EXCEPTION_FORMS.
        ''' When that list is Nothing or empty, all children are closed. Forms with a different
        ''' MdiParent, or none, are left alone.
        ''' </summary>
        Public Shared Sub CTL_CLOSE_ALL_CHILDREN(ByVal MDI_PARENT As Form, Optional ByVal EXCEPTION_FORMS() As Form = Nothing)
            Dim CNT_FRM As Long
            Dim FORMS() As Form
            Try
                ' The form array is fetched once before the loop, so closing forms inside the loop
                ' does not change the list being walked.
                FORMS = CTL_OPEN_FORMS()
                CNT_FRM = 0
                Do While FORMS.Count > CNT_FRM
                    If FORMS(CNT_FRM).MdiParent Is MDI_PARENT Then
                        If Toolkit._ARRAY.VAR_EMPTY(EXCEPTION_FORMS) OrElse Not EXCEPTION_FORMS.Contains(FORMS(CNT_FRM)) Then
                            FORMS(CNT_FRM).Close()
                            ' A form whose closing was cancelled, for example by a FormClosing
                            ' handler, is still open after Close. Its graphical resources are
                            ' released only when the close actually took effect.
                            If Not CTL_IS_OPEN(FORMS(CNT_FRM)) Then CTL_DISPOSE_GRAPHICAL_RESOURCES(FORMS(CNT_FRM), True)
                        End If
                    End If
                    CNT_FRM = CNT_FRM + 1
                Loop
            Catch ex As Exception
                ' Errors are logged at low level and then rethrown to the caller. Every method
                ' below with a Try block follows this same pattern.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' REPORT IF SOURCE FORM IS OPEN
        ''' </summary>
        ''' <param name="SRC_FORM">SOURCE FORM</param>
        ''' <returns>
        ''' RETURNS ‘True’ IF SOURCE FORM IS CURRENTLY OPEN, OTHERWISE ‘False’
        ''' </returns>
        Public Shared Function CTL_IS_OPEN(ByVal SRC_FORM As Form) As Boolean
            Dim FRM As Form
            Try
                ' Forms are compared by reference, so a different instance of the same form class
                ' does not count as open.
                For Each FRM In Application.OpenForms
                    If FRM Is SRC_FORM Then Return True
                Next
                ' Also reached when no form is open at all.
                Return False
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns True as soon as one open form is not in EXCEPTIONS_FORM. With Nothing, any open
        ''' form counts. Example: if only the main form is open and it is passed as the sole
        ''' exception, the loop finds nothing and returns False.
        ''' </summary>
        Public Shared Function CTL_IS_ANY_OPEN(Optional ByVal EXCEPTIONS_FORM() As Form = Nothing) As Boolean
            Dim FRM As Form
            Try
                For Each FRM In Application.OpenForms
                    If EXCEPTIONS_FORM Is Nothing OrElse Not EXCEPTIONS_FORM.Contains(FRM) Then Return True
                Next
                Return False
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

#Region "FORM"
        ''' <summary>
        ''' Shows CHILD_FORM inside PARENT_FORM and can first close the parent's other children,
        ''' maximize the child and raise it. The parent must be non-null and already open. Both
        ''' checks run before the Try, so these argument errors are not logged here.
        ''' </summary>
        Public Shared Sub CTL_SHOW_CHILD(ByVal PARENT_FORM As Form, ByVal CHILD_FORM As Form, Optional ByVal BRING_TO_FRONT As Boolean = True, Optional ByVal MAXIMIZE_WINDOW As Boolean = False, Optional ByVal CLOSE_OTHER_CHILDS As Boolean = False)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PARENT_FORM, "PARENT_FORM")
            Dim CNT_FRM As Integer
            Dim OPEN_FRMS() As Form
            If Not CTL_IS_OPEN(PARENT_FORM) Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("PARENT_FORM", False)))
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CHILD_FORM, "CHILD_FORM")
            Try
                OPEN_FRMS = CTL_OPEN_FORMS()
                CNT_FRM = 0
                ' Closing and then scanning again is needed because any child may refuse to close.
                If CLOSE_OTHER_CHILDS Then
                    Do While OPEN_FRMS.Count > CNT_FRM
                        If OPEN_FRMS(CNT_FRM).MdiParent Is PARENT_FORM AndAlso Not OPEN_FRMS(CNT_FRM) Is CHILD_FORM Then
                            OPEN_FRMS(CNT_FRM).Close()
                        End If
                        CNT_FRM = CNT_FRM + 1
                    Loop

                    OPEN_FRMS = CTL_OPEN_FORMS()
                    CNT_FRM = 0
                    Do While OPEN_FRMS.Count > CNT_FRM
                        ' If another child of this parent survived the close pass, the method
                        ' returns quietly without showing CHILD_FORM.
                        If OPEN_FRMS(CNT_FRM).MdiParent Is PARENT_FORM AndAlso Not OPEN_FRMS(CNT_FRM) Is CHILD_FORM Then Exit Sub
                        CNT_FRM = CNT_FRM + 1
                    Loop
                End If

                ' An already-open child is not shown again. It only passes through the maximize
                ' and bring-to-front steps below. A child owned by another parent, or open on its
                ' own, raises an exception.
                If CTL_IS_OPEN(CHILD_FORM) Then
                    If Not CHILD_FORM.MdiParent Is PARENT_FORM Then
                        Throw New Exception("Child form is already opened with different MDI Parent or as independently.")
                    End If
                Else
                    ' The parent must be set before Show so the form opens as an MDI child.
                    ' Keeping it hidden and setting the window state first lets it appear already
                    ' maximized.
                    CHILD_FORM.MdiParent = PARENT_FORM
                    CHILD_FORM.Visible = False
                    If MAXIMIZE_WINDOW Then
                        CHILD_FORM.WindowState = FormWindowState.Maximized
                    End If
                    CHILD_FORM.Show()
                    CHILD_FORM.Visible = True
                End If

                ' Covers the already-open branch, where the window state has not been touched yet.
                If MAXIMIZE_WINDOW AndAlso CHILD_FORM.WindowState <> FormWindowState.Maximized Then
                    CHILD_FORM.WindowState = FormWindowState.Maximized
                End If

                If BRING_TO_FRONT Then
                    CHILD_FORM.BringToFront()
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

        Public Shared Sub CTL_SHOW_PROGRESS_DIALOG()

        End Sub
#End Region

        ''' <summary>
        ''' CONVERT FORM CONTROLS VALUE TO DATASET
        ''' </summary>
        ''' <param name="FORM_VAR">FORM</param>
        ''' <param name="CUSTOM_BOOLEAN_VALUE">Used for CheckBox and Radio Button Control. Element 0 = true Element 1 = false</param>
        Public Shared Function CTL_TO_DATASET(ByVal FORM_VAR As Control, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As DataSet
            ';CONVERT FORM CONTROLS VALUE TO DATASET;
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_VAR, "FORM_VAR")

            Dim DS_FORM As DataSet
            Dim FORM_CTL() As Control
            Dim CTR_CTL As Long
            Dim CTR_NAME As Integer

            Try
                ' The DataSet holds a single table, FORM_DATA, with exactly one row. Each captured
                ' control becomes one column of that row, in the order CTL_CONTROLS returns them.
                DS_FORM = New DataSet("NETLIB_FORM")

                DS_FORM.Tables.Add("FORM_DATA")
                DS_FORM.Tables(0).Rows.Add()
                FORM_CTL = CTL_CONTROLS(FORM_VAR)
                CTR_CTL = 0
                CTR_NAME = 0

                Do While FORM_CTL.Count > CTR_CTL
                    ' Controls with a blank name are skipped, since the name becomes the column
                    ' name.
                    If Toolkit.StringHelper.VAR_IS_BLANK(FORM_CTL(CTR_CTL).Name, False) Then
                        CTR_CTL = CTR_CTL + 1
                        Continue Do
                    End If
                    ' Only ComboBox, ListBox, DateTimePicker, CheckBox, RadioButton and TextBox
                    ' values are captured. Every other control type is skipped without adding a
                    ' column.
                    If Not (TypeOf FORM_CTL(CTR_CTL) Is ComboBox OrElse TypeOf FORM_CTL(CTR_CTL) Is ListBox OrElse TypeOf FORM_CTL(CTR_CTL) Is DateTimePicker OrElse TypeOf FORM_CTL(CTR_CTL) Is CheckBox OrElse TypeOf FORM_CTL(CTR_CTL) Is RadioButton OrElse TypeOf FORM_CTL(CTR_CTL) Is TextBox) Then
                        CTR_CTL = CTR_CTL + 1
                        Continue Do
                    End If
                    ' CTR_NAME counts only the columns added so far, so it is always the index of
                    ' the column just added. Two captured controls with the same name make
                    ' Columns.Add throw.
                    DS_FORM.Tables(0).Columns.Add(FORM_CTL(CTR_CTL).Name)
                    ' ComboBox and ListBox store SelectedValue, not the displayed text.
                    If TypeOf FORM_CTL(CTR_CTL) Is ComboBox Then
                        DS_FORM.Tables(0).Rows(0)(CTR_NAME) = TryCast(FORM_CTL(CTR_CTL), ComboBox).SelectedValue
                    End If
                    If TypeOf FORM_CTL(CTR_CTL) Is ListBox Then
                        DS_FORM.Tables(0).Rows(0)(CTR_NAME) = TryCast(FORM_CTL(CTR_CTL), ListBox).SelectedValue
                    End If
                    If TypeOf FORM_CTL(CTR_CTL) Is DateTimePicker Then
                        DS_FORM.Tables(0).Rows(0)(CTR_NAME) = TryCast(FORM_CTL(CTR_CTL), DateTimePicker).Value
                    End If
                    If TypeOf FORM_CTL(CTR_CTL) Is CheckBox Then
                        ' When CUSTOM_BOOLEAN_VALUE is given, element 0 is written for checked and
                        ' element 1 for unchecked. For example, {"Y","N"} stores "Y" for a ticked
                        ' box. Without it, the Boolean Checked value is stored.
                        If Not Toolkit._ARRAY.VAR_EMPTY(CUSTOM_BOOLEAN_VALUE) Then
                            If TryCast(FORM_CTL(CTR_CTL), CheckBox).Checked Then
                                DS_FORM.Tables(0).Rows(0)(CTR_NAME) = CUSTOM_BOOLEAN_VALUE(0)
                            Else
                                DS_FORM.Tables(0).Rows(0)(CTR_NAME) = CUSTOM_BOOLEAN_VALUE(1)
                            End If
                        Else
                            DS_FORM.Tables(0).Rows(0)(CTR_NAME) = TryCast(FORM_CTL(CTR_CTL), CheckBox).Checked
                        End If
                    End If
                    If TypeOf FORM_CTL(CTR_CTL) Is RadioButton Then
                        ' Radio buttons follow the same custom true and false mapping as check
                        ' boxes.
                        If Not Toolkit._ARRAY.VAR_EMPTY(CUSTOM_BOOLEAN_VALUE) Then
                            If TryCast(FORM_CTL(CTR_CTL), RadioButton).Checked Then
                                DS_FORM.Tables(0).Rows(0)(CTR_NAME) = CUSTOM_BOOLEAN_VALUE(0)
                            Else
                                DS_FORM.Tables(0).Rows(0)(CTR_NAME) = CUSTOM_BOOLEAN_VALUE(1)
                            End If
                        Else
                            DS_FORM.Tables(0).Rows(0)(CTR_NAME) = TryCast(FORM_CTL(CTR_CTL), RadioButton).Checked
                        End If
                    End If
                    If TypeOf FORM_CTL(CTR_CTL) Is TextBox Then DS_FORM.Tables(0).Rows(0)(CTR_NAME) = TryCast(FORM_CTL(CTR_CTL), TextBox).Text
                    CTR_NAME = CTR_NAME + 1
                    CTR_CTL = CTR_CTL + 1
                Loop
                ' A form with no captured controls yields Nothing instead of an empty DataSet, so
                ' callers must check for Nothing.
                If CTR_NAME <= 0 Then
                    Return Nothing
                Else
                    Return DS_FORM
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' FILL CONTROLS VALUE BASED ON DATAGRIDVIEW COLUMN HEADER NAME
        ''' </summary>
        ''' <param name="FORM_OBJECT">FORM</param>
        ''' <param name="DATA_GRID_VIEW_ROW">DATAGRIDVIEW ROW</param>
        ''' <param name="IGNORE_COLUMN_NAME_PREFIX">Prefix added to the control name when the plain name is not a column</param>
        Public Shared Function CTL_ADD_FROM_QUERY(ByVal FORM_OBJECT As Control, ByVal DATA_GRID_VIEW_ROW As DataGridViewRow, Optional ByVal IGNORE_COLUMN_NAME_PREFIX As String = Nothing) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_OBJECT, "FORM_OBJECT")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CTL_CONTROLS(FORM_OBJECT), "FORM_OBJECT.Controls")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_GRID_VIEW_ROW, "DATA_GRID_VIEW_ROW")

            Dim DVW_DATA As DataGridView
            Dim CNT_FNC As Integer
            Dim MATCHING_CONTROL() As Control
            Dim NAMED_CTL() As Control
            Dim MATCHING_NAME() As String
            Dim MATCHING_CTL() As Control
            Dim FNC_VALUE As String
            Dim FNC_NAME As String
            Dim TMP_IDENTIFIER As String

            Try
                ' Cell values are read through the row's owning grid, which is why the grid is
                ' taken from the row.
                DVW_DATA = DATA_GRID_VIEW_ROW.DataGridView
                CNT_FNC = 0
                FNC_VALUE = ""
                FNC_NAME = ""
                MATCHING_CONTROL = CTL_CONTROLS(FORM_OBJECT)
                NAMED_CTL = {}
                TMP_IDENTIFIER = ""
                MATCHING_NAME = {}
                MATCHING_CTL = {}

                ' The first pass keeps only controls with a non-blank name, so later lookups never
                ' match on a blank name.
                Do While MATCHING_CONTROL.Count > CNT_FNC
                    If Not Toolkit.StringHelper.VAR_IS_BLANK(MATCHING_CONTROL(CNT_FNC).Name, False) Then
                        NAMED_CTL = Toolkit._ARRAY.VAR_PUSH(NAMED_CTL, MATCHING_CONTROL(CNT_FNC))
                    End If
                    CNT_FNC = CNT_FNC + 1
                Loop
                MATCHING_CONTROL = NAMED_CTL
                CNT_FNC = 0
                ' Each control is matched in this order: its own name, then
                ' IGNORE_COLUMN_NAME_PREFIX plus its name, then its name with the extension
                ' removed, then the prefix plus that stripped name. The first hit wins. Example:
                ' control NAME with prefix "T_" and a grid column T_NAME fails the first test and
                ' matches the second.
                Do While MATCHING_CONTROL.Count > CNT_FNC
                    '//GET CONTROL NAME BASED ON FORM CONTROL
                    If DVW_DATA.Columns.Contains(MATCHING_CONTROL(CNT_FNC).Name) Then
                        ' MATCHING_NAME and MATCHING_CTL grow together, so the same index always
                        ' pairs a column name with its control.
                        MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, MATCHING_CONTROL(CNT_FNC).Name)
                        MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                    ElseIf Not Toolkit.StringHelper.VAR_IS_BLANK(IGNORE_COLUMN_NAME_PREFIX, False) AndAlso DVW_DATA.Columns.Contains(IGNORE_COLUMN_NAME_PREFIX & MATCHING_CONTROL(CNT_FNC).Name) Then '//BYPASS CONTROL NAME PREFIX
                        MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, IGNORE_COLUMN_NAME_PREFIX & MATCHING_CONTROL(CNT_FNC).Name)
                        MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                    ElseIf _COMMON.CTL_IS_NAME_HAS_EXTENSION(MATCHING_CONTROL(CNT_FNC).Name) Then
                        TMP_IDENTIFIER = _COMMON.CTL_REMOVE_NAME_EXTENSION(MATCHING_CONTROL(CNT_FNC).Name) '//GET IDENTIFIER SRC. mdi_m_jabatan_dropdown -> m_jabatan
                        If DVW_DATA.Columns.Contains(TMP_IDENTIFIER) Then
                            MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, TMP_IDENTIFIER)
                            MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                        ElseIf Not Toolkit.StringHelper.VAR_IS_BLANK(IGNORE_COLUMN_NAME_PREFIX, False) AndAlso DVW_DATA.Columns.Contains(IGNORE_COLUMN_NAME_PREFIX & TMP_IDENTIFIER) Then '//BYPASS CONTROL NAME PREFIX
                            MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, IGNORE_COLUMN_NAME_PREFIX & TMP_IDENTIFIER)
                            MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                        End If
                    End If
                    CNT_FNC = CNT_FNC + 1
                Loop
                CNT_FNC = 0
                ' Returns False when no control matched any column, leaving every control
                ' unchanged.
                If MATCHING_NAME.Count <= 0 Then Return False '//NOTHING TO DO

                CNT_FNC = 0
                Do While MATCHING_NAME.Length > CNT_FNC
                    ' The cell is addressed by column name and the row's index. DBNull becomes an
                    ' empty string, and any other value goes through CStr.
                    FNC_VALUE = If(IsDBNull(DVW_DATA(MATCHING_NAME(CNT_FNC), DATA_GRID_VIEW_ROW.Index).Value), "", CStr(DVW_DATA(MATCHING_NAME(CNT_FNC), DATA_GRID_VIEW_ROW.Index).Value))
                    FNC_NAME = ""
                    ' This overload passes empty description text and no custom boolean values.
                    CTL_ADD_FROM_QUERY_INSERT_DATA(MATCHING_CTL(CNT_FNC), FNC_VALUE, FNC_NAME, Nothing)
                    CNT_FNC = CNT_FNC + 1
                Loop

                Return True '//FUNCTION SUCCESSFULL
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' FILL CONTROLS VALUE BASED ON DATATABLEREADER COLUMN NAME
        ''' </summary>
        ''' <param name="FORM_OBJECT">CONTROL</param>
        ''' <param name="DATA_TABLE_READER">DATATABLEREADER</param>
        ''' <param name="CUSTOM_BOOLEAN_VALUE">Used for CheckBox and Radio Button Control. Element 0 = true Element 1 = false</param>
        Public Shared Function CTL_ADD_FROM_QUERY(ByVal FORM_OBJECT As Control, ByVal DATA_TABLE_READER As DataTableReader, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_OBJECT, "FORM_OBJECT")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CTL_CONTROLS(FORM_OBJECT), "FORM_OBJECT.Controls")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_TABLE_READER, "DATA_TABLE_READER")

            Dim CNT_FNC As Integer
            Dim TMP_NAME As String
            Dim FNC_VALUE As String
            Dim FNC_NAME As String
            Dim MATCHING_CONTROL() As Control
            Dim MATCHING_NAME() As String
            Dim MATCHING_CTL() As Control

            ' A closed reader is rejected before the Try, so this error is thrown without being
            ' logged here.
            If DATA_TABLE_READER.IsClosed Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("DATA_TABLE_READER", False)))

            Try
                CNT_FNC = 0
                ' Unlike the grid overload, controls come from CTL_CONTROLS_FILLABLE and no prefix
                ' variant is tried.
                MATCHING_CONTROL = CType(CTL_CONTROLS_FILLABLE(FORM_OBJECT), Control())
                TMP_NAME = ""
                MATCHING_NAME = {}
                MATCHING_CTL = {}
                Do While MATCHING_CONTROL.Count > CNT_FNC
                    ' Each control matches by its own name first, then by its name with the
                    ' extension removed.
                    If NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_TABLE_READER, MATCHING_CONTROL(CNT_FNC).Name) Then '//CHECK COLUMN NAME WITH CONTROL NAME
                        MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, MATCHING_CONTROL(CNT_FNC).Name)
                        MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                    ElseIf _COMMON.CTL_IS_NAME_HAS_EXTENSION(MATCHING_CONTROL(CNT_FNC).Name) Then
                        TMP_NAME = _COMMON.CTL_REMOVE_NAME_EXTENSION(MATCHING_CONTROL(CNT_FNC).Name) '//GET IDENTIFIER SRC. mdi_m_jabatan_dropdown -> m_jabatan
                        If NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_TABLE_READER, TMP_NAME) Then
                            MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, TMP_NAME)
                            MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                        End If
                    End If
                    CNT_FNC = CNT_FNC + 1
                Loop
                CNT_FNC = 0
                ' An empty result counts as success: True is returned and no control is changed.
                If Not DATA_TABLE_READER.HasRows Then Return True '//DON'T DO ANYTHING IF ROW IS EMPTY
                ' Only the first row is read, and any later rows are ignored.
                If DATA_TABLE_READER.Read Then '//READ ROW DATA
                    '//FILL VALUE
                    CNT_FNC = 0
                    Do While MATCHING_NAME.Count > CNT_FNC
                        If IsDBNull(DATA_TABLE_READER(MATCHING_NAME(CNT_FNC))) Then
                            FNC_VALUE = ""
                        ElseIf DATA_TABLE_READER(MATCHING_NAME(CNT_FNC)).GetType Is GetType(Byte()) Then
                            FNC_VALUE = Convert.ToBase64String(CType(DATA_TABLE_READER(MATCHING_NAME(CNT_FNC)), Byte()))
                        Else
                            FNC_VALUE = DATA_TABLE_READER(MATCHING_NAME(CNT_FNC)).ToString
                        End If
                        ' Description text comes from a companion column. The code first tries
                        ' "<name>_DESCRIPTION". If the name contains "_ID", it then tries the name
                        ' trimmed by VAR_DRIGHT over the length of "_ID" (three characters), plus
                        ' "_DESCRIPTION". Otherwise it uses "[UNKNOWN]". Example: a CITY column
                        ' with a CITY_DESCRIPTION column takes its text from there.
                        If NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_TABLE_READER, MATCHING_NAME(CNT_FNC) & "_DESCRIPTION") Then
                            FNC_NAME = DATA_TABLE_READER(MATCHING_NAME(CNT_FNC) & "_DESCRIPTION").ToString
                        ElseIf Toolkit.StringHelper.VAR_CONTAINS(MATCHING_NAME(CNT_FNC), "_ID", False) AndAlso NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_TABLE_READER, Toolkit.StringHelper.VAR_DRIGHT(MATCHING_NAME(CNT_FNC), Len("_ID")) & "_DESCRIPTION") Then
                            FNC_NAME = DATA_TABLE_READER(Toolkit.StringHelper.VAR_DRIGHT(MATCHING_NAME(CNT_FNC), Len("_ID")) & "_DESCRIPTION").ToString
                        Else
                            FNC_NAME = "[UNKNOWN]"
                        End If

                        CTL_ADD_FROM_QUERY_INSERT_DATA(MATCHING_CTL(CNT_FNC), FNC_VALUE, FNC_NAME, CUSTOM_BOOLEAN_VALUE)
                        CNT_FNC = CNT_FNC + 1
                    Loop
                End If
                ' The reader is closed after filling, so the caller cannot read further rows from
                ' it.
                DATA_TABLE_READER.Close()
                Return True '//FUNCTION SUCCESSFULL
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' FILL CONTROLS VALUE BASED ON DATASET COLUMN NAME
        ''' </summary>
        ''' <param name="FORM_OBJECT">FORM OBJECT</param>
        ''' <param name="DATA_SET">DATASET</param>
        ''' <param name="CUSTOM_BOOLEAN_VALUE">Used for CheckBox and Radio Button Control. Element 0 = true Element 1 = false</param>
        Public Shared Function CTL_ADD_FROM_QUERY(ByVal FORM_OBJECT As Control, ByVal DATA_SET As DataSet, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_OBJECT, "FORM_OBJECT")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CTL_CONTROLS(FORM_OBJECT), "FORM_OBJECT.Controls")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, "DATA_SET")
            Try
                ' The reader spans the DataSet's tables, and the delegated call reads only the
                ' first row of the first table. Using disposes the reader whether that call
                ' returns or throws.
                Using DATA_READER As DataTableReader = DATA_SET.CreateDataReader
                    Return CTL_ADD_FROM_QUERY(FORM_OBJECT, DATA_READER, CUSTOM_BOOLEAN_VALUE)
                End Using
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' FILL CONTROLS VALUE BASED ON MAPPEDARRAY KEY
        ''' </summary>
        ''' <param name="FORM_OBJECT">FORM OBJECT</param>
        ''' <param name="MAPPED_ARRAY">MAPPEDARRAY</param>
        ''' <param name="IGNORE_PREFIX">Prefix added to the control name when the plain name is not a key</param>
        ''' <param name="CUSTOM_BOOLEAN_VALUE">Used for CheckBox and Radio Button Control. Element 0 = true Element 1 = false</param>
        Public Shared Function CTL_ADD_FROM_QUERY(ByVal FORM_OBJECT As Control, ByVal MAPPED_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY, Optional ByVal IGNORE_PREFIX As String = Nothing, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_OBJECT, "FORM_OBJECT")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CTL_CONTROLS(FORM_OBJECT), "FORM_OBJECT.Controls")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(MAPPED_ARRAY, "MAPPED_ARRAY")
            Dim CNT_FNC As Integer
            Dim TMP_NAME As String
            Dim FNC_VALUE As String
            Dim FNC_NAME As String
            Dim MATCHING_CONTROL() As Control
            Dim MATCHING_NAME() As String
            Dim MATCHING_CTL() As Control

            Try
                CNT_FNC = 0
                FNC_VALUE = ""
                FNC_NAME = ""
                MATCHING_CONTROL = CType(CTL_CONTROLS_FILLABLE(FORM_OBJECT), Control())
                TMP_NAME = ""
                MATCHING_NAME = {}
                MATCHING_CTL = {}

                ' Uses the same four-step matching as the grid overload, checked against map keys
                ' instead of grid columns.
                Do While MATCHING_CONTROL.Count > CNT_FNC
                    '//ARRAY KEY
                    If MAPPED_ARRAY.VAR_CONTAINS_KEY(MATCHING_CONTROL(CNT_FNC).Name) Then
                        MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, MATCHING_CONTROL(CNT_FNC).Name)
                        MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                    ElseIf Not Toolkit.StringHelper.VAR_IS_BLANK(IGNORE_PREFIX, False) AndAlso MAPPED_ARRAY.VAR_CONTAINS_KEY(IGNORE_PREFIX & MATCHING_CONTROL(CNT_FNC).Name) Then
                        MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, IGNORE_PREFIX & MATCHING_CONTROL(CNT_FNC).Name)
                        MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                    ElseIf _COMMON.CTL_IS_NAME_HAS_EXTENSION(MATCHING_CONTROL(CNT_FNC).Name) Then
                        TMP_NAME = _COMMON.CTL_REMOVE_NAME_EXTENSION(MATCHING_CONTROL(CNT_FNC).Name) '//GET IDENTIFIER SRC. mdi_m_jabatan_dropdown -> m_jabatan
                        If MAPPED_ARRAY.VAR_CONTAINS_KEY(TMP_NAME) Then
                            MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, TMP_NAME)
                            MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                        ElseIf Not Toolkit.StringHelper.VAR_IS_BLANK(IGNORE_PREFIX, False) AndAlso MAPPED_ARRAY.VAR_CONTAINS_KEY(IGNORE_PREFIX & TMP_NAME) Then
                            MATCHING_NAME = Toolkit._ARRAY.VAR_PUSH(MATCHING_NAME, IGNORE_PREFIX & TMP_NAME)
                            MATCHING_CTL = Toolkit._ARRAY.VAR_PUSH(MATCHING_CTL, MATCHING_CONTROL(CNT_FNC))
                        End If
                    End If
                    CNT_FNC = CNT_FNC + 1
                Loop
                CNT_FNC = 0
                ' Returns False when no control name, with or without prefix or extension, is a
                ' key in the map.
                If MATCHING_NAME.Count <= 0 Then Return False '//NOTHING TO DO

                CNT_FNC = 0
                Do While MATCHING_NAME.Length > CNT_FNC
                    ' Each matched key's value is converted with CStr. FNC_NAME stays empty, while
                    ' CUSTOM_BOOLEAN_VALUE is passed through for check boxes and radio buttons.
                    FNC_VALUE = CStr(MAPPED_ARRAY.VAR_READ(MATCHING_NAME(CNT_FNC)))
                    FNC_NAME = ""
                    CTL_ADD_FROM_QUERY_INSERT_DATA(MATCHING_CTL(CNT_FNC), FNC_VALUE, FNC_NAME, CUSTOM_BOOLEAN_VALUE)
                    CNT_FNC = CNT_FNC + 1
                Loop
                Return True '//FUNCTION SUCCESSFULL
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class
End Class
