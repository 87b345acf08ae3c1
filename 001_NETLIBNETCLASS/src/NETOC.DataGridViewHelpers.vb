' Fills a Windows Forms DataGridView from a DataTableReader or a DataSet, and releases images held
' by image columns. The public CTL_ADD_FROM_QUERY pairs grid columns with reader fields through
' three parallel arrays: one of grid columns, one of field names and one of description fields.
' The caller supplies these arrays, or they are built from the grid's column names. For each
' record, CTL_ADD_FROM_QUERY_INSERT_DATA is then called once per mapped column, and
' CTL_ADD_FROM_QUERY_POST_LOOP_HANDLERS is called once for the whole record. The grid stays
' disabled while it loads, and its enabled state, focus and current row are restored afterwards.
' The DataSet overload only opens a reader over the set and passes everything on.
Imports System.Windows.Forms

Partial Public Class NETOC
    Partial Public Class DataGridViewHelpers
        ''' <summary>
        ''' Works in one of two modes. With UPDATE_SELECTED_ROW_INDEX below zero, one new row is
        ''' added per record. With it at zero or above, the first record overwrites that existing
        ''' row. Returns True, or rethrows any failure after logging it and re-enabling the grid.
        ''' </summary>
        Public Shared Function CTL_ADD_FROM_QUERY(ByVal DGV_CONTROL As DataGridView, _
                                                  ByVal DATA_TABLE_READER As DataTableReader, _
                                                  Optional ByVal DGV_COLUMN() As DataGridViewColumn = Nothing, _
                                                  Optional ByVal QUERY_FIELD() As String = Nothing, _
                                                  Optional ByVal QUERY_DICTIONARY_VALUE() As String = Nothing, _
                                                  Optional ByVal IGNORE_COLUMN_NAME_PREFIX As String = "", _
                                                  Optional ByVal KEEP_CURRENT_RECORD As Boolean = True, _
                                                  Optional ByVal APPLY_CFORMAT As Boolean = False, _
                                                  Optional ByVal QUERY_COUNT_INITIAL_VALUE As Long = 1, _
                                                  Optional ByVal CALLBACK_METHOD As Action(Of Integer) = Nothing, _
                                                  Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing, _
                                                  Optional ByVal KEEP_CURSOR As Boolean = False, _
                                                  Optional ByVal UPDATE_SELECTED_ROW_INDEX As Integer = -1) As Boolean
            Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")
            Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_TABLE_READER, "DATA_TABLE_READER")
            ' When explicit columns are given, all three arrays must be non-empty and the same
            ' length, because they are indexed by the same position in both fill loops.
            If DGV_COLUMN IsNot Nothing Then
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(DGV_COLUMN, "DGV_COLUMN")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(QUERY_FIELD, "QUERY_FIELD")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(QUERY_DICTIONARY_VALUE, "QUERY_DICTIONARY_VALUE")
                If DGV_COLUMN.Count <> QUERY_FIELD.Count Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH("COLUMN_INDEX / QUERY_FIELD", False)))
                ElseIf DGV_COLUMN.Count <> QUERY_DICTIONARY_VALUE.Count Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH("COLUMN_INDEX / QUERY_DICTIONARY_VALUE", False)))
                End If
            End If
            ' Field names without columns cannot be paired, so they are rejected. Columns without
            ' field names have already been rejected by the empty check above.
            If DGV_COLUMN Is Nothing AndAlso QUERY_FIELD IsNot Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_COLUMN", False)))
            ElseIf DATA_TABLE_READER.IsClosed Then
                Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("DATA_TABLE_READER", False)))
            ElseIf UPDATE_SELECTED_ROW_INDEX >= 0 AndAlso DGV_CONTROL.RowCount <= 0 Then
                Throw Toolkit._ERROR.VAR_RAISERROR(New Exception("No rows in datagridview. Cannot add item to selected Row[" & UPDATE_SELECTED_ROW_INDEX & "]"))
            ElseIf DGV_CONTROL.RowCount <= UPDATE_SELECTED_ROW_INDEX Then
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(UPDATE_SELECTED_ROW_INDEX, "UPDATE_SELECTED_ROW_INDEX", 0, DGV_CONTROL.RowCount - 1)
            End If
            Dim CTL_FOCUS_INDEX As Integer = -1
            ' Focus and the enabled state are saved before the grid is disabled, so they can be
            ' put back once loading finishes or fails.
            Dim CTL_FOCUS As Boolean = DGV_CONTROL.Focused
            Dim CTL_ENABLED As Boolean = DGV_CONTROL.Enabled


            DGV_CONTROL.Enabled = False
            ' The current row index is taken before any clearing, so KEEP_CURSOR can return to the
            ' same position in the reloaded rows.
            If Toolkit.VariableChecks.VAR_ISSET(DGV_CONTROL.CurrentRow) = True Then CTL_FOCUS_INDEX = DGV_CONTROL.CurrentRow.Index

            '//Initialize Variables
            Try
                ' Only the data rows are cleared. A grid that allows user-added rows keeps its
                ' new-row placeholder, which the ROW_COUNT lookup below accounts for.
                If KEEP_CURRENT_RECORD = False Then DGV_CONTROL.Rows.Clear()
                Dim CTL_DOES_NOT_EXISTS As Boolean = False
                Dim CTL_DEFAULT_INDEX As Integer = 0
                Dim QUERY_COLUMN_NAME As String = ""
                Dim TARGET_ROW_INDEX As Integer = 0
                Dim QUERY_VALUE As String = ""
                Dim QUERY_DICTIONARY_VAL As String = ""
                ' The Long start value is narrowed to Integer here, so a start value outside the
                ' Integer range raises an OverflowException before any row is added.
                Dim QUERY_COUNT As Integer = QUERY_COUNT_INITIAL_VALUE
                ' This stays zero unless rows are being appended to a grid that has a ROW_COUNT
                ' column, in which case it holds that column's last value.
                Dim QUERY_COUNT_INITIAL_ROW_INCREMENTAL_VALUE As Integer = 0

                ' The mapping is built automatically only when the caller gave neither columns nor
                ' field names. Empty arrays are created first, so each push can extend them
                ' together and keep them in step.
                If DGV_COLUMN Is Nothing AndAlso QUERY_FIELD Is Nothing Then
                    '// create a temporary dictionary
                    ReDim DGV_COLUMN(-1)
                    ReDim QUERY_FIELD(-1)
                    ReDim QUERY_DICTIONARY_VALUE(-1)
                    Do While CTL_DEFAULT_INDEX < DGV_CONTROL.ColumnCount
                        QUERY_COLUMN_NAME = DGV_CONTROL.Columns(CTL_DEFAULT_INDEX).Name
                        '//Handle request to remove undesired string from datagridview that are prefixed in column name
                        If Len(IGNORE_COLUMN_NAME_PREFIX) > 0 AndAlso Len(QUERY_COLUMN_NAME) > Len(IGNORE_COLUMN_NAME_PREFIX) AndAlso UCase(Left(QUERY_COLUMN_NAME, Len(IGNORE_COLUMN_NAME_PREFIX))) = UCase(IGNORE_COLUMN_NAME_PREFIX) Then
                            '// Remove ignore name from column
                            QUERY_COLUMN_NAME = Right(QUERY_COLUMN_NAME, Len(QUERY_COLUMN_NAME) - Len(IGNORE_COLUMN_NAME_PREFIX))
                        End If
                        ' ROW_COUNT and ROW_UNIQUE_ID are mapped even though the reader has no
                        ' such fields, because their values are generated during the fill. Any
                        ' other column is mapped only if the reader has a field with its name.
                        If UCase(QUERY_COLUMN_NAME) = "ROW_COUNT" OrElse UCase(QUERY_COLUMN_NAME) = "ROW_UNIQUE_ID" OrElse NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_TABLE_READER, QUERY_COLUMN_NAME) Then
                            '//Apply Column From Configuration
                            DGV_COLUMN = Toolkit._ARRAY.VAR_PUSH(DGV_COLUMN, DGV_CONTROL.Columns(CTL_DEFAULT_INDEX))
                            QUERY_FIELD = Toolkit._ARRAY.VAR_PUSH(QUERY_FIELD, QUERY_COLUMN_NAME)
                            ' Combo box columns whose name ends in "_ID" (in any case) get a
                            ' description field for their item text. For example, for
                            ' "CUSTOMER_ID" the code first looks for "CUSTOMER_ID_DESCRIPTION". If
                            ' that field is missing, it tries a name built by VAR_DRIGHT with
                            ' "_DESCRIPTION" added. If neither field exists, it uses an empty
                            ' string.
                            If Len(QUERY_COLUMN_NAME) > 0 AndAlso Len(QUERY_COLUMN_NAME) > Len("_ID") AndAlso DataGridViewHelpers._TYPE.CTL_IS_COMBOBOX(DGV_CONTROL.Columns(CTL_DEFAULT_INDEX)) AndAlso UCase(Right(QUERY_COLUMN_NAME, Len("_ID"))) = UCase("_ID") Then
                                If NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_TABLE_READER, QUERY_COLUMN_NAME & "_DESCRIPTION") Then
                                    QUERY_DICTIONARY_VALUE = Toolkit._ARRAY.VAR_PUSH(Of String)(QUERY_DICTIONARY_VALUE, QUERY_COLUMN_NAME & "_DESCRIPTION")
                                Else
                                    QUERY_COLUMN_NAME = Toolkit.StringHelper.VAR_DRIGHT(QUERY_COLUMN_NAME, Len("_ID")) & "_DESCRIPTION"
                                    If NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_TABLE_READER, QUERY_COLUMN_NAME) Then
                                        QUERY_DICTIONARY_VALUE = Toolkit._ARRAY.VAR_PUSH(Of String)(QUERY_DICTIONARY_VALUE, QUERY_COLUMN_NAME)
                                    Else
                                        QUERY_DICTIONARY_VALUE = Toolkit._ARRAY.VAR_PUSH(Of String)(QUERY_DICTIONARY_VALUE, "")
                                    End If
                                End If
                            Else
                                ' Every mapped column pushes exactly one description entry, empty
                                ' when there is none. This keeps QUERY_DICTIONARY_VALUE the same
                                ' length as the other two arrays.
                                QUERY_DICTIONARY_VALUE = Toolkit._ARRAY.VAR_PUSH(Of String)(QUERY_DICTIONARY_VALUE, "")
                            End If
                            ' When appending, numbering continues from the ROW_COUNT cell of the
                            ' last existing row, the one above any new-row placeholder. With a last
                            ' row of 12 and a start value of 1, the first new row gets 13.
                            If KEEP_CURRENT_RECORD AndAlso UCase(QUERY_COLUMN_NAME) = "ROW_COUNT" AndAlso DGV_CONTROL.RowCount > If(DGV_CONTROL.NewRowIndex < 0, 0, 1) Then QUERY_COUNT_INITIAL_ROW_INCREMENTAL_VALUE = VbConversions.NVALL(DGV_CONTROL.Item(DGV_CONTROL.Columns(CTL_DEFAULT_INDEX).Index, DGV_CONTROL.RowCount - If(DGV_CONTROL.NewRowIndex < 0, 1, 2)).Value, "")
                        End If
                        CTL_DEFAULT_INDEX += 1
                    Loop
                    ' The shared loop counter is reset so that the fill loops can reuse it.
                    CTL_DEFAULT_INDEX = 0
                End If

                ' An empty result returns at once with the grid re-enabled. If KEEP_CURRENT_RECORD
                ' was False, the rows cleared above stay cleared.
                If DATA_TABLE_READER.HasRows = False Then
                    DGV_CONTROL.Enabled = CTL_ENABLED
                    Return True
                ElseIf UPDATE_SELECTED_ROW_INDEX >= 0 Then
                    TARGET_ROW_INDEX = UPDATE_SELECTED_ROW_INDEX
                    CTL_DEFAULT_INDEX = 0
                    ' Update mode writes only the first record, into the chosen row, using the
                    ' same per-column rules as the append loop below.
                    If DATA_TABLE_READER.Read() = True Then
                        Do While CTL_DEFAULT_INDEX < DGV_COLUMN.Count
                            If UCase(QUERY_FIELD(CTL_DEFAULT_INDEX)) <> "ROW_COUNT" AndAlso UCase(QUERY_FIELD(CTL_DEFAULT_INDEX)) <> "ROW_UNIQUE_ID" Then
                                ' Fields are looked up by name, and DBNull.ToString gives an empty
                                ' string, so a null field reaches the cell writer as "".
                                QUERY_VALUE = DATA_TABLE_READER.Item(QUERY_FIELD(CTL_DEFAULT_INDEX)).ToString()
                                If Len(QUERY_DICTIONARY_VALUE(CTL_DEFAULT_INDEX)) > 0 Then
                                    QUERY_DICTIONARY_VAL = DATA_TABLE_READER.Item(QUERY_DICTIONARY_VALUE(CTL_DEFAULT_INDEX)).ToString
                                Else
                                    ' "[UNKNOWN]" becomes the item text when a combo box value has
                                    ' no description field and has to be added to the column's
                                    ' items.
                                    QUERY_DICTIONARY_VAL = "[UNKNOWN]"
                                End If
                            ElseIf UCase(QUERY_FIELD(CTL_DEFAULT_INDEX)) = "ROW_UNIQUE_ID" Then
                                QUERY_VALUE = NETOC.DataGridViewHelpers._COLUMNS.CTL_UNIQUE_ID(DGV_COLUMN(CTL_DEFAULT_INDEX))
                            Else
                                ' The row number is the last existing number plus the record
                                ' count. For example, 12 + 1 gives "13" for the first appended
                                ' record, and 0 + 1 gives "1" when the grid was empty.
                                QUERY_VALUE = QUERY_COUNT_INITIAL_ROW_INCREMENTAL_VALUE + QUERY_COUNT
                            End If
                            Call CTL_ADD_FROM_QUERY_INSERT_DATA(DGV_COLUMN(CTL_DEFAULT_INDEX), TARGET_ROW_INDEX, QUERY_VALUE, QUERY_DICTIONARY_VAL, APPLY_CFORMAT, CUSTOM_BOOLEAN_VALUE)
                            CTL_DEFAULT_INDEX += 1
                        Loop
                        ' In update mode the callback receives the initial count, and QUERY_COUNT
                        ' is not advanced.
                        Call CTL_ADD_FROM_QUERY_POST_LOOP_HANDLERS(QUERY_COUNT, CALLBACK_METHOD)
                    End If
                End If

                ' Read runs before the mode test in this condition. In update mode one more record
                ' is therefore read and dropped, and the loop body does not run.
                Do While DATA_TABLE_READER.Read() = True AndAlso UPDATE_SELECTED_ROW_INDEX < 0
                    '/**
                    ' * 27.FEB.15:  Change Method of row insertion
                    ' *
                    ' *      PREVIOUS OPERATION: insert new row first before inserting value
                    ' *      NEW OPERATION:      insert new row then before inserting data, use add method (para shud ang new row)
                    ' *                          change of operation method option provided an allocation of resources for GC Collection
                    ' *                          this way a lot of row wouldnt have stuck together in the memory before proceed to GC collection
                    ' *
                    ' * 29.OCT.2101:
                    ' *      Description:    Add New Callback Function/Handlers
                    ' *      Example:        Function will be called after each record have been added.
                    ' */
                    ' Add returns the new row's index, which stays above the new-row placeholder
                    ' of a grid that lets the user add rows.
                    TARGET_ROW_INDEX = DGV_CONTROL.Rows.Add()
                    ' Each new row starts again at the first mapped column. The column order in
                    ' the three arrays sets the order in which cells are written.
                    CTL_DEFAULT_INDEX = 0
                    Do While CTL_DEFAULT_INDEX < DGV_COLUMN.Count AndAlso (UPDATE_SELECTED_ROW_INDEX < 0 OrElse UPDATE_SELECTED_ROW_INDEX = TARGET_ROW_INDEX)
                        If UCase(QUERY_FIELD(CTL_DEFAULT_INDEX)) <> "ROW_COUNT" AndAlso UCase(QUERY_FIELD(CTL_DEFAULT_INDEX)) <> "ROW_UNIQUE_ID" Then
                            QUERY_VALUE = DATA_TABLE_READER.Item(QUERY_FIELD(CTL_DEFAULT_INDEX)).ToString()
                            If Len(QUERY_DICTIONARY_VALUE(CTL_DEFAULT_INDEX)) > 0 Then
                                QUERY_DICTIONARY_VAL = DATA_TABLE_READER.Item(QUERY_DICTIONARY_VALUE(CTL_DEFAULT_INDEX)).ToString
                            Else
                                QUERY_DICTIONARY_VAL = "[UNKNOWN]"
                            End If
                        ElseIf UCase(QUERY_FIELD(CTL_DEFAULT_INDEX)) = "ROW_UNIQUE_ID" Then
                            ' A unique id is requested from the column for every row, so each
                            ' appended row gets its own value.
                            QUERY_VALUE = NETOC.DataGridViewHelpers._COLUMNS.CTL_UNIQUE_ID(DGV_COLUMN(CTL_DEFAULT_INDEX))
                        Else
                            QUERY_VALUE = QUERY_COUNT_INITIAL_ROW_INCREMENTAL_VALUE + QUERY_COUNT
                        End If
                        ' Each cell is written on its own. Any failure inside the writer is logged
                        ' with its context and then ends the whole load through the outer handler.
                        Call CTL_ADD_FROM_QUERY_INSERT_DATA(DGV_COLUMN(CTL_DEFAULT_INDEX), TARGET_ROW_INDEX, QUERY_VALUE, QUERY_DICTIONARY_VAL, APPLY_CFORMAT, CUSTOM_BOOLEAN_VALUE)
                        CTL_DEFAULT_INDEX += 1
                    Loop
                    ' The callback runs only after every cell of the row is written, so it can
                    ' read the finished row. With the default start value it receives 1, 2, 3 and
                    ' so on, one number per record.
                    Call CTL_ADD_FROM_QUERY_POST_LOOP_HANDLERS(QUERY_COUNT, CALLBACK_METHOD)
                    ' The count is advanced here, not in the handler. The handler gets a copy of
                    ' the value, so its own increment does not change this counter.
                    QUERY_COUNT += 1
                Loop
                ' The reader is closed once every record has been read.
                Call DATA_TABLE_READER.Close()
                ' The grid is still disabled from the start of the method, unless a callback
                ' enabled it, so the current cell is normally cleared before the layout pass.
                If DGV_CONTROL.Enabled = False Then DGV_CONTROL.CurrentCell = Nothing
                Call DGV_CONTROL.PerformLayout()
                DGV_CONTROL.Enabled = CTL_ENABLED
                ' The saved row is reselected only if it still exists after the reload. Otherwise
                ' focus goes back only when the grid had it before loading.
                If KEEP_CURSOR = True AndAlso CTL_FOCUS_INDEX >= 0 AndAlso DGV_CONTROL.RowCount > CTL_FOCUS_INDEX Then
                    Call CTL_SET_FOCUS(DGV_CONTROL, -1, CTL_FOCUS_INDEX, True)
                ElseIf CTL_FOCUS = True Then
                    Call CTL_SET_FOCUS(DGV_CONTROL, -1, -1, True)
                End If
                Return True
            Catch ex As Exception
                Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                ' The enabled state is restored before rethrowing, so a failed load does not leave
                ' the grid disabled.
                DGV_CONTROL.Enabled = CTL_ENABLED
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Loads a DataSet by opening a DataTableReader over it. Because Read is never followed by
        ''' NextResult, only the rows of the set's first table are added. Rows are always appended,
        ''' and the cursor is not restored.
        ''' </summary>
        Public Shared Function CTL_ADD_FROM_QUERY(ByVal DGV_CONTROL As DataGridView, _
                                                  ByVal DATA_SOURCE As DataSet, _
                                                  Optional ByVal DGV_COLUMN() As DataGridViewColumn = Nothing, _
                                                  Optional ByVal QUERY_FIELD() As String = Nothing, _
                                                  Optional ByVal QUERY_DICTIONARY_VALUE() As String = Nothing, _
                                                  Optional ByVal IGNORE_COLUMN_NAME_PREFIX As String = "", _
                                                  Optional ByVal KEEP_CURRENT_RECORD As Boolean = True, _
                                                  Optional ByVal APPLY_CFORMAT As Boolean = False, _
                                                  Optional ByVal QUERY_COUNT_INITIAL_VALUE As Long = 1, _
                                                  Optional ByVal CALLBACK_METHOD As Action(Of Integer) = Nothing, _
                                                  Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As Boolean
            Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")
            Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SOURCE, "DATA_SOURCE")
            ' These checks repeat the ones in the reader overload, so bad arrays are rejected
            ' before a reader is created.
            If DGV_COLUMN IsNot Nothing Then
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(DGV_COLUMN, "DGV_COLUMN")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(QUERY_FIELD, "QUERY_FIELD")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(QUERY_DICTIONARY_VALUE, "QUERY_DICTIONARY_VALUE")
                If DGV_COLUMN.Count <> QUERY_FIELD.Count Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH("COLUMN_INDEX / QUERY_FIELD", False)))
                ElseIf DGV_COLUMN.Count <> QUERY_DICTIONARY_VALUE.Count Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH("COLUMN_INDEX / QUERY_DICTIONARY_VALUE", False)))
                End If
            End If
            Try
                ' Passing -1 selects append mode, and passing False for KEEP_CURSOR means no
                ' earlier row is reselected.
                Return CTL_ADD_FROM_QUERY(DGV_CONTROL, DATA_SOURCE.CreateDataReader(), DGV_COLUMN, QUERY_FIELD, QUERY_DICTIONARY_VALUE, IGNORE_COLUMN_NAME_PREFIX, KEEP_CURRENT_RECORD, APPLY_CFORMAT, QUERY_COUNT_INITIAL_VALUE, CALLBACK_METHOD, CUSTOM_BOOLEAN_VALUE, False, -1)
            Catch ex As Exception
                Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Writes one fetched value into the cell where the given column meets ROW_INDEX, in a form
        ''' chosen by the column's type. The grid is taken from the column itself, so the column
        ''' must already belong to a grid.
        ''' </summary>
        Private Shared Function CTL_ADD_FROM_QUERY_INSERT_DATA(ByVal DGV_COLUMN As DataGridViewColumn, _
                                                               ByVal ROW_INDEX As Integer, _
                                                               ByVal FETCHED_VALUE As String, _
                                                               ByVal FETCHED_DICTIONARY_VALUE As String, _
                                                               ByVal APPLY_CFORMAT As Boolean, _
                                                               ByVal CUSTOM_BOOLEAN_VALUE() As String) As Boolean
            Dim DGV_CONTROL As DataGridView
            Try
                DGV_CONTROL = DGV_COLUMN.DataGridView()
                If NETOC.DataGridViewHelpers._TYPE.CTL_IS_CHECKBOX(DGV_COLUMN) Then
                    ' Without a two-item custom pair, a value counts as true when Val gives
                    ' exactly 1 or the text is "TRUE" in any case. For example, "1" and "true"
                    ' give "true", while "2", "yes" and "" give "false".
                    If CUSTOM_BOOLEAN_VALUE Is Nothing OrElse CUSTOM_BOOLEAN_VALUE.Count <> 2 Then
                        If Val(FETCHED_VALUE) = 1 OrElse UCase(FETCHED_VALUE) = "TRUE" Then
                            DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = "true"
                        Else
                            DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = "false"
                        End If
                    Else
                        ' With a custom pair, only an exact, case-sensitive match to the first
                        ' item gives "true". Every other value, including the second item, gives
                        ' "false".
                        If CUSTOM_BOOLEAN_VALUE(0) = FETCHED_VALUE Then
                            DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = "true"
                        Else
                            DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = "false"
                        End If
                    End If
                ElseIf NETOC.DataGridViewHelpers._TYPE.CTL_IS_COMBOBOX(DGV_COLUMN) Then
                    ' The combo box must list the value before the cell can show it, so a missing
                    ' value is first added as an item with the fetched description.
                    Dim CTL_DICTIONARY_DOES_NOT_EXISTS As Boolean = Not NETOC.DataGridViewHelpers.ComboBoxColumns.CTL_DICTIONARY_EXISTS(CType(DGV_COLUMN, DataGridViewComboBoxColumn), CStr(FETCHED_VALUE), "")
                    If CTL_DICTIONARY_DOES_NOT_EXISTS Then
                        '//Add a dictionary if it doesnt exists
                        Call NETOC.DataGridViewHelpers.ComboBoxColumns.CTL_ADD(CType(DGV_COLUMN, DataGridViewComboBoxColumn), CStr(FETCHED_VALUE), CStr(FETCHED_DICTIONARY_VALUE), True, False, False)
                    End If
                    ' Currency formatting depends on the column's ValueType, not on the text. A
                    ' Double column with APPLY_CFORMAT therefore has its value parsed and
                    ' reformatted.
                    If APPLY_CFORMAT AndAlso DGV_COLUMN.ValueType Is GetType(Double) Then
                        DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = Toolkit.NumberHelper.VAR_CURRENCY_FORMAT(Toolkit.NumberHelper.VAR_NUMBER_VALUE(FETCHED_VALUE, ""), 2, "")
                    Else
                        DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = FETCHED_VALUE
                    End If
                Else
                    If APPLY_CFORMAT AndAlso DGV_COLUMN.ValueType Is GetType(Double) Then
                        DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = Toolkit.NumberHelper.VAR_CURRENCY_FORMAT(Toolkit.NumberHelper.VAR_NUMBER_VALUE(FETCHED_VALUE, ""), 2, "")
                    ElseIf Toolkit._DATETIME.VAR_DATE_IS_VALID(FETCHED_VALUE, True) Then
                        Dim DATE_VALUE As Date = Toolkit._DATETIME.VAR_DATE_VAL(FETCHED_VALUE, Date.MinValue)
                        ' A date that IS_NULL_DATETIME flags is shown as blank in ordinary
                        ' columns. Date-time picker columns still receive the formatted date.
                        If NETRC._SQLTOOLS._FLAG.IS_NULL_DATETIME(DATE_VALUE, True) AndAlso Not NETOC.DataGridViewHelpers._TYPE.CTL_IS_DATETIME_PICKER(DGV_COLUMN) Then
                            DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = ""
                        Else
                            DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = Toolkit._DATETIME.VAR_TO_STRING(DATE_VALUE, 9, 5, " ")
                        End If
                    Else
                        DGV_CONTROL.Item(DGV_COLUMN.Index, ROW_INDEX).Value = FETCHED_VALUE
                    End If
                End If
                Return True
            Catch ex As Exception
                ' The column, row, value, description and format flag are logged next to the
                ' error, so the failing cell can be found before the exception is rethrown.
                Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Call Toolkit.Logger.VAR_COMMENTS("DGV_COLUMN", DGV_COLUMN.Name)
                Call Toolkit.Logger.VAR_COMMENTS("ROW_INDEX", ROW_INDEX)
                Call Toolkit.Logger.VAR_COMMENTS("FETCHED_VALUE", FETCHED_VALUE)
                Call Toolkit.Logger.VAR_COMMENTS("FETCHED_DICTIONARY_VALUE", FETCHED_DICTIONARY_VALUE)
                Call Toolkit.Logger.VAR_COMMENTS("APPLY_CFORMAT", APPLY_CFORMAT)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Runs after each record. It passes the current record count to the caller's callback, if
        ''' one was given.
        ''' </summary>
        Private Shared Sub CTL_ADD_FROM_QUERY_POST_LOOP_HANDLERS(ByVal QUERY_COUNT As Integer, _
                                                                ByVal CALLBACK_METHOD As System.Action(Of Integer))
            Try
                '//Execute user defined Method when initialized
                If CALLBACK_METHOD IsNot Nothing Then Call CALLBACK_METHOD(QUERY_COUNT)
                ' QUERY_COUNT is passed by value, so this increment affects only the local copy.
                QUERY_COUNT += 1
                If (Toolkit.VariableChecks.VAR_ISSET(CALLBACK_METHOD) = False AndAlso (QUERY_COUNT Mod 30 = 0)) OrElse (Toolkit.VariableChecks.VAR_ISSET(CALLBACK_METHOD) AndAlso (QUERY_COUNT Mod 15 = 0)) Then
                End If
            Catch ex As Exception
                Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Returns the position, within COLUMN_INDEX, of the first entry that does not name an
        ''' existing column, or -1 when every entry exists. An entry is either a numeric index or a
        ''' column name.
        ''' </summary>
        Private Shared Function CTL_INDEX_OF_UNEXISTING_COLUMN(ByVal DGV_CONTROL As DataGridView, ByVal COLUMN_INDEX() As String) As Integer
            If DGV_CONTROL Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))
            ElseIf COLUMN_INDEX Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COLUMN_INDEX", False)))
            ElseIf COLUMN_INDEX.Count <= 0 Then
                Throw Toolkit._ERROR.VAR_RAISERROR(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("COLUMN_INDEX", False)))
            End If
            Try
                Dim COLUMN_INDEX_INCREMENTAL As Integer = 0
                Do While COLUMN_INDEX_INCREMENTAL < COLUMN_INDEX.Count
                    If Toolkit.NumberHelper.VAR_IS_NUMERIC(COLUMN_INDEX(COLUMN_INDEX_INCREMENTAL)) Then
                        ' Numeric entries are checked only against the column count. For example,
                        ' with 3 columns, {"0", "NAME", "5"} returns 2 when NAME exists, because 5
                        ' >= 3.
                        If Toolkit.NumberHelper.VAR_NUMBER_VALUE(COLUMN_INDEX(COLUMN_INDEX_INCREMENTAL), "") >= DGV_CONTROL.Columns.Count Then
                            '//Column Index is greater than the datagridview column count
                            Return COLUMN_INDEX_INCREMENTAL
                        End If
                    Else
                        '//Column Identification is of type name. Datagridview do not contains this column name
                        If Not DGV_CONTROL.Columns.Contains(COLUMN_INDEX(COLUMN_INDEX_INCREMENTAL)) Then
                            Return COLUMN_INDEX_INCREMENTAL
                        End If
                    End If
                    COLUMN_INDEX_INCREMENTAL += 1
                Loop
                Return -1
            Catch ex As Exception
                Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                ' A failure during the scan is logged and also gives -1. The caller cannot tell it
                ' apart from a list in which every entry exists.
                Return -1
            End Try
        End Function
        Public Shared Sub CTL_DISPOSE(ByVal DGV_CONTROL As DataGridView)
            '/**
            ' * The CTL_DISPOSE is primarily use to release
            ' * any used resource from Image Column.
            ' *
            ' * Without disposing of Image Column. Resource will hold the image
            ' * which will cause the memory to eat up even though dispose is called.
            ' */
            Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")
            ' Walks every column and disposes the images held in the cells of image columns. Other
            ' columns are skipped.
            Dim COLUMN_INDEX As Integer
            Dim HOLD_COLUMN_INDEX As Integer()
            Dim HOLD_ROW_INDEX As Integer
            Try
                ReDim HOLD_COLUMN_INDEX(-1)
                COLUMN_INDEX = 0
                HOLD_ROW_INDEX = 0
                Do While DGV_CONTROL.ColumnCount > COLUMN_INDEX
                    ' The index is advanced before Continue Do. Without that step the loop would
                    ' test the same non-image column forever.
                    If Not NETOC.DataGridViewHelpers._TYPE.CTL_IS_IMAGE(DGV_CONTROL.Columns(COLUMN_INDEX)) Then
                        COLUMN_INDEX += 1
                        Continue Do
                    End If

                    HOLD_ROW_INDEX = 0
                    ' RowCount includes the new-row placeholder when the grid shows one, so its
                    ' cell is disposed too if it holds a value.
                    Do While DGV_CONTROL.RowCount > HOLD_ROW_INDEX
                        If DGV_CONTROL(COLUMN_INDEX, HOLD_ROW_INDEX).Value IsNot Nothing Then
                            ' Every non-empty value in an image column is cast to Image. A value
                            ' of any other type raises an InvalidCastException, which is logged
                            ' and rethrown, and the remaining columns are left as they are.
                            CType(DGV_CONTROL(COLUMN_INDEX, HOLD_ROW_INDEX).Value, System.Drawing.Image).Dispose()
                        End If
                        HOLD_ROW_INDEX += 1
                    Loop

                    COLUMN_INDEX += 1
                Loop
            Catch ex As Exception
                Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
    End Class
End Class
