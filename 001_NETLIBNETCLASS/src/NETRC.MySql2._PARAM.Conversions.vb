' Provides shared helpers for MySQL work: turning a command's parameter collection into log text,
' name lists, name/value maps or plain arrays; mapping type names to MySqlDbType and type codes to
' labels; checking and reading fields of a MySqlDataReader; building CREATE DATABASE text; and
' loading a stored procedure's parameter list. REF_VALIDATE ties several of these together: it
' takes names from REF_TO_STR_ARRAY, rows from MySqlStoredProcedures.REF_PARAMETERS and lookups
' from REF_IS_EXISTS. No state is shared between calls, since every member is Shared and works
' only on its arguments. Most methods report any exception through Logger.VAR_REPORT_ERROR and
' then rethrow it, so callers still see the failure.
Imports NETLIB.NETCLASS.Toolkit
Imports System.Text
Imports MySql.Data.MySqlClient

Partial Public Class NETRC
#Region "   MySql"
    Partial Public Class MySql2

#Region "   SQL"
        Partial Public Class _PARAM

            ''' <summary>
            ''' Builds one string per parameter, in collection order. With NAME_ONLY each entry is
            ''' the parameter's ToString text, which REF_VALIDATE compares against procedure
            ''' parameter names. Otherwise each entry is a log block that also holds the value, type
            ''' label, direction, size, precision and scale. An empty collection gives an empty
            ''' array in both modes.
            ''' </summary>
            Public Shared Function REF_TO_STR_ARRAY(ByVal SQL_PARAMETER As MySqlParameterCollection, Optional ByVal NAME_ONLY As Boolean = False) As String()
                If SQL_PARAMETER Is Nothing Then
                    ' A null collection is rejected before the Try, so it is thrown as-is and not
                    ' logged by the handler below.
                    Throw _ERROR.VAR_RAISERROR(Of NoNullAllowedException)(New NoNullAllowedException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(SQL_PARAMETER), False)))
                End If

                Try

                    Dim eans As String() = New String() {}
                    Dim dblIndex As Integer = 0

                    If NAME_ONLY Then

                        ' The array is sized once to the collection's count; with zero parameters
                        ' ReDim to -1 yields an empty array, and the loop below does not run.
                        ReDim eans(SQL_PARAMETER.Count - 1)

                        While SQL_PARAMETER.Count > dblIndex
                            eans(dblIndex) = SQL_PARAMETER.Item(dblIndex).ToString
                            dblIndex += 1
                        End While

                        Return eans
                    End If

                    ' The detailed mode grows the array one entry at a time through
                    ' _ARRAY.VAR_PUSH instead of sizing it up front.
                    While dblIndex < SQL_PARAMETER.Count
                        ' A Byte() value would print only its type name, so VarBinary values are
                        ' written as Base64. A DBNull or unset value prints as empty.
                        If SQL_PARAMETER.Item(dblIndex).MySqlDbType = MySqlDbType.VarBinary Then
                            ' A value that is not a Byte() falls back to an empty array, so
                            ' Convert.ToBase64String never gets Nothing and prints an empty value.
                            eans = _ARRAY.VAR_PUSH(eans, SQL_PARAMETER.Item(dblIndex).ToString & Logger.LOG_DIVIDER_FLAG &
                                                "Value : [ " & System.Convert.ToBase64String(If(TryCast(SQL_PARAMETER.Item(dblIndex).Value, Byte()), New Byte() {})) & " ] " & vbCrLf &
                                                "DbType : [" & REF_DB_TYPE_TO_STR(SQL_PARAMETER.Item(dblIndex).MySqlDbType) & "], " &
                                                "Direction : [" & _SQLTOOLS.REF_DIRECTION_TO_STRING(SQL_PARAMETER.Item(dblIndex).Direction) & "]" & vbCrLf &
                                                "Size : [" & CType(SQL_PARAMETER.Item(dblIndex).Size, String) & "], " &
                                                "Precision: [" & CType(SQL_PARAMETER.Item(dblIndex).Precision, String) & "], " &
                                                "Scale : [" & CType(SQL_PARAMETER.Item(dblIndex).Scale, String) & "]")
                        Else
                            ' An unset value prints as empty.
                            eans = _ARRAY.VAR_PUSH(eans, SQL_PARAMETER.Item(dblIndex).ToString & Logger.LOG_DIVIDER_FLAG &
                                                "Value : [ " & Convert.ToString(SQL_PARAMETER.Item(dblIndex).Value) & " ] " & vbCrLf &
                                                "DbType : [" & REF_DB_TYPE_TO_STR(SQL_PARAMETER.Item(dblIndex).MySqlDbType) & "], " &
                                                "Direction : [" & _SQLTOOLS.REF_DIRECTION_TO_STRING(SQL_PARAMETER.Item(dblIndex).Direction) & "]" & vbCrLf &
                                                "Size : [" & CType(SQL_PARAMETER.Item(dblIndex).Size, String) & "], " &
                                                "Precision: [" & CType(SQL_PARAMETER.Item(dblIndex).Precision, String) & "], " &
                                                "Scale : [" & CType(SQL_PARAMETER.Item(dblIndex).Scale, String) & "]")
                        End If
                        ' The index advances once for each parameter, whichever branch ran.
                        dblIndex += 1
                    End While

                    Return eans
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Reports whether the collection holds a parameter with the given name;
            ''' MySqlParameterCollection.Contains(String) matches by parameter name.
            ''' </summary>
            Public Shared Function REF_IS_EXISTS(ByVal SQL_PARAMETER As MySqlParameterCollection, ByVal PARAM_NAME As String) As Boolean

                If SQL_PARAMETER Is Nothing Then
                    Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(SQL_PARAMETER), False)))
                End If

                ' Len returns 0 for Nothing as well as for "", so a null name and an empty name
                ' both raise the same NullReferenceException.
                If Len(PARAM_NAME) <= 0 Then
                    Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(PARAM_NAME), False)))
                End If

                Try
                    ' REF_VALIDATE calls this once for each procedure parameter row, so an empty
                    ' PARAMETER value there would throw here.
                    If SQL_PARAMETER.Contains(PARAM_NAME) Then Return True
                    Return False
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Maps a free-form type name to a MySqlDbType by substring tests, taken in order,
            ''' where the first hit wins. More specific names must stay ahead of names they contain.
            ''' "VarBinary" is tested before "Binary", "BigInt" and "TinyInt" before "Int",
            ''' "Timestamp" and "DateTime" before "Time" and "Date", and "VarString" before
            ''' "String". For example, "varchar(50)" returns VarChar. "SmallInt" matches none of the
            ''' earlier names and falls through to "Int", returning Int32.
            ''' </summary>
            Public Shared Function REF_DB_TYPE_FROM_STR(ByVal STR_DB_TYPE As String) As MySqlDbType
                Try
                    ' "Int64" is caught here, so it never reaches the general "Int" test at the
                    ' end of the chain.
                    If StringHelper.VAR_CONTAINS(STR_DB_TYPE, "BigInt", False) OrElse StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Int64", False) Then
                        Return MySqlDbType.Int64
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "VarBinary", False) Then
                        Return MySqlDbType.VarBinary
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Binary", False) Then
                        Return MySqlDbType.Binary
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "VarString", False) Then
                        Return MySqlDbType.VarString
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "VarChar", False) Then
                        Return MySqlDbType.VarChar
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Timestamp", False) Then
                        Return MySqlDbType.Timestamp
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "TinyInt", False) OrElse StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Byte", False) Then
                        Return MySqlDbType.Byte
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Decimal", False) Then
                        Return MySqlDbType.Decimal
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "DateTime", False) Then
                        Return MySqlDbType.DateTime
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Float", False) Then
                        Return MySqlDbType.Float
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Text", False) Then
                        Return MySqlDbType.Text
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Time", False) Then
                        Return MySqlDbType.Time
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Bit", False) Then
                        Return MySqlDbType.Bit
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "String", False) Then
                        Return MySqlDbType.String
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Date", False) Then
                        Return MySqlDbType.Date
                    ElseIf StringHelper.VAR_CONTAINS(STR_DB_TYPE, "Int", False) Then
                        Return MySqlDbType.Int32
                    Else
                        ' Any name matching none of the tests throws, and the exception is logged
                        ' and rethrown by the handler below.
                        Throw New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("MySqlDbType : " & STR_DB_TYPE, False))
                    End If
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Produces a label for a type code by comparing its numeric value against constants
            ''' from both SqlDbType and MySqlDbType, in the order written. The first equal constant
            ''' picks the label. The returned text is that label followed by the numeric code, and a
            ''' code matching no branch is returned as "Unknown Type : " plus the code.
            ''' </summary>
            Public Shared Function REF_DB_TYPE_TO_STR(ByVal SQL_DB_TYPE As SqlDbType) As String
                Try
                    If SQL_DB_TYPE = SqlDbType.SmallInt Then
                        ' Concatenating the enum with a string writes its numeric value, not its
                        ' name, after the label.
                        Return "MySqlDbType.Bit  : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.VarBinary Then
                        Return "MySqlDbType.VarBinary : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.Binary Then
                        Return "MySqlDbType.Binary : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.Bit Then
                        Return "MySqlDbType.Int16 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.Money Then
                        Return "MySqlDbType.Int24 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.Char Then
                        Return "MySqlDbType.Int32 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.Int Then
                        Return "MySqlDbType.Int64 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.UInt16 Then
                        Return "MySqlDbType.UInt16 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.UInt24 Then
                        Return "MySqlDbType.UInt24 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.UInt32 Then
                        Return "MySqlDbType.UInt32 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.UInt64 Then
                        Return "MySqlDbType.UInt64 : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.NText Then
                        Return "MySqlDbType.Time : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.NChar Then
                        Return "SqlDbType.Date : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.Real Then
                        Return "MySqlDbType.Year : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.Image Then
                        Return "MySqlDbType.Timestamp  : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.NVarChar Then
                        Return "SqlDbType.DateTime : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.DateTime Then
                        Return "SqlDbType.Float : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.BigInt Then
                        Return "SqlDbType.Decimal : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.TinyBlob Then
                        Return "MySqlDbType.TinyBlob : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.MediumBlob Then
                        Return "MySqlDbType.MediumBlob : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.Blob Then
                        Return "MySqlDbType.Blob : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.LongBlob Then
                        Return "MySqlDbType.LongBlob : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.VarChar Then
                        Return "MySqlDbType.VarChar : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = SqlDbType.SmallDateTime Then
                        Return "MySqlDbType.VarString : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.TinyText Then
                        Return "MySqlDbType.TinyText : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.MediumText Then
                        Return "MySqlDbType.MediumText : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.Text Then
                        Return "MySqlDbType.Text : " & SQL_DB_TYPE
                    ElseIf SQL_DB_TYPE = MySqlDbType.LongText Then
                        Return "MySqlDbType.LongText : " & SQL_DB_TYPE
                    Else
                        ' No code raises an error here; any value that is not matched ends up in
                        ' this branch.
                        Return "Unknown Type : " & SQL_DB_TYPE
                    End If
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            Public Shared Function REF_TO_MAPPED_ARRAY(ByVal SQL_PARAMETER As MySqlParameterCollection, ByVal INCLUDE_PASSWORD As Boolean) As _ARRAY.MAPPED_ARRAY
                ArgumentValidator.VAR_VALIDATE_NULL(SQL_PARAMETER, NameOf(SQL_PARAMETER))

                Try

                    ' The map is named after the argument, and 300 is passed to the MAPPED_ARRAY
                    ' constructor.
                    Dim eans_Result As New _ARRAY.MAPPED_ARRAY(NameOf(SQL_PARAMETER), 300)
                    Dim dblIndex As Integer = 0

                    While SQL_PARAMETER.Count > dblIndex
                        ' The condition is True, so the parameter is kept, when passwords are
                        ' included or the name lacks "PASSWORD".
                        If Not (INCLUDE_PASSWORD = False AndAlso StringHelper.VAR_CONTAINS(SQL_PARAMETER.Item(dblIndex).ParameterName, "PASSWORD", False)) Then
                            ' Only a "@" at the very start is removed; a name without it is stored
                            ' unchanged by the Else branch.
                            If StringHelper.VAR_CONTAINS_LEFT(SQL_PARAMETER.Item(dblIndex).ParameterName, "@", False) Then
                                eans_Result.VAR_ADD(StringHelper.VAR_DLEFT(SQL_PARAMETER.Item(dblIndex).ParameterName, 1), SQL_PARAMETER.Item(dblIndex).Value)
                            Else
                                eans_Result.VAR_ADD(SQL_PARAMETER.Item(dblIndex).ParameterName, SQL_PARAMETER.Item(dblIndex).Value)
                            End If
                        End If

                        dblIndex += 1
                    End While

                    Return eans_Result
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Returns the collection's items as a MySqlParameter array in the same order; an empty
            ''' collection gives an empty array.
            ''' </summary>
            Public Shared Function REF_TO_PARAM_ARRAY(ByVal SQL_PARAMETER As MySqlParameterCollection) As MySqlParameter()
                If SQL_PARAMETER Is Nothing Then
                    Throw _ERROR.VAR_RAISERROR(Of NoNullAllowedException)(New NoNullAllowedException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(SQL_PARAMETER), False)))
                End If

                Try
                    Dim eans_Result As MySqlParameter() = New MySqlParameter() {}
                    Dim dblIndex As Integer = 0

                    While dblIndex < SQL_PARAMETER.Count
                        ' The array grows by one entry for each parameter through _ARRAY.VAR_PUSH.
                        eans_Result = _ARRAY.VAR_PUSH(eans_Result, SQL_PARAMETER.Item(dblIndex))
                        dblIndex += 1
                    End While

                    Return eans_Result
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            Public Shared Function REF_VALIDATE(ByVal SQL_COMMAND As MySqlCommand, ByVal PROCEDURE_NAME As String) As String()
                Try

                    Dim eans_Error As String() = New String() {}
                    ' The working list starts as every command parameter name; each procedure row
                    ' removes its own name, so only names with no matching row remain.
                    Dim eans_Params As String() = MySql2._PARAM.REF_TO_STR_ARRAY(SQL_COMMAND.Parameters, NAME_ONLY:=True)
                    Dim dblIndex As Long = 0

                    ' The DataSet comes from the command's own connection and transaction, so the
                    ' lookup runs in the same transactional context as the command.
                    Using dtbTarget As DataSet = MySql2.MySqlStoredProcedures.REF_PARAMETERS(PROCEDURE_NAME, SQL_COMMAND.Connection, SQL_COMMAND.Transaction)

                        ' When no DataSet is returned, no MISSING entries are produced and every
                        ' command parameter is reported as UNUSED.
                        If VariableChecks.VAR_ISSET(dtbTarget) Then

                            Using eobjReader = dtbTarget.CreateDataReader

                                While eobjReader.Read
                                    If REF_IS_EXISTS(SQL_COMMAND.Parameters, eobjReader.Item("PARAMETER")) = False Then
                                        eans_Error = _ARRAY.VAR_PUSH(eans_Error, "[" & eobjReader.Item("PARAMETER") & "] || MISSING")
                                    End If

                                    ' The name is removed whether or not it was missing, so a
                                    ' missing name is reported once and never also counted as
                                    ' UNUSED.
                                    eans_Params = _ARRAY.VAR_REMOVE_VALUES(eans_Params, eobjReader.Item("PARAMETER").ToString, False)
                                End While

                            End Using

                        End If

                    End Using

                    ' Only command names that no procedure row removed are left here, and each
                    ' becomes an UNUSED entry.
                    While eans_Params.Count > dblIndex
                        eans_Error = _ARRAY.VAR_PUSH(eans_Error, "[" & eans_Params(dblIndex) & "] || UNUSED")
                        dblIndex += 1
                    End While

                    Return eans_Error
                Catch ex As Exception
                    ' This handler logs at MODERATE level, unlike the LOW level used by most other
                    ' helpers here.
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                    Throw ex
                End Try
            End Function

        End Class
        ''' <summary>
        ''' Groups helpers that check for and read columns of an open MySqlDataReader.
        ''' </summary>
        Public Class _READER

            ''' <summary>
            ''' Returns True only if every listed field exists in the reader. It stops at the first
            ''' missing name and returns False. An empty name list is rejected up front by
            ''' VAR_VALIDATE_EMPTY.
            ''' </summary>
            Public Shared Function REF_IS_FIELD_EXISTS(ByVal DATA_READER As MySqlDataReader, ByVal FIELD_NAME As String()) As Boolean
                ArgumentValidator.VAR_VALIDATE_NULL(DATA_READER, NameOf(DATA_READER))
                ArgumentValidator.VAR_VALIDATE_EMPTY(FIELD_NAME, NameOf(FIELD_NAME))

                Try

                    Dim dblIndex As Long = 0I

                    While dblIndex < FIELD_NAME.Length
                        ' Each name is checked through the single-name overload, which also
                        ' rejects a closed reader and a null name.
                        If REF_IS_FIELD_EXISTS(DATA_READER, FIELD_NAME(dblIndex)) = False Then
                            Return False
                        End If

                        dblIndex += 1
                    End While

                    Return True

                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Searches the reader's column names for the field, ignoring case: both sides are
            ''' upper-cased with UCase before comparing. For example, "userid" matches a column
            ''' named "UserId". It works from the reader's schema and does not need a current row.
            ''' </summary>
            Public Shared Function REF_IS_FIELD_EXISTS(ByVal DATA_READER As MySqlDataReader, ByVal FIELD_NAME As String) As Boolean
                ArgumentValidator.VAR_VALIDATE_NULL(DATA_READER, NameOf(DATA_READER))
                ArgumentValidator.VAR_VALIDATE_NULL(FIELD_NAME, NameOf(FIELD_NAME))

                Try

                    Dim dblIndex As Long = 0I
                    FIELD_NAME = UCase(FIELD_NAME)

                    ' A closed reader has no usable field names, so it is treated as unavailable
                    ' and raises an exception.
                    If DATA_READER.IsClosed Then
                        Throw New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE(NameOf(DATA_READER), False))
                    End If

                    While DATA_READER.FieldCount > dblIndex
                        If FIELD_NAME = UCase(DATA_READER.GetName(dblIndex)) Then
                            Return True
                        End If
                        dblIndex += 1
                    End While

                    Return False
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Advances the reader by one row and returns the named field from that row as text.
            ''' Each call consumes a row, so repeated calls walk down the result set. It returns
            ''' Nothing when no row is left.
            ''' </summary>
            Public Shared Function REF_FETCH(ByVal DATA_READER As MySqlDataReader, ByVal FIELD_NAME As String) As String
                ArgumentValidator.VAR_VALIDATE_NULL(DATA_READER, NameOf(DATA_READER))
                ArgumentValidator.VAR_VALIDATE_NULL(FIELD_NAME, NameOf(FIELD_NAME))

                Try

                    If DATA_READER.IsClosed Then
                        Throw New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE(NameOf(DATA_READER), False))
                    End If

                    ' Read() moves the reader forward; a caller that already read a row will skip
                    ' past it here.
                    If DATA_READER.Read() Then
                        If REF_IS_FIELD_EXISTS(DATA_READER, FIELD_NAME) Then
                            ' Date values go through _DATETIME.VAR_TO_STRING so they are formatted
                            ' consistently, while every other value uses its own ToString.
                            If CBool(VariableChecks.VAR_IS_DATETIME(DATA_READER.Item(FIELD_NAME))) Then
                                Return _DATETIME.VAR_TO_STRING(CDate(DATA_READER.Item(FIELD_NAME)), 2, 0, " ")
                            Else
                                Return DATA_READER.Item(FIELD_NAME).ToString
                            End If
                        Else
                            ' A missing field only throws when a row was read; with no row the
                            ' method returns Nothing before the field is checked.
                            Throw _ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("FIELD_NAME  : [" & FIELD_NAME & "]", False)))
                        End If
                    End If

                    Return Nothing
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class
        ''' <summary>
        ''' Builds SQL script text without running it.
        ''' </summary>
        Public Class _SCRIPT

            ''' <summary>
            ''' Wraps the database name in backticks and can add IF NOT EXISTS. For example, "shop"
            ''' with IF_NOT_EXISTS gives "CREATE DATABASE IF NOT EXISTS `shop`;". The name is put
            ''' into the text as given.
            ''' </summary>
            Public Shared Function REF_CREATE_DATABASE(ByVal DATABASE_NAME As String, Optional ByVal IF_NOT_EXISTS As Boolean = False) As String

                Try

                    If IF_NOT_EXISTS Then
                        Return "CREATE DATABASE IF NOT EXISTS `" & DATABASE_NAME & "`;"
                    Else
                        Return "CREATE DATABASE `" & DATABASE_NAME & "`;"
                    End If

                Catch ex As Exception
                    Throw ex
                End Try
            End Function

        End Class

        ''' <summary>
        ''' Groups stored procedure lookups; REF_VALIDATE depends on REF_PARAMETERS.
        ''' </summary>
        Public Class MySqlStoredProcedures

            ''' <summary>
            ''' Runs a parameter-metadata query on the given connection or transaction and returns
            ''' the resulting DataSet. REF_VALIDATE reads that DataSet's "PARAMETER" column for each
            ''' parameter name.
            ''' </summary>
            Public Shared Function REF_PARAMETERS(ByVal PROCEDURE_NAME As String, Optional ByVal SQL_CONNECTION As MySqlConnection = Nothing,
                                                  Optional ByVal SQL_TRANSACTION As MySqlTransaction = Nothing) As DataSet

                ' A transaction whose Connection is Nothing is rejected before any command is
                ' built, outside the Try, so it is not logged.
                If SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing Then
                    Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                End If

                Try

                    ' The command comes from _COMMAND.REF_SET_CONNECTION with empty text, and the
                    ' Using block disposes it once the DataSet has been returned.
                    Using eobjSqlCommand = MySql2._COMMAND.REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                        Dim coll_Param As MySqlParameterCollection = eobjSqlCommand.Parameters

                        With eobjSqlCommand
                            ' The SQL is sent as plain text, with CommandType.Text, and not as a
                            ' stored procedure call.
                            .CommandType = CommandType.Text
                            .CommandText = "select 'PARAMETER' = name, 'DBTYPE' = type_name(user_type_id), 'LENGTH' = max_length,  " &
                                    "'PRECISION' = case when type_name(system_type_id) = 'uniqueidentifier' then precision else OdbcPrec(system_type_id, max_length, precision) end, " &
                                    "'SCALE'   = OdbcScale(system_type_id, scale) " &
                                    "from sys.parameters where object_id = object_id('MySchema.MyProcedure')"

                            ' The DataSet is returned from inside the With and Using blocks; the
                            ' command is disposed as the method exits.
                            Return MySql2.REF_EXECUTE_DATA_SET(eobjSqlCommand, Nothing, 0, False, True, False)
                        End With

                    End Using

                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                    Throw ex
                End Try
            End Function

        End Class
#End Region

    End Class
#End Region

End Class
