Option Strict Off

Imports NETLIB.NETCLASS.Toolkit._ERROR
Imports NETLIB.NETCLASS.Toolkit.Logger
Imports NETLIB.NETCLASS.NETRC.SqlHelpers
Imports NETLIB.NETCLASS.NETRC.SqlHelpers._COMMAND
Imports NETLIB.NETCLASS.NETRC.SqlHelpers._PARAM

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class _SYNC


            Partial Public Class _SALES

                ''' <summary>
                ''' Runs the SYNCHRONIZER_SALES procedure with no parameters and returns its results
                ''' as a DataSet.
                ''' </summary>
                Public Shared Function CUS_SYNCHRONIZER(Optional SQL_CONNECTION As SqlClient.SqlConnection = Nothing, Optional SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing) As DataSet
                    ' A SqlTransaction's Connection becomes Nothing once it has been committed or
                    ' rolled back. Such a transaction is rejected here, before any command is
                    ' built.
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    ' The guard above sits outside this Try, so a finished transaction reaches the
                    ' caller without passing through VAR_REPORT_ERROR; anything thrown from here
                    ' on is reported and then rethrown.
                    Try
                        ' Using disposes the command on every path, including when the call
                        ' throws.
                        Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            ' With StoredProcedure, CommandText is taken as a procedure name
                            ' rather than SQL text, and no parameters are added, so
                            ' SYNCHRONIZER_SALES must declare none or give every one a default, or
                            ' SQL Server rejects the call.
                            SQL_COMMAND.CommandType = CommandType.StoredProcedure
                            ' The name is sent as written, so a misspelling shows up only at run
                            ' time, when the call fails.
                            SQL_COMMAND.CommandText = "SYNCHRONIZER_SALES"
                            ' The DataSet is returned through the Using block, which disposes the
                            ' command on the way out. The last flag here is False, where the
                            ' CUS_SYNCHRONIZED calls pass True to REF_EXECUTE_NON_QUERY; keep that
                            ' difference when copying one shape into the other.
                            Return REF_EXECUTE_DATA_SET(SQL_COMMAND, Nothing, 0, True, False, False)
                        End Using
                    Catch ex As Exception
                        ' The error is reported here and then rethrown, so callers still receive
                        ' the exception.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        ' Throw ex hands the caller the same exception object, so a caller can
                        ' still catch it by its type.
                        Throw ex
                    End Try
                End Function
                ''' <summary>
                ''' Calls SYNCHRONIZED_SALES with two timestamps. Nothing is returned, and failures
                ''' surface only as exceptions.
                ''' </summary>
                Public Shared Sub CUS_SYNCHRONIZED(ByVal PARAM_REC_TRANS_DATE As Date, ByVal PARAM_REC_TRANS_LAST_UPDATE As Date, Optional SQL_CONNECTION As SqlClient.SqlConnection = Nothing, Optional SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' The same finished-transaction guard as CUS_SYNCHRONIZER, again ahead of the
                    ' Try so it is thrown without being reported.
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    Try
                        ' A new command is built on each call from the given connection and
                        ' transaction; this class keeps no state between calls.
                        Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            ' PARAMS starts as the command's own collection, so parameters added
                            ' through REF_ADD travel with SQL_COMMAND when it runs.
                            Dim PARAMS As SqlClient.SqlParameterCollection = SQL_COMMAND.Parameters
                            SQL_COMMAND.CommandType = CommandType.StoredProcedure
                            SQL_COMMAND.CommandText = "SYNCHRONIZED_SALES"
                            ' DateTime2 keeps the full precision and range of a .NET Date,
                            ' including Date.MinValue, which SqlDbType.DateTime would round or
                            ' reject.
                            PARAMS = REF_ADD(PARAMS, "PARAM_REC_TRANS_DATE", SqlDbType.DateTime2, PARAM_REC_TRANS_DATE, ParameterDirection.Input, -1, -1, -1, True)
                            ' For a stored procedure SqlClient binds parameters by name, not by
                            ' position, so these names must match what SYNCHRONIZED_SALES
                            ' declares; swapping the two lines changes nothing, but renaming
                            ' either breaks the call.
                            PARAMS = REF_ADD(PARAMS, "PARAM_REC_TRANS_LAST_UPDATE", SqlDbType.DateTime2, PARAM_REC_TRANS_LAST_UPDATE, ParameterDirection.Input, -1, -1, -1, True)
                            ' Nothing is read from the call's result, and the last flag is True
                            ' here, unlike the DataSet read above.
                            REF_EXECUTE_NON_QUERY(SQL_COMMAND, Nothing, 0, True, False, True)
                        End Using
                    Catch ex As Exception
                        ' Every method in this file reports at MODERATE with False before
                        ' rethrowing; keep them alike.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class

            ''' <summary>
            ''' Same pattern as _SALES, but against SYNCHRONIZER_RETURN and SYNCHRONIZED_RETURN.
            ''' Keep the three classes in step when one changes.
            ''' </summary>
            Public Class _RETURN

                ''' <summary>
                ''' Reads the rows SYNCHRONIZER_RETURN yields into a DataSet, with the same guard,
                ''' disposal and report-then-rethrow handling as _SALES.CUS_SYNCHRONIZER;
                ''' SYNCHRONIZER_RETURN must likewise accept a call with no parameters.
                ''' </summary>
                Public Shared Function CUS_SYNCHRONIZER(Optional SQL_CONNECTION As SqlClient.SqlConnection = Nothing, Optional SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing) As DataSet
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    Try
                        Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            SQL_COMMAND.CommandType = CommandType.StoredProcedure
                            SQL_COMMAND.CommandText = "SYNCHRONIZER_RETURN"
                            ' Same flags as the _SALES read, including False in the last place.
                            Return REF_EXECUTE_DATA_SET(SQL_COMMAND, Nothing, 0, True, False, False)
                        End Using
                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Function
                ''' <summary>
                ''' Sends the two DateTime2 timestamps to SYNCHRONIZED_RETURN by name; the names are
                ''' those used in _SALES, so both procedures must declare PARAM_REC_TRANS_DATE and
                ''' PARAM_REC_TRANS_LAST_UPDATE.
                ''' </summary>
                Public Shared Sub CUS_SYNCHRONIZED(ByVal PARAM_REC_TRANS_DATE As Date, ByVal PARAM_REC_TRANS_LAST_UPDATE As Date, Optional SQL_CONNECTION As SqlClient.SqlConnection = Nothing, Optional SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    Try
                        Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            Dim PARAMS As SqlClient.SqlParameterCollection = SQL_COMMAND.Parameters
                            SQL_COMMAND.CommandType = CommandType.StoredProcedure
                            SQL_COMMAND.CommandText = "SYNCHRONIZED_RETURN"
                            PARAMS = REF_ADD(PARAMS, "PARAM_REC_TRANS_DATE", SqlDbType.DateTime2, PARAM_REC_TRANS_DATE, ParameterDirection.Input, -1, -1, -1, True)
                            PARAMS = REF_ADD(PARAMS, "PARAM_REC_TRANS_LAST_UPDATE", SqlDbType.DateTime2, PARAM_REC_TRANS_LAST_UPDATE, ParameterDirection.Input, -1, -1, -1, True)
                            ' As in _SALES, only an exception signals failure; the procedure's
                            ' result is not read.
                            REF_EXECUTE_NON_QUERY(SQL_COMMAND, Nothing, 0, True, False, True)
                        End Using
                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class

            ''' <summary>
            ''' Same pattern again for shifts, except that marking takes a single last-modified
            ''' timestamp instead of two dates.
            ''' </summary>
            Public Class _SHIFT
                ''' <summary>
                ''' Reads SYNCHRONIZER_SHIFT into a DataSet in the same way as the sales and return
                ''' readers; only the procedure name differs.
                ''' </summary>
                Public Shared Function CUS_SYNCHRONIZER(Optional SQL_CONNECTION As SqlClient.SqlConnection = Nothing, Optional SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing) As DataSet
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    Try
                        Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            SQL_COMMAND.CommandType = CommandType.StoredProcedure
                            SQL_COMMAND.CommandText = "SYNCHRONIZER_SHIFT"
                            Return REF_EXECUTE_DATA_SET(SQL_COMMAND, Nothing, 0, True, False, False)
                        End Using
                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Function
                ''' <summary>
                ''' Unlike _SALES and _RETURN, this sends only PARAM_LAST_MODIFIED_DATE, so
                ''' SYNCHRONIZED_SHIFT must declare just that one parameter.
                ''' </summary>
                Public Shared Sub CUS_SYNCHRONIZED(ByVal PARAM_LAST_MODIFIED_DATE As Date, Optional SQL_CONNECTION As SqlClient.SqlConnection = Nothing, Optional SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' Same guard as the other five methods: a transaction whose Connection is
                    ' Nothing is refused before a command is built.
                    If (SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    Try
                        Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            Dim PARAMS As SqlClient.SqlParameterCollection = SQL_COMMAND.Parameters
                            SQL_COMMAND.CommandType = CommandType.StoredProcedure
                            ' The marking counterpart of SYNCHRONIZER_SHIFT above.
                            SQL_COMMAND.CommandText = "SYNCHRONIZED_SHIFT"
                            ' DateTime2 is used here as in the two-date methods, so all three
                            ' marking calls send timestamps at the same precision.
                            PARAMS = REF_ADD(PARAMS, "PARAM_LAST_MODIFIED_DATE", SqlDbType.DateTime2, PARAM_LAST_MODIFIED_DATE, ParameterDirection.Input, -1, -1, -1, True)
                            REF_EXECUTE_NON_QUERY(SQL_COMMAND, Nothing, 0, True, False, True)
                        End Using
                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class

        End Class
    End Class
End Class
