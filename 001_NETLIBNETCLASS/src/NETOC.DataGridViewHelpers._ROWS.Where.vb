Partial Public Class NETOC

    ''' <summary> Incorporates functions that can be used to manipulate Windows armed controls </summary>
    Partial Public Class DataGridViewHelpers
        Partial Public Class _ROWS
            ''' <summary> Convert given datagridview row into dataset object, lateral orientation </summary>
            ''' <param name="DATAGRIDVIEW_ROW_VAR">Target datagridview to cornert</param>
            ''' <param name="IGNORE_COLUMN_EXTENSION">Pattern to ignore column name left/right trailing value</param>
            ''' <param name="CUSTOM_BOOLEAN_VALUE">Custom boolean column value for True and False</param>
            Public Shared Function CTL_TO_DATASET(ByVal DATAGRIDVIEW_ROW_VAR As DataGridViewRow, Optional ByVal IGNORE_COLUMN_EXTENSION As String = Nothing, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As Data.DataSet
                ' Argument checks run before the Try, so a missing row is raised straight to
                ' the caller and never reaches the error logger in the Catch.
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATAGRIDVIEW_ROW_VAR, "DATAGRIDVIEW_ROW_VAR")
                Try
                    Dim _DATASET As New Data.DataSet("NETLIB_DGVROW")

                    ' << Add table
                    _DATASET.Tables.Add("DGVROW_DATA")
                    ' The single data row is created before any column exists. Each column
                    ' added later starts as DBNull in that row, so its value can be written
                    ' into Rows(0) as soon as the column is added.
                    _DATASET.Tables(0).Rows.Add()

                    ' << Declare
                    Dim _DATAGRIDVIEW As DataGridView = DATAGRIDVIEW_ROW_VAR.DataGridView
                    Dim _COLUMNTEXT As String = ""

                    Dim _ROWINDEX As Integer = DATAGRIDVIEW_ROW_VAR.Index
                    Dim _COLUMN_INDEX As Integer = 0
                    Dim _VALIST_COUNT As Integer = 0

                    ' Columns are walked by collection index, so dataset column order follows
                    ' the grid's column indexes, not the order shown on screen.
                    While (_DATAGRIDVIEW.Columns.Count > _COLUMN_INDEX)

                        ' A column with no name is skipped and takes no dataset position,
                        ' because the dataset column is named after it.
                        If Toolkit.StringHelper.VAR_IS_BLANK(_DATAGRIDVIEW.Columns(_COLUMN_INDEX).Name, False) Then
                            _COLUMN_INDEX = _COLUMN_INDEX + 1
                            Continue While
                        End If

                        ' Only combo box, check box and text box columns are copied. Any
                        ' column that fails all three type checks is skipped and leaves no gap
                        ' in the dataset.
                        If _TYPE.CTL_IS_COMBOBOX(_DATAGRIDVIEW.Columns(_COLUMN_INDEX)) = False _
                            AndAlso _TYPE.CTL_IS_CHECKBOX(_DATAGRIDVIEW.Columns(_COLUMN_INDEX)) = False _
                            AndAlso _TYPE.CTL_IS_TEXTBOX(_DATAGRIDVIEW.Columns(_COLUMN_INDEX)) = False Then
                            _COLUMN_INDEX = _COLUMN_INDEX + 1
                            Continue While
                        End If

                        _COLUMNTEXT = _DATAGRIDVIEW.Columns(_COLUMN_INDEX).Name

                        If Toolkit.StringHelper.VAR_IS_BLANK(IGNORE_COLUMN_EXTENSION, False) = False Then
                            If Toolkit.StringHelper.VAR_CONTAINS_LEFT(_COLUMNTEXT, IGNORE_COLUMN_EXTENSION, False) Then
                                _COLUMNTEXT = Toolkit.StringHelper.VAR_DLEFT(_COLUMNTEXT, Len(IGNORE_COLUMN_EXTENSION))
                            ElseIf Toolkit.StringHelper.VAR_CONTAINS_RIGHT(_COLUMNTEXT, IGNORE_COLUMN_EXTENSION, False) Then
                                _COLUMNTEXT = Toolkit.StringHelper.VAR_DRIGHT(_COLUMNTEXT, Len(IGNORE_COLUMN_EXTENSION))
                            End If
                        End If

                        ' The dataset column takes the grid column's Name less the extension.
                        ' DataTable rejects a second column with the same name, so two
                        ' qualifying grid columns sharing that name end the conversion with an
                        ' exception.
                        _DATASET.Tables(0).Columns.Add(_COLUMNTEXT)

                        If _TYPE.CTL_IS_COMBOBOX(_DATAGRIDVIEW.Columns(_COLUMN_INDEX)) Then
                            _DATASET.Tables(0).Rows(0).Item(_VALIST_COUNT) = If(_DATAGRIDVIEW.Item(_COLUMN_INDEX, _ROWINDEX).Value, DBNull.Value)
                        End If

                        If _TYPE.CTL_IS_CHECKBOX(_DATAGRIDVIEW.Columns(_COLUMN_INDEX)) Then
                            ' A non-empty CUSTOM_BOOLEAN_VALUE needs at least two entries.
                            ' Index 0 is written for a checked cell and index 1 for an
                            ' unchecked one. With no array, the raw cell value is copied
                            ' unchanged.
                            If Toolkit._ARRAY.VAR_EMPTY(Of String)(CUSTOM_BOOLEAN_VALUE) = False Then
                                If _DATAGRIDVIEW.Item(_COLUMN_INDEX, _ROWINDEX).Value = True Then
                                    _DATASET.Tables(0).Rows(0).Item(_VALIST_COUNT) = CUSTOM_BOOLEAN_VALUE(0)
                                Else
                                    _DATASET.Tables(0).Rows(0).Item(_VALIST_COUNT) = CUSTOM_BOOLEAN_VALUE(1)
                                End If
                            Else
                                _DATASET.Tables(0).Rows(0).Item(_VALIST_COUNT) = If(_DATAGRIDVIEW.Item(_COLUMN_INDEX, _ROWINDEX).Value, DBNull.Value)
                            End If
                        End If

                        If _TYPE.CTL_IS_TEXTBOX(_DATAGRIDVIEW.Columns(_COLUMN_INDEX)) Then
                            _DATASET.Tables(0).Rows(0).Item(_VALIST_COUNT) = If(_DATAGRIDVIEW.Item(_COLUMN_INDEX, _ROWINDEX).Value, DBNull.Value)
                        End If

                        ' _VALIST_COUNT is the position in the dataset, not in the grid, and
                        ' it only advances for columns that were added. For grid columns
                        ' [text, image, checkbox], the dataset gets columns 0 and 1, taken
                        ' from grid indexes 0 and 2.
                        _VALIST_COUNT = _VALIST_COUNT + 1
                        _COLUMN_INDEX = _COLUMN_INDEX + 1
                    End While

                    ' The dataset is logged before the count check, so it is logged even when
                    ' the caller gets Nothing back.
                    NETRC._DATASET.REF_LOG(_DATASET)

                    ' If no grid column passed the name and type checks, the result is Nothing
                    ' rather than a dataset with an empty table.
                    If _VALIST_COUNT <= 0 Then Return Nothing
                    Return _DATASET
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Returns boolean whether given datagridview row has no, or any non-entry record on every column
            ''' </summary>
            ''' <param name="DGV_ROW">Target datagridview row to inspect</param>
            ''' <param name="VISIBLE_COLUMN_ONLY">Option to inspect visible columns only</param>
            ''' <param name="NON_READONLY_COLUMNS_ONLY">Option to disregard non-editable columns, or read-only columns</param>
            Public Shared Function CTL_IS_BLANK(ByVal DGV_ROW As DataGridViewRow,
                                                Optional ByVal VISIBLE_COLUMN_ONLY As Boolean = True,
                                                Optional ByVal NON_READONLY_COLUMNS_ONLY As Boolean = False) As Boolean
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_ROW, "DGV_ROW")
                Try
                    Dim _DGV_VAR As DataGridView = DGV_ROW.DataGridView
                    Dim LOOP_INDEX As Integer = 0

                    While _DGV_VAR.ColumnCount > LOOP_INDEX
                        ' Columns that are hidden, or read-only when asked, count as blank.
                        ' The first column that passes these filters and holds non-blank text,
                        ' or a value such as a picture, makes the row non-blank.
                        If (VISIBLE_COLUMN_ONLY AndAlso _DGV_VAR.Columns.Item(LOOP_INDEX).Visible = False) _
                            OrElse (NON_READONLY_COLUMNS_ONLY AndAlso _DGV_VAR.Columns.Item(LOOP_INDEX).ReadOnly) _
                            OrElse Toolkit.StringHelper.VAR_IS_BLANK(Convert.ToString(_DGV_VAR.Item(LOOP_INDEX, DGV_ROW.Index).Value), False) = True Then
                            LOOP_INDEX = LOOP_INDEX + 1
                            Continue While
                        End If

                        Return False
                    End While

                    ' This is reached when every column was skipped or blank, which includes a
                    ' grid with no columns.
                    Return True
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary> Invoke to set incremental row header as row-index and value for every row </summary>
            ''' <param name="DGV_CONTROL">Given datagridview target</param>
            ''' <param name="EXCLUDE_HIDDEN_ROWS">Option to disregard invisible rows</param>
            Public Shared Sub CTL_ROWCOUNT_PRINT(ByVal DGV_CONTROL As DataGridView,
                                                 Optional ByVal EXCLUDE_HIDDEN_ROWS As Boolean = True)
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")
                Try
                    Dim _ROW_COUNT As Integer = 0
                    Dim _ROW_COUNTER As Integer = 0

                    ' RowCount includes the new-row placeholder, so it also gets a header
                    ' number.
                    While _ROW_COUNTER < DGV_CONTROL.RowCount
                        ' With EXCLUDE_HIDDEN_ROWS a hidden row is not counted, but it still gets
                        ' a header equal to the number shown on the row before it. For visible,
                        ' hidden, visible the headers read 1, 1, 2, and a hidden first row shows 0.
                        If EXCLUDE_HIDDEN_ROWS = False OrElse DGV_CONTROL.Rows(_ROW_COUNTER).Visible Then _ROW_COUNT = _ROW_COUNT + 1
                        DGV_CONTROL.Rows(_ROW_COUNTER).HeaderCell.Value = CStr(_ROW_COUNT) ' Mono's row header takes text only
                        _ROW_COUNTER = _ROW_COUNTER + 1
                    End While
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Remove only particular row at given index </summary>
            ''' <param name="DGV_CONTROL">Target datagridview</param>
            ''' <param name="ROW_INDEX">Target index to remove</param>
            Public Shared Sub CTL_REMOVE_AT(ByVal DGV_CONTROL As DataGridView, ByVal ROW_INDEX As Integer)
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")

                ' An empty grid gets its own error first, because the range check below would
                ' otherwise test against 0 to -1.
                If DGV_CONTROL.RowCount <= 0 Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception("There's no removable rows in given datagridview"))
                ' RowCount includes the new-row placeholder when AllowUserToAddRows is set, so
                ' its index also passes this range check.
                Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(ROW_INDEX, "ROW_INDEX", 0, DGV_CONTROL.RowCount - 1)

                Try
                    DGV_CONTROL.Rows.RemoveAt(ROW_INDEX)
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Remove also obtains datarow index </summary>
            ''' <param name="DGV_CONTROL">Target datagridview</param>
            ''' <param name="ROW_INDEX">Targeted row index range to remove</param>
            Public Shared Sub CTL_REMOVE_AT(ByVal DGV_CONTROL As DataGridView, ByVal ROW_INDEX As Integer())
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")
                If DGV_CONTROL.RowCount <= 0 Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception("There's no removable rows in given datagridview"))
                ' An empty index array raises an error before the grid is touched.
                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(Of Integer)(ROW_INDEX, "ROW_INDEX")

                Try
                    Dim ROW_ARR(ROW_INDEX.Count - 1) As DataGridViewRow
                    Dim LOOP_INDEX As Integer = 0

                    ' Every index is range-checked before anything is removed. One bad index
                    ' raises an error with the grid still unchanged.
                    While ROW_INDEX.Count > LOOP_INDEX
                        Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(ROW_INDEX(LOOP_INDEX),
                                           "ROW_INDEX(" & LOOP_INDEX & ")", 0, DGV_CONTROL.RowCount - 1)

                        'To obtain, or put reference to every index of ROW_INDEX
                        '= In order to remove, also check upon - row index might be changed the moment datarows disposed
                        ROW_ARR(LOOP_INDEX) = DGV_CONTROL.Rows(ROW_INDEX(LOOP_INDEX))
                        LOOP_INDEX = LOOP_INDEX + 1
                    End While

                    'Loop array count and try to remove with toggle index
                    LOOP_INDEX = 0
                    ' Removal goes by row object, so the order of the indexes in ROW_INDEX
                    ' does not matter.
                    While ROW_ARR.Count > LOOP_INDEX
                        DGV_CONTROL.Rows.Remove(ROW_ARR(LOOP_INDEX))
                        LOOP_INDEX = LOOP_INDEX + 1
                    End While
                    ' Only the local array is cleared. The removed rows themselves are handled
                    ' by the grid.
                    ROW_ARR = Nothing
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Returns rowcount value of a datagridview, option to disregard invisible rows
            ''' </summary>
            ''' <param name="DGV_CONTROL">Target datagridview to obtain rowcount</param>
            ''' <param name="INCLUDE_HIDDEN_ROWS">Include invisible rows</param>
            Public Shared Function CTL_COUNT(ByVal DGV_CONTROL As DataGridView, _
                                             Optional ByVal INCLUDE_HIDDEN_ROWS As Boolean = True) As Integer
                ' This method checks for null itself instead of calling VAR_VALIDATE_NULL, and
                ' raises a NullReferenceException through VAR_RAISERROR.
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                Try
                    Dim _INDEX As Integer = 0
                    Dim _COUNT As Integer = 0

                    ' With INCLUDE_HIDDEN_ROWS left at True, this equals Rows.Count, including
                    ' the new-row placeholder.
                    While _INDEX < DGV_CONTROL.Rows.Count
                        If INCLUDE_HIDDEN_ROWS = False AndAlso _
                            DGV_CONTROL.Rows(_INDEX).Visible = False Then
                            _INDEX = _INDEX + 1
                            Continue While
                        End If

                        '- If not hidden, adjust counter
                        _COUNT = _COUNT + 1
                        _INDEX = _INDEX + 1
                    End While

                    Return _COUNT
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Update for backround DGV_ROW using defaultcellstyle to avoid unexpected effect
            ''' </summary>
            ''' <param name="DGV_ROW">Given datagridviewrow to look after from the global perspective</param>
            ''' <param name="APPLY_COLOR">Target color to apply</param>
            Public Shared Sub CTL_BACKGROUND_COLOR(ByVal DGV_ROW As DataGridViewRow,
                                                   ByVal APPLY_COLOR As System.Drawing.Color)
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_ROW, "DGV_ROW")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(APPLY_COLOR, "APPLY_COLOR")

                Try
                    ' The row's DefaultCellStyle is changed, so a cell with its own
                    ' Style.BackColor keeps that colour, because the cell style takes
                    ' precedence over the row style.
                    DGV_ROW.DefaultCellStyle.BackColor = APPLY_COLOR
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Adds specific color coding to given datagridview </summary>
            ''' <param name="DGV_CONTROL">Given datagridview to be color coded</param>
            ''' <param name="READ_ONLY_COLOR">Read-only indicator color</param>
            ''' <param name="EDITABLE_COLOR">Editable indicator color</param>
            ''' <param name="OPTIONAL_COLOR">Mark optionally edited cell using optiona color</param>
            ''' <param name="OPTIONAL_ROWS">Optional rows reference for the OPTIONAL_COLOR</param>
            Public Shared Sub CTL_COLOR_CODING(ByVal DGV_CONTROL As DataGridView,
                                               ByVal READ_ONLY_COLOR As Drawing.Color,
                                               ByVal EDITABLE_COLOR As Drawing.Color,
                                               Optional ByVal OPTIONAL_COLOR As Drawing.Color = Nothing,
                                               Optional ByVal OPTIONAL_ROWS() As DataGridViewRow = Nothing)
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                Try 'iterate upon each row, and validate
                    Dim ROWCOUNT As Integer = 0
                    While (DGV_CONTROL.RowCount > ROWCOUNT)
                        ' Rows listed in OPTIONAL_ROWS never get the read-only or editable
                        ' colour. When OPTIONAL_COLOR is left at its default (Color.Empty),
                        ' they keep whatever background they already had.
                        If OPTIONAL_ROWS IsNot Nothing AndAlso OPTIONAL_ROWS.Contains(DGV_CONTROL.Rows(ROWCOUNT)) Then
                            ' Comparing with Nothing tests against Color.Empty, the value the
                            ' optional parameter takes when omitted.
                            If OPTIONAL_COLOR <> Nothing Then _
                                DGV_CONTROL.Rows(ROWCOUNT).DefaultCellStyle.BackColor = OPTIONAL_COLOR
                        Else
                            ' A read-only grid colours every row outside OPTIONAL_ROWS with
                            ' READ_ONLY_COLOR, whatever each row's own setting is. Column
                            ' read-only state is not looked at.
                            If (DGV_CONTROL.Rows(ROWCOUNT).ReadOnly OrElse DGV_CONTROL.ReadOnly) = True Then
                                DGV_CONTROL.Rows(ROWCOUNT).DefaultCellStyle.BackColor = READ_ONLY_COLOR
                            Else : DGV_CONTROL.Rows(ROWCOUNT).DefaultCellStyle.BackColor = EDITABLE_COLOR : End If
                        End If

                        ROWCOUNT = ROWCOUNT + 1
                    End While

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Sub

            ''' <summary> Remove whole row matching with given criteria </summary>
            ''' <param name="DGV_CONTROL">Given datagridview to undergo with the process</param>
            ''' <param name="VALIDATE_COLUMN">Validate-column value for condition</param>
            ''' <param name="IS_EQUALS_TO">Equals-to criteria</param>
            ''' <param name="IS_LESS_THAN">Less-than criteria</param>
            ''' <param name="IS_GREATER_THAN">Greater-thank criteria</param>
            ''' <param name="EXCEPTED_ROW_INDEX">Exception for certain index</param>
            Public Shared Sub CTL_REMOVE_WHERE(ByVal DGV_CONTROL As DataGridView,
                                               Optional ByVal VALIDATE_COLUMN As DataGridViewColumn = Nothing,
                                               Optional ByVal IS_EQUALS_TO As String = "",
                                               Optional ByVal IS_LESS_THAN As String = "",
                                               Optional ByVal IS_GREATER_THAN As String = "",
                                               Optional ByVal EXCEPTED_ROW_INDEX() As Integer = Nothing)
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                'Validate primary control dependency - whether conditional requirement is empty
                If VALIDATE_COLUMN Is Nothing Then
                    'Throw exception, only if any conditionals is present even validation column is empty
                    If Len(IS_EQUALS_TO) > 0 OrElse _
                        Len(IS_LESS_THAN) > 0 OrElse _
                        Len(IS_GREATER_THAN) > 0 Then
                        Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                       Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("VALIDATE_COLUMN", False)))
                    End If
                End If

                Try
                    Dim ROWCOUNT As Integer = 0

                    While DGV_CONTROL.RowCount > ROWCOUNT

                        ' Each single value is wrapped in a one-element array, so
                        ' single-column calls share the evaluation used by the array overload.
                        ' With no column and no conditions, the array holds one Nothing entry.
                        If CTL_APPLY_CONDITIONALS( _
                                                  New DataGridViewColumn() {VALIDATE_COLUMN}, ROWCOUNT,
                                                  New String() {IS_EQUALS_TO},
                                                  New String() {IS_LESS_THAN},
                                                  New String() {IS_GREATER_THAN}, EXCEPTED_ROW_INDEX) = True Then

                            'Remove, or update increment; excepted rows after the removed one move up with it
                            If DGV_CONTROL.AllowUserToAddRows = True And DGV_CONTROL.RowCount - 1 = ROWCOUNT Then
                                ROWCOUNT = ROWCOUNT + 1
                            Else : DGV_CONTROL.Rows.RemoveAt(ROWCOUNT) : EXCEPTED_ROW_INDEX = If(EXCEPTED_ROW_INDEX, {}).Select(Function(I) If(I > ROWCOUNT, I - 1, I)).ToArray() : End If
                        Else : ROWCOUNT = ROWCOUNT + 1 : End If

                    End While
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Remove whole row matching with given arrayed-criteria </summary>
            ''' <param name="DGV_CONTROL">Given datagridview to undergo with the process</param>
            ''' <param name="VALIDATE_COLUMN_ARRAY">Validate-arrayed-column value for condition</param>
            ''' <param name="IS_EQUALS_TO_ARRAY">Equals-to arrayed-criteria</param>
            ''' <param name="IS_LESS_THAN_ARRAY">Less-than arrayed-criteria</param>
            ''' <param name="IS_GREATER_THAN_ARRAY">Greater-thank arrayed-criteria</param>
            ''' <param name="EXCEPTED_ROW_INDEX">Exception for certain index</param>
            Public Shared Sub CTL_REMOVE_WHERE(ByVal DGV_CONTROL As DataGridView,
                                               Optional ByVal VALIDATE_COLUMN_ARRAY() As DataGridViewColumn = Nothing,
                                               Optional ByVal IS_EQUALS_TO_ARRAY() As String = Nothing,
                                               Optional ByVal IS_LESS_THAN_ARRAY() As String = Nothing,
                                               Optional ByVal IS_GREATER_THAN_ARRAY() As String = Nothing,
                                               Optional ByVal EXCEPTED_ROW_INDEX() As Integer = Nothing)
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                Try
                    Dim ROWCOUNT As Integer = 0

                    While DGV_CONTROL.RowCount > ROWCOUNT
                        ' The arrays go to CTL_APPLY_CONDITIONALS unchecked. Unlike the
                        ' single-column overload, no column or condition check happens here
                        ' first.
                        If CTL_APPLY_CONDITIONALS(VALIDATE_COLUMN_ARRAY, _
                                                  ROWCOUNT, IS_EQUALS_TO_ARRAY,
                                                  IS_LESS_THAN_ARRAY, IS_GREATER_THAN_ARRAY, EXCEPTED_ROW_INDEX) = True Then

                            'Remove, or update increment; excepted rows after the removed one move up with it
                            If DGV_CONTROL.AllowUserToAddRows = True And DGV_CONTROL.RowCount - 1 = ROWCOUNT Then
                                ROWCOUNT = ROWCOUNT + 1
                            Else : DGV_CONTROL.Rows.RemoveAt(ROWCOUNT) : EXCEPTED_ROW_INDEX = If(EXCEPTED_ROW_INDEX, {}).Select(Function(I) If(I > ROWCOUNT, I - 1, I)).ToArray() : End If
                        Else : ROWCOUNT = ROWCOUNT + 1 : End If
                    End While
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Sets a visibility filtered by given condition </summary>
            ''' <param name="DGV_CONTROL">Given datagridview</param>
            ''' <param name="IS_VISIBLE">Target visibility</param>
            ''' <param name="DO_OTHERWISE_ON_FALSE">Target the opposite if IS_VISIBLE is false</param>
            ''' <param name="IS_EQUALS_TO">Equals-to boolean value</param>
            ''' <param name="IS_LESS_THAN">Less-than boolean value</param>
            ''' <param name="IS_GREATER_THAN">Greater-than boolean value</param>
            ''' <param name="EXCEPTED_ROW_INDEX">Exception for certain index</param>
            Public Shared Sub CTL_VISIBILITY_WHERE(ByVal DGV_CONTROL As DataGridView,
                                                   ByVal IS_VISIBLE As Boolean,
                                                   ByVal DO_OTHERWISE_ON_FALSE As Boolean,
                                                   Optional ByVal IS_EQUALS_TO As String = "",
                                                   Optional ByVal IS_LESS_THAN As String = "",
                                                   Optional ByVal IS_GREATER_THAN As String = "",
                                                   Optional ByVal EXCEPTED_ROW_INDEX() As Integer = Nothing)
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                'Conditionals present without validation column ? throw exception
                If Len(IS_EQUALS_TO) > 0 OrElse
                    Len(IS_LESS_THAN) > 0 OrElse
                    Len(IS_GREATER_THAN) > 0 Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("VALIDATE_COLUMN", False)))
                End If

                Try
                    Dim ROWCOUNT As Integer = 0

                    While DGV_CONTROL.RowCount > ROWCOUNT
                        ' The grid does not allow the uncommitted new-row placeholder to be
                        ' hidden, so the last row is left alone while AllowUserToAddRows is
                        ' set.
                        If Not (DGV_CONTROL.AllowUserToAddRows = True AndAlso
                            DGV_CONTROL.RowCount - 1 = ROWCOUNT) Then
                            DGV_CONTROL.Rows(ROWCOUNT).Visible = IS_VISIBLE
                        End If

                        'Loop adjusting
                        ROWCOUNT = ROWCOUNT + 1
                    End While
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Sets a visibility filtered by given condition </summary>
            ''' <param name="DGV_CONTROL">Given datagridview</param>
            ''' <param name="IS_VISIBLE">Target visibility</param>
            ''' <param name="DO_OTHERWISE_ON_FALSE">Target the opposite if IS_VISIBLE is false</param>
            ''' <param name="IS_EQUALS_TO">Equals-to boolean value</param>
            ''' <param name="IS_LESS_THAN">Less-than boolean value</param>
            ''' <param name="IS_GREATER_THAN">Greater-than boolean value</param>
            ''' <param name="EXCEPTED_ROW_INDEX">Exception for certain index</param>
            Public Shared Sub CTL_VISIBILITY_WHERE(ByVal DGV_CONTROL As DataGridView,
                                                   ByVal IS_VISIBLE As Boolean,
                                                   ByVal DO_OTHERWISE_ON_FALSE As Boolean,
                                                   ByVal VALIDATE_COLUMN As DataGridViewColumn,
                                                   Optional ByVal IS_EQUALS_TO As String = "",
                                                   Optional ByVal IS_LESS_THAN As String = "",
                                                   Optional ByVal IS_GREATER_THAN As String = "",
                                                   Optional ByVal EXCEPTED_ROW_INDEX() As Integer = Nothing)
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                'Validate primary control dependency - whether conditional requirement is empty
                If VALIDATE_COLUMN Is Nothing Then
                    'Throw exception, only if any conditionals is present even validation column is empty
                    If Len(IS_EQUALS_TO) > 0 OrElse _
                        Len(IS_LESS_THAN) > 0 OrElse _
                        Len(IS_GREATER_THAN) > 0 Then
                        Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                       Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("VALIDATE_COLUMN", False)))
                    End If
                End If

                Try
                    Dim ROWCOUNT As Integer = 0

                    While DGV_CONTROL.RowCount > ROWCOUNT
                        'Validate by disproportionate column
                        If VALIDATE_COLUMN Is Nothing Then
                            If Not (DGV_CONTROL.AllowUserToAddRows = True AndAlso
                                DGV_CONTROL.RowCount - 1 = ROWCOUNT) Then
                                DGV_CONTROL.Rows(ROWCOUNT).Visible = IS_VISIBLE
                            End If
                        Else
                            'Evaluate other conditionals
                            If CTL_APPLY_CONDITIONALS(
                                New DataGridViewColumn() {VALIDATE_COLUMN}, ROWCOUNT,
                                New String() {IS_EQUALS_TO},
                                New String() {IS_LESS_THAN},
                                New String() {IS_GREATER_THAN}, EXCEPTED_ROW_INDEX) = True Then
                                ' The new-row placeholder is skipped for the same reason as
                                ' above, because the grid will not hide it.
                                If Not (DGV_CONTROL.AllowUserToAddRows = True AndAlso
                                    DGV_CONTROL.RowCount - 1 = ROWCOUNT) Then
                                    DGV_CONTROL.Rows(ROWCOUNT).Visible = IS_VISIBLE
                                End If
                            Else
                                'Continuity for index adjustment and do otherwise
                                'Return dependent datarow value whether last column validation invisible or - *.AllowUserToAddRows
                                If DO_OTHERWISE_ON_FALSE AndAlso (DGV_CONTROL.AllowUserToAddRows = False _
                                        OrElse DGV_CONTROL.RowCount - 1 <> ROWCOUNT) Then

                                    'Obtain given parameter
                                    If IS_VISIBLE = True Then
                                        'TRUE = Hide
                                        DGV_CONTROL.Rows(ROWCOUNT).Visible = False
                                    Else
                                        'FALSE = Show
                                        DGV_CONTROL.Rows(ROWCOUNT).Visible = True
                                    End If

                                End If
                            End If
                        End If

                        'Loop adjusting
                        ROWCOUNT = ROWCOUNT + 1
                    End While
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Sets a visibility filtered by given condition </summary>
            ''' <param name="DGV_CONTROL">Given datagridview</param>
            ''' <param name="IS_VISIBLE">Target visibility</param>
            ''' <param name="DO_OTHERWISE_ON_FALSE">Target the opposite if IS_VISIBLE is false</param>
            ''' <param name="IS_EQUALS_TO_ARRAY">Equals-to boolean value</param>
            ''' <param name="IS_LESS_THAN_ARRAY">Less-than boolean value</param>
            ''' <param name="IS_GREATER_THAN_ARRAY">Greater-than boolean value</param>
            ''' <param name="EXCEPTED_ROW_INDEX">Exception for certain index</param>
            Public Shared Sub CTL_VISIBILITY_WHERE(ByVal DGV_CONTROL As DataGridView,
                                                   ByVal IS_VISIBLE As Boolean,
                                                   ByVal DO_OTHERWISE_ON_FALSE As Boolean,
                                                   ByVal VALIDATE_COLUMN_ARRAY() As DataGridViewColumn,
                                                   Optional ByVal IS_EQUALS_TO_ARRAY() As String = Nothing,
                                                   Optional ByVal IS_LESS_THAN_ARRAY() As String = Nothing,
                                                   Optional ByVal IS_GREATER_THAN_ARRAY() As String = Nothing,
                                                   Optional ByVal EXCEPTED_ROW_INDEX() As Integer = Nothing)
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                Try
                    Dim ROWCOUNT As Integer = 0

                    'Validate secondary control dependency - whether conditional requirement (arr-type) is true
                    While DGV_CONTROL.RowCount > ROWCOUNT
                        If CTL_APPLY_CONDITIONALS(VALIDATE_COLUMN_ARRAY,
                                                  ROWCOUNT, IS_EQUALS_TO_ARRAY,
                                                  IS_LESS_THAN_ARRAY, IS_GREATER_THAN_ARRAY, EXCEPTED_ROW_INDEX) = True Then
                            ' The trailing new-row placeholder is skipped whenever
                            ' AllowUserToAddRows is set.
                            If Not (DGV_CONTROL.AllowUserToAddRows = True AndAlso
                                DGV_CONTROL.RowCount - 1 = ROWCOUNT) Then
                                DGV_CONTROL.Rows(ROWCOUNT).Visible = IS_VISIBLE
                            End If
                        Else
                            'Continuity for index adjustment and do otherwise
                            'Return dependent datarow value whether last column validation invisible or - *.AllowUserToAddRows
                            If DO_OTHERWISE_ON_FALSE AndAlso (DGV_CONTROL.AllowUserToAddRows = False _
                                    OrElse DGV_CONTROL.RowCount - 1 <> ROWCOUNT) Then

                                'Obtain given parameter
                                If IS_VISIBLE = True Then
                                    'TRUE = Hide
                                    DGV_CONTROL.Rows(ROWCOUNT).Visible = False
                                Else
                                    'FALSE = Show
                                    DGV_CONTROL.Rows(ROWCOUNT).Visible = True
                                End If

                            End If
                        End If

                        'Loop adjusting
                        ROWCOUNT = ROWCOUNT + 1
                    End While
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary> Sets a readonlyness property filtered by given condition </summary>
            ''' <param name="DGV_CONTROL">Given datagridview</param>
            ''' <param name="LIFT_READ_ONLY_ON_FALSE">Excempt if no matching condition found</param>
            ''' <param name="IS_EQUALS_TO">Equals-to boolean value</param>
            ''' <param name="IS_LESS_THAN">Less-than boolean value</param>
            ''' <param name="IS_GREATER_THAN">Greater-than boolean value</param>
            ''' <param name="EXCEPTED_ROW_INDEX">Exception for certain index</param>
            Public Shared Sub CTL_READONLY_WHERE(ByVal DGV_CONTROL As DataGridView,
                                                 Optional ByVal LIFT_READ_ONLY_ON_FALSE As Boolean = False,
                                                 Optional ByVal VALIDATE_COLUMN As DataGridViewColumn = Nothing,
                                                 Optional ByVal IS_EQUALS_TO As String = "",
                                                 Optional ByVal IS_LESS_THAN As String = "",
                                                 Optional ByVal IS_GREATER_THAN As String = "",
                                                 Optional ByVal EXCEPTED_ROW_INDEX() As Integer = Nothing)
                If DGV_CONTROL Is Nothing Then _
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                   Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))

                'Validate primary control dependency - whether conditional requirement is empty
                If VALIDATE_COLUMN Is Nothing Then
                    'Throw exception, only if any conditionals is present even validation column is empty
                    If Len(IS_EQUALS_TO) > 0 OrElse _
                        Len(IS_LESS_THAN) > 0 OrElse _
                        Len(IS_GREATER_THAN) > 0 Then
                        Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException( _
                                                                       Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("VALIDATE_COLUMN", False)))
                    End If
                End If

                Try
                    Dim ROWCOUNT As Integer = 0

                    ' Matching rows are made read-only. A row that is already read-only is
                    ' never cleared by a match, only by the failing branch.
                    While DGV_CONTROL.RowCount > ROWCOUNT
                        'Evaluate other conditionals
                        If CTL_APPLY_CONDITIONALS(
                            New DataGridViewColumn() {VALIDATE_COLUMN}, ROWCOUNT,
                            New String() {IS_EQUALS_TO},
                            New String() {IS_LESS_THAN},
                            New String() {IS_GREATER_THAN}, EXCEPTED_ROW_INDEX) = True Then
                            ' The new-row placeholder is left unchanged while
                            ' AllowUserToAddRows is set.
                            If Not (DGV_CONTROL.AllowUserToAddRows = True AndAlso
                                DGV_CONTROL.RowCount - 1 = ROWCOUNT) Then
                                DGV_CONTROL.Rows(ROWCOUNT).ReadOnly = True
                            End If
                        Else
                            'Continuity for index adjustment and do otherwise
                            'Return dependent datarow value whether last column validation invisible or - *.AllowUserToAddRows
                            If LIFT_READ_ONLY_ON_FALSE AndAlso (DGV_CONTROL.AllowUserToAddRows = False _
                                    OrElse DGV_CONTROL.RowCount - 1 <> ROWCOUNT) Then

                                DGV_CONTROL.Rows(ROWCOUNT).ReadOnly = False
                            End If
                        End If

                        'Loop adjusting
                        ROWCOUNT = ROWCOUNT + 1
                    End While
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

        End Class

    End Class

End Class
