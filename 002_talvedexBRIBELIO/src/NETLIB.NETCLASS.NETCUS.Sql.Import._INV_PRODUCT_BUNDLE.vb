' Saves imported product-bundle rows, each linking a main product to a sub product with a
' quantity. Four parallel arrays are pulled from the JSON strings by field name, and
' IMP_INV_ProductBundle_SAVE then runs once per index on the caller's connection and transaction.
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.NETRC

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class Import
            Public Class _INV_PRODUCT_BUNDLE

                Public Shared Sub CUS_SAVE(ByVal JSON_OBJECT() As String, _
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' The guard refuses a transaction whose Connection is Nothing, as happens
                    ' after commit or rollback, before any work starts.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        Dim PARAM_CAT_PRODBUNDLE_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODBUNDLE_ID")
                        Dim PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_MAIN() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODBUNDLE_CAT_PRODUCT_ID_MAIN")
                        Dim PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_SUB() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODBUNDLE_CAT_PRODUCT_ID_SUB")
                        Dim PARAM_CAT_PRODBUNDLE_QUANTITY() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODBUNDLE_QUANTITY")

                        ' The count is taken from the bundle ID array. Two IDs give two calls, and
                        ' an empty ID array gives none. The main, sub and quantity arrays must be
                        ' at least that long.
                        For index = 0 To PARAM_CAT_PRODBUNDLE_ID.Length - 1
                            Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                                With SCM.Parameters

                                    SCM.CommandType = CommandType.StoredProcedure
                                    SCM.CommandText = "IMP_INV_ProductBundle_SAVE"
                                    ' Keys here are Integer arrays sent as Int, unlike the BigInt
                                    ' keys used for new-stock lines.
                                    .REF_ADD("PARAM_CAT_PRODBUNDLE_ID", SqlDbType.Int, PARAM_CAT_PRODBUNDLE_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_MAIN", SqlDbType.Int, PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_MAIN(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_SUB", SqlDbType.Int, PARAM_CAT_PRODBUNDLE_CAT_PRODUCT_ID_SUB(index), ParameterDirection.Input, -1, -1, -1, True)
                                    ' The quantity is a Double sent as Decimal with 18 and 2 in
                                    ' the slots the Int keys leave at -1.
                                    .REF_ADD("PARAM_CAT_PRODBUNDLE_QUANTITY", SqlDbType.Decimal, PARAM_CAT_PRODBUNDLE_QUANTITY(index), ParameterDirection.Input, -1, 18, 2, True)

                                    ' Each row executes on its own. A failure stops the loop,
                                    ' leaving earlier rows already written unless the caller's
                                    ' transaction is rolled back.
                                    REF_EXECUTE_NON_QUERY(SCM, Nothing, 0, True, False, False)

                                End With
                            End Using
                        Next
                    Catch ex As Exception
                        ' The error is logged, then rethrown unchanged to the caller.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Sub

            End Class

        End Class

    End Class

End Class
