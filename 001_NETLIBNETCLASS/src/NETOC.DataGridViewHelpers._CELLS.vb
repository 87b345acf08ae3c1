' Static helpers for WinForms DataGridView grids, working at three levels. At the cell level they
' detect the first and last column, validate a cell's text, and rewrite a cell's value. At the
' column level they test the column kind by runtime type name, clear a column, set alignment, and
' run case-insensitive searches that return one matching row index or all of them. Most members
' follow the same pattern: validate the argument, do the work inside Try, and on any exception log
' it at low level and rethrow it. The search calls chain downward: CTL_SELECTED_TEXT calls
' CTL_FIND_VALUE, which calls CTL_GET_INDEX. Both alignment overloads funnel into the
' single-column overload.
Imports System.Windows
Imports System.Windows.Forms.Application
Imports System.Data.Common
Imports System.Data.DataTable
Imports MySql.Data.MySqlClient
Imports System.Drawing.Imaging
Imports System.Security
Imports System.Windows.Forms.DataGridViewCell

Partial Public Class NETOC
    Partial Public Class DataGridViewHelpers
        Partial Public Class _CELLS
            ''' <summary>
            ''' With no current cell this returns False. Otherwise it asks CTL_MOVE_COLUMN_GET_INDEX
            ''' for a one-step move with True and treats a negative index as meaning no further
            ''' column. IGNORE_NULL_COLUMN does not affect the result.
            ''' </summary>
            Public Shared Function CTL_IS_LAST_COLUMN(ByVal DATA_GRID As DataGridView, Optional ByVal IGNORE_NULL_COLUMN As Boolean = True) As Boolean
                If DATA_GRID.CurrentCell Is Nothing Then Return False
                If CTL_MOVE_COLUMN_GET_INDEX(DATA_GRID, True, 1) < 0 Then Return True
                Return False
            End Function
            ''' <summary>
            ''' Mirrors CTL_IS_LAST_COLUMN but passes False for the direction, so a negative index
            ''' means no earlier column.
            ''' </summary>
            Public Shared Function CTL_IS_FIRST_COLUMN(ByVal DATA_GRID As DataGridView, Optional ByVal IGNORE_NULL_COLUMN As Boolean = True) As Boolean
                If DATA_GRID.CurrentCell Is Nothing Then Return False
                If CTL_MOVE_COLUMN_GET_INDEX(DATA_GRID, False, 1) < 0 Then Return True
                Return False
            End Function
            ''' <summary>
            ''' The checks run in a fixed order and the first failure wins: minimum length, maximum
            ''' length, blank, then column uniqueness, row uniqueness, numeric range and whitelist.
            ''' True is returned only when every enabled check passes. A negative length limit, or
            ''' the Double.MinValue or Double.MaxValue defaults, switch that check off. For example,
            ''' with MIN_LENGTH 3 and the value "ab", the length 2 is below 3, so the message is
            ''' built and the method returns False.
            ''' </summary>
            Public Shared Function CTL_VALIDATE(ByVal DGV_CELL As DataGridViewCell, ByVal REFERENCE_NAME As String,
                                                    Optional ByVal LEAVE_ERROR_TEXT As Boolean = False,
                                                    Optional ByVal SHOW_ALERT As Boolean = True,
                                                    Optional ByVal MIN_LENGTH As Int64 = -1, Optional ByVal MAX_LENGTH As Int64 = -1,
                                                    Optional ByVal MIN_VALUE As Double = Double.MinValue, Optional ByVal MAX_VALUE As Double = Double.MaxValue,
                                                    Optional ByVal LEGIT_VALUE_WHITELIST() As String = Nothing,
                                                    Optional ByVal COL_UNIQUE As Boolean = False, Optional ByVal ROW_UNIQUE As Boolean = False,
                                                    Optional ByVal USE_IS_BLANK_VALIDATION As Boolean = True, Optional ByVal AUTO_TRIM As Boolean = True, Optional ByVal AUTO_FOCUS_ON_ERROR As Boolean = True) As Boolean
                ' A null cell throws here, outside the Try block, so this case is never passed to
                ' the logger.
                If DGV_CELL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CELL", False)))
                Try
                    Dim DGV As DataGridView = DGV_CELL.DataGridView
                    Dim ERROR_TEXT As String = ""
                    ' The value is read again after the trim below, and every later check compares
                    ' against this copy. Len of a cell holding Nothing is 0.
                    Dim DGV_CELL_VALUE As String = DGV_CELL.Value
                    Dim COL_INDEX As Integer = 0
                    Dim ROW_INDEX As Integer = 0
                    ' The trimmed value is written back into the cell, so the grid content changes
                    ' even when validation later fails.
                    If AUTO_TRIM Then DGV_CELL.Value = StringHelper.VAR_FIX(DGV_CELL.Value, Nothing, -1, -1, "0", False)
                    If AUTO_TRIM Then DGV_CELL_VALUE = DGV_CELL.Value
                    If MIN_LENGTH >= 0 AndAlso Len(DGV_CELL_VALUE) < MIN_LENGTH Then
                        ' Only the minimum was checked here; 32000 is substituted just so the
                        ' error message has an upper bound to report.
                        If MAX_LENGTH < 0 Then MAX_LENGTH = 32000
                        ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_LENGTH(REFERENCE_NAME, MIN_LENGTH, MAX_LENGTH, SHOW_ALERT)
                    ElseIf MAX_LENGTH >= 0 AndAlso Len(DGV_CELL_VALUE) > MAX_LENGTH Then
                        ' The message needs a lower bound, so an unset minimum is reported as 0.
                        If MIN_LENGTH < 0 Then MIN_LENGTH = 0
                        ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_LENGTH(REFERENCE_NAME, MIN_LENGTH, MAX_LENGTH, SHOW_ALERT)
                    ElseIf USE_IS_BLANK_VALIDATION AndAlso StringHelper.VAR_IS_BLANK(DGV_CELL_VALUE, False) Then
                        ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL(REFERENCE_NAME, SHOW_ALERT)
                    Else
                        COL_INDEX = DGV_CELL.ColumnIndex
                        ROW_INDEX = 0
                        ' Scans every row of this cell's column and compares case-insensitively,
                        ' skipping the cell's own row. For example, "abc" here and "ABC" in
                        ' another row is a duplicate. The scan is skipped for a blank value or
                        ' when COL_UNIQUE is False.
                        Do While Not StringHelper.VAR_IS_BLANK(DGV_CELL_VALUE, False) AndAlso COL_UNIQUE AndAlso ROW_INDEX < DGV.RowCount
                            If UCase(DGV.Item(COL_INDEX, ROW_INDEX).Value) = UCase(DGV_CELL_VALUE) AndAlso Not DGV_CELL.RowIndex = ROW_INDEX Then
                                ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS(DGV_CELL_VALUE, "", SHOW_ALERT) : GoTo EXIT_ERROR
                            End If
                            ROW_INDEX += 1
                        Loop
                        COL_INDEX = 0
                        ROW_INDEX = DGV_CELL.RowIndex
                        ' Scans the other columns of the same row for the same text,
                        ' case-insensitively. Besides the blank and ROW_UNIQUE conditions, this
                        ' scan is also skipped when MIN_LENGTH is exactly 0.
                        Do While Not StringHelper.VAR_IS_BLANK(DGV_CELL_VALUE, False) AndAlso Not MIN_LENGTH = 0 AndAlso ROW_UNIQUE AndAlso COL_INDEX < DGV.ColumnCount
                            If UCase(DGV.Item(COL_INDEX, ROW_INDEX).Value) = UCase(DGV_CELL_VALUE) AndAlso Not DGV_CELL.ColumnIndex = COL_INDEX Then
                                ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS(DGV_CELL_VALUE, "", SHOW_ALERT) : GoTo EXIT_ERROR
                            End If
                            COL_INDEX += 1
                        Loop
                        ' Range checks only run when the caller moved a bound off its Double
                        ' sentinel. Both checks compare the value as converted by
                        ' NumberHelper.VAR_NUMBER_VALUE, and both messages report the full
                        ' MIN_VALUE to MAX_VALUE pair.
                        If Not MIN_VALUE = Double.MinValue AndAlso NumberHelper.VAR_NUMBER_VALUE(DGV_CELL_VALUE, "") < MIN_VALUE Then
                            ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(REFERENCE_NAME, MIN_VALUE, MAX_VALUE, SHOW_ALERT) : GoTo EXIT_ERROR
                        ElseIf Not MAX_VALUE = Double.MaxValue AndAlso NumberHelper.VAR_NUMBER_VALUE(DGV_CELL_VALUE, "") > MAX_VALUE Then
                            ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(REFERENCE_NAME, MIN_VALUE, MAX_VALUE, SHOW_ALERT) : GoTo EXIT_ERROR
                        ElseIf Not LEGIT_VALUE_WHITELIST Is Nothing AndAlso LEGIT_VALUE_WHITELIST.Length > 0 AndAlso Not LEGIT_VALUE_WHITELIST.Contains(DGV_CELL_VALUE) Then
                            ERROR_TEXT = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(DGV_CELL_VALUE, SHOW_ALERT) : GoTo EXIT_ERROR
                        End If
                        Return True
                    End If
' Every failure path ends here. Focus moves to the failing cell, and ErrorText is set only when
' requested. A previous ErrorText is never cleared, whether validation passes or fails with
' LEAVE_ERROR_TEXT False.
EXIT_ERROR:
                    If AUTO_FOCUS_ON_ERROR Then NETOC.DataGridViewHelpers.CTL_SET_FOCUS(DGV, DGV_CELL.ColumnIndex, DGV_CELL.RowIndex, True)
                    If LEAVE_ERROR_TEXT Then DGV_CELL.ErrorText = ERROR_TEXT
                    Return False
                Catch ex As Exception
                    ' Errors from helper calls or grid access are logged at low level and then
                    ' propagated to the caller unchanged.
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Overwrites the cell's value with its NVAL result, using an empty-string fallback,
            ''' after that result has been passed through CFORMAT.
            ''' </summary>
            Public Shared Sub CTL_CFORMAT(ByVal DGV_CELL As DataGridViewCell)
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_CELL, "DGV_CELL")
                Try
                    DGV_CELL.Value = VbConversions.CFORMAT(VbConversions.NVAL(DGV_CELL.Value, ""), 2, "")
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Replaces the cell value with its NVAL result, using "" as the fallback.
            ''' </summary>
            Public Shared Sub CTL_NVAL(ByVal DGV_CELL As DataGridViewCell)
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_CELL, "DGV_CELL")
                Try
                    DGV_CELL.Value = VbConversions.NVAL(DGV_CELL.Value, "")
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
        End Class
        Public Class Checks
        End Class
        Public Class _TYPE
            ''' <summary>
            ''' The comparison uses the exact simple type name, so a class derived from
            ''' DataGridViewImageColumn returns False.
            ''' </summary>
            Public Shared Function CTL_IS_IMAGE(ByVal DGV_COLUMN As DataGridViewColumn) As Boolean
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    If DGV_COLUMN.GetType.Name = "DataGridViewImageColumn" Then Return True
                    Return False
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Exact type-name match, so a subclass of DataGridViewTextBoxColumn returns False.
            ''' </summary>
            Public Shared Function CTL_IS_TEXTBOX(ByVal DGV_COLUMN As DataGridViewColumn) As Boolean
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    If DGV_COLUMN.GetType.Name = "DataGridViewTextBoxColumn" Then Return True
                    Return False
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Exact type-name match; derived checkbox column classes are not recognised.
            ''' </summary>
            Public Shared Function CTL_IS_CHECKBOX(ByVal DGV_COLUMN As DataGridViewColumn) As Boolean
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    If DGV_COLUMN.GetType.Name = "DataGridViewCheckBoxColumn" Then Return True
                    Return False
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Exact type-name match; derived combo box column classes are not recognised.
            ''' </summary>
            Public Shared Function CTL_IS_COMBOBOX(ByVal DGV_COLUMN As DataGridViewColumn) As Boolean
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    If DGV_COLUMN.GetType.Name = "DataGridViewComboBoxColumn" Then Return True
                    Return False
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Matches any column class whose simple name is DataGridViewDateTimePickerColumn,
            ''' regardless of its namespace.
            ''' </summary>
            Public Shared Function CTL_IS_DATETIME_PICKER(ByVal DGV_COLUMN As DataGridViewColumn) As Boolean
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    If DGV_COLUMN.GetType.Name = "DataGridViewDateTimePickerColumn" Then Return True
                    Return False
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
        End Class
        Partial Public Class _COLUMNS
            ''' <summary>
            ''' Writes an empty string, not Nothing, into this column's cell in every row counted by
            ''' Rows.Count.
            ''' </summary>
            Public Shared Sub CTL_CLEAR(ByVal DGV_COLUMN As DataGridViewColumn)
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    Dim DGV As DataGridView = DGV_COLUMN.DataGridView, COL_INDEX As Integer = DGV_COLUMN.Index, ROW_INDEX As Integer = 0
                    Do While DGV.Rows.Count > ROW_INDEX
                        DGV.Item(COL_INDEX, ROW_INDEX).Value = ""
                        ROW_INDEX += 1
                    Loop
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
            Public Shared Sub CTL_SET_ALIGNMENT(ByVal DGV_COLUMN As DataGridViewColumn, ByVal ASSIGN_ALIGNMENT As DataGridViewContentAlignment)
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Call ArgumentValidator.VAR_VALIDATE_NULL(ASSIGN_ALIGNMENT, "ASSIGN_ALIGNMENT")
                Try : DGV_COLUMN.DefaultCellStyle.Alignment = ASSIGN_ALIGNMENT : Catch ex As Exception : Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True) : Throw ex : End Try
            End Sub
            ''' <summary>
            ''' Each element goes through the single-column overload, so every element gets that
            ''' overload's own null validation and error logging.
            ''' </summary>
            Public Shared Sub CTL_SET_ALIGNMENT(ByVal DGV_COLUMN() As DataGridViewColumn, ByVal ASSIGN_ALIGNMENT As DataGridViewContentAlignment)
                Call ArgumentValidator.VAR_VALIDATE_EMPTY(Of DataGridViewColumn)(DGV_COLUMN, "DGV_COLUMN")
                Call ArgumentValidator.VAR_VALIDATE_NULL(ASSIGN_ALIGNMENT, "ASSIGN_ALIGNMENT")
                Try
                    Dim COL_INDEX As Integer = 0
                    Do While Not COL_INDEX >= DGV_COLUMN.Count
                        ' Elements are processed in array order, so an exception on one element
                        ' leaves the earlier ones already aligned.
                        NETOC.DataGridViewHelpers._COLUMNS.CTL_SET_ALIGNMENT(DGV_COLUMN(COL_INDEX), ASSIGN_ALIGNMENT)
                        COL_INDEX += 1
                    Loop
                Catch ex As Exception : Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True) : Throw ex : End Try
            End Sub
            ''' <summary>
            ''' Each name is looked up with Columns(name). For a name that is not in the grid, the
            ''' collection returns Nothing, which then reaches the single-column overload's null
            ''' validation.
            ''' </summary>
            Public Shared Sub CTL_SET_ALIGNMENT(ByVal DGV_CONTROL As DataGridView, ByVal COLUMN_NAMES() As String, ByVal ASSIGN_ALIGNMENT As DataGridViewContentAlignment)
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")
                Call ArgumentValidator.VAR_VALIDATE_EMPTY(Of String)(COLUMN_NAMES, "COLUMN_NAMES")
                Call ArgumentValidator.VAR_VALIDATE_NULL(ASSIGN_ALIGNMENT, "ASSIGN_ALIGNMENT")
                Try
                    Dim COL_INDEX As Integer = 0
                    Do While Not COL_INDEX >= COLUMN_NAMES.Count
                        NETOC.DataGridViewHelpers._COLUMNS.CTL_SET_ALIGNMENT(DGV_CONTROL.Columns(COLUMN_NAMES(COL_INDEX)), ASSIGN_ALIGNMENT)
                        COL_INDEX += 1
                    Loop
                Catch ex As Exception : Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True) : Throw ex : End Try
            End Sub
            ''' <summary>
            ''' Searches only visible cells, because it passes False for INCLUDE_HIDDEN_ROWS.
            ''' Without AUTO_SET it simply returns the row index, or -1.
            ''' </summary>
            Public Shared Function CTL_FIND_VALUE(ByVal DGV_COLUMN As DataGridViewColumn, ByVal FIND_TEXT As String,
                                                      Optional ByVal EXCEPTION_ROW As Integer = -1,
                                                      Optional ByVal AUTO_SET As Boolean = False) As Integer
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    Dim ROW_INDEX As Integer = NETOC.DataGridViewHelpers._COLUMNS.CTL_GET_INDEX(DGV_COLUMN, FIND_TEXT, EXCEPTION_ROW, False)
                    ' On a hit, focus moves to the found row and the index is returned
                    ' immediately. Column -1 is passed instead of this column's index.
                    If AUTO_SET AndAlso Not ROW_INDEX < 0 Then : NETOC.DataGridViewHelpers.CTL_SET_FOCUS(DGV_COLUMN.DataGridView, -1, ROW_INDEX, True) : Return ROW_INDEX : End If

                    ' On a miss with AUTO_SET, focus falls back to row 0 when that row exists and
                    ' is visible. The return value is still -1.
                    If AUTO_SET AndAlso DGV_COLUMN.DataGridView.RowCount > 0 AndAlso DGV_COLUMN.DataGridView.Rows(0).Visible Then NETOC.DataGridViewHelpers.CTL_SET_FOCUS(DGV_COLUMN.DataGridView, -1, 0, True)
                    Return ROW_INDEX
                Catch ex As Exception : Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True) : Throw ex : End Try
            End Function
            ''' <summary>
            ''' Same as CTL_FIND_VALUE with AUTO_SET forced on, so the grid focus always moves. It
            ''' goes to the matching row, or to row 0 when there is no match.
            ''' </summary>
            Public Shared Function CTL_SELECTED_TEXT(ByVal DGV_COLUMN As DataGridViewColumn, ByVal FIND_TEXT As String, Optional ByVal EXCEPTION_ROW As Integer = -1) As Integer
                CTL_SELECTED_TEXT = NETOC.DataGridViewHelpers._COLUMNS.CTL_FIND_VALUE(DGV_COLUMN, FIND_TEXT, EXCEPTION_ROW, True)
            End Function
            ''' <summary>
            ''' Returns the first matching row, scanning top-down. Matching is case-insensitive
            ''' through UCase. EXCEPTION_ROW lets callers skip a row such as the one being edited;
            ''' the default -1 skips nothing, since row indexes start at 0. With INCLUDE_HIDDEN_ROWS
            ''' False, a cell only matches if its Visible property is True.
            ''' </summary>
            Public Shared Function CTL_GET_INDEX(ByVal DGV_COLUMN As DataGridViewColumn, ByVal FIND_TEXT As String,
                                                     Optional ByVal EXCEPTION_ROW As Integer = -1,
                                                     Optional ByVal INCLUDE_HIDDEN_ROWS As Boolean = True) As Integer
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    Dim DGV As DataGridView = DGV_COLUMN.DataGridView, COL_INDEX As Object = DGV_COLUMN.Index, ROW_INDEX As Integer = 0
                    Do While DGV.Rows.Count > ROW_INDEX
                        If UCase(DGV.Item(COL_INDEX, ROW_INDEX).Value) = UCase(FIND_TEXT) AndAlso Not ROW_INDEX = EXCEPTION_ROW AndAlso (INCLUDE_HIDDEN_ROWS OrElse DGV.Item(COL_INDEX, ROW_INDEX).Visible = True) Then Return ROW_INDEX
                        ROW_INDEX += 1
                    Loop : Return -1
                Catch ex As Exception : Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True) : Throw ex : End Try
            End Function
            ''' <summary>
            ''' Returns every matching row index in ascending order, or an empty array when nothing
            ''' matches. The matching rules are the same as in CTL_GET_INDEX.
            ''' </summary>
            Public Shared Function CTL_GET_INDEXES(ByVal DGV_COLUMN As DataGridViewColumn, ByVal FIND_TEXT As String,
                                                       Optional ByVal EXCEPTION_ROW As Integer = -1,
                                                       Optional ByVal INCLUDE_HIDDEN_ROWS As Boolean = True) As Integer()
                Call ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")
                Try
                    Dim ROW_INDEXES() As Integer = {}
                    Dim DGV As DataGridView = DGV_COLUMN.DataGridView, COL_INDEX As Object = DGV_COLUMN.Index, ROW_INDEX As Integer = 0
                    Do While DGV.Rows.Count > ROW_INDEX
                        ' Each match is appended through Toolkit._ARRAY.VAR_PUSH, and the result
                        ' is assigned back to ROW_INDEXES.
                        If UCase(DGV.Item(COL_INDEX, ROW_INDEX).Value) = UCase(FIND_TEXT) And Not ROW_INDEX = EXCEPTION_ROW AndAlso (INCLUDE_HIDDEN_ROWS Or DGV.Item(COL_INDEX, ROW_INDEX).Visible = True) Then ROW_INDEXES = Toolkit._ARRAY.VAR_PUSH(ROW_INDEXES, ROW_INDEX)
                        ROW_INDEX += 1
                    Loop : Return ROW_INDEXES
                Catch ex As Exception : Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True) : Throw ex : End Try
            End Function
        End Class
    End Class
End Class
