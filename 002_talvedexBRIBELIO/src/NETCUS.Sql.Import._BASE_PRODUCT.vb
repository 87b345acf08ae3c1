' Saves imported product, unit-of-measure and user records by calling one stored procedure per
' record. Each CUS_SAVE takes an array of JSON strings and pulls out one typed array per column,
' using the REF_EXTRACT_*_DATASET helpers with the column name. It then walks the arrays by a
' shared index: for each index it builds a stored-procedure command through REF_SET_CONNECTION,
' binds that index's values with REF_ADD and runs it with REF_EXECUTE_NON_QUERY. The caller's
' connection and transaction are passed into every command, so all rows of one call share them.
' Any exception is reported through VAR_REPORT_ERROR and then thrown again to the caller.
Imports System.Runtime.InteropServices
Imports NETLIB.NETCLASS.NETRC._JSON
Imports NETLIB.NETCLASS.NETRC.SqlHelpers
Imports NETLIB.NETCLASS.NETRC.SqlHelpers._COMMAND
Imports NETLIB.NETCLASS.NETRC.SqlHelpers._PARAM
Imports NETLIB.NETCLASS.Toolkit._ARRAY
Imports NETLIB.NETCLASS.Toolkit._ERROR
Imports NETLIB.NETCLASS.Toolkit.Logger

Partial Public Class NETCUS

    Partial Public Class Sql

        Partial Public Class Import
            Partial Public Class _BASE_PRODUCT

                ''' <summary>
                ''' Imports product rows; the caller may pass a connection and a transaction, or
                ''' leave either as Nothing, and both are passed unchanged to REF_SET_CONNECTION for
                ''' every row. Rows run in array order, one procedure call each. If a row fails, the
                ''' loop stops there; rows already sent are not undone here, so whether they persist
                ''' depends on the caller's transaction.
                ''' </summary>
                Public Shared Sub CUS_SAVE(ByVal JSON_OBJECT() As String, Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing,
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    ' Index of the current record in every PARAM_ array, and also how many records
                    ' have been sent so far.
                    Dim DBG_RECORD_COUNT As Integer = 0
                    ' Each PARAM_ array holds one column for all records, and position i in every
                    ' array belongs to the same record i. The ID array sets the record count, so
                    ' every other array must have at least as many entries or indexing throws.
                    Dim PARAM_CAT_PRODUCT_ID() As Integer
                    Dim PARAM_CAT_PRODUCT_ITEM_CODE() As String

                    Dim PARAM_CAT_PRODUCT_DESCRIPTION() As String
                    Dim PARAM_CAT_PRODUCT_BARCODE() As String
                    Dim PARAM_CAT_PRODUCT_CAT_PRODCAT_ID() As Integer
                    Dim PARAM_CAT_PRODUCT_CAT_PRODTYPE_ID() As Integer
                    Dim PARAM_CAT_PRODUCT_CAT_TAX_ID() As Integer
                    Dim PARAM_CAT_PRODUCT_UPRICE() As Double
                    Dim PARAM_CAT_PRODUCT_PRICE1() As Double
                    Dim PARAM_CAT_PRODUCT_PRICE2() As Double
                    Dim PARAM_CAT_PRODUCT_PRICE3() As Double
                    Dim PARAM_CAT_PRODUCT_UPRICE_MARKUP() As Double
                    Dim PARAM_CAT_PRODUCT_PRICE1_MARKUP() As Double
                    Dim PARAM_CAT_PRODUCT_PRICE2_MARKUP() As Double
                    Dim PARAM_CAT_PRODUCT_PRICE3_MARKUP() As Double
                    Dim PARAM_CAT_PRODUCT_UCOST() As Double
                    Dim PARAM_CAT_PRODUCT_CAT_UOM_ID() As Integer
                    Dim PARAM_CAT_PRODUCT_LAST_COST() As Double
                    Dim PARAM_CAT_PRODUCT_CAT_VENDOR_ID() As Double
                    ' Flag values are kept as Byte here and bound as TinyInt below.
                    Dim PARAM_CAT_PRODUCT_IS_ACTIVE() As Byte
                    Dim PARAM_CAT_PRODUCT_ENTRY_DATE() As DateTime

                    Dim PARAM_CAT_PRODUCT_REORDER_POINT() As Double
                    Dim PARAM_CAT_PRODUCT_REORDER_QTY() As Double

                    Dim PARAM_CAT_PRODUCT_ALIAS1() As String
                    Dim PARAM_CAT_PRODUCT_ALIAS2() As String

                    Dim PARAM_CAT_PRODUCT_IMAGE() As String
                    Dim PARAM_CAT_PRODUCT_CAT_CLASS_ID() As Integer
                    Dim PARAM_CAT_PRODUCT_ALLOW_SR_DISCOUNT() As Byte

                    Dim PARAM_CAT_PRODUCT_LOYALTY() As Double 'Loyalty Point

                    Dim PARAM_CAT_PRODUCT_EXTRA1() As String
                    Dim PARAM_CAT_PRODUCT_EXTRA2() As String
                    Dim PARAM_CAT_PRODUCT_EXTRA3() As String

                    ' In SqlClient a transaction's Connection becomes Nothing once it has been
                    ' committed or rolled back. This check rejects such a transaction before any
                    ' extraction or database work starts, and it sits outside the Try, so this
                    ' error is not passed to VAR_REPORT_ERROR.
                    If SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing Then
                        Throw VAR_RAISERROR(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    End If

                    Try
                        ' The length of this ID array decides how many times the loop below runs.
                        ' For example, three IDs mean calls for indexes 0, 1 and 2.
                        PARAM_CAT_PRODUCT_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODUCT_ID")
                        PARAM_CAT_PRODUCT_ITEM_CODE = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_ITEM_CODE")

                        PARAM_CAT_PRODUCT_DESCRIPTION = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_DESCRIPTION")
                        PARAM_CAT_PRODUCT_BARCODE = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_BARCODE")
                        PARAM_CAT_PRODUCT_CAT_PRODCAT_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODUCT_CAT_PRODCAT_ID")
                        PARAM_CAT_PRODUCT_CAT_PRODTYPE_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODUCT_CAT_PRODTYPE_ID")
                        PARAM_CAT_PRODUCT_CAT_TAX_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODUCT_CAT_TAX_ID")
                        PARAM_CAT_PRODUCT_UPRICE = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_UPRICE")
                        PARAM_CAT_PRODUCT_PRICE1 = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_PRICE1")
                        PARAM_CAT_PRODUCT_PRICE2 = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_PRICE2")
                        PARAM_CAT_PRODUCT_PRICE3 = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_PRICE3")
                        PARAM_CAT_PRODUCT_UPRICE_MARKUP = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_UPRICE_MARKUP")
                        PARAM_CAT_PRODUCT_PRICE1_MARKUP = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_PRICE1_MARKUP")
                        PARAM_CAT_PRODUCT_PRICE2_MARKUP = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_PRICE2_MARKUP")
                        PARAM_CAT_PRODUCT_PRICE3_MARKUP = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_PRICE3_MARKUP")
                        PARAM_CAT_PRODUCT_UCOST = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_UCOST")
                        PARAM_CAT_PRODUCT_CAT_UOM_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODUCT_CAT_UOM_ID")
                        PARAM_CAT_PRODUCT_LAST_COST = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_LAST_COST")
                        PARAM_CAT_PRODUCT_CAT_VENDOR_ID = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_CAT_VENDOR_ID")
                        PARAM_CAT_PRODUCT_IS_ACTIVE = REF_EXTRACT_BYTE_DATASET(JSON_OBJECT, "CAT_PRODUCT_IS_ACTIVE")
                        ' Entry dates are extracted as DateTime values and bound as
                        ' SqlDbType.DateTime.
                        PARAM_CAT_PRODUCT_ENTRY_DATE = REF_EXTRACT_DATETIME_DATASET(JSON_OBJECT, "CAT_PRODUCT_ENTRY_DATE")

                        PARAM_CAT_PRODUCT_REORDER_POINT = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_REORDER_POINT")
                        PARAM_CAT_PRODUCT_REORDER_QTY = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_REORDER_QTY")

                        PARAM_CAT_PRODUCT_ALIAS1 = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_ALIAS1")
                        PARAM_CAT_PRODUCT_ALIAS2 = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_ALIAS2")

                        PARAM_CAT_PRODUCT_IMAGE = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_IMAGE")
                        PARAM_CAT_PRODUCT_CAT_CLASS_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_PRODUCT_CAT_CLASS_ID")
                        PARAM_CAT_PRODUCT_ALLOW_SR_DISCOUNT = REF_EXTRACT_BYTE_DATASET(JSON_OBJECT, "CAT_PRODUCT_ALLOW_SR_DISCOUNT")

                        PARAM_CAT_PRODUCT_LOYALTY = REF_EXTRACT_DOUBLE_DATASET(JSON_OBJECT, "CAT_PRODUCT_LOYALTY")

                        PARAM_CAT_PRODUCT_EXTRA1 = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_EXTRA1")
                        PARAM_CAT_PRODUCT_EXTRA2 = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_EXTRA2")
                        PARAM_CAT_PRODUCT_EXTRA3 = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_PRODUCT_EXTRA3")

                        ' Restarts the index at the first record just before the loop, so the loop
                        ' always begins at index 0.
                        DBG_RECORD_COUNT = 0

                        ' Logs the number of extracted descriptions, then the description values
                        ' themselves. This happens once per call, before any row is sent.
                        VAR_COMMENTS("PARAM_CAT_PRODUCT_DESCRIPTION", CStr(PARAM_CAT_PRODUCT_DESCRIPTION.Length))
                        VAR_LOG(Of String)("PARAM_CAT_PRODUCT_DESCRIPTION", PARAM_CAT_PRODUCT_DESCRIPTION, False, 2)

                        ' Runs while the index is below the ID count. With zero IDs the body never
                        ' runs, and nothing is sent to the database.
                        Do While PARAM_CAT_PRODUCT_ID.Length > DBG_RECORD_COUNT
                            ' A new command is built for each record, and the Using disposes it
                            ' before the next record. Parameters therefore never carry over from
                            ' one row to the next.
                            Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                                With SQL_COMMAND.Parameters
                                    ' Type and name are set before the parameters are added. The
                                    ' procedure binds its arguments by parameter name, so each
                                    ' REF_ADD name must match the procedure's declaration.
                                    SQL_COMMAND.CommandType = Data.CommandType.StoredProcedure
                                    SQL_COMMAND.CommandText = "IMP_BASE_Product_SAVE"
                                    ' All values are input-only. The trailing numbers differ by
                                    ' column type. Strings pass a single value such as 450
                                    ' followed by -1, -1. Decimals pass -1 followed by 18 and 2.
                                    ' Integer, TinyInt and DateTime columns pass -1 in all three
                                    ' slots.
                                    .REF_ADD("PARAM_CAT_PRODUCT_ID", SqlDbType.Int, PARAM_CAT_PRODUCT_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    ' Item codes are passed with 450 in the first numeric slot,
                                    ' while the other text columns in this method use 500, 50 or
                                    ' 400.
                                    .REF_ADD("PARAM_CAT_PRODUCT_ITEM_CODE", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_ITEM_CODE(DBG_RECORD_COUNT), ParameterDirection.Input, 450, -1, -1, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_DESCRIPTION", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_DESCRIPTION(DBG_RECORD_COUNT), ParameterDirection.Input, 500, -1, -1, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_BARCODE", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_BARCODE(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_CAT_PRODCAT_ID", SqlDbType.Int, PARAM_CAT_PRODUCT_CAT_PRODCAT_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_CAT_PRODTYPE_ID", SqlDbType.Int, PARAM_CAT_PRODUCT_CAT_PRODTYPE_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_CAT_TAX_ID", SqlDbType.Int, PARAM_CAT_PRODUCT_CAT_TAX_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    ' Price and markup values are extracted as Double and bound as
                                    ' Decimal with 18 and 2 in the last two numeric slots.
                                    .REF_ADD("PARAM_CAT_PRODUCT_UPRICE", SqlDbType.Decimal, PARAM_CAT_PRODUCT_UPRICE(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_PRICE1", SqlDbType.Decimal, PARAM_CAT_PRODUCT_PRICE1(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_PRICE2", SqlDbType.Decimal, PARAM_CAT_PRODUCT_PRICE2(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_PRICE3", SqlDbType.Decimal, PARAM_CAT_PRODUCT_PRICE3(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_UPRICE_MARKUP", SqlDbType.Decimal, PARAM_CAT_PRODUCT_UPRICE_MARKUP(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_PRICE1_MARKUP", SqlDbType.Decimal, PARAM_CAT_PRODUCT_PRICE1_MARKUP(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_PRICE2_MARKUP", SqlDbType.Decimal, PARAM_CAT_PRODUCT_PRICE2_MARKUP(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_PRICE3_MARKUP", SqlDbType.Decimal, PARAM_CAT_PRODUCT_PRICE3_MARKUP(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_UCOST", SqlDbType.Decimal, PARAM_CAT_PRODUCT_UCOST(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_CAT_UOM_ID", SqlDbType.Int, PARAM_CAT_PRODUCT_CAT_UOM_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    ' Last cost passes 18 and 5 rather than the 18 and 2 used for
                                    ' the other money columns, so it keeps a different scale. The
                                    ' vendor ID on the next line is extracted as Double and passes
                                    ' the same 18 and 5.
                                    .REF_ADD("PARAM_CAT_PRODUCT_LAST_COST", SqlDbType.Decimal, PARAM_CAT_PRODUCT_LAST_COST(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 5, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_CAT_VENDOR_ID", SqlDbType.Decimal, PARAM_CAT_PRODUCT_CAT_VENDOR_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 5, True)
                                    ' The flag arrays were extracted as Byte, which matches the
                                    ' TinyInt type bound here.
                                    .REF_ADD("PARAM_CAT_PRODUCT_IS_ACTIVE", SqlDbType.TinyInt, PARAM_CAT_PRODUCT_IS_ACTIVE(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_ENTRY_DATE", SqlDbType.DateTime, PARAM_CAT_PRODUCT_ENTRY_DATE(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_REORDER_POINT", SqlDbType.Decimal, PARAM_CAT_PRODUCT_REORDER_POINT(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_REORDER_QTY", SqlDbType.Decimal, PARAM_CAT_PRODUCT_REORDER_QTY(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_ALIAS1", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_ALIAS1(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_ALIAS2", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_ALIAS2(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_IMAGE", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_IMAGE(DBG_RECORD_COUNT), ParameterDirection.Input, 400, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_CAT_CLASS_ID", SqlDbType.Int, PARAM_CAT_PRODUCT_CAT_CLASS_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_ALLOW_SR_DISCOUNT", SqlDbType.TinyInt, PARAM_CAT_PRODUCT_ALLOW_SR_DISCOUNT(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_LOYALTY", SqlDbType.Decimal, PARAM_CAT_PRODUCT_LOYALTY(DBG_RECORD_COUNT), ParameterDirection.Input, -1, 18, 2, True)

                                    .REF_ADD("PARAM_CAT_PRODUCT_EXTRA1", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_EXTRA1(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_EXTRA2", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_EXTRA2(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_PRODUCT_EXTRA3", SqlDbType.NVarChar, PARAM_CAT_PRODUCT_EXTRA3(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                End With

                                ' Executes the procedure for the current record. A failure here
                                ' leaves the Using, which still disposes the command, and then
                                ' goes to the Catch, so the remaining records are skipped.
                                REF_EXECUTE_NON_QUERY(SQL_COMMAND, Nothing, 0, True, False, False)

                            End Using

                            ' The index advances only after the command for this record has been
                            ' disposed.
                            DBG_RECORD_COUNT += 1
                        Loop

                    Catch EX As Exception
                        ' Reports the failure at MODERATE level and rethrows it. The caller still
                        ' sees the exception and can roll back its transaction.
                        VAR_REPORT_ERROR(EX, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw EX
                    End Try

                End Sub

            End Class

            ''' <summary>
            ''' Imports units of measure with the same per-record loop as the product import, using
            ''' three columns and the IMP_BASE_Uom_SAVE procedure. The ID array again sets how many
            ''' rows are sent.
            ''' </summary>
            Public Class _BASE_UOM
                Public Shared Sub CUS_SAVE(ByVal JSON_OBJECT() As String, Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing,
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    Dim DBG_RECORD_COUNT As Integer = 0

                    Dim PARAM_CAT_UOM_ID() As Integer
                    Dim PARAM_CAT_UOM_DESCRIPTION() As String
                    ' The active flag is extracted as Int here, whereas the product and user
                    ' imports extract Byte. It is still bound as TinyInt below.
                    Dim PARAM_CAT_UOM_IS_ACTIVE() As Integer

                    ' Rejects a transaction whose connection is already gone, for example after a
                    ' commit or rollback. The check runs before any extraction, and because it
                    ' sits outside the Try it is not reported through VAR_REPORT_ERROR.
                    If SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing Then
                        Throw VAR_RAISERROR(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    End If

                    Try
                        PARAM_CAT_UOM_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_UOM_ID")
                        PARAM_CAT_UOM_DESCRIPTION = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "CAT_UOM_DESCRIPTION")
                        PARAM_CAT_UOM_IS_ACTIVE = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "CAT_UOM_IS_ACTIVE")

                        DBG_RECORD_COUNT = 0

                        ' Each UOM index yields exactly one procedure call, and the description
                        ' and flag arrays must have at least as many entries as the ID array.
                        Do While PARAM_CAT_UOM_ID.Length > DBG_RECORD_COUNT
                            Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                                With SQL_COMMAND.Parameters
                                    SQL_COMMAND.CommandType = Data.CommandType.StoredProcedure
                                    ' Parameter names follow the PARAM_ column-name pattern used
                                    ' in the other imports, and the procedure binds them by name.
                                    SQL_COMMAND.CommandText = "IMP_BASE_Uom_SAVE"
                                    .REF_ADD("PARAM_CAT_UOM_ID", SqlDbType.Int, PARAM_CAT_UOM_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    ' The description passes 140 in the first numeric slot, where
                                    ' the product columns use values such as 50 or 500.
                                    .REF_ADD("PARAM_CAT_UOM_DESCRIPTION", SqlDbType.NVarChar, PARAM_CAT_UOM_DESCRIPTION(DBG_RECORD_COUNT), ParameterDirection.Input, 140, -1, -1, True)
                                    .REF_ADD("PARAM_CAT_UOM_IS_ACTIVE", SqlDbType.TinyInt, PARAM_CAT_UOM_IS_ACTIVE(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                End With

                                ' One execution per unit of measure. On failure the Using disposes
                                ' the command before control reaches the Catch.
                                REF_EXECUTE_NON_QUERY(SQL_COMMAND, Nothing, 0, True, False, False)

                            End Using

                            DBG_RECORD_COUNT += 1
                        Loop

                    Catch ex As Exception
                        ' Same handling as the product import: the error is reported, then
                        ' rethrown, so the caller decides whether to roll back.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class
            ''' <summary>
            ''' Imports user records with the same one-call-per-record loop, through
            ''' IMP_BASE_User_SAVE. Nine columns are read, and the user ID array determines the row
            ''' count.
            ''' </summary>
            Public Class _BASE_USER
                Public Shared Sub CUS_SAVE(ByVal JSON_OBJECT() As String, Optional ByVal SQL_CONNECTION As SqlClient.SqlConnection = Nothing,
                                           Optional ByVal SQL_TRANSACTION As SqlClient.SqlTransaction = Nothing)
                    Dim DBG_RECORD_COUNT As Integer = 0
                    Dim PARAM_REC_USER_ID() As Integer
                    Dim PARAM_REC_USER_NUMBER() As Integer
                    Dim PARAM_REC_USER_DESCRIPTION() As String
                    Dim PARAM_REC_USER_IS_ADMIN() As Byte
                    Dim PARAM_REC_USER_USERNAME() As String
                    ' Password and PIN values are read as plain strings from the JSON input and
                    ' sent unchanged as NVarChar parameters.
                    Dim PARAM_REC_USER_PASSWORD() As String
                    Dim PARAM_REC_USER_PIN() As String
                    Dim PARAM_REC_USER_REC_UROLE_ID() As Integer

                    Dim PARAM_REC_USER_IS_ACTIVE() As Byte

                    ' A committed or rolled-back transaction has no connection, so it is refused
                    ' here before any user row is read or sent.
                    If SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing Then
                        Throw VAR_RAISERROR(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                    End If

                    Try
                        PARAM_REC_USER_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_USER_ID")
                        PARAM_REC_USER_NUMBER = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_USER_NUMBER")
                        PARAM_REC_USER_DESCRIPTION = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_USER_DESCRIPTION")
                        PARAM_REC_USER_IS_ADMIN = REF_EXTRACT_BYTE_DATASET(JSON_OBJECT, "REC_USER_IS_ADMIN")
                        PARAM_REC_USER_USERNAME = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_USER_USERNAME")
                        PARAM_REC_USER_PASSWORD = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_USER_PASSWORD")
                        PARAM_REC_USER_PIN = REF_EXTRACT_STRING_DATASET(JSON_OBJECT, "REC_USER_PIN")
                        PARAM_REC_USER_REC_UROLE_ID = REF_EXTRACT_INT_DATASET(JSON_OBJECT, "REC_USER_REC_UROLE_ID")

                        PARAM_REC_USER_IS_ACTIVE = REF_EXTRACT_BYTE_DATASET(JSON_OBJECT, "REC_USER_IS_ACTIVE")

                        DBG_RECORD_COUNT = 0

                        ' Each index from 0 up to the ID count minus one sends one user. Shorter
                        ' companion arrays cause an index exception, which the Catch reports and
                        ' rethrows.
                        Do While PARAM_REC_USER_ID.Length > DBG_RECORD_COUNT
                            Using SQL_COMMAND As SqlClient.SqlCommand = REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                                With SQL_COMMAND.Parameters
                                    SQL_COMMAND.CommandType = Data.CommandType.StoredProcedure
                                    ' The procedure name is fixed, and the nine parameters below
                                    ' are all input-only.
                                    SQL_COMMAND.CommandText = "IMP_BASE_User_SAVE"
                                    ' IDs, user numbers and role IDs are bound as Int. The admin
                                    ' and active flags are bound as TinyInt from their Byte
                                    ' arrays.
                                    .REF_ADD("PARAM_REC_USER_ID", SqlDbType.Int, PARAM_REC_USER_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_REC_USER_NUMBER", SqlDbType.Int, PARAM_REC_USER_NUMBER(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    ' All five text columns for users pass 50 in the first numeric
                                    ' slot.
                                    .REF_ADD("PARAM_REC_USER_DESCRIPTION", SqlDbType.NVarChar, PARAM_REC_USER_DESCRIPTION(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_REC_USER_IS_ADMIN", SqlDbType.TinyInt, PARAM_REC_USER_IS_ADMIN(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_REC_USER_USERNAME", SqlDbType.NVarChar, PARAM_REC_USER_USERNAME(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_REC_USER_PASSWORD", SqlDbType.NVarChar, PARAM_REC_USER_PASSWORD(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_REC_USER_PIN", SqlDbType.NVarChar, PARAM_REC_USER_PIN(DBG_RECORD_COUNT), ParameterDirection.Input, 50, -1, -1, True)
                                    .REF_ADD("PARAM_REC_USER_REC_UROLE_ID", SqlDbType.Int, PARAM_REC_USER_REC_UROLE_ID(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                    .REF_ADD("PARAM_REC_USER_IS_ACTIVE", SqlDbType.TinyInt, PARAM_REC_USER_IS_ACTIVE(DBG_RECORD_COUNT), ParameterDirection.Input, -1, -1, -1, True)
                                End With

                                ' Sends the current user. The command object is disposed when the
                                ' Using ends, whether or not this call succeeds.
                                REF_EXECUTE_NON_QUERY(SQL_COMMAND, Nothing, 0, True, False, False)

                            End Using

                            ' Moves to the next record only after the current one has been sent
                            ' without error.
                            DBG_RECORD_COUNT += 1
                        Loop

                    Catch ex As Exception
                        ' Logs the exception at MODERATE level and rethrows it, so the caller
                        ' still sees the failure and any remaining users are not sent.
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.MODERATE, False)
                        Throw ex
                    End Try
                End Sub
            End Class
            Partial Public Class _BASE_USER_RIGHTS

            End Class

        End Class

    End Class

End Class
