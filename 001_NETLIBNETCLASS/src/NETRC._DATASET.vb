Partial Public Class NETRC

    ''' <summary>
    ''' Helpers for a filled DataSet: the DataSet twin of MySql2._READER. They read the first
    ''' table only.
    ''' </summary>
    Public Class _DATASET

        ''' <summary>
        ''' True when the DataSet is Nothing or has no table or no row in its first table.
        ''' </summary>
        Public Shared Function REF_EMPTY(ByVal DATA_SET As DataSet) As Boolean
            Return DATA_SET Is Nothing OrElse DATA_SET.Tables.Count = 0 OrElse DATA_SET.Tables(0).Rows.Count = 0
        End Function

        ''' <summary>
        ''' Writes every row of every table to the log, one comment per row.
        ''' </summary>
        Public Shared Sub REF_LOG(ByVal DATA_SET As DataSet)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, NameOf(DATA_SET))
            Try
                For Each DATA_TABLE As DataTable In DATA_SET.Tables
                    For Each DATA_ROW As DataRow In DATA_TABLE.Rows
                        Dim ROW_TEXT As String = ""
                        For Each DATA_COLUMN As DataColumn In DATA_TABLE.Columns
                            ROW_TEXT &= DATA_COLUMN.ColumnName & " : [" & DATA_ROW(DATA_COLUMN).ToString & "] "
                        Next
                        Toolkit.Logger.VAR_COMMENTS(DATA_SET.DataSetName & "." & DATA_TABLE.TableName, ROW_TEXT)
                    Next
                Next
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' The first row as a key/value map named after its table: one key per column. With no
        ''' row, the keys are there with no value.
        ''' </summary>
        Public Shared Function REF_TO_MAPPED_ARRAY(ByVal DATA_SET As DataSet) As Toolkit._ARRAY.MAPPED_ARRAY
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, NameOf(DATA_SET))
            Try
                Dim DATA_TABLE As DataTable = DATA_SET.Tables(0)
                Dim MAP_ARRAY As New Toolkit._ARRAY.MAPPED_ARRAY(DATA_TABLE.TableName)
                For Each DATA_COLUMN As DataColumn In DATA_TABLE.Columns
                    If DATA_TABLE.Rows.Count > 0 Then
                        MAP_ARRAY.VAR_ADD(DATA_COLUMN.ColumnName, _READER.REF_FETCH(DATA_SET, DATA_COLUMN.ColumnName))
                    Else
                        MAP_ARRAY.VAR_CREATE_KEY(DATA_COLUMN.ColumnName)
                    End If
                Next
                Return MAP_ARRAY
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        Public Class _READER

            ''' <summary>
            ''' True when the first table has a column of that name, ignoring case. A DataSet with
            ''' no table has none.
            ''' </summary>
            Public Shared Function REF_IS_FIELD_EXISTS(ByVal DATA_SET As DataSet, ByVal FIELD_NAME As String) As Boolean
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, NameOf(DATA_SET))
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_NAME, NameOf(FIELD_NAME))
                If DATA_SET.Tables.Count = 0 Then Return False
                For Each DATA_COLUMN As DataColumn In DATA_SET.Tables(0).Columns
                    If UCase(DATA_COLUMN.ColumnName) = UCase(FIELD_NAME) Then Return True
                Next
                Return False
            End Function

            ''' <summary>
            ''' True when the reader has a column of that name, ignoring case. It looks at the
            ''' column names only, so it does not move the reader.
            ''' </summary>
            Public Shared Function REF_IS_FIELD_EXISTS(ByVal DATA_READER As DataTableReader, ByVal FIELD_NAME As String) As Boolean
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_READER, NameOf(DATA_READER))
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_NAME, NameOf(FIELD_NAME))
                Dim FIELD_INDEX As Integer = 0
                While DATA_READER.FieldCount > FIELD_INDEX
                    If UCase(DATA_READER.GetName(FIELD_INDEX)) = UCase(FIELD_NAME) Then Return True
                    FIELD_INDEX += 1
                End While
                Return False
            End Function

            ''' <summary>
            ''' The value of FIELD_NAME in the first row of the first table. Nothing when there is
            ''' no row or the value is NULL; a name that is not a column raises ArgumentException.
            ''' </summary>
            Public Shared Function REF_FETCH(ByVal DATA_SET As DataSet, ByVal FIELD_NAME As String) As Object
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, NameOf(DATA_SET))
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_NAME, NameOf(FIELD_NAME))
                Try
                    If REF_EMPTY(DATA_SET) Then Return Nothing
                    If REF_IS_FIELD_EXISTS(DATA_SET, FIELD_NAME) = False Then
                        Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("FIELD_NAME  : [" & FIELD_NAME & "]", False)))
                    End If
                    Dim FIELD_VALUE As Object = DATA_SET.Tables(0).Rows(0).Item(FIELD_NAME)
                    If IsDBNull(FIELD_VALUE) Then Return Nothing
                    Return FIELD_VALUE
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

    End Class

End Class
