' Static helpers for WinForms DataGridView columns and combo-box columns. The column helpers
' remove rows whose values repeat, search a column case-insensitively, sum values, export values
' to a string array, colour or lock columns by their read-only state, number rows, fill values,
' resolve column names or indexes, and generate an ID not yet present in a column.
' CTL_REMOVE_DUPLICATES and CTL_UNIQUE_ID both rely on CTL_ITEM_EXISTS. The combo-box helpers map
' between a cell's stored value and an item position, where items may be "[key, value]" pair text,
' and add items either plainly or through a key/value dictionary that CTL_ADD keeps in one shared
' static cache across calls. Most methods check their arguments before a Try block, then log and
' rethrow any failure; CTL_INDEXES_IS_EXISTS, CTL_GET_SELECTED_INDEX and CTL_SET_SELECTED_INDEX
' log it and return a fallback instead.
Partial Public Class NETOC

    Partial Public Class DataGridViewHelpers
        Partial Public Class _COLUMNS
            ''' <summary>
            ''' Deletes each row whose value in every listed column also appears in some other row
            ''' of that same column. Each column is checked on its own, so a row goes even when its
            ''' matches sit in different rows. All columns are read through the grid of the first
            ''' one. Example: rows (x,1), (X,2), (x,1) over columns A,B; row 0 matches in A (row 1,
            ''' case ignored) and in B (row 2), so it is removed, and the remaining rows (X,2) and
            ''' (x,1) survive because their B values are now unique.
            ''' </summary>
            Public Shared Sub CTL_REMOVE_DUPLICATES(ByVal DGV_COLUMN() As DataGridViewColumn)
                If DGV_COLUMN Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_COLUMN", False)))
                If DGV_COLUMN IsNot Nothing AndAlso DGV_COLUMN.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("DGV_COLUMN", False)))
                Try
                    'set loop refrence
                    With DGV_COLUMN(0).DataGridView
                        'set loop variables
                        Dim newValue As String = ""
                        ' i walks the listed columns and r walks the grid rows; RowCount is read
                        ' again on each pass, so the loop sees the grid shrink.
                        Dim i As Integer = 0
                        Dim r As Integer = 0
                        'increase row number
                        While r < .RowCount
                            ' Restart at the first listed column for every row.
                            i = 0
                            'increase column number
                            While i < DGV_COLUMN.Count
                                'get current value
                                newValue = .Item(DGV_COLUMN(i).Index, r).Value
                                'check if value is available
                                If CTL_ITEM_EXISTS(New DataGridViewColumn() {DGV_COLUMN(i)}, New String() {newValue}, r, True) = False Then
                                    ' The first column with a value found nowhere else keeps the
                                    ' row and ends the column scan early.
                                    Exit While
                                End If
                                'remove all duplicates
                                If i = DGV_COLUMN.Count - 1 Then
                                    ' After RemoveAt the following rows shift up one index; the i
                                    ' += 1 below then equals Count and ends the column loop.
                                    .Rows.RemoveAt(r)
                                    'rely on duplicates again
                                    r -= 1
                                End If
                                'increase column number
                                i += 1
                            End While
                            'increase row number
                            r += 1
                        End While
                    End With
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Scans the column top to bottom and returns True at the first row other than
            ''' EXCEPTION_ROW that matches. A row matches when its cell is unset and FIND_TEXT is
            ''' blank, or when the cell is set and equals FIND_TEXT after both are upper-cased. The
            ''' default EXCEPTION_ROW of -1 excludes no row, since row indexes start at 0.
            ''' </summary>
            Public Shared Function CTL_ITEM_EXISTS(ByVal DGV_COLUMN As DataGridViewColumn, ByVal FIND_TEXT As String, Optional ByVal EXCEPTION_ROW As Integer = -1, Optional ByVal INCLUDE_HIDDEN_ROWS As Boolean = True) As Boolean
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, NameOf(DGV_COLUMN))
                Try
                    With DGV_COLUMN.DataGridView
                        Dim x As Integer = 0
                        While x < .Rows.Count
                            If x <> EXCEPTION_ROW Then
                                If (Toolkit.VariableChecks.VAR_ISSET(.Item(DGV_COLUMN.Index, x).Value) = False AndAlso Toolkit.StringHelper.VAR_IS_BLANK(FIND_TEXT, False)) OrElse (Toolkit.VariableChecks.VAR_ISSET(.Item(DGV_COLUMN.Index, x).Value) AndAlso UCase(.Item(DGV_COLUMN.Index, x).Value) = UCase(FIND_TEXT)) Then
                                    ' Visibility is tested only after a match; with
                                    ' INCLUDE_HIDDEN_ROWS False, a hidden match is skipped and the
                                    ' scan goes on.
                                    If INCLUDE_HIDDEN_ROWS = True OrElse .Item(DGV_COLUMN.Index, x).Visible Then Return True
                                End If
                            End If
                            x += 1
                        End While
                        ' No row matched, including the case of a grid with no rows.
                        Return False
                    End With
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Pairs DGV_COLUMN(x) with FIND_TEXT(x) and returns True as soon as any one pair
            ''' matches, so it is an OR across columns, not a match of one whole row. Both arrays
            ''' must be non-empty and of equal length.
            ''' </summary>
            Public Shared Function CTL_ITEM_EXISTS(ByVal DGV_COLUMN() As DataGridViewColumn, ByVal FIND_TEXT() As String, Optional ByVal EXCEPTION_ROW As Integer = -1, Optional ByVal INCLUDE_HIDDEN_ROWS As Boolean = True) As Boolean
                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(DGV_COLUMN, NameOf(DGV_COLUMN))
                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(FIND_TEXT, NameOf(FIND_TEXT))
                Toolkit.ArgumentValidator.VAR_VALIDATE_MATCH_SIZE({DGV_COLUMN.Count, FIND_TEXT.Count}, {NameOf(DGV_COLUMN), NameOf(FIND_TEXT)})
                Try
                    With DGV_COLUMN(0).DataGridView
                        Dim x As Long = 0
                        While x < DGV_COLUMN.Count
                            ' A Nothing element raises a NullReferenceException whose name carries
                            ' its position, such as "DGV_COLUMN(2)".
                            If DGV_COLUMN(x) Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DGV_COLUMN) & "(" & x & ")", False)))
                            If CTL_ITEM_EXISTS(DGV_COLUMN(x), FIND_TEXT(x), EXCEPTION_ROW, INCLUDE_HIDDEN_ROWS) Then Return True
                            x += 1
                        End While
                        Return False
                    End With
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Adds the numeric value of every row's cell, as converted by VAR_NUMBER_VALUE. Here
            ''' hidden rows are skipped by default, which is the reverse of CTL_ITEM_EXISTS.
            ''' Example: visible cells 2 and 3.5 plus a hidden 10 give 5.5 by default and 15.5 when
            ''' EXCLUDE_HIDDEN_ROWS is False, provided those cells convert to those numbers.
            ''' </summary>
            Public Shared Function CTL_SUM(ByVal DGV_COLUMN As DataGridViewColumn, Optional ByVal EXCLUDE_HIDDEN_ROWS As Boolean = True) As Double
                If DGV_COLUMN Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_COLUMN", False)))
                Try
                    With DGV_COLUMN.DataGridView
                        Dim Column As Object = DGV_COLUMN.Index
                        Dim R As Integer = 0
                        Dim NUMBER_SUM As Double = 0
                        While R < .Rows.Count
                            If EXCLUDE_HIDDEN_ROWS = False OrElse .Rows(R).Visible Then
                                NUMBER_SUM += Toolkit.NumberHelper.VAR_NUMBER_VALUE(.Item(Column, R).Value, "")
                            End If
                            R += 1
                        End While
                        Return NUMBER_SUM
                    End With
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Returns each row's cell text in row order; a grid with no rows yields an empty
            ''' array.
            ''' </summary>
            Public Shared Function CTL_TO_ARRAY(ByVal DGV_COLUMN As DataGridViewColumn) As String()
                If DGV_COLUMN Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DGV_COLUMN), False)))
                Try
                    Dim DGV_CONTROL_ITEMS() As String = {}
                    With DGV_COLUMN.DataGridView
                        Dim C As Integer = DGV_COLUMN.Index
                        Dim i As Integer = 0
                        While i < .RowCount
                            ' VAR_PUSH's result is assigned back, so the array is rebuilt one
                            ' element longer on each row.
                            DGV_CONTROL_ITEMS = Toolkit._ARRAY.VAR_PUSH(DGV_CONTROL_ITEMS, .Item(C, i).Value.ToString)
                            i += 1
                        End While
                    End With
                    Return DGV_CONTROL_ITEMS
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Sets each column's default background. Columns outside OPTIONAL_COLUMNS get
            ''' READ_ONLY_COLOR when the column or the whole grid is read-only, and EDITABLE_COLOR
            ''' otherwise. Columns listed in OPTIONAL_COLUMNS get OPTIONAL_COLOR. Because the colour
            ''' follows the ReadOnly flags as they stand, call CTL_READONLY_AT first when both are
            ''' used.
            ''' </summary>
            Public Shared Sub CTL_COLOR_CODING(ByVal DGV_CONTROL As DataGridView, ByVal READ_ONLY_COLOR As Color, ByVal EDITABLE_COLOR As Color, Optional ByVal OPTIONAL_COLOR As Color = Nothing, Optional OPTIONAL_COLUMNS() As DataGridViewColumn = Nothing)
                If DGV_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DGV_CONTROL), False)))
                Try
                    Dim x As Integer = 0
                    While DGV_CONTROL.ColumnCount > x
                        ' Membership is tested with Contains against the column objects
                        ' themselves, not their names.
                        If OPTIONAL_COLUMNS Is Nothing OrElse OPTIONAL_COLUMNS.Contains(DGV_CONTROL.Columns(x)) = False Then
                            If DGV_CONTROL.Columns(x).ReadOnly = True OrElse DGV_CONTROL.ReadOnly = True Then
                                DGV_CONTROL.Columns(x).DefaultCellStyle.BackColor = READ_ONLY_COLOR
                            Else
                                DGV_CONTROL.Columns(x).DefaultCellStyle.BackColor = EDITABLE_COLOR
                            End If
                        Else
                            ' An omitted OPTIONAL_COLOR is the empty default Color, so listed
                            ' columns then keep whatever background they already had.
                            If OPTIONAL_COLOR <> Nothing Then
                                DGV_CONTROL.Columns(x).DefaultCellStyle.BackColor = OPTIONAL_COLOR
                            End If
                        End If
                        x += 1
                    End While
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Makes every column outside EXCEMPTED_COLS read-only. Exempted columns stay as they
            ''' are, unless LIFT_READ_ONLY_ON_FALSE makes them editable. Example: columns A, B, C
            ''' with exempt {B} and the flag True leave A and C read-only and B editable.
            ''' </summary>
            Public Shared Sub CTL_READONLY_AT(ByVal DGV_CONTROL As DataGridView, Optional ByVal LIFT_READ_ONLY_ON_FALSE As Boolean = False, Optional ByVal EXCEMPTED_COLS() As DataGridViewColumn = Nothing)
                If DGV_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DGV_CONTROL), False)))
                Try
                    Dim x As Integer = 0
                    While DGV_CONTROL.ColumnCount > x
                        If EXCEMPTED_COLS Is Nothing OrElse EXCEMPTED_COLS.Contains(DGV_CONTROL.Columns(x)) = False Then
                            DGV_CONTROL.Columns(x).ReadOnly = True
                        Else
                            If LIFT_READ_ONLY_ON_FALSE = True Then
                                DGV_CONTROL.Columns(x).ReadOnly = False
                            End If
                        End If
                        x += 1
                    End While
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Writes a running row number into the column. The number rises only on counted rows
            ''' but is written on every row, so with hidden rows excluded a hidden row repeats the
            ''' previous number. Example: visible, hidden, visible gives 1, 1, 2 (1, 2, 3 when not
            ''' excluded), and a hidden first row gets 0.
            ''' </summary>
            Public Shared Sub CTL_ROWCOUNT_PRINT(ByVal DGV_COLUMN As DataGridViewColumn, Optional ByVal EXCLUDE_HIDDEN_ROWS As Boolean = True)
                If DGV_COLUMN Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_COLUMN", False)))
                Try
                    With DGV_COLUMN.DataGridView
                        Dim Col As Integer = DGV_COLUMN.Index
                        Dim count As Integer = 0
                        Dim r As Integer = 0
                        While r < .RowCount
                            If EXCLUDE_HIDDEN_ROWS = False OrElse .Rows(r).Visible = True Then
                                count += 1
                            End If
                            ' Assignment overwrites whatever the column held before.
                            .Item(Col, r).Value = count
                            r += 1
                        End While
                    End With
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Overwrites the column's cell in every row, hidden or not, with the same
            ''' VALUE_TO_FILL object.
            ''' </summary>
            Public Shared Sub CTL_FILL_VALUES(ByVal DGV_COLUMN As DataGridViewColumn, ByVal VALUE_TO_FILL As Object)
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, NameOf(DGV_COLUMN))
                Try
                    With DGV_COLUMN.DataGridView
                        Dim Col As Integer = DGV_COLUMN.Index
                        For x As Integer = 0 To .Rows.Count - 1 Step 1
                            .Item(Col, x).Value = VALUE_TO_FILL
                        Next
                    End With
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Looks up a column by name and returns -1 when no column has that name.
            ''' </summary>
            Public Shared Function CTL_GET_COLUMN_INDEX(ByVal DGV_CONTROL As DataGridView, ByVal COLUMN_NAME As String) As Integer
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, NameOf(DGV_CONTROL))
                Try
                    If DGV_CONTROL.Columns.Contains(COLUMN_NAME) Then
                        Return DGV_CONTROL.Columns(COLUMN_NAME).Index
                    End If
                    Return -1
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Returns True only if every entry resolves to a column. Numeric text is read as a
            ''' position and must be a whole number from 0 to Columns.Count - 1; any other text must
            ''' be a column name. Example with three columns: {"1", "Name"} is True if "Name"
            ''' exists, while "2.5" or "3" gives False. A column whose name is numeric text is
            ''' therefore only reachable by position. An error inside the loop is logged at MODERATE
            ''' and returns False.
            ''' </summary>
            Public Shared Function CTL_INDEXES_IS_EXISTS(ByVal DGV_CONTROL As DataGridView, ByVal COLUMN_INDEX() As String) As Boolean
                If DGV_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DGV_CONTROL), False)))
                If COLUMN_INDEX Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(COLUMN_INDEX), False)))
                If COLUMN_INDEX.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL(NameOf(COLUMN_INDEX), False)))
                Try
                    Dim COLUMN_NUMBER As Integer = 0
                    While COLUMN_INDEX.Count > COLUMN_NUMBER
                        If Toolkit.NumberHelper.VAR_IS_NUMERIC(COLUMN_INDEX(COLUMN_NUMBER)) = True Then
                            Dim INDEX_VALUE As Double = Toolkit.NumberHelper.VAR_NUMBER_VALUE(COLUMN_INDEX(COLUMN_NUMBER), "")
                            ' Rejects negative, fractional and past-the-end positions.
                            If INDEX_VALUE < 0 OrElse INDEX_VALUE <> Math.Floor(INDEX_VALUE) OrElse INDEX_VALUE >= DGV_CONTROL.Columns.Count Then Return False
                        Else
                            If DGV_CONTROL.Columns.Contains(COLUMN_INDEX(COLUMN_NUMBER)) = False Then
                                Return False
                            End If
                        End If
                        COLUMN_NUMBER += 1
                    End While
                    Return True
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False) : Return False
                End Try
            End Function
            ''' <summary>
            ''' Builds an ID from the time of day (hours through microseconds, "HHmmssffffff")
            ''' followed by the text of VAR_RANDOM(1, 100, 3). It retries until the result is
            ''' positive and not already present in the column. Uniqueness is checked only against
            ''' the column's current values, case-insensitively and including hidden rows.
            ''' </summary>
            Public Shared Function CTL_UNIQUE_ID(ByVal DGV_COLUMN As DataGridViewColumn) As Long
                If DGV_COLUMN Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DGV_COLUMN), False)))
                Try
                    Dim newDateTime As Date
                    Dim GeneratedID As Long = 0
                    ' GeneratedID starts at 0, so the loop body always runs at least once.
                    While GeneratedID <= 0 OrElse CTL_ITEM_EXISTS({DGV_COLUMN}, {CStr(GeneratedID)}) = True
                        newDateTime = Date.Now
                        ' The concatenated digits are read as a number, so a leading zero, as in
                        ' "090507123456" at 09:05:07.123456, drops out of the ID.
                        GeneratedID = CType(Toolkit.NumberHelper.VAR_NUMBER_VALUE(newDateTime.ToString("HHmmssffffff") & Toolkit.NumberHelper.VAR_RANDOM(1, 100, 3), ""), Long)
                    End While
                    Return GeneratedID
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
        End Class
        Partial Public Class ComboBoxColumns
            ''' <summary>
            ''' One dictionary is shared by every caller and every column. Each dictionary-mode
            ''' CTL_ADD replaces it with the dictionary it just used, and it stays Nothing until
            ''' that first happens.
            ''' </summary>
            Private Shared CASHED_DICTIONARY As Dictionary(Of String, String)
            ''' <summary>
            ''' Finds the item position of the cell's current value. If the first item tests as
            ''' dictionary text, every item is treated as "[key, value]" text and the cell's Value
            ''' as the key. Otherwise the Value is looked up directly with IndexOf. No items, no
            ''' match or any error all give -1.
            ''' </summary>
            Public Shared Function CTL_GET_SELECTED_INDEX(ByVal DG_ComboBoxCell As DataGridViewComboBoxCell) As Integer
                If DG_ComboBoxCell Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DG_ComboBoxCell), False)))
                Try
                    If DG_ComboBoxCell.Items.Count <= 0 Then Return -1
                    If Toolkit._DICTIONARY.VAR_IS_DICTIONARY_VALUE(DG_ComboBoxCell.Items(0).ToString) = True Then
                        ' The prefix includes the comma and space, so key 1 matches "[1, Apple]"
                        ' but not "[10, Pear]".
                        Dim find_value As String = "[" & DG_ComboBoxCell.Value & ", "
                        Dim i As Integer = 0
                        While DG_ComboBoxCell.Items.Count > i
                            ' The length test requires text after the prefix, so an item
                            ' consisting only of the prefix is not taken as a match.
                            If Len(DG_ComboBoxCell.Items(i).ToString) > Len(find_value) AndAlso Left(DG_ComboBoxCell.Items(i).ToString, Len(find_value)) = find_value Then
                                Return i
                            End If
                            i += 1
                        End While
                        Toolkit.Logger.VAR_WARNING(System.Reflection.MethodBase.GetCurrentMethod().Name, "SelectedIndex of Key: " & DG_ComboBoxCell.Value & ", does not found.")
                        Return -1
                    Else
                        Return DG_ComboBoxCell.Items.IndexOf(DG_ComboBoxCell.Value)
                    End If
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False) : Return -1
                End Try
            End Function
            ''' <summary>
            ''' Sets the cell's Value from the item at SELECTED_INDEX. For dictionary text this is
            ''' the first element VAR_READ_DICTIONARY_VALUE returns for that item; otherwise it is
            ''' the item itself. Errors inside the Try are logged at MODERATE and give False.
            ''' </summary>
            Public Shared Function CTL_SET_SELECTED_INDEX(ByVal DG_ComboBoxCell As DataGridViewComboBoxCell, ByVal SELECTED_INDEX As Integer) As Boolean
                If DG_ComboBoxCell Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DG_ComboBoxCell), False)))
                ' Only the upper bound is checked here; a negative index fails when the item is
                ' read inside the Try, so the call returns False instead of throwing.
                If DG_ComboBoxCell.Items.Count <= SELECTED_INDEX Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentOutOfRangeException)(New ArgumentOutOfRangeException(Toolkit._ERROR.VAR_ARGUMENT_OUT_OF_RANGE_EXCEPTION("SELECTED_INDEX : " & SELECTED_INDEX, False)))
                If DG_ComboBoxCell.Items.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE(NameOf(DG_ComboBoxCell), False)))
                Try
                    If Toolkit._DICTIONARY.VAR_IS_DICTIONARY_VALUE(DG_ComboBoxCell.Items(SELECTED_INDEX).ToString) Then
                        DG_ComboBoxCell.Value = Toolkit._DICTIONARY.VAR_READ_DICTIONARY_VALUE(DG_ComboBoxCell.Items(SELECTED_INDEX).ToString)(0)
                    Else
                        DG_ComboBoxCell.Value = DG_ComboBoxCell.Items(SELECTED_INDEX)
                    End If
                    Return True
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False) : Return False
                End Try
            End Function
            ''' <summary>
            ''' Returns the cell's formatted text, which is the display text rather than the stored
            ''' Value.
            ''' </summary>
            Public Shared Function CTL_SELECTED_TEXT(ByVal DG_ComboBoxCell As DataGridViewComboBoxCell) As String
                Try
                    Return DG_ComboBoxCell.FormattedValue.ToString
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Without ADD_AS_DICTIONARY, only ITEM_VAL is added as an item, but ITEM_KEY must
            ''' still be non-blank. In dictionary mode the pair is added to the column's bound
            ''' dictionary, or to the shared cache, and that dictionary is rebound to the column. To
            ''' add many pairs, pass DO_NOT_BIND True on all but the last call and
            ''' USE_CASHED_DICTIONARY True on all but the first. Starting a batch from the cache
            ''' would carry over pairs left from another column.
            ''' </summary>
            Public Shared Function CTL_ADD(ByVal DG_ComboBoxColumn As DataGridViewComboBoxColumn, ByVal ITEM_KEY As String, ByVal ITEM_VAL As String, Optional ByVal ADD_AS_DICTIONARY As Boolean = False, Optional ByVal USE_CASHED_DICTIONARY As Boolean = False, Optional ByVal DO_NOT_BIND As Boolean = False) As Boolean
                If DG_ComboBoxColumn Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DG_ComboBoxColumn), False)))
                If Toolkit.StringHelper.VAR_IS_BLANK(ITEM_KEY, False) Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL(NameOf(ITEM_KEY), False)))
                If ITEM_VAL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL(NameOf(ITEM_VAL), False)))
                Try
                    If ADD_AS_DICTIONARY = False Then
                        DG_ComboBoxColumn.Items.Add(ITEM_VAL)
                    Else
                        Dim C As Dictionary(Of String, String) = Nothing
                        If USE_CASHED_DICTIONARY = False Then
                            C = NETOC._DICTIONARY.VAR_GET_BINDED_DICTIONARY(DG_ComboBoxColumn)
                        Else
                            C = CASHED_DICTIONARY
                        End If
                        ' When the source has no dictionary yet, a new empty one is started.
                        If C Is Nothing Then C = New Dictionary(Of String, String)
                        ITEM_KEY = Toolkit.StringHelper.VAR_FIX(ITEM_KEY, Nothing, -1, -1, "0", False)
                        ITEM_VAL = Toolkit.StringHelper.VAR_FIX(ITEM_VAL, Nothing, -1, -1, "0", False)
                        ' Dictionary.Add rejects a duplicate key with an ArgumentException, which
                        ' is logged and rethrown before the cache is touched.
                        C.Add(ITEM_KEY, ITEM_VAL)
                        ' The cache is updated whether or not the dictionary is bound, which lets
                        ' the next cached call continue it.
                        CASHED_DICTIONARY = C
                        If DO_NOT_BIND = False Then
                            NETOC._DICTIONARY.VAR_BIND_DICTIONARY(DG_ComboBoxColumn, C)
                        End If
                    End If
                    Return True
                Catch ex As Exception : Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                End Try
            End Function
        End Class
    End Class

End Class
