' Manages a DataGridView laid out with a vertical header, where each added row shows a caption in
' one header column and its value cells are bound to named fields. CTL_ADD_FIELD appends rows and
' records in the shared mapped array each field name against a "column:row" coordinate string.
' CTL_VALUE, CTL_ADD_FROM_QUERY and CTL_TO_DATASET later split that string to reach the cell.
' Values move into the grid from a DataSet through CTL_ADD_FROM_QUERY and back out through
' CTL_TO_DATASET and CTL_TO_MAPPED_ARRAY, both converting by the type string kept per value
' column, which CTL_GET_CACHE_INDEX locates. The cached grid, header column, value columns and
' type strings are read by every instance method, so they must hold data first, and fields must be
' added before they are read or filled. A separate shared overload pair fills a different layout,
' where one grid column holds field names and another receives their values.
Imports NETLIB.NETCLASS.Toolkit._ARRAY
Imports NETLIB.NETCLASS.Toolkit.ArgumentValidator
Imports NETLIB.NETCLASS.Toolkit._DATETIME
Imports NETLIB.NETCLASS.Toolkit.StringHelper
Imports NETLIB.NETCLASS.Toolkit.VariableChecks
Imports NETLIB.NETCLASS.Toolkit.NumberHelper
Imports NETLIB.NETCLASS.Toolkit.Logger
Imports NETLIB.NETCLASS.Toolkit._ERROR
Imports NETLIB.NETCLASS.NETOC._COMMON
Imports NETLIB.NETCLASS.NETOC.DataGridViewHelpers._TYPE
Partial Public Class NETOC
    Partial Public Class DataGridViewHelpers
        Partial Public Class _VHEADER
            ''' <summary>
            ''' Grid that every instance method works on; each of them checks it with
            ''' VAR_VALIDATE_DISPOSED before touching anything else.
            ''' </summary>
            Private CACHE_DATAGRIDVIEW_CONTROL As DataGridView
            ''' <summary>
            ''' Column whose cell in each added row receives that row's caption (HEADER_VALUE).
            ''' </summary>
            Private CACHE_DATAGRIDVIEW_HEADER_COLUMN As DataGridViewColumn
            ''' <summary>
            ''' Columns that hold field values; position i pairs with FIELD_NAMES(i) in
            ''' CTL_ADD_FIELD and with CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(i).
            ''' </summary>
            Private CACHE_DATAGRIDVIEW_VALUE_COLUMNS() As DataGridViewColumn
            ''' <summary>
            ''' Type string per value column, in the same order as CACHE_DATAGRIDVIEW_VALUE_COLUMNS;
            ''' it is reached through CTL_GET_CACHE_INDEX and decides how values are converted on
            ''' import and export.
            ''' </summary>
            Private CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE() As String
            ''' <summary>
            ''' Rows added with IS_HEADER = True, in the order they were added; these rows get no
            ''' field mappings.
            ''' </summary>
            Private CACHE_DATAGRIDVIEW_HEADER_ROWS() As DataGridViewRow
            ''' <summary>
            ''' Maps each field name to a "columnIndex:rowIndex" string; CTL_TO_DATASET reads it by
            ''' position as well as by key, so its output columns follow that positional order.
            ''' </summary>
            Private CACHE_MAPPED_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY
            ''' <summary>
            ''' Appends one row: a bold, grey, read-only section row when IS_HEADER is True,
            ''' otherwise a value row whose cells are registered under FIELD_NAMES. Errors are
            ''' logged through VAR_REPORT_ERROR at LOW level and rethrown, the same pattern every
            ''' method here uses.
            ''' </summary>
            Public Sub CTL_ADD_FIELD(ByVal HEADER_VALUE As String, ByVal FIELD_NAMES() As String, Optional ByVal TOOLTIP_TEXT As String = "", Optional ByVal IS_HEADER As Boolean = False)
                '---------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")
                ' Section rows map no cells, so only value rows must supply exactly one name per
                ' value column, e.g. three value columns need three names.
                If IS_HEADER = False Then
                    VAR_VALIDATE_EMPTY(FIELD_NAMES, "FIELD_NAMES")
                    VAR_VALIDATE_MATCH_SIZE({CACHE_DATAGRIDVIEW_VALUE_COLUMNS.Count, FIELD_NAMES.Count}, {"CACHE_DATAGRIDVIEW_VALUE_COLUMNS", "VALUE_COLUMNS"})
                End If
                VAR_VALIDATE_NULL(HEADER_VALUE, "HEADER_VALUE")
                '---------------------------------------------------------------------------------------------------------
                Try
                    Dim COUNTER As Integer = 0
                    Dim _COUNT As Long = 0
                    Dim ARRAY_INDEX As Integer = 0
                    ' Add returns the new row's index, above any new-row placeholder. Its header
                    ' cell receives HEADER_VALUE.
                    ARRAY_INDEX = CACHE_DATAGRIDVIEW_CONTROL.Rows.Add()
                    ' Caption goes into the header column of the new row; the value cells stay
                    ' empty until filled by CTL_VALUE or CTL_ADD_FROM_QUERY.
                    CACHE_DATAGRIDVIEW_CONTROL.Item(CACHE_DATAGRIDVIEW_HEADER_COLUMN.Index, ARRAY_INDEX).Value = HEADER_VALUE
                    ' A non-blank tooltip is set on every cell of the row, the header column
                    ' included; a blank one leaves all tooltips untouched.
                    If VAR_IS_BLANK(TOOLTIP_TEXT, True) = False Then
                        Do While CACHE_DATAGRIDVIEW_CONTROL.ColumnCount > COUNTER
                            CACHE_DATAGRIDVIEW_CONTROL.Item(COUNTER, ARRAY_INDEX).ToolTipText = TOOLTIP_TEXT : COUNTER += 1
                        Loop
                    End If
                    If IS_HEADER = True Then
                        ' The bold font is derived from the row's current default font through
                        ' CTL_PREPARE_FONT, and the row is made read-only so the section caption
                        ' cannot be edited.
                        Dim NEW_FONT As Font = CTL_PREPARE_FONT(CACHE_DATAGRIDVIEW_CONTROL, CACHE_DATAGRIDVIEW_CONTROL.Rows(ARRAY_INDEX).DefaultCellStyle.Font, Nothing, Nothing, FontStyle.Bold, FontStyle.Regular)
                        CACHE_DATAGRIDVIEW_CONTROL.Rows(ARRAY_INDEX).DefaultCellStyle.Font = NEW_FONT
                        CACHE_DATAGRIDVIEW_CONTROL.Rows(ARRAY_INDEX).DefaultCellStyle.BackColor = Color.LightGray
                        CACHE_DATAGRIDVIEW_CONTROL.Rows(ARRAY_INDEX).ReadOnly = True
                    End If
                    If IS_HEADER = True Then
                        CACHE_DATAGRIDVIEW_HEADER_ROWS = VAR_PUSH(CACHE_DATAGRIDVIEW_HEADER_ROWS, CACHE_DATAGRIDVIEW_CONTROL.Rows(ARRAY_INDEX))
                    End If
                    If IS_HEADER = False Then
                        Do Until _COUNT = FIELD_NAMES.Count
                            ' Example: FIELD_NAMES {"NAME","CODE"}, value columns at grid indexes
                            ' 1 and 2, new row index 4, gives "NAME" → "1:4" and "CODE" → "2:4".
                            ' Column comes first and row second, and every reader splits in that
                            ' order.
                            CACHE_MAPPED_ARRAY.VAR_ADD(FIELD_NAMES(CInt(_COUNT)), CACHE_DATAGRIDVIEW_VALUE_COLUMNS(CInt(_COUNT)).Index & ":" & ARRAY_INDEX)
                            _COUNT += 1
                        Loop
                        ' Runs only after the row's mappings are registered, and only for value
                        ' rows.
                        Call CTL_APPLY_INPUT_ADJUSTMENTS(ARRAY_INDEX)
                    End If
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Sub
            ''' <summary>
            ''' Reads a mapped cell, writing FIELD_VALUE to it first when one is given, and returns
            ''' the cell's value as it stands after the write.
            ''' </summary>
            Public Function CTL_VALUE(ByVal FIELD_NAME As String, Optional ByVal FIELD_VALUE As Object = Nothing) As Object
                '---------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")
                VAR_VALIDATE_NULL(FIELD_NAME, "FIELD_NAME")
                '---------------------------------------------------------------------------------------------------------
                If CACHE_MAPPED_ARRAY.VAR_CONTAINS_KEY(FIELD_NAME) = False Then Call VAR_VALIDATE_ITEM_NOT_EXISTS(FIELD_NAME, "FIELD_NAME", "DatGridView Vertical Header Class")
                Try
                    Dim EXPLODED_STRING() As String = CACHE_MAPPED_ARRAY.VAR_READ(FIELD_NAME).ToString.Split(":")
                    ' The stored coordinate must split into exactly two parts; anything else
                    ' raises an exception naming the stored text.
                    If EXPLODED_STRING.Count <> 2 Then Throw New Exception("Invalid MappedArray Cell Coordinates : [" & CACHE_MAPPED_ARRAY.VAR_READ(FIELD_NAME) & "]")
                    ' ROW_INDEX receives the first part, which CTL_ADD_FIELD writes as the column
                    ' index, and Item takes the column first, so Item(ROW_INDEX, COLUMN_INDEX)
                    ' addresses the mapped cell; "1:4" means column 1, row 4.
                    Dim ROW_INDEX As Integer = CInt(VbConversions.NVALI(EXPLODED_STRING(0), ""))
                    Dim COLUMN_INDEX As Integer = CInt(VbConversions.NVALI(EXPLODED_STRING(1), ""))
                    ' With FIELD_VALUE omitted the call is a pure read.
                    If VAR_ISSET(FIELD_VALUE) = True Then
                        CACHE_DATAGRIDVIEW_CONTROL.Item(ROW_INDEX, COLUMN_INDEX).Value = FIELD_VALUE
                    End If
                    Return CACHE_DATAGRIDVIEW_CONTROL.Item(ROW_INDEX, COLUMN_INDEX).Value
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Function
            ''' <summary>
            ''' Fills the mapped cells from a DataSet, converting each value according to the kind
            ''' of the cell's column and, for text boxes, the column's type string.
            ''' </summary>
            Public Sub CTL_ADD_FROM_QUERY(ByVal DATA_SET As DataSet, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing)
                '---------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")
                VAR_VALIDATE_NULL(DATA_SET, "DATA_SET")
                ' CUSTOM_BOOLEAN_VALUE is either empty or a pair {true text, false text}; any
                ' other length goes to VAR_VALIDATE_FORMAT.
                If VAR_EMPTY(CUSTOM_BOOLEAN_VALUE) = True OrElse CUSTOM_BOOLEAN_VALUE.Count = 2 Then
                    '#> Success - DO NOTHING
                Else
                    Call VAR_VALIDATE_FORMAT("CUSTOM_BOOLEAN_VALUE", "Array with only TWO ITEMS [TRUE, FALSE]")
                End If
                '---------------------------------------------------------------------------------------------------------
                Try
                    Dim DATA_ROW As Object = Nothing
                    Dim DATA_CELL As DataGridViewCell = Nothing
                    Dim CACHE_CELL_COORDINATE() As String = Nothing
                    Dim CACHE_INDEX As Integer = 0
                    Dim ARRAY_INDEX As Integer = 1
                    Dim MAPPED_KEY() As String = CACHE_MAPPED_ARRAY.VAR_KEYS()
                    ' Walks the keys from 1 up to VAR_COUNT - 1. CTL_TO_DATASET walks the
                    ' same range, so import and export cover the same entries.
                    Do Until CACHE_MAPPED_ARRAY.VAR_COUNT <= ARRAY_INDEX
                        '> Skip Keys not found in Dataset
                        If NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_SET, MAPPED_KEY(ARRAY_INDEX)) = False Then
                            ' Fields absent from the DataSet keep their current cell values, so a
                            ' partial query only updates what it returns. The index must be
                            ' advanced here because Continue Do skips the increment at the end of
                            ' the loop.
                            ARRAY_INDEX += 1
                            Continue Do
                        End If
                        CACHE_CELL_COORDINATE = (CACHE_MAPPED_ARRAY.VAR_READ(MAPPED_KEY(ARRAY_INDEX)).ToString.Split(":"))
                        If CACHE_CELL_COORDINATE.Count <> 2 Then Throw New Exception("Invalid MappedArray Cell Coordinates : [" & CACHE_MAPPED_ARRAY.VAR_READ(MAPPED_KEY(ARRAY_INDEX)) & "]")
                        ' The first coordinate part is the column, matching the order
                        ' CTL_ADD_FIELD writes.
                        DATA_CELL = CACHE_DATAGRIDVIEW_CONTROL.Item(VbConversions.NVALI(CACHE_CELL_COORDINATE(0), ""), VbConversions.NVALI(CACHE_CELL_COORDINATE(1), ""))
                        DATA_ROW = NETRC._DATASET._READER.REF_FETCH(DATA_SET, MAPPED_KEY(ARRAY_INDEX))
                        ' Checkbox with a custom pair such as {"Y","N"}: "Y" gives True and any
                        ' other value, "N" included, gives False; only the first item is compared.
                        ' Without a pair NVALBOOL converts the raw value.
                        If CTL_IS_CHECKBOX(CACHE_DATAGRIDVIEW_CONTROL.Columns(DATA_CELL.ColumnIndex)) = True Then
                            '> Apply Custom Boolean Value if Assigned
                            If VAR_EMPTY(CUSTOM_BOOLEAN_VALUE) = False Then
                                If CUSTOM_BOOLEAN_VALUE(0) = DATA_ROW Then
                                    DATA_CELL.Value = True
                                Else
                                    DATA_CELL.Value = False
                                End If
                            Else
                                DATA_CELL.Value = VbConversions.NVALBOOL(DATA_ROW)
                            End If
                        End If
                        If CTL_IS_DATETIME_PICKER(CACHE_DATAGRIDVIEW_CONTROL.Columns(DATA_CELL.ColumnIndex)) = True Then
                            ' Date-picker cells get DateTime.MinValue when the value cannot be
                            ' read as a date.
                            DATA_ROW = VAR_DATE_VAL(DATA_ROW, DateTime.MinValue)
                            DATA_CELL.Value = DATA_ROW
                        End If
                        ' For text boxes the value column's type string picks the conversion, and
                        ' the first matching branch wins, so the CFORMAT test is made before the
                        ' decimal and numeric tests. Columns that are none of checkbox, date
                        ' picker or text box receive no value.
                        If CTL_IS_TEXTBOX(CACHE_DATAGRIDVIEW_CONTROL.Columns(DATA_CELL.ColumnIndex)) = True Then
                            CACHE_INDEX = CTL_GET_CACHE_INDEX(DATA_CELL.ColumnIndex)
                            If CTL_DATATYPE_CFORMAT(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = True Then
                                ' CFORMAT is called with 2 as its second argument on the NVAL
                                ' result of the raw value.
                                DATA_ROW = VbConversions.CFORMAT(VbConversions.NVAL(DATA_ROW, ""), 2, "")
                            ElseIf CTL_DATATYPE_DECIMALS(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = True Then
                                DATA_ROW = VbConversions.NVAL(DATA_ROW, "")
                            ElseIf CTL_DATATYPE_NUMERIC(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = True Then
                                DATA_ROW = VbConversions.NVALL(DATA_ROW, "")
                            ElseIf UCase(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = "DATETIME" Then
                                DATA_ROW = VAR_DATE_VAL(DATA_ROW, DateTime.MinValue)
                            ElseIf CTL_DATATYPE_BOOLEAN(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = True Then
                                '> Apply Custom Boolean Value if Assigned
                                If VAR_EMPTY(CUSTOM_BOOLEAN_VALUE) = False Then
                                    ' Same custom pair rule as for checkboxes; without a pair the
                                    ' raw value is written unchanged.
                                    If CUSTOM_BOOLEAN_VALUE(0) = DATA_ROW Then
                                        DATA_ROW = True
                                    Else
                                        DATA_ROW = False
                                    End If
                                End If
                            End If
                            DATA_CELL.Value = DATA_ROW
                        End If
                        ' Advances to the next key; the skip branch above does its own increment.
                        ARRAY_INDEX += 1
                    Loop
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Sub
            ''' <summary>
            ''' Convenience overload that wraps the single tag and value column names into one-item
            ''' arrays for the array overload.
            ''' </summary>
            Private Shared Sub CTL_ADD_FROM_QUERY_WITH_VHEADER(ByVal DATA_GRID_VIEW As DataGridView, ByVal DATA_SET As DataSet, Optional ByVal COLUMN_NAME_FIELD_TAG As String = "QUERY_FIELD_NAME", Optional ByVal COLUMN_NAME_FIELD_VALUE As String = "QUERY_FIELD_VALUE", Optional ByVal APPLY_CFORMAT As Boolean = False, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing)
                CTL_ADD_FROM_QUERY_WITH_VHEADER(DATA_GRID_VIEW, DATA_SET, {COLUMN_NAME_FIELD_TAG}, {COLUMN_NAME_FIELD_VALUE}, APPLY_CFORMAT, CUSTOM_BOOLEAN_VALUE)
            End Sub
            ''' <summary>
            ''' Fills a grid where the cells of each tag column hold DataSet field names; each
            ''' matching field's value is written into the value column at the same position in
            ''' COLUMN_NAME_FIELD_VALUE, on the same row. It uses only its arguments, none of the
            ''' cached instance fields.
            ''' </summary>
            Private Shared Sub CTL_ADD_FROM_QUERY_WITH_VHEADER(ByVal DATA_GRID_VIEW As DataGridView, ByVal DATA_SET As DataSet, Optional ByVal COLUMN_NAME_FIELD_TAG() As String = Nothing, Optional ByVal COLUMN_NAME_FIELD_VALUE() As String = Nothing, Optional ByVal APPLY_CFORMAT As Boolean = False, Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing)
                '------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_NULL(DATA_GRID_VIEW, "DATA_GRID_VIEW")
                VAR_VALIDATE_NULL(DATA_SET, "DATA_SET")
                VAR_VALIDATE_EMPTY(COLUMN_NAME_FIELD_TAG, "COLUMN_NAME_FIELD_TAG")
                VAR_VALIDATE_EMPTY(COLUMN_NAME_FIELD_VALUE, "COLUMN_NAME_FIELD_VALUE")
                '------------------------------------------------------------------------------------------------------
                Try
                    ' An empty array is replaced by the same default column name that the
                    ' single-name overload uses.
                    If VAR_EMPTY(COLUMN_NAME_FIELD_TAG) = True Then COLUMN_NAME_FIELD_TAG = {"QUERY_FIELD_NAME"}
                    If VAR_EMPTY(COLUMN_NAME_FIELD_VALUE) = True Then COLUMN_NAME_FIELD_VALUE = {"QUERY_FIELD_VALUE"}
                    '----------------------------------------------------------------------------------------------------------------------
                    Dim FILTERED_FIELD_NAME As String() = {}
                    Dim FIELD_NAMES As String() = {}
                    Dim COL_INDEX As Integer = 0
                    Dim ROW_INDEX As Integer = 0
                    Dim DATA_GRID_COLUMN As DataGridViewColumn = Nothing
                    Dim DATA_GRID_ROW As DataGridViewCell = Nothing
                    Dim FIELD_NAME As String = ""
                    Dim FIELD_VALUE As String = ""
                    '----------------------------------------------------------------------------------------------------------------------
                    If DATA_GRID_VIEW.RowCount <= 0 Then Exit Sub
                    '----------------------------------------------------------------------------------------------------------------------
                    '> FILTER COLUMN_NAME_FIELD_TAG -> NOTE : Filtered Field Name Column Name is being used for existing checks by backward compatibility
                    Do Until COLUMN_NAME_FIELD_TAG.Count <= COL_INDEX
                        If DATA_GRID_VIEW.Columns.Contains(COLUMN_NAME_FIELD_TAG(COL_INDEX)) = True Then
                            FILTERED_FIELD_NAME = VAR_PUSH(FILTERED_FIELD_NAME, COLUMN_NAME_FIELD_TAG(COL_INDEX))
                        End If
                        COL_INDEX += 1
                    Loop
                    '----------------------------------------------------------------------------------------------------------------------
                    If FILTERED_FIELD_NAME.Count <= 0 Then Exit Sub
                    ' If none of the named tag columns exist, the method returns without changing
                    ' the grid; otherwise only the tag names that were found are used below.
                    COLUMN_NAME_FIELD_TAG = FILTERED_FIELD_NAME
                    '> Identify Control Types
                    COL_INDEX = 0
                    ' FIELD_NAMES gets one kind tag per remaining tag column, at the same
                    ' position: "CHK" for checkbox, "CMB" for combo box and "TXT" for everything
                    ' else.
                    Do Until COLUMN_NAME_FIELD_TAG.Count <= COL_INDEX
                        If CTL_IS_CHECKBOX(DATA_GRID_VIEW.Columns(COLUMN_NAME_FIELD_TAG(COL_INDEX))) = True Then
                            FIELD_NAMES = VAR_PUSH(FIELD_NAMES, "CHK")
                        ElseIf CTL_IS_COMBOBOX(DATA_GRID_VIEW.Columns(COLUMN_NAME_FIELD_TAG(COL_INDEX))) = True Then
                            FIELD_NAMES = VAR_PUSH(FIELD_NAMES, "CMB")
                        Else
                            FIELD_NAMES = VAR_PUSH(FIELD_NAMES, "TXT")
                        End If
                        COL_INDEX += 1
                    Loop
                    '----------------------------------------------------------------------------------------------------------------------
                    COL_INDEX = 0
                    Do While COLUMN_NAME_FIELD_TAG.Count > COL_INDEX
                        DATA_GRID_COLUMN = DATA_GRID_VIEW.Columns(COLUMN_NAME_FIELD_TAG(COL_INDEX))
                        ROW_INDEX = 0
                        Do While DATA_GRID_VIEW.RowCount > ROW_INDEX
                            ' The tag cell's text is the field name; blank names and names the
                            ' DataSet lacks leave the row untouched.
                            FIELD_NAME = CELL_TEXT(DATA_GRID_VIEW.Item(DATA_GRID_COLUMN.Index, ROW_INDEX).Value)
                            If VAR_IS_BLANK(FIELD_NAME, False) = False AndAlso NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_SET, FIELD_NAME) = True Then
                                ' Target cell is found by name in COLUMN_NAME_FIELD_VALUE at the
                                ' same COL_INDEX, on the current row.
                                DATA_GRID_ROW = DATA_GRID_VIEW.Item(COLUMN_NAME_FIELD_VALUE(COL_INDEX), ROW_INDEX)
                                ' FIELD_VALUE is a String, so the fetched value is turned into
                                ' text here, and every comparison below works on that text.
                                FIELD_VALUE = NETRC._DATASET._READER.REF_FETCH(DATA_SET, DATA_GRID_VIEW.Item(DATA_GRID_COLUMN.Index, ROW_INDEX).Value)
                                '> CHECK BOX
                                If FIELD_NAMES(COL_INDEX) = "CHK" Then
                                    '> Apply Custom Boolean Value if Assigned
                                    If VAR_EMPTY(CUSTOM_BOOLEAN_VALUE) = False Then
                                        ' Custom pair rule: the value matching item 0 sets True
                                        ' and any other value sets False.
                                        If CUSTOM_BOOLEAN_VALUE(0) = FIELD_VALUE Then
                                            DATA_GRID_ROW.Value = True
                                        Else
                                            DATA_GRID_ROW.Value = False
                                        End If
                                    Else
                                        DATA_GRID_ROW.Value = VbConversions.NVALBOOL(FIELD_VALUE)
                                    End If
                                End If
                                If FIELD_NAMES(COL_INDEX) = "CMB" Then
                                    ' When the value is not yet in the combo's dictionary and the
                                    ' field name ends in "_ID", a companion field named
                                    ' VAR_DRIGHT(FIELD_NAME, "_ID") & "_DESCRIPTION" is looked up;
                                    ' if the DataSet has it, the value is added with that text so
                                    ' the combo can show it.
                                    If ComboBoxColumns.CTL_DICTIONARY_EXISTS(DATA_GRID_COLUMN, FIELD_VALUE, "") = False AndAlso VAR_CONTAINS_RIGHT(FIELD_NAME, "_ID", False) = True AndAlso NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_SET, VAR_DRIGHT(FIELD_NAME, "_ID") & "_DESCRIPTION") = True Then
                                        ComboBoxColumns.CTL_ADD(DATA_GRID_COLUMN, FIELD_VALUE, NETRC._DATASET._READER.REF_FETCH(DATA_SET, VAR_DRIGHT(FIELD_NAME, "_ID") & "_DESCRIPTION"), True, False, False)
                                    End If
                                    DATA_GRID_ROW.Value = FIELD_VALUE
                                End If
                                If FIELD_NAMES(COL_INDEX) = "TXT" Then
                                    ' Numeric text is formatted only when APPLY_CFORMAT is True;
                                    ' otherwise numeric text falls through to the date test and
                                    ' then to the raw value.
                                    If VAR_IS_NUMERIC(FIELD_VALUE) = True AndAlso APPLY_CFORMAT = True Then
                                        DATA_GRID_ROW.Value = VbConversions.CFORMAT(VbConversions.NVAL(FIELD_VALUE, ""), 2, "")
                                        ' Continue Do skips the increment at the bottom of the
                                        ' inner loop, so the row index has to be advanced here.
                                        ROW_INDEX += 1
                                        Continue Do
                                    ElseIf VAR_DATE_IS_VALID(FIELD_VALUE, False) = True Then
                                        ' Valid dates are written as text through VAR_TO_STRING
                                        ' with the arguments 9, 0 and " ", the same call
                                        ' CTL_TO_DATASET uses for DATETIME columns.
                                        DATA_GRID_ROW.Value = _DATETIME.VAR_TO_STRING(VAR_DATE_VAL(FIELD_VALUE, DateTime.MinValue), 9, 0, " ")
                                        ROW_INDEX += 1
                                        Continue Do
                                    Else
                                        DATA_GRID_ROW.Value = FIELD_VALUE
                                    End If
                                End If
                            End If
                            ROW_INDEX += 1
                        Loop
                        COL_INDEX += 1
                    Loop
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Sub
            ''' <summary>
            ''' Exports every mapped cell into a new one-row DataSet, one column per field, named
            ''' after the field.
            ''' </summary>
            Public Function CTL_TO_DATASET(Optional ByVal CUSTOM_BOOLEAN_VALUE() As String = Nothing) As DataSet
                '------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")
                '------------------------------------------------------------------------------------------------------
                Try
                    Dim CACHE_CELL_COORDINATE() As String = Nothing
                    Dim DATA_GRID_CELL As DataGridViewCell = Nothing
                    Dim DATA_GRID_ROW As Object = Nothing
                    Dim CACHE_INDEX As Integer = -1
                    Dim DATA_SET As DataSet = New DataSet("NETLIB_VHEAD_DGV")
                    Call DATA_SET.Tables.Add("VHEAD_GRID_DATA")
                    ' The single row is created up front; each loop pass adds one column and
                    ' writes into this row.
                    Call DATA_SET.Tables(0).Rows.Add()
                    '----------------------------------------------------------------------------------------------------------------------
                    Dim TO_INDEX As Integer = CACHE_MAPPED_ARRAY.VAR_COUNT
                    Dim COL_INDEX As Integer = 1
                    ' Example: VAR_COUNT = 4 walks positions 1, 2 and 3, giving table columns 0, 1
                    ' and 2.
                    Do Until TO_INDEX <= COL_INDEX
                        CACHE_CELL_COORDINATE = (CACHE_MAPPED_ARRAY.VAR_READ(COL_INDEX).ToString.Split(":"))
                        If CACHE_CELL_COORDINATE.Count <> 2 Then Throw New Exception("Invalid MappedArray Cell Coordinates : [" & CACHE_MAPPED_ARRAY.VAR_READ(COL_INDEX) & "]")
                        DATA_GRID_CELL = CACHE_DATAGRIDVIEW_CONTROL.Item(VbConversions.NVALI(CACHE_CELL_COORDINATE(0), ""), VbConversions.NVALI(CACHE_CELL_COORDINATE(1), ""))
                        DATA_SET.Tables(0).Columns.Add(CACHE_MAPPED_ARRAY.VAR_KEY(COL_INDEX))
                        ' Finds the type string for the cell's column; CTL_GET_CACHE_INDEX throws
                        ' if that column is not a value column.
                        CACHE_INDEX = CTL_GET_CACHE_INDEX(DATA_GRID_CELL.ColumnIndex)
                        DATA_GRID_ROW = DATA_GRID_CELL.Value
                        ' Decimal types pass through NVAL, numeric types through NVALL, DATETIME
                        ' becomes formatted text, and any other type keeps the raw cell value.
                        If CTL_DATATYPE_DECIMALS(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = True Then
                            DATA_GRID_ROW = VbConversions.NVAL(DATA_GRID_ROW, "")
                        ElseIf CTL_DATATYPE_NUMERIC(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = True Then
                            DATA_GRID_ROW = VbConversions.NVALL(DATA_GRID_ROW, "")
                        ElseIf UCase(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = "DATETIME" Then
                            DATA_GRID_ROW = _DATETIME.VAR_TO_STRING(VAR_DATE_VAL(DATA_GRID_ROW, DateTime.MinValue), 9, 0, " ")
                        ElseIf CTL_DATATYPE_BOOLEAN(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(CACHE_INDEX)) = True Then
                            ' With a pair such as {"Y","N"}, True exports "Y" and False exports
                            ' "N", which CTL_ADD_FROM_QUERY turns back into True and False.
                            ' Without a pair the cell's own value is kept.
                            If VAR_EMPTY(CUSTOM_BOOLEAN_VALUE) = False Then
                                If DATA_GRID_ROW = True Then
                                    DATA_GRID_ROW = CUSTOM_BOOLEAN_VALUE(0)
                                Else
                                    DATA_GRID_ROW = CUSTOM_BOOLEAN_VALUE(1)
                                End If
                            End If
                        End If
                        ' Position COL_INDEX maps to table column COL_INDEX - 1 because the walk
                        ' starts at 1.
                        DATA_SET.Tables(0).Rows(0).Item(COL_INDEX - 1) = DATA_GRID_ROW
                        COL_INDEX += 1
                    Loop
                    '----------------------------------------------------------------------------------------------------------------------
                    Return DATA_SET
                    '----------------------------------------------------------------------------------------------------------------------
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Function
            Public Function CTL_TO_MAPPED_ARRAY(Optional ByVal FILL_MAPPED_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY = Nothing, Optional ByVal IGNORE_MAPPED_ARRAY_EXTENSION As String = Nothing) As Toolkit._ARRAY.MAPPED_ARRAY
                '------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")
                '------------------------------------------------------------------------------------------------------
                Try
                    ' Reuses CTL_TO_DATASET, so the values carry the same conversions; custom
                    ' boolean texts are not passed, so boolean values keep their cell values.
                    Dim DATA_SET As DataSet = Me.CTL_TO_DATASET
                    '> IF MAP ARRAY INSTANCE WAS ASSIGNED DATA WILL BE ADDED
                    If VAR_ISSET(FILL_MAPPED_ARRAY) = True Then
                        ' Entries are added into the caller's instance, with
                        ' IGNORE_MAPPED_ARRAY_EXTENSION passed to VAR_ADD_FROM_QUERY, and the same
                        ' instance is returned.
                        Call FILL_MAPPED_ARRAY.VAR_ADD_FROM_QUERY(DATA_SET, IGNORE_MAPPED_ARRAY_EXTENSION)
                        Return FILL_MAPPED_ARRAY
                    End If
                    '> CREATE A NEW INSTANCE OF MAPPED ARRAY IF INSTANCE WAS NOT ASSIGNED AS PARAMETER
                    Return NETRC._DATASET.REF_TO_MAPPED_ARRAY(DATA_SET)
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Function
            ''' <summary>
            ''' Turns a grid column index into a position in CACHE_DATAGRIDVIEW_VALUE_COLUMNS, which
            ''' is also the position of its type string.
            ''' </summary>
            Private Function CTL_GET_CACHE_INDEX(ByVal COLUMN_INDEX As Integer) As Integer
                '------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")
                ' The index must be a real grid column, 0 to ColumnCount - 1.
                VAR_VALIDATE_RANGE(COLUMN_INDEX, "COLUMN_INDEX", 0, CACHE_DATAGRIDVIEW_CONTROL.ColumnCount - 1)
                '------------------------------------------------------------------------------------------------------
                Try
                    Dim COL_INDEX As Integer = 0
                    Do Until CACHE_DATAGRIDVIEW_VALUE_COLUMNS.Count <= COL_INDEX
                        ' Linear search; with value columns at grid indexes {1,2,3}, grid column 2
                        ' returns 1.
                        If CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COL_INDEX).Index = COLUMN_INDEX Then Return COL_INDEX
                        COL_INDEX += 1
                    Loop
                    ' Reached for any column that is not a value column, such as the header
                    ' column.
                    Throw New Exception(VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("COLUMN_INDEX(" & COLUMN_INDEX & ")", "CACHE_DATAGRIDVIEW_VALUE_COLUMNS", False))
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Function
            ''' <summary>
            ''' Has the signature of a DataGridView cell event handler; it reruns
            ''' CTL_APPLY_INPUT_ADJUSTMENTS on the row whose cell was edited, the same call
            ''' CTL_ADD_FIELD makes when it creates a value row.
            ''' </summary>
            Public Sub CTL_CELL_END_EDIT(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
                '---------------------------------------------------------------------------------------------------------
                VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")
                '---------------------------------------------------------------------------------------------------------
                Try
                    Call CTL_APPLY_INPUT_ADJUSTMENTS(e.RowIndex)
                Catch ex As Exception : Call VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False) : Throw ex
                Finally
                End Try
            End Sub
        End Class
    End Class
End Class
