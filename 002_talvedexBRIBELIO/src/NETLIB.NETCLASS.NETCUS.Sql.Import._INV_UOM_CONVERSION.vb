' Saves imported unit-of-measure conversion rows for products. Six parallel arrays are read from
' the JSON strings by field name: three Integer keys and three Double amounts.
' IMP_INV_UomConversion_SAVE then runs once per conversion ID. The caller's connection and
' transaction are reused for every call, so a shared transaction covers all rows.
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.NETRC

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class Import
            Public Class _INV_UOM_CONVERSION

                Public Shared Sub CUS_SAVE(ByVal JSON_OBJECT() As String, _
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' This stops work when the transaction passed in has already lost its
                    ' Connection through commit or rollback.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        ' The ID array sets the row count, and the unit, product, to-quantity,
                        ' price and by-quantity arrays are read at the same positions.
                        Dim PARAM_CAT_UOMCONV_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_UOMCONV_ID")
                        Dim PARAM_CAT_UOMCONV_CAT_UOM_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_UOMCONV_CAT_UOM_ID")
                        Dim PARAM_CAT_UOMCONV_CAT_PRODUCT_ID() As Integer = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_UOMCONV_CAT_PRODUCT_ID")
                        Dim PARAM_CAT_UOMCONV_TOQTY() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_UOMCONV_TOQTY")
                        Dim PARAM_CAT_UOMCONV_PRICE() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_UOMCONV_PRICE")
                        Dim PARAM_CAT_UOMCONV_BYQTY() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_UOMCONV_BYQTY")

                        ' With four conversion IDs the loop makes four calls at index 0 to 3. An
                        ' empty ID array makes none, and a shorter companion array throws when the
                        ' loop reaches past its end.
                        For index = 0 To PARAM_CAT_UOMCONV_ID.Length - 1
                            Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                                With SCM.Parameters

                                    SCM.CommandType = CommandType.StoredProcedure
                                    SCM.CommandText = "IMP_INV_UomConversion_SAVE"
                                    .REF_ADD("PARAM_CAT_UOMCONV_ID", SqlDbType.Int, PARAM_CAT_UOMCONV_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_UOMCONV_CAT_UOM_ID", SqlDbType.Int, PARAM_CAT_UOMCONV_CAT_UOM_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_UOMCONV_CAT_PRODUCT_ID", SqlDbType.Int, PARAM_CAT_UOMCONV_CAT_PRODUCT_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    ' The to-quantity, price and by-quantity values use 18 and 5
                                    ' rather than the 18 and 2 used by the other imports, so these
                                    ' three amounts keep more decimal places.
                                    .REF_ADD("PARAM_CAT_UOMCONV_TOQTY", SqlDbType.Decimal, PARAM_CAT_UOMCONV_TOQTY(index), ParameterDirection.Input, -1, 18, 5, True)
                                    .REF_ADD("PARAM_CAT_UOMCONV_PRICE", SqlDbType.Decimal, PARAM_CAT_UOMCONV_PRICE(index), ParameterDirection.Input, -1, 18, 5, True)
                                    .REF_ADD("PARAM_CAT_UOMCONV_BYQTY", SqlDbType.Decimal, PARAM_CAT_UOMCONV_BYQTY(index), ParameterDirection.Input, -1, 18, 5, True)

                                    ' Each conversion row is sent as its own non-query, in array
                                    ' order.
                                    REF_EXECUTE_NON_QUERY(SCM, Nothing, 0, True, False, False)

                                End With
                            End Using
                        Next
                    Catch ex As Exception
                        ' The failure is logged and rethrown, so the loop's partial progress is
                        ' reported to the caller.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Sub

            End Class

        End Class

    End Class

End Class
