' Row helpers for a DataGridView. CTL_READONLY_WHERE walks each row from index 0 up to RowCount
' and asks the private CTL_APPLY_CONDITIONALS whether that row meets the per-column conditions,
' then locks the rows that match and, on request, unlocks the rest. Conditions come as parallel
' arrays: entry i of the equals, less-than and greater-than arrays applies to column i of the
' column array. CTL_SWAP exchanges the cell values of two rows of one grid, column by column.
' Failures inside each Try are logged through Toolkit.Logger at low level and then thrown again.
Partial Public Class NETOC
    Partial Public Class DataGridViewHelpers
        Partial Public Class _ROWS


            ''' <summary>
            ''' Marks rows read-only when they pass CTL_APPLY_CONDITIONALS. With no column array
            ''' every row passes, so every row is locked. When LIFT_READ_ONLY_ON_FALSE is True, rows
            ''' that fail are set back to editable; otherwise their ReadOnly state is left as it
            ''' was. Rows listed in EXCEPTED_ROW_INDEX always fail the test, so they are only
            ''' changed when lifting is on.
            ''' </summary>
            Public Shared Sub CTL_READONLY_WHERE(ByVal DGV_CONTROL As DataGridView, _
                                                 Optional ByVal LIFT_READ_ONLY_ON_FALSE As Boolean = False, _
                                                 Optional ByVal VALIDATE_COLUMN_ARRAY() As DataGridViewColumn = Nothing, _
                                                 Optional ByVal IS_EQUALS_TO_ARRAY() As String = Nothing, _
                                                 Optional ByVal IS_LESS_THAN_ARRAY() As String = Nothing, _
                                                 Optional ByVal IS_GREATER_THAN_ARRAY() As String = Nothing, _
                                                 Optional ByVal EXCEPTED_ROW_INDEX() As Integer = Nothing)

                ' The null grid is rejected before the Try, so this error is raised without going
                ' through the logger below.
                If DGV_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CONTROL", False)))
                Try

                    Dim DGV_ROWS_INDEX As Integer = 0

                    ' RowCount is read again on every pass of the loop rather than cached.
                    While DGV_ROWS_INDEX < DGV_CONTROL.RowCount
                        If CTL_APPLY_CONDITIONALS(VALIDATE_COLUMN_ARRAY, DGV_ROWS_INDEX, IS_EQUALS_TO_ARRAY, IS_LESS_THAN_ARRAY, IS_GREATER_THAN_ARRAY, EXCEPTED_ROW_INDEX) Then
                            ' When AllowUserToAddRows is on, the last row is the grid's new-row
                            ' placeholder; it is skipped here and its ReadOnly state is never
                            ' changed.
                            If Not DGV_CONTROL.AllowUserToAddRows OrElse DGV_CONTROL.RowCount - 1 <> DGV_ROWS_INDEX Then
                                DGV_CONTROL.Rows(DGV_ROWS_INDEX).ReadOnly = True
                            End If
                        Else
                            ' The same placeholder guard applies when lifting read-only, so only
                            ' real rows are unlocked.
                            If LIFT_READ_ONLY_ON_FALSE AndAlso (Not DGV_CONTROL.AllowUserToAddRows OrElse DGV_CONTROL.RowCount - 1 <> DGV_ROWS_INDEX) Then
                                DGV_CONTROL.Rows(DGV_ROWS_INDEX).ReadOnly = False
                            End If

                        End If
                        DGV_ROWS_INDEX += 1
                    End While

                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Returns True only when the row passes every condition on every listed column, so the
            ''' conditions are combined with AND. Parameters are checked outside the Try: condition
            ''' arrays given without a column array raise NullReferenceException, an empty array
            ''' raises ArgumentException, and any condition array whose length differs from the
            ''' column array raises ArgumentException.
            ''' </summary>
            Private Shared Function CTL_APPLY_CONDITIONALS(ByVal VALIDATE_COLUMN_ARRAY() As DataGridViewColumn, ByVal ROW_INDEX As Integer, ByVal IS_EQUALS_TO_ARRAY() As String, ByVal IS_LESS_THAN_ARRAY() As String, ByVal IS_GREATER_THAN_ARRAY() As String, ByVal EXCEPTED_ROW_INDEX() As Integer) As Boolean
                If VALIDATE_COLUMN_ARRAY Is Nothing AndAlso (IS_EQUALS_TO_ARRAY IsNot Nothing OrElse IS_LESS_THAN_ARRAY IsNot Nothing OrElse IS_GREATER_THAN_ARRAY IsNot Nothing) Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("VALIDATE_COLUMN_ARRAY", False)))

                'parameter checking
                If VALIDATE_COLUMN_ARRAY IsNot Nothing AndAlso VALIDATE_COLUMN_ARRAY.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("VALIDATE_COLUMN_ARRAY", False)))
                If IS_EQUALS_TO_ARRAY IsNot Nothing AndAlso IS_EQUALS_TO_ARRAY.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("IS_EQUALS_TO_ARRAY", False)))
                If IS_LESS_THAN_ARRAY IsNot Nothing AndAlso IS_LESS_THAN_ARRAY.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("IS_LESS_THAN_ARRAY", False)))
                If IS_GREATER_THAN_ARRAY IsNot Nothing AndAlso IS_GREATER_THAN_ARRAY.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("IS_GREATER_THAN_ARRAY", False)))
                If (VALIDATE_COLUMN_ARRAY IsNot Nothing AndAlso IS_EQUALS_TO_ARRAY IsNot Nothing AndAlso VALIDATE_COLUMN_ARRAY.Count <> IS_EQUALS_TO_ARRAY.Count) _
                    OrElse (VALIDATE_COLUMN_ARRAY IsNot Nothing AndAlso IS_LESS_THAN_ARRAY IsNot Nothing AndAlso VALIDATE_COLUMN_ARRAY.Count <> IS_LESS_THAN_ARRAY.Count) _
                    OrElse (VALIDATE_COLUMN_ARRAY IsNot Nothing AndAlso IS_GREATER_THAN_ARRAY IsNot Nothing AndAlso VALIDATE_COLUMN_ARRAY.Count <> IS_GREATER_THAN_ARRAY.Count) Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH("VALIDATE_COLUMN/IS_EQUALS_TO_ARRAY/IS_LESS_THAN_ARRAY/IS_GREATER_THAN_ARRAY", False)))
                End If

                Try

                    ' No columns, or Nothing as the first column, leaves nothing to test, so the
                    ' row counts as a match.
                    If VALIDATE_COLUMN_ARRAY Is Nothing OrElse VALIDATE_COLUMN_ARRAY.Count <= 0 OrElse VALIDATE_COLUMN_ARRAY(0) Is Nothing Then Return True

                    ' Cells are read from the grid that owns the first column, not from the grid
                    ' handed to CTL_READONLY_WHERE, so the listed columns are expected to belong
                    ' to that same grid.
                    With VALIDATE_COLUMN_ARRAY(0).DataGridView
                        Dim COLUMN_ARRAY_INDEX As Long = 0
                        While COLUMN_ARRAY_INDEX < VALIDATE_COLUMN_ARRAY.Count
                            ' An excepted row takes the Else branch and returns False on the first
                            ' column, so it never matches.
                            If EXCEPTED_ROW_INDEX Is Nothing OrElse Not EXCEPTED_ROW_INDEX.Contains(ROW_INDEX) Then
                                If VALIDATE_COLUMN_ARRAY(COLUMN_ARRAY_INDEX) IsNot Nothing Then
                                    ' An empty expected value skips the equality test for this
                                    ' column. A numeric expected value is compared as a number, so
                                    ' with "5" expected a cell holding 5.0 passes; a non-numeric
                                    ' expected value is compared directly with the cell value.
                                    If IS_EQUALS_TO_ARRAY IsNot Nothing AndAlso Len(IS_EQUALS_TO_ARRAY(COLUMN_ARRAY_INDEX)) > 0 AndAlso Toolkit.NumberHelper.VAR_IS_NUMERIC(IS_EQUALS_TO_ARRAY(COLUMN_ARRAY_INDEX)) AndAlso Toolkit.NumberHelper.VAR_NUMBER_VALUE(.Item(VALIDATE_COLUMN_ARRAY(COLUMN_ARRAY_INDEX).Index, ROW_INDEX).Value, "") <> Toolkit.NumberHelper.VAR_NUMBER_VALUE(IS_EQUALS_TO_ARRAY(COLUMN_ARRAY_INDEX), "") Then
                                        Return False
                                    ElseIf IS_EQUALS_TO_ARRAY IsNot Nothing AndAlso Len(IS_EQUALS_TO_ARRAY(COLUMN_ARRAY_INDEX)) > 0 AndAlso Not Toolkit.NumberHelper.VAR_IS_NUMERIC(IS_EQUALS_TO_ARRAY(COLUMN_ARRAY_INDEX)) AndAlso .Item(VALIDATE_COLUMN_ARRAY(COLUMN_ARRAY_INDEX).Index, ROW_INDEX).Value <> IS_EQUALS_TO_ARRAY(COLUMN_ARRAY_INDEX) Then
                                        Return False
                                    End If
                                End If
                                ' Bounds are strict: with a less-than bound of "10", cell values
                                ' 10 and 12 fail and 9 passes. The greater-than test still runs
                                ' when this one does not return, so with both bounds given, e.g.
                                ' less "10" and greater "2", only values strictly between them
                                ' pass.
                                If (IS_LESS_THAN_ARRAY IsNot Nothing AndAlso Len(IS_LESS_THAN_ARRAY(COLUMN_ARRAY_INDEX)) > 0) AndAlso (Toolkit.NumberHelper.VAR_NUMBER_VALUE(.Item(VALIDATE_COLUMN_ARRAY(COLUMN_ARRAY_INDEX).Index, ROW_INDEX).Value, "") >= Toolkit.NumberHelper.VAR_NUMBER_VALUE(IS_LESS_THAN_ARRAY(COLUMN_ARRAY_INDEX), "")) Then
                                    Return False
                                ElseIf (IS_GREATER_THAN_ARRAY IsNot Nothing AndAlso Len(IS_GREATER_THAN_ARRAY(COLUMN_ARRAY_INDEX)) > 0) AndAlso (Toolkit.NumberHelper.VAR_NUMBER_VALUE(.Item(VALIDATE_COLUMN_ARRAY(COLUMN_ARRAY_INDEX).Index, ROW_INDEX).Value, "") <= Toolkit.NumberHelper.VAR_NUMBER_VALUE(IS_GREATER_THAN_ARRAY(COLUMN_ARRAY_INDEX), "")) Then
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                            COLUMN_ARRAY_INDEX += 1
                        End While
                        ' Reached only after every column has passed all of its conditions.
                        Return True
                    End With
                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Swaps contents rather than moving row objects: for each column the current row's
            ''' value goes into a temporary, the destination value is copied over it, then the
            ''' temporary is written to the destination. Both rows keep their positions and their
            ''' own row settings. Both must be non-null and belong to the same grid, which is
            ''' checked before the Try.
            ''' </summary>
            Public Shared Sub CTL_SWAP(ByVal CURRENT_DGV_ROW As DataGridViewRow, ByVal DESTINATION_DGV_ROW As DataGridViewRow, Optional ByVal KEEP_CURRENT_CELL As Boolean = True, Optional ByVal HIGHLIGHT_CURRENT_ROW As Boolean = False)

                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CURRENT_DGV_ROW, "CURRENT_DGV_ROW")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DESTINATION_DGV_ROW, "DESTINATION_DGV_ROW")
                If CURRENT_DGV_ROW.DataGridView IsNot DESTINATION_DGV_ROW.DataGridView Then Throw New Exception(Toolkit._ERROR.VAR_RAISERROR("Cannot assign Rows from different DataGridView"))

                Try

                    Dim CTL_TEMP_VALUE As Object

                    With CURRENT_DGV_ROW.DataGridView

                        Dim COL_INDEX As Integer = 0
                        Dim CURRENT_ROW_INDEX As Integer = CURRENT_DGV_ROW.Index
                        Dim DESTINATION_ROW_INDEX As Integer = DESTINATION_DGV_ROW.Index

                        While .ColumnCount > COL_INDEX
                            CTL_TEMP_VALUE = .Item(COL_INDEX, CURRENT_ROW_INDEX).Value
                            .Item(COL_INDEX, CURRENT_ROW_INDEX).Value = .Item(COL_INDEX, DESTINATION_ROW_INDEX).Value
                            .Item(COL_INDEX, DESTINATION_ROW_INDEX).Value = CTL_TEMP_VALUE
                            COL_INDEX += 1
                        End While

                    End With


                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

        End Class
    End Class
End Class
