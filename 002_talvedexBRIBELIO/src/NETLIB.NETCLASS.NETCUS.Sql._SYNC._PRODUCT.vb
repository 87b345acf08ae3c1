' Reads and marks product data for synchronization. CUS_SYNCHRONIZER runs SYNCHRONIZER_PRODUCT
' without parameters and hands back its DataSet. CUS_SYNCHRONIZED sends one product ID with a
' sales date and two last-modified dates, separate for inventory and sales, to
' SYNCHRONIZED_PRODUCT. Both use an optional connection and transaction, and neither loops.
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.NETRC

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class _SYNC
            Public Class _PRODUCT

                Public Shared Function CUS_SYNCHRONIZER(Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                                        Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing) As DataSet
                    ' Before running, the method refuses a transaction whose Connection is
                    ' Nothing, which means it was already committed or rolled back.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        ' The command is created from the caller's connection and transaction,
                        ' then disposed when the Return leaves the Using block.
                        Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            With SCM.Parameters

                                SCM.CommandType = CommandType.StoredProcedure


                                SCM.CommandText = "SYNCHRONIZER_PRODUCT"

                                ' The procedure's whole result comes back as one DataSet; errors
                                ' bypass this Return and are rethrown by the catch.
                                Return REF_EXECUTE_DATA_SET(SCM, Nothing, 0, True, False, False)

                            End With
                        End Using
                    Catch ex As Exception
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Function
                ''' <summary>
                ''' Unlike the cash-breakdown version, this marks a single product per call: a
                ''' caller with ten products makes ten calls, each with its own ID and dates.
                ''' </summary>
                Public Shared Sub CUS_SYNCHRONIZED(ByVal PARAM_CAT_PRODUCT_ID As Long, _
                                                  ByVal PARAM_REC_PRODUCT_SALES_DATE As Date, _
                                                  ByVal PARAM_LAST_MODIFIED_DATE_INVENTORY As Date, _
                                                  ByVal PARAM_LAST_MODIFIED_DATE_SALES As Date, _
                                                  Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                                  Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                            With SCM.Parameters

                                SCM.CommandType = CommandType.StoredProcedure


                                SCM.CommandText = "SYNCHRONIZED_PRODUCT"
                                ' The product ID is a Long sent as BigInt, matching the key type
                                ' used by the new-stock import.
                                .REF_ADD("PARAM_CAT_PRODUCT_ID", SqlDbType.BigInt, PARAM_CAT_PRODUCT_ID, ParameterDirection.Input, -1, -1, -1, True)
                                ' The three dates each go as DateTime2 with -1 in the remaining
                                ' slots. They are kept apart so inventory and sales changes carry
                                ' their own last-modified value.
                                .REF_ADD("PARAM_REC_PRODUCT_SALES_DATE", SqlDbType.DateTime2, PARAM_REC_PRODUCT_SALES_DATE, ParameterDirection.Input, -1, -1, -1, True)
                                .REF_ADD("PARAM_LAST_MODIFIED_DATE_INVENTORY", SqlDbType.DateTime2, PARAM_LAST_MODIFIED_DATE_INVENTORY, ParameterDirection.Input, -1, -1, -1, True)
                                .REF_ADD("PARAM_LAST_MODIFIED_DATE_SALES", SqlDbType.DateTime2, PARAM_LAST_MODIFIED_DATE_SALES, ParameterDirection.Input, -1, -1, -1, True)

                                ' This call passes True as its last flag, as the cash-breakdown
                                ' mark does, where the read methods pass False.
                                REF_EXECUTE_NON_QUERY(SCM, Nothing, 0, True, False, True)

                            End With
                        End Using
                    Catch ex As Exception
                        ' The failure is logged at the moderate level and rethrown to the caller.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Sub
            End Class

        End Class

    End Class

End Class
