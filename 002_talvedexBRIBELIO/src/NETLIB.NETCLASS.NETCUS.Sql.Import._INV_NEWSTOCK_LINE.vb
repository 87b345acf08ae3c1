' Saves imported new-stock lines. Each field is read out of the incoming JSON strings as a typed
' array, and IMP_INV_NewStock_Line_SAVE is then called once per row. The arrays are parallel:
' position i of every array belongs to the same line, and the ID array alone decides how many rows
' are sent. Every call runs on the caller's connection and transaction, so whether a failed row
' undoes earlier ones is left to the caller.
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.NETRC

Partial Public Class NETCUS
    Partial Public Class Sql
        Partial Public Class Import
            Partial Public Class _INV_NEWSTOCK_LINE

                Public Shared Sub CUS_SAVE(ByVal JSON_OBJECT() As String, _
                                           Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing, _
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' A SqlTransaction's Connection becomes Nothing once it has been committed or
                    ' rolled back. This check rejects such a finished transaction before any field
                    ' is read, while a Nothing transaction passes through.
                    If (Not SQL_TRANSACTION Is Nothing) AndAlso (SQL_TRANSACTION.Connection Is Nothing) Then _
                        Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))

                    Try
                        ' Each extract call gathers one named field across all JSON records into
                        ' its own array. The record order must match in every array, because the
                        ' loop below pairs them only by index.
                        Dim PARAM_REC_NEWSTOCKLN_ID() As Long = REF_EXTRACT_LONG_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_ID")
                        Dim PARAM_REC_NEWSTOCKLN_REC_NEWSTOCK_ID() As Long = REF_EXTRACT_LONG_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_REC_NEWSTOCK_ID")
                        Dim PARAM_REC_NEWSTOCKLN_CAT_PRODUCT_ID() As Long = REF_EXTRACT_LONG_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_CAT_PRODUCT_ID")
                        Dim PARAM_REC_NEWSTOCKLN_CAT_LOCATION_ID() As Long = REF_EXTRACT_LONG_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_CAT_LOCATION_ID")
                        Dim PARAM_REC_NEWSTOCKLN_QUANTITY() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_QUANTITY")
                        Dim PARAM_REC_NEWSTOCKLN_CAT_UOM_ID() As Long = REF_EXTRACT_LONG_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_CAT_UOM_ID")
                        Dim PARAM_REC_NEWSTOCKLN_LOT_NUMBER() As String = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_LOT_NUMBER")
                        Dim PARAM_REC_NEWSTOCKLN_EXPIRY_DATE() As Date = REF_EXTRACT_DATETIME_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_EXPIRY_DATE")
                        Dim PARAM_REC_NEWSTOCKLN_COST() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_COST")
                        Dim PARAM_REC_NEWSTOCKLN_SUBTOTAL() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_SUBTOTAL")
                        Dim PARAM_REC_NEWSTOCKLN_PRICE() As Double = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "REC_NEWSTOCKLN_PRICE")

                        ' The loop bound comes from the ID array only. With three records the
                        ' index runs 0, 1, 2 and makes three procedure calls; with none it runs 0
                        ' To -1 and sends nothing. Every other array must hold at least as many
                        ' entries, or indexing it throws into the catch below.
                        For index = 0 To PARAM_REC_NEWSTOCKLN_ID.Length - 1
                            ' A fresh command is built and disposed for each row, so parameters
                            ' never carry over between rows.
                            Using SCM As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                                With SCM.Parameters

                                    SCM.CommandType = CommandType.StoredProcedure
                                    SCM.CommandText = "IMP_INV_NewStock_Line_SAVE"
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_ID", SqlDbType.BigInt, PARAM_REC_NEWSTOCKLN_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_REC_NEWSTOCK_ID", SqlDbType.BigInt, PARAM_REC_NEWSTOCKLN_REC_NEWSTOCK_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_CAT_PRODUCT_ID", SqlDbType.BigInt, PARAM_REC_NEWSTOCKLN_CAT_PRODUCT_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_CAT_LOCATION_ID", SqlDbType.BigInt, PARAM_REC_NEWSTOCKLN_CAT_LOCATION_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    ' Decimal parameters pass 18 and 2 in the slots the BigInt
                                    ' keys leave at -1; cost, subtotal and price use the same
                                    ' pair. The lot number puts 140 in the first slot, and the
                                    ' expiry date puts 6 there.
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_QUANTITY", SqlDbType.Decimal, PARAM_REC_NEWSTOCKLN_QUANTITY(index), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_CAT_UOM_ID", SqlDbType.BigInt, PARAM_REC_NEWSTOCKLN_CAT_UOM_ID(index), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_LOT_NUMBER", SqlDbType.NVarChar, PARAM_REC_NEWSTOCKLN_LOT_NUMBER(index), ParameterDirection.Input, 140, -1, -1, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_EXPIRY_DATE", SqlDbType.DateTime2, PARAM_REC_NEWSTOCKLN_EXPIRY_DATE(index), ParameterDirection.Input, 6, -1, -1, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_COST", SqlDbType.Decimal, PARAM_REC_NEWSTOCKLN_COST(index), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_SUBTOTAL", SqlDbType.Decimal, PARAM_REC_NEWSTOCKLN_SUBTOTAL(index), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_REC_NEWSTOCKLN_PRICE", SqlDbType.Decimal, PARAM_REC_NEWSTOCKLN_PRICE(index), ParameterDirection.Input, -1, 18, 2, True)

                                    ' Rows go out one at a time in array order. If row 2 of 3
                                    ' fails, row 1 has already reached the database and row 3 is
                                    ' never sent.
                                    REF_EXECUTE_NON_QUERY(SCM, Nothing, 0, True, False, False)

                                End With
                            End Using
                        Next
                    Catch ex As Exception
                        ' The error is logged at the moderate level and rethrown, so the caller
                        ' still sees the failure and decides what happens to the transaction.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try

                End Sub

            End Class

        End Class

    End Class

End Class
