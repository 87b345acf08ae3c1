' Saves imported price rows that tie a product to a price scheme with a price. Four field arrays
' are read from the JSON strings, and IMP_INV_ProductPricing_SAVE is then called once for each
' entry of the ID array. All calls use the same optional connection and transaction.
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.NETRC

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class Import
            Public Class _INV_PRODUCT_PRICING

                Public Shared Sub CUS_SAVE(ByVal JSON_OBJECT() As String, _
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' A committed or rolled-back transaction has no Connection, so it is turned
                    ' away here with a NullReferenceException.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        Dim PARAM_CAT_PRODPRICE_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODPRICE_ID")
                        Dim PARAM_CAT_PRODPRICE_CAT_PRICESCME_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODPRICE_CAT_PRICESCME_ID")
                        Dim PARAM_CAT_PRODPRICE_CAT_PRODUCT_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODPRICE_CAT_PRODUCT_ID")
                        Dim PARAM_CAT_PRODPRICE_PRICE() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODPRICE_PRICE")

                        ' One procedure call is made per price ID: for IDs at positions 0 to 4,
                        ' five calls run. The scheme, product and price arrays are indexed at the
                        ' same positions and must be at least as long.
                        For index = 0 To PARAM_CAT_PRODPRICE_ID.Length - 1
                            ' Each row gets its own command, which the Using block disposes before
                            ' the next row starts.
                            Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                                With SCM.Parameters

                                    SCM.CommandType = CommandType.StoredProcedure
                                    SCM.CommandText = "IMP_INV_ProductPricing_SAVE"
                                    .REF_ADD("PARAM_CAT_PRODPRICE_ID", SqlDbType.Int, PARAM_CAT_PRODPRICE_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODPRICE_CAT_PRICESCME_ID", SqlDbType.Int, PARAM_CAT_PRODPRICE_CAT_PRICESCME_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODPRICE_CAT_PRODUCT_ID", SqlDbType.Int, PARAM_CAT_PRODPRICE_CAT_PRODUCT_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    ' The price goes from Double to Decimal with 18 and 2, the
                                    ' same pair the other imports use for money.
                                    .REF_ADD("PARAM_CAT_PRODPRICE_PRICE", SqlDbType.Decimal, PARAM_CAT_PRODPRICE_PRICE(index), ParameterDirection.Input, -1, 18, 2, True)

                                    ' Rows are not batched. An exception here ends the loop at
                                    ' that row.
                                    REF_EXECUTE_NON_QUERY(SCM, Nothing, 0, True, False, False)

                                End With
                            End Using
                        Next
                    Catch ex As Exception
                        ' The exception is logged at the moderate level and thrown again.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Sub

            End Class

        End Class

    End Class

End Class
