' Ties a DataGridView to one header column and a set of value columns, each tagged with a type
' code, and resets those value columns to type-specific defaults. The constructor checks its
' arguments, caches them in instance fields, right-aligns numeric columns, turns DATETIME columns
' into date-time picker columns and stores the instance in the grid's Tag. CTL_CLEAR works from
' those cached fields, choosing defaults through the private type-code predicates, so it needs the
' constructor to have run and CTL_DISPOSE not yet called. CTL_DISPOSE drops the Tag and every
' cached reference.
Partial Public Class NETOC
    Partial Public Class DataGridViewHelpers
        Partial Public Class _VHEADER

            ''' <summary>
            ''' Type codes are matched case-insensitively through UCase, so "int" and "INT" both
            ''' count. The numeric set contains the decimal set, which contains the CFORMAT set, so
            ''' a code such as CURRENCY is True for all three predicates. Nothing as a code is
            ''' handed to the validator before the Select.
            ''' </summary>
            Private Function CTL_DATATYPE_NUMERIC(ByVal DATATYPE_CODE As String) As Boolean
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATATYPE_CODE, "DATATYPE_CODE")
                Try
                    Select Case UCase(DATATYPE_CODE)
                        Case "LONG", "INTEGER", "INT", "NUMERIC", "DECIMAL", "CURRENCY", "CFORMAT"
                            Return True
                        Case Else
                            Return False
                    End Select
                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' True for the numeric codes that carry decimals. No return type is declared, so the
            ''' result is typed Object.
            ''' </summary>
            Private Function CTL_DATATYPE_DECIMALS(ByVal DATATYPE_CODE As String)
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATATYPE_CODE, "DATATYPE_CODE")
                Try
                    Select Case UCase(DATATYPE_CODE)
                        Case "NUMERIC", "DECIMAL", "CURRENCY", "CFORMAT"
                            Return True
                        Case Else
                            Return False
                    End Select
                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' True only for CURRENCY and CFORMAT, the innermost of the nested numeric sets.
            ''' </summary>
            Private Function CTL_DATATYPE_CFORMAT(ByVal DATATYPE_CODE As String) As Boolean
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATATYPE_CODE, "DATATYPE_CODE")
                Try
                    Select Case UCase(DATATYPE_CODE)
                        Case "CURRENCY", "CFORMAT"
                            Return True
                        Case Else
                            Return False
                    End Select
                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' True for BOOLEAN and BOOL; like CTL_DATATYPE_DECIMALS it declares no return type.
            ''' </summary>
            Private Function CTL_DATATYPE_BOOLEAN(ByVal DATATYPE_CODE As String)
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATATYPE_CODE, "DATATYPE_CODE")
                Try
                    Select Case UCase(DATATYPE_CODE)
                        Case "BOOLEAN", "BOOL"
                            Return True
                        Case Else
                            Return False
                    End Select
                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Validation runs before the Try, so bad arguments are raised without being logged
            ''' here. VALUE_COLUMNS and VALUE_COLUMNS_DATATYPE must be non-empty and of equal
            ''' length, and every type code must be one of the listed codes. When the header column
            ''' belongs to another grid, VAR_VALIDATE_ITEM_NOT_EXISTS is called with its name and
            ''' this grid's name. STRING, TEXT, BOOLEAN and their short forms get no extra setup
            ''' below.
            ''' </summary>
            Public Sub New(ByVal DATAGRIDVIEW_CONTROL As DataGridView, _
                          ByVal HEADER_COLUMN As DataGridViewColumn, _
                           ByVal VALUE_COLUMNS() As DataGridViewColumn, _
                           ByVal VALUE_COLUMNS_DATATYPE() As String)

                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATAGRIDVIEW_CONTROL, "DATAGRIDVIEW_CONTROL")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(HEADER_COLUMN, "HEADER_COLUMN")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(VALUE_COLUMNS, "VALUE_COLUMNS")

                If HEADER_COLUMN.DataGridView IsNot DATAGRIDVIEW_CONTROL Then Call Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(HEADER_COLUMN.Name, "HEADER_COLUMN", DATAGRIDVIEW_CONTROL.Name)
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(VALUE_COLUMNS_DATATYPE, "VALUE_COLUMNS_DATATYPE")
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_MATCH_SIZE(New Integer() {VALUE_COLUMNS.Count, VALUE_COLUMNS_DATATYPE.Count}, New String() {"VALUE_COLUMNS", "VALUE_COLUMNS_DATATYPE"})
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_LIST(VALUE_COLUMNS_DATATYPE, New String() {"STRING", "STR", "TEXT", "TXT", "LONG", "INTEGER", "INT", "NUMERIC", "DECIMAL", "CURRENCY", "CFORMAT", "BOOLEAN", "BOOL", "DATETIME"}, "CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE")
                Try

                    CACHE_DATAGRIDVIEW_CONTROL = DATAGRIDVIEW_CONTROL
                    CACHE_DATAGRIDVIEW_HEADER_COLUMN = HEADER_COLUMN
                    ' The caller's array is kept by reference, so replacing a DATETIME entry below
                    ' changes the caller's array as well.
                    CACHE_DATAGRIDVIEW_VALUE_COLUMNS = VALUE_COLUMNS
                    CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE = VALUE_COLUMNS_DATATYPE
                    ' Header rows start empty, so the per-row pass in CTL_CLEAR does nothing until
                    ' rows are held here.
                    CACHE_DATAGRIDVIEW_HEADER_ROWS = New DataGridViewRow() {}
                    CACHE_MAPPED_ARRAY = New Toolkit._ARRAY.MAPPED_ARRAY("NETLIB.NETOC._DGV._VHEADER::FIELD_SET", 300)

                    Dim DATATYPE_ARRAY_CTR As Integer = 0
                    If Not Toolkit._ARRAY.VAR_EMPTY(VALUE_COLUMNS_DATATYPE) Then
                        While VALUE_COLUMNS_DATATYPE.Count > DATATYPE_ARRAY_CTR
                            ' Right alignment applies to every numeric code, including the decimal
                            ' and currency ones.
                            If CTL_DATATYPE_NUMERIC(VALUE_COLUMNS_DATATYPE(DATATYPE_ARRAY_CTR)) Then CACHE_DATAGRIDVIEW_VALUE_COLUMNS(DATATYPE_ARRAY_CTR).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            ' A DATETIME column that is not already a date-time picker column is
                            ' replaced in the cached array by the column CTL_CONVERT_COLUMN
                            ' returns; a column that already is one is kept as it is.
                            If UCase(VALUE_COLUMNS_DATATYPE(DATATYPE_ARRAY_CTR)) = "DATETIME" Then If Not _TYPE.CTL_IS_DATETIME_PICKER(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(DATATYPE_ARRAY_CTR)) Then CACHE_DATAGRIDVIEW_VALUE_COLUMNS(DATATYPE_ARRAY_CTR) = DateTimePickers.CTL_CONVERT_COLUMN(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(DATATYPE_ARRAY_CTR))
                            DATATYPE_ARRAY_CTR += 1
                        End While
                    End If

                    ' The grid's Tag holds this instance so code that has only the grid can reach
                    ' it; any earlier Tag value is overwritten, and CTL_DISPOSE sets it back to
                    ' Nothing.
                    CACHE_DATAGRIDVIEW_CONTROL.Tag = Me 'silly but for simplictiy

                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try

            End Sub

            Public Sub CTL_DISPOSE()
                ' Returns early when the grid is no longer cached, so calling this a second time
                ' does nothing.
                If Not Toolkit.VariableChecks.VAR_ISSET(CACHE_DATAGRIDVIEW_CONTROL) Then Exit Sub
                CACHE_DATAGRIDVIEW_CONTROL.Tag = Nothing
                CACHE_DATAGRIDVIEW_CONTROL = Nothing
                CACHE_DATAGRIDVIEW_HEADER_COLUMN = Nothing
                CACHE_DATAGRIDVIEW_VALUE_COLUMNS = Nothing
                CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE = Nothing
                CACHE_DATAGRIDVIEW_HEADER_ROWS = Nothing
                CACHE_MAPPED_ARRAY = Nothing
            End Sub
            Public Sub CTL_CLEAR()
                ' Checks the cached grid reference that CTL_DISPOSE clears before any cell is
                ' written.
                Call Toolkit.ArgumentValidator.VAR_VALIDATE_DISPOSED(CACHE_DATAGRIDVIEW_CONTROL, "CACHE_DATAGRIDVIEW_CONTROL")

                Try

                    Dim COLUMN_INDEX As Integer = 0
                    Dim ROW_INDEX As Integer = 0

                    'Clear the base values
                    While CACHE_DATAGRIDVIEW_VALUE_COLUMNS.Count > COLUMN_INDEX
                        ' The order of the tests decides the default: a checkbox column gets False
                        ' whatever its type code; decimal codes are tested before the wider
                        ' numeric test, so CURRENCY gets "0.00" rather than "0"; INT gets "0"; a
                        ' date-time picker column gets the current time; everything else gets an
                        ' empty string.
                        If NETOC.DataGridViewHelpers._TYPE.CTL_IS_CHECKBOX(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX)) Then
                            Call NETOC.DataGridViewHelpers._COLUMNS.CTL_FILL_VALUES(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX), False)
                        ElseIf CTL_DATATYPE_DECIMALS(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(COLUMN_INDEX)) = True Then
                            Call NETOC.DataGridViewHelpers._COLUMNS.CTL_FILL_VALUES(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX), "0.00")
                        ElseIf CTL_DATATYPE_NUMERIC(CACHE_DATAGRIDVIEW_VALUE_COLUMNS_DATATYPE(COLUMN_INDEX)) = True Then
                            Call NETOC.DataGridViewHelpers._COLUMNS.CTL_FILL_VALUES(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX), "0")
                        ElseIf NETOC.DataGridViewHelpers._TYPE.CTL_IS_DATETIME_PICKER(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX)) Then
                            Call NETOC.DataGridViewHelpers._COLUMNS.CTL_FILL_VALUES(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX), Now())
                        Else
                            Call NETOC.DataGridViewHelpers._COLUMNS.CTL_FILL_VALUES(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX), "")
                        End If
                        COLUMN_INDEX += 1
                    End While

                    'clear the value column cell per row
                    While CACHE_DATAGRIDVIEW_HEADER_ROWS.Count > ROW_INDEX

                        COLUMN_INDEX = 0
                        While CACHE_DATAGRIDVIEW_VALUE_COLUMNS.Count > COLUMN_INDEX
                            If NETOC.DataGridViewHelpers._TYPE.CTL_IS_CHECKBOX(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX)) Then
                                CACHE_DATAGRIDVIEW_CONTROL.Item(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX).Index, CACHE_DATAGRIDVIEW_HEADER_ROWS(ROW_INDEX).Index).Value = False
                            Else
                                CACHE_DATAGRIDVIEW_CONTROL.Item(CACHE_DATAGRIDVIEW_VALUE_COLUMNS(COLUMN_INDEX).Index, CACHE_DATAGRIDVIEW_HEADER_ROWS(ROW_INDEX).Index).Value = ""
                            End If
                            COLUMN_INDEX += 1
                        End While

                        ROW_INDEX += 1
                    End While

                Catch ex As Exception
                    Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
        End Class
    End Class
End Class
