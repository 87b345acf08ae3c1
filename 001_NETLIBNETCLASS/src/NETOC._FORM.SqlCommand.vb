' Copies values between a form's controls and database commands, in both directions.
' CTL_POPULATE_SQL_COMMAND reads a stored procedure's parameter list for SQL Server or MySQL and
' strips the "@" and "PARAM_" prefixes from each name. It finds the form control with that name
' and has CTL_ADD_PARAMETER add a typed input parameter holding the control's value; with
' AUTO_FILL_NULLS, parameters that match no control get a null-flag parameter.
' CTL_ADD_FROM_QUERY_INSERT_DATA works the other way, writing a fetched string into a control
' according to its type, and CTL_CLEAR_INPUTS resets the named controls under a container. An
' optional CUSTOM_BOOLEAN_VALUE array is passed through both directions to map check states to
' strings.
Imports MySql.Data.MySqlClient
Imports System.Data.SqlClient

Partial Public Class NETOC

#Region "FORM"
    Partial Public Class _FORM

        ''' <summary>
        ''' Writes one fetched string into a control, choosing the branch by the control's runtime
        ''' type. It returns True on success and rethrows on failure, so a caller never receives
        ''' False. A control type not listed below is left untouched but still returns True.
        ''' </summary>
        Private Overloads Shared Function CTL_ADD_FROM_QUERY_INSERT_DATA(ByVal CONTROL_OBJECT As Control, ByVal FETCHED_VALUE As String, ByVal FETCHED_DICTIONARY_VALUE As String, ByVal CUSTOM_BOOLEAN_VALUE() As String) As Boolean
            ' The control is disabled while it is written and its original Enabled state is put
            ' back on every exit: at the ComboBox early return, at the end, and in the Catch.
            Dim _LOCAL_CTL_STATUS As Boolean = CONTROL_OBJECT.Enabled
            CONTROL_OBJECT.Enabled = False

            Try

                ' A numeric value equal to any of these three sentinels, or the literal
                ' "#RAISE_FLAG:NULL;" flag, is treated as an empty value, so every branch below
                ' sees "" for it.
                If (Toolkit.NumberHelper.VAR_IS_NUMERIC(FETCHED_VALUE) AndAlso (NVALL(FETCHED_VALUE, "") = -9223372036854700000L OrElse NVALI(FETCHED_VALUE, "") = -2147483647 OrElse NVAL(FETCHED_VALUE, "") = -9.99999999999999E+15)) OrElse FETCHED_VALUE = "#RAISE_FLAG:NULL;" Then
                    FETCHED_VALUE = ""
                End If

                If TypeOf CONTROL_OBJECT Is CheckBox Then
                    Dim LOCAL_CONTROL_OBJECT As CheckBox
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, CheckBox)

                    ' The custom mapping is used only when the array has exactly two entries;
                    ' otherwise VAR_TO_BOOLEAN decides. With {"Y","N"}, "Y" checks the box and "N"
                    ' or any other string clears it, because only element 0 is compared here.
                    If CUSTOM_BOOLEAN_VALUE Is Nothing OrElse CUSTOM_BOOLEAN_VALUE.Count <> 2 Then
                        LOCAL_CONTROL_OBJECT.Checked = Toolkit.NumberHelper.VAR_TO_BOOLEAN(FETCHED_VALUE)
                    ElseIf CUSTOM_BOOLEAN_VALUE(0) = FETCHED_VALUE Then
                        LOCAL_CONTROL_OBJECT.Checked = True
                    Else
                        LOCAL_CONTROL_OBJECT.Checked = False
                    End If

                ElseIf TypeOf CONTROL_OBJECT Is RadioButton Then
                    Dim LOCAL_CONTROL_OBJECT As RadioButton
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, RadioButton)

                    ' Same mapping rule as the CheckBox branch: exactly two entries are required,
                    ' and only element 0 turns the button on.
                    If CUSTOM_BOOLEAN_VALUE Is Nothing OrElse CUSTOM_BOOLEAN_VALUE.Count <> 2 Then
                        LOCAL_CONTROL_OBJECT.Checked = Toolkit.NumberHelper.VAR_TO_BOOLEAN(FETCHED_VALUE)
                    ElseIf CUSTOM_BOOLEAN_VALUE(0) = FETCHED_VALUE Then
                        LOCAL_CONTROL_OBJECT.Checked = True
                    Else
                        LOCAL_CONTROL_OBJECT.Checked = False
                    End If

                ElseIf TypeOf CONTROL_OBJECT Is ComboBox Then
                    Dim LOCAL_CONTROL_OBJECT As ComboBox
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, ComboBox)

                    ' An empty value on a filled list selects the first item, index 0, rather than
                    ' leaving nothing selected.
                    If Len(FETCHED_VALUE) = 0 AndAlso LOCAL_CONTROL_OBJECT.Items.Count > 0 Then
                        NETOC.ComboBoxHelper.CTL_SET_VALUE(LOCAL_CONTROL_OBJECT, 0, Nothing, Nothing) 'CTL_SET_VALUE(): (<--INDEX-->, <--VALUE-->)
                    ElseIf Not Toolkit.StringHelper.VAR_IS_BLANK(FETCHED_VALUE.ToString, True) Then
                        NETOC.ComboBoxHelper.CTL_SET_VALUE(LOCAL_CONTROL_OBJECT, -1, FETCHED_VALUE.ToString, FETCHED_DICTIONARY_VALUE.ToString) 'CTL_SET_VALUE(): (<--INDEX-->, <--VALUE-->)
                    Else
                        ' Reached when the list is empty, or when the value is non-empty but
                        ' VAR_IS_BLANK treats it as blank; the text and the selection are both
                        ' cleared.
                        LOCAL_CONTROL_OBJECT.Text = ""
                        LOCAL_CONTROL_OBJECT.SelectedIndex = -1
                    End If

                    ' This branch returns early, so it restores Enabled itself before
                    ' CTL_SELECTED_INDEX_CHANGED runs, letting that call see the control's
                    ' original state.
                    CONTROL_OBJECT.Enabled = _LOCAL_CTL_STATUS
                    NETOC.ComboBoxHelper.CTL_SELECTED_INDEX_CHANGED(LOCAL_CONTROL_OBJECT, False)
                    Return True

                ElseIf TypeOf CONTROL_OBJECT Is ListBox Then
                    Dim LOCAL_CONTROL_OBJECT As ListBox
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, ListBox)

                    If Len(FETCHED_VALUE) = 0 AndAlso LOCAL_CONTROL_OBJECT.Items.Count > 0 Then
                        ' Mirrors the ComboBox rule: an empty value on a filled list selects index
                        ' 0.
                        NETOC.ListBoxHelper.CTL_SET_VALUE(LOCAL_CONTROL_OBJECT, 0, "", "") 'CTL_SET_VALUE(): (<--INDEX-->, <--VALUE-->)
                    ElseIf Not Toolkit.StringHelper.VAR_IS_BLANK(FETCHED_VALUE.ToString, True) Then
                        NETOC.ListBoxHelper.CTL_SET_VALUE(LOCAL_CONTROL_OBJECT, -1, FETCHED_VALUE.ToString, FETCHED_DICTIONARY_VALUE.ToString) 'CTL_SET_VALUE(): (<--INDEX-->, <--VALUE-->)
                    Else
                        LOCAL_CONTROL_OBJECT.SelectedIndex = -1
                    End If

                ElseIf TypeOf CONTROL_OBJECT Is DateTimePicker Then
                    Dim LOCAL_CONTROL_OBJECT As DateTimePicker
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, DateTimePicker)

                    ' An empty value, including a sentinel cleared above, shows the current date
                    ' and time instead of leaving the picker unset.
                    If Len(FETCHED_VALUE) = 0 Then
                        NETOC.DateColumnConverter.CTL_SET_VALUE(LOCAL_CONTROL_OBJECT, Now)
                    Else
                        NETOC.DateColumnConverter.CTL_SET_VALUE(LOCAL_CONTROL_OBJECT, FETCHED_VALUE.ToString)
                    End If

                ElseIf TypeOf CONTROL_OBJECT Is PictureBox Then
                    Dim LOCAL_CONTROL_OBJECT As PictureBox
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, PictureBox)

                    If Len(FETCHED_VALUE) = 0 Then
                        ' An empty value removes the picture; any other string goes to
                        ' VAR_TO_BITMAP for conversion.
                        LOCAL_CONTROL_OBJECT.Image = Nothing
                    Else
                        LOCAL_CONTROL_OBJECT.Image = Toolkit._IMAGE.VAR_TO_BITMAP(FETCHED_VALUE, False)
                    End If

                ElseIf TypeOf CONTROL_OBJECT Is TextBox Then
                    Dim LOCAL_CONTROL_OBJECT As TextBox
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, TextBox)

                    ' Text controls take the value verbatim, including "" for sentinel values.
                    LOCAL_CONTROL_OBJECT.Text = FETCHED_VALUE

                ElseIf TypeOf CONTROL_OBJECT Is Label Then
                    Dim LOCAL_CONTROL_OBJECT As Label
                    LOCAL_CONTROL_OBJECT = TryCast(CONTROL_OBJECT, Label)

                    LOCAL_CONTROL_OBJECT.Text = FETCHED_VALUE

                End If

                CONTROL_OBJECT.Enabled = _LOCAL_CTL_STATUS

                Return True

            Catch ex As Exception
                ' Logs the control's type, name and both values before restoring Enabled, so the
                ' failing control can be identified from the log.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Toolkit.Logger.VAR_ERROR("ENCOUNTERED ISSUES ON", Toolkit.VariableChecks.VAR_TYPE(CONTROL_OBJECT))
                Toolkit.Logger.VAR_ERROR("CONTROL_OBJECT", CONTROL_OBJECT.Name)
                Toolkit.Logger.VAR_ERROR("FETCHED_VALUE", FETCHED_VALUE)
                Toolkit.Logger.VAR_ERROR("FETCHED_DICTIONARY_VALUE", FETCHED_DICTIONARY_VALUE)
                CONTROL_OBJECT.Enabled = _LOCAL_CTL_STATUS
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Wraps the single exemption in a one-element array. A Nothing exemption becomes
        ''' {Nothing}, which matches no control, so everything is cleared.
        ''' </summary>
        Public Shared Sub CTL_CLEAR_INPUTS(ByVal CONTROL_OBJECT As Control, ByVal EXCEMPTED_ITEM As Control, Optional ByVal CLEAR_LIST_ITEMS As Boolean = False)
            CTL_CLEAR_INPUTS(CONTROL_OBJECT, {EXCEMPTED_ITEM}, CLEAR_LIST_ITEMS)
        End Sub

        ''' <summary>
        ''' Resets every named control returned by CTL_CONTROLS for CONTROL_OBJECT, except the
        ''' exempted ones, in two passes: first filter, then reset by type.
        ''' </summary>
        Public Shared Sub CTL_CLEAR_INPUTS(ByVal CONTROL_OBJECT As Control, Optional ByVal EXCEMPTED_ITEM() As Control = Nothing, Optional ByVal CLEAR_LIST_ITEMS As Boolean = False)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL_OBJECT, "CONTROL_OBJECT")

            Try

                Dim _LOCAL_CTL() As Control
                _LOCAL_CTL = NETOC._FORM.CTL_CONTROLS(CONTROL_OBJECT)

                Dim _LOOP_CTL() As Control
                _LOOP_CTL = New Control() {}

                Dim _CTR As Integer
                _CTR = 0

                ' No child controls means nothing to reset.
                If Toolkit._ARRAY.VAR_EMPTY(Of Control)(_LOCAL_CTL) Then Exit Sub

                Do While _LOCAL_CTL.Count > _CTR
                    ' Only controls with a non-blank name that are not in the exemption list are
                    ' kept, so unnamed controls are never cleared.
                    If Not Toolkit.StringHelper.VAR_IS_BLANK(_LOCAL_CTL(_CTR).Name, False) AndAlso (Toolkit._ARRAY.VAR_EMPTY(Of Control)(EXCEMPTED_ITEM) OrElse Not EXCEMPTED_ITEM.Contains(_LOCAL_CTL(_CTR))) Then
                        _LOOP_CTL = Toolkit._ARRAY.VAR_PUSH(Of Control)(_LOOP_CTL, _LOCAL_CTL(_CTR))
                    End If

                    _CTR = _CTR + 1
                Loop
                ' From here on _LOCAL_CTL holds only the filtered controls.
                _LOCAL_CTL = _LOOP_CTL

                _CTR = 0

                If Toolkit._ARRAY.VAR_EMPTY(Of Control)(_LOCAL_CTL) Then Exit Sub

                For _CTR = 0 To _LOCAL_CTL.Count - 1
                    ' With CLEAR_LIST_ITEMS, lists and grids lose their items entirely instead of
                    ' only having their selection reset; every other control type still goes
                    ' through the Else branch.
                    If CLEAR_LIST_ITEMS AndAlso (TypeOf _LOCAL_CTL(_CTR) Is ComboBox OrElse TypeOf _LOCAL_CTL(_CTR) Is ListBox OrElse TypeOf _LOCAL_CTL(_CTR) Is DataGridView) Then
                        If TypeOf _LOCAL_CTL(_CTR) Is ComboBox Then
                            NETOC.ComboBoxHelper.CTL_CLEAR(TryCast(_LOCAL_CTL(_CTR), ComboBox))

                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is ListBox Then
                            CType(_LOCAL_CTL(_CTR), ListBox).Items.Clear()

                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is DataGridView Then
                            ' A grid whose Tag is a _VHEADER is cleared through that object; any
                            ' other grid has its rows removed directly.
                            If TypeOf _LOCAL_CTL(_CTR).Tag Is NETOC.DataGridViewHelpers._VHEADER Then
                                CType(_LOCAL_CTL(_CTR).Tag, NETOC.DataGridViewHelpers._VHEADER).CTL_CLEAR()
                            Else
                                CType(_LOCAL_CTL(_CTR), DataGridView).Rows.Clear()
                            End If

                        End If
                    Else
                        If TypeOf _LOCAL_CTL(_CTR) Is TextBox Then
                            CType(_LOCAL_CTL(_CTR), TextBox).Text = ""

                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is CheckBox Then
                            CType(_LOCAL_CTL(_CTR), CheckBox).Checked = False
                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is PictureBox Then
                            ' Picture resources are released through ImageHelper rather than by
                            ' setting Image to Nothing here.
                            NETOC.ImageHelper.VAR_DISPOSE_RESOURCES(_LOCAL_CTL(_CTR))
                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is ComboBox Then
                            ' Without CLEAR_LIST_ITEMS the items stay; the selection moves to the
                            ' first item, or to none when the list is empty.
                            If CType(_LOCAL_CTL(_CTR), ComboBox).Items.Count > 0 Then
                                CType(_LOCAL_CTL(_CTR), ComboBox).SelectedIndex = 0
                            Else
                                CType(_LOCAL_CTL(_CTR), ComboBox).SelectedIndex = -1
                            End If
                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is ListBox Then
                            CType(_LOCAL_CTL(_CTR), ListBox).SelectedIndex = -1
                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is DateTimePicker Then
                            ' Date pickers have no empty state, so they are reset to the current
                            ' date and time.
                            CType(_LOCAL_CTL(_CTR), DateTimePicker).Value = Now

                        ElseIf TypeOf _LOCAL_CTL(_CTR) Is DataGridView Then
                            ' Without CLEAR_LIST_ITEMS, only a grid tagged with a _VHEADER is
                            ' cleared; other grids keep their rows.
                            If TypeOf _LOCAL_CTL(_CTR).Tag Is NETOC.DataGridViewHelpers._VHEADER Then
                                CType(_LOCAL_CTL(_CTR).Tag, NETOC.DataGridViewHelpers._VHEADER).CTL_CLEAR()
                            End If
                            ' Focus is reset only on an enabled, visible grid that has at least
                            ' one column and one row, because an empty or hidden grid has no cell
                            ' to target.
                            If _LOCAL_CTL(_CTR).Enabled AndAlso _LOCAL_CTL(_CTR).Visible AndAlso CType(_LOCAL_CTL(_CTR), DataGridView).ColumnCount > 0 AndAlso CType(_LOCAL_CTL(_CTR), DataGridView).RowCount > 0 Then
                                NETOC.DataGridViewHelpers.CTL_SET_FOCUS(TryCast(_LOCAL_CTL(_CTR), DataGridView), -1, -1, True)
                            End If

                        End If
                    End If
                Next

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Delegates to the Object-typed worker and casts the result back; the returned command is
        ''' the same object that was passed in.
        ''' </summary>
        Public Shared Function CTL_POPULATE_SQL_COMMAND(ByVal FORM_OBJECT As Form, ByVal SQL_COMMAND As SqlCommand, ByVal PROCEDURE_NAME As String, Optional ByVal AUTO_FILL_NULLS As Boolean = False, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As SqlCommand
            Return TryCast(NETOC._FORM.CTL_POPULATE_SQL_COMMAND_EXECUTE(FORM_OBJECT, SQL_COMMAND, PROCEDURE_NAME, AUTO_FILL_NULLS, CUSTOM_BOOLEAN_VALUE), SqlCommand)
        End Function
        ''' <summary>
        ''' MySQL counterpart of the overload above; both feed the same worker, which branches on
        ''' the command's runtime type.
        ''' </summary>
        Public Shared Function CTL_POPULATE_SQL_COMMAND(ByVal FORM_OBJECT As Form, ByVal SQL_COMMAND As MySqlCommand, ByVal PROCEDURE_NAME As String, Optional ByVal AUTO_FILL_NULLS As Boolean = False, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As MySqlCommand
            Return TryCast(NETOC._FORM.CTL_POPULATE_SQL_COMMAND_EXECUTE(FORM_OBJECT, SQL_COMMAND, PROCEDURE_NAME, AUTO_FILL_NULLS, CUSTOM_BOOLEAN_VALUE), MySqlCommand)
        End Function
        ''' <summary>
        ''' Shared worker for both providers. It validates the form, its control list, the command
        ''' and the procedure name before anything is read.
        ''' </summary>
        Private Shared Function CTL_POPULATE_SQL_COMMAND_EXECUTE(ByVal FORM_OBJECT As Form, ByVal SQL_COMMAND As Object, ByVal PROCEDURE_NAME As String, Optional ByVal AUTO_FILL_NULLS As Boolean = False, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As Object
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_OBJECT, "FORM_OBJECT")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(NETOC._FORM.CTL_CONTROLS(FORM_OBJECT), "FORM_OBJECT.Controls")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(SQL_COMMAND, "SQL_COMMAND")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PROCEDURE_NAME, "PROCEDURE_NAME")

            Try
                Dim _PARAM_CTR As Integer
                _PARAM_CTR = 0

                Dim _LOCAL_CTL() As Control
                _LOCAL_CTL = NETOC._FORM.CTL_CONTROLS(FORM_OBJECT)

                Dim _LOCAL_CONTROL_NAME As String
                _LOCAL_CONTROL_NAME = ""

                Dim _LOCAL_PARAMETER_LENGTH As Integer
                _LOCAL_PARAMETER_LENGTH = 0

                Dim _LOCAL_PARAMETER_PRECISION As Integer
                _LOCAL_PARAMETER_PRECISION = 0

                Dim _LOCAL_PARAMETER_SCALE As Integer
                _LOCAL_PARAMETER_SCALE = 0

                Dim _PARAM_DT As DataSet
                _PARAM_DT = Nothing

                ' Parameter metadata comes from the helper for the command's provider. Any other
                ' command type leaves _PARAM_DT as Nothing, and the command is returned with no
                ' parameters added.
                If TypeOf SQL_COMMAND Is SqlCommand Then
                    _PARAM_DT = NETRC.SqlHelpers.StoredProcedures.REF_PARAMETERS(PROCEDURE_NAME, Nothing, Nothing)

                ElseIf TypeOf SQL_COMMAND Is MySqlCommand Then
                    _PARAM_DT = NETRC.MySql2.MySqlStoredProcedures.REF_PARAMETERS(PROCEDURE_NAME, Nothing, Nothing)

                End If

                If Toolkit.VariableChecks.VAR_ISSET(_PARAM_DT) Then

                    Using _DT_READER As DataTableReader = _PARAM_DT.CreateDataReader
                        Do While _DT_READER.Read
                            ' Holds the parameter name with its prefixes removed, used for
                            ' matching; the raw name from the reader is still what gets added to
                            ' the command.
                            _LOCAL_CONTROL_NAME = _DT_READER("PARAMETER")

                            ' The prefixes are stripped in order, "@" first and then "PARAM_". For
                            ' example, "@PARAM_QTY" becomes "PARAM_QTY" and then "QTY", so
                            ' "PARAM_" is also removed when there is no "@".
                            If Toolkit.StringHelper.VAR_CONTAINS_LEFT(_LOCAL_CONTROL_NAME, "@", False) Then _LOCAL_CONTROL_NAME = Toolkit.StringHelper.VAR_DLEFT(_LOCAL_CONTROL_NAME, Len("@"))
                            If Toolkit.StringHelper.VAR_CONTAINS_LEFT(_LOCAL_CONTROL_NAME, "PARAM_", False) Then _LOCAL_CONTROL_NAME = Toolkit.StringHelper.VAR_DLEFT(_LOCAL_CONTROL_NAME, Len("PARAM_"))

                            ' A name that is blank after stripping, such as "@PARAM_", is skipped
                            ' entirely, even when AUTO_FILL_NULLS is set.
                            If Not Toolkit.StringHelper.VAR_IS_BLANK(_LOCAL_CONTROL_NAME, False) Then
                                _PARAM_CTR = 0
                                Do While _LOCAL_CTL.Count > _PARAM_CTR
                                    ' A control matches by exact name, or by its name with its
                                    ' extension removed. The search is linear, and Exit Do stops
                                    ' at the first match, so only the first matching control in
                                    ' CTL_CONTROLS order supplies the value.
                                    If (_LOCAL_CTL(_PARAM_CTR).Name = _LOCAL_CONTROL_NAME) OrElse (NETOC._COMMON.CTL_IS_NAME_HAS_EXTENSION(_LOCAL_CTL(_PARAM_CTR).Name) AndAlso NETOC._COMMON.CTL_REMOVE_NAME_EXTENSION(_LOCAL_CTL(_PARAM_CTR).Name) = _LOCAL_CONTROL_NAME) Then
                                        If TypeOf SQL_COMMAND Is SqlCommand Then
                                            CTL_ADD_PARAMETER(_LOCAL_CTL(_PARAM_CTR), TryCast(SQL_COMMAND, SqlCommand), _DT_READER("PARAMETER"), _DT_READER("DBTYPE"), _DT_READER("LENGTH"), _DT_READER("PRECISION"), _DT_READER("SCALE"), CUSTOM_BOOLEAN_VALUE) 'CTL_ADD_PARAMETER(): (<--CONTROL_OBJECT-->, <--SQL_COMMAND-->, <--PARAMETER_NAME-->, <--PARAMETER_DBTYPE-->, <--PARAMETER_LENGTH-->, <--PARAMETER_PRECISION-->, <--PARAMETER_SCALE-->)
                                        ElseIf TypeOf SQL_COMMAND Is MySqlCommand Then
                                            CTL_ADD_PARAMETER(_LOCAL_CTL(_PARAM_CTR), TryCast(SQL_COMMAND, MySqlCommand), _DT_READER("PARAMETER"), _DT_READER("DBTYPE"), _DT_READER("LENGTH"), _DT_READER("PRECISION"), _DT_READER("SCALE"), CUSTOM_BOOLEAN_VALUE) 'CTL_ADD_PARAMETER(): (<--CONTROL_OBJECT-->, <--SQL_COMMAND-->, <--PARAMETER_NAME-->, <--PARAMETER_DBTYPE-->, <--PARAMETER_LENGTH-->, <--PARAMETER_PRECISION-->, <--PARAMETER_SCALE-->)
                                        End If
                                        Exit Do
                                    Else
                                        _PARAM_CTR = _PARAM_CTR + 1
                                    End If
                                Loop

                                ' _PARAM_CTR reaches the control count only when the search found
                                ' no match, so this block runs only for parameters with no
                                ' control.
                                If (AUTO_FILL_NULLS AndAlso _LOCAL_CTL.Count <= _PARAM_CTR) Then
                                    ' A missing or non-positive length, precision or scale becomes
                                    ' -1; for example, LENGTH 0 gives -1 and LENGTH 50 stays 50.
                                    _LOCAL_PARAMETER_LENGTH = If(Not Toolkit.VariableChecks.VAR_ISSET(_DT_READER("LENGTH")) OrElse NVALI(_DT_READER("LENGTH"), "") <= 0, -1, NVALI(_DT_READER("LENGTH"), ""))
                                    _LOCAL_PARAMETER_PRECISION = If(Not Toolkit.VariableChecks.VAR_ISSET(_DT_READER("PRECISION")) OrElse NVALI(_DT_READER("PRECISION"), "") <= 0, -1, NVALI(_DT_READER("PRECISION"), ""))
                                    _LOCAL_PARAMETER_SCALE = If(Not Toolkit.VariableChecks.VAR_ISSET(_DT_READER("SCALE")) OrElse NVALI(_DT_READER("SCALE"), "") <= 0, -1, NVALI(_DT_READER("SCALE"), ""))

                                    If TypeOf SQL_COMMAND Is SqlCommand Then
                                        ' Adds an input parameter flagged as null with the same
                                        ' type and sizes, so the command still carries the
                                        ' unmatched parameter.
                                        NETRC.SqlHelpers._PARAM.REF_ADD_NULL_FLAG(TryCast(SQL_COMMAND, SqlCommand).Parameters, _DT_READER("PARAMETER"), NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR(_DT_READER("DBTYPE")), ParameterDirection.Input, _LOCAL_PARAMETER_LENGTH, _LOCAL_PARAMETER_PRECISION, _LOCAL_PARAMETER_SCALE, True)
                                    ElseIf TypeOf SQL_COMMAND Is MySqlCommand Then
                                        NETRC.MySql2._PARAM.REF_ADD_NULL_FLAG(TryCast(SQL_COMMAND, MySqlCommand).Parameters, _DT_READER("PARAMETER"), NETRC.MySql2._PARAM.REF_DB_TYPE_FROM_STR(_DT_READER("DBTYPE")), ParameterDirection.Input, _LOCAL_PARAMETER_LENGTH, _LOCAL_PARAMETER_PRECISION, _LOCAL_PARAMETER_SCALE, True)
                                    End If

                                End If

                            End If
                        Loop
                    End Using

                End If


                ' The same command object is returned, now holding the added parameters.
                Return SQL_COMMAND

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' Adds one SQL Server input parameter whose value comes from CTL_FETCH_VALUE for the
        ''' matched control. The type is parsed from the metadata string, and the name keeps any "@"
        ''' prefix.
        ''' </summary>
        Private Shared Function CTL_ADD_PARAMETER(ByVal CONTROL_OBJECT As Control, ByVal SQL_COMMAND As SqlCommand, ByVal PARAMETER_NAME As String, ByVal PARAMETER_DBTYPE As String, ByVal PARAMETER_LENGTH As String, ByVal PARAMETER_PRECISION As String, ByVal PARAMETER_SCALE As String, ByVal CUSTOM_BOOLEAN_VALUE As String()) As Boolean
            Try

                Dim _PARAM_VALUE As Object
                _PARAM_VALUE = CTL_FETCH_VALUE(CONTROL_OBJECT, CUSTOM_BOOLEAN_VALUE)

                ' Size strings that are missing or not above zero are replaced by -1 before being
                ' converted to integers; for example, "" becomes -1 and "18" becomes 18.
                If Not Toolkit.VariableChecks.VAR_ISSET(PARAMETER_LENGTH) OrElse NVALI(PARAMETER_LENGTH, "") <= 0 Then PARAMETER_LENGTH = -1
                If Not Toolkit.VariableChecks.VAR_ISSET(PARAMETER_PRECISION) OrElse NVALI(PARAMETER_PRECISION, "") <= 0 Then PARAMETER_PRECISION = -1
                If Not Toolkit.VariableChecks.VAR_ISSET(PARAMETER_SCALE) OrElse NVALI(PARAMETER_SCALE, "") <= 0 Then PARAMETER_SCALE = -1

                NETRC.SqlHelpers._PARAM.REF_ADD(SQL_COMMAND.Parameters, PARAMETER_NAME, NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR(PARAMETER_DBTYPE), _PARAM_VALUE, ParameterDirection.Input, NVALI(PARAMETER_LENGTH, ""), NVALI(PARAMETER_PRECISION, ""), NVALI(PARAMETER_SCALE, ""), True)
                Return True

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

        ''' <summary>
        ''' MySQL mirror of the SQL Server overload above, going through the MySql2 helpers. Changes
        ''' to one should be made to the other.
        ''' </summary>
        Private Shared Function CTL_ADD_PARAMETER(ByVal CONTROL_OBJECT As Control, ByVal SQL_COMMAND As MySqlCommand, ByVal PARAMETER_NAME As String, ByVal PARAMETER_DBTYPE As String, ByVal PARAMETER_LENGTH As String, ByVal PARAMETER_PRECISION As String, ByVal PARAMETER_SCALE As String, ByVal CUSTOM_BOOLEAN_VALUE As String()) As Boolean
            Try

                Dim _PARAM_VALUE As Object
                _PARAM_VALUE = CTL_FETCH_VALUE(CONTROL_OBJECT, CUSTOM_BOOLEAN_VALUE)

                ' Same normalization as the SQL Server overload: a missing or non-positive length,
                ' precision or scale becomes -1.
                If Not Toolkit.VariableChecks.VAR_ISSET(PARAMETER_LENGTH) OrElse NVALI(PARAMETER_LENGTH, "") <= 0 Then PARAMETER_LENGTH = -1
                If Not Toolkit.VariableChecks.VAR_ISSET(PARAMETER_PRECISION) OrElse NVALI(PARAMETER_PRECISION, "") <= 0 Then PARAMETER_PRECISION = -1
                If Not Toolkit.VariableChecks.VAR_ISSET(PARAMETER_SCALE) OrElse NVALI(PARAMETER_SCALE, "") <= 0 Then PARAMETER_SCALE = -1

                NETRC.MySql2._PARAM.REF_ADD(SQL_COMMAND.Parameters, PARAMETER_NAME, NETRC.MySql2._PARAM.REF_DB_TYPE_FROM_STR(PARAMETER_DBTYPE), _PARAM_VALUE, ParameterDirection.Input, NVALI(PARAMETER_LENGTH, ""), NVALI(PARAMETER_PRECISION, ""), NVALI(PARAMETER_SCALE, ""), True)
                Return True

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function

    End Class
#End Region

End Class
