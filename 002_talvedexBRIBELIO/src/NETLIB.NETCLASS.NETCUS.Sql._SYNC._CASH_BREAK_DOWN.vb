' Reads and marks cash-breakdown data for synchronization through two stored procedures. One
' method runs SYNCHRONIZER_CASHBREAKDOWN with no parameters and returns its result as a DataSet.
' The other runs SYNCHRONIZED_CASHBREAKDOWN with a last-modified date. Both accept an optional
' connection and transaction and log, then rethrow, any error.
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.NETRC

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class _SYNC
            Public Class _CASH_BREAK_DOWN

                Public Shared Function CUS_SYNCHRONIZER(Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                                        Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing) As DataSet
                    ' A transaction with no Connection has already been committed or rolled back,
                    ' and is rejected before a command is built.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        ' The Using block disposes the command even though the method returns from
                        ' inside it.
                        Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            With SCM.Parameters

                                SCM.CommandType = CommandType.StoredProcedure


                                SCM.CommandText = "SYNCHRONIZER_CASHBREAKDOWN"

                                ' The DataSet is returned straight from the procedure call; on any
                                ' exception the catch rethrows, so Nothing is never returned from
                                ' the error path.
                                Return REF_EXECUTE_DATA_SET(SCM, Nothing, 0, True, False, False)

                            End With
                        End Using
                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Function
                ''' <summary>
                ''' The date is the only input and is passed on unchanged to the procedure.
                ''' </summary>
                Public Shared Sub CUS_SYNCHRONIZED(ByVal PARAM_LAST_MODIFIED_DATE As Date, _
                                       Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                       Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            With SCM.Parameters

                                SCM.CommandType = CommandType.StoredProcedure


                                SCM.CommandText = "SYNCHRONIZED_CASHBREAKDOWN"
                                ' The date goes as DateTime2 with -1 in every slot, unlike the
                                ' import expiry date, which passes 6.
                                .REF_ADD("PARAM_LAST_MODIFIED_DATE", SqlDbType.DateTime2, PARAM_LAST_MODIFIED_DATE, ParameterDirection.Input, -1, -1, -1, True)

                                ' The final flag here is True, while the synchronizer and import
                                ' calls pass False.
                                REF_EXECUTE_NON_QUERY(SCM, Nothing, 0, True, False, True)

                            End With
                        End Using
                    Catch ex As Exception
                        ' The error is logged and rethrown, so the caller learns that the mark was
                        ' not applied.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Sub
            End Class

        End Class

    End Class

End Class
