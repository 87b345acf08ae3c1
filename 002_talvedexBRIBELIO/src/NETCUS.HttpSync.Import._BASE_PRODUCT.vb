Imports System.Data.SqlClient
Imports NETLIB
Imports NETLIB.NETCLASS
Imports NETLIB.NETCLASS.NETCC
Imports NETLIB.NETCLASS.NETCC._HTTP_BRIDGE
Imports NETLIB.NETCLASS.NETRC
Imports NETLIB.NETCLASS.NETRC.HttpParams
Imports NETLIB.NETCLASS.NETRC.RecordCrypto
Imports NETLIB.NETCLASS.NETRC.AppConfig
Imports NETLIB.NETCLASS.NETSET
Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.Toolkit._ARRAY
Imports NETLIB.NETCLASS.Toolkit.Logger

Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class Import
            '-----------------------------------------------------------------------------------------------------------------
            '--------------SECTION::IMP::FILE::HTTP::PRODUCT[BEGIN]
            '-----------------------------------------------------------------------------------------------------------------
            Partial Public Class _BASE_PRODUCT
                '-----------------------------------------------------------------------------------------------------------------
                '--------------SECTION::IMP::HTTP::_BASE_PRODUCT::CUS_IMPORT[BEGIN]
                '-----------------------------------------------------------------------------------------------------------------
                Public Shared Sub CUS_IMPORT(ByVal CALLBACK_HANDLER As Action(Of Exception),
                                             ByVal PROGRESS_HANDLER As Action(Of String, String, Date),
                                             ByVal PARENT_FORM As Windows.Forms.Form,
                                             ByVal PAGE_INDEX As Long,
                                             ByVal RETRY_COUNT As Integer)
                    'RETRY
                    Dim URL As String = SERVER_URL + "/Category/product/get"
                    Dim KEYS() As Long = {}
                    ' FILENAME is passed unchanged as the second argument of CUS_SEND_REQUEST, and
                    ' nothing in this method assigns it again.
                    Dim FILENAME As String = ""
                    'NAME
                    Dim EntityName As String = "Product"
                    Dim Records() As String = Nothing
                    ' FILTER starts empty and is reassigned from every call, so each parameter
                    ' builds on the string returned by the call before it.
                    Dim FILTER As String = ""
                    Dim OFFSET As Integer = 0
                    ' LIMIT is both the page size sent as PARAM_LIMIT and the step of PARAM_SKIP.
                    ' Changing it moves where every page after the first starts.
                    Dim LIMIT As Integer = 250
                    ' The lambdas capture PAGE_INDEX and RETRY_COUNT as variables, not values. A
                    ' retry therefore asks for whatever page PAGE_INDEX holds when it runs, and
                    ' passes the retry count as it stands at that moment.
                    Dim RetryAction As Action =
                    Sub()
                        '---
                        RETRY_COUNT = CUS_FAILURE_AND_RETRY(EntityName, RETRY_COUNT, PARENT_FORM, Sub() CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT), PROGRESS_HANDLER)
                        '---
                    End Sub
                    ' This Try only covers building the filter and starting the request. Errors
                    ' raised in the response callback, which is an Async Sub, do not come back
                    ' here, so a failed response is retried by CUS_SAVE_PAGE, which the callback awaits.
                    Try
                        '---
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ID", CStr(-9223372036854700000L), True)
                        ' CStr of a Long gives plain digits, here "-9223372036854700000", with no
                        ' group separators or exponent. Each ID parameter below reuses this same
                        ' Long, so all ID fields reach the request as identical text whatever the
                        ' regional settings.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ITEM_CODE", "#RAISE_FLAG:NULL;", True)
                        ' Text fields get the marker string "#RAISE_FLAG:NULL;" instead of a
                        ' value. It is added to the filter exactly as written, with no conversion,
                        ' so its spelling has to stay the same on each line that uses it.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_DESCRIPTION", "#RAISE_FLAG:NULL;", True)
                        ' The barcode takes the same marker as the item code and description
                        ' above.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_BARCODE", "#RAISE_FLAG:NULL;", True)
                        ' The category, type and tax IDs reuse the Long value from the product ID
                        ' line, so they are written the same way as that ID.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_CAT_PRODCAT_ID", CStr(-9223372036854700000L), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_CAT_PRODTYPE_ID", CStr(-9223372036854700000L), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_CAT_TAX_ID", CStr(-9223372036854700000L), True)
                        ' CStr formats a Double with the current culture, so the decimal separator
                        ' in this text follows the machine's regional settings. The Long values
                        ' are written without one.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_UPRICE_FROM", CStr(-9.99999999999999E+15), True)
                        ' The upper bound of each range gets the same Double as its lower bound,
                        ' so each FROM and TO pair in this filter is sent as equal text.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_UPRICE_TO", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE1_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE1_TO", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE2_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE2_TO", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE3_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE3_TO", CStr(-9.99999999999999E+15), True)
                        ' The markup pairs follow the same pattern as the price pairs, with one
                        ' Double value used for both ends of each range.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_UPRICE_MARKUP_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_UPRICE_MARKUP_TO", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE1_MARKUP_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE1_MARKUP_TO", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE2_MARKUP_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE2_MARKUP_TO", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE3_MARKUP_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_PRICE3_MARKUP_TO", CStr(-9.99999999999999E+15), True)
                        ' The unit cost range is another Double pair, so its text also follows the
                        ' culture-dependent format of CStr.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_UCOST_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_UCOST_TO", CStr(-9.99999999999999E+15), True)
                        ' UOM_ID sits among the Double ranges but takes the Long value, so it is
                        ' written as plain digits with no decimal separator or exponent.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_CAT_UOM_ID", CStr(-9223372036854700000L), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_AVERAGE_COST_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_AVERAGE_COST_TO", CStr(-9.99999999999999E+15), True)
                        ' Dates are given as literal strings, not formatted from a Date value.
                        ' Unlike the Double ranges, their text does not change with the machine's
                        ' regional settings.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LAST_MOVE_FROM", "1000-01-01 01:00:00.0000000", True)
                        ' The upper date bound uses the same literal as the lower one, matching
                        ' how the numeric pairs are built.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LAST_MOVE_TO", "1000-01-01 01:00:00.0000000", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LAST_COST_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LAST_COST_TO", CStr(-9.99999999999999E+15), True)
                        ' The vendor ID uses the shared Long value, like the other key fields.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_CAT_VENDOR_ID", CStr(-9223372036854700000L), True)
                        ' CStr(0) yields "0". Flag fields such as IS_ACTIVE, ALLOW_SR_DISCOUNT and
                        ' STATUS are sent as this integer text.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_IS_ACTIVE", CStr(0), True)
                        ' The entry date pair reuses the same fixed date text as the last move
                        ' pair.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ENTRY_DATE_FROM", "1000-01-01 01:00:00.0000000", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ENTRY_DATE_TO", "1000-01-01 01:00:00.0000000", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ACC_ACCOUNT_ID", CStr(-9223372036854700000L), True)
                        ' The last order date pair takes the same literal date text for both
                        ' bounds.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LORDER_DATE_FROM", "1000-01-01 01:00:00.0000000", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LORDER_DATE_TO", "1000-01-01 01:00:00.0000000", True)
                        ' The last order quantity range is a Double pair, so it uses the shared
                        ' Double value.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LORDER_QTY_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LORDER_QTY_TO", CStr(-9.99999999999999E+15), True)
                        ' The supplier ID is a key field and takes the Long value.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LSUPPLIER_ID", CStr(-9223372036854700000L), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_REORDER_POINT_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_REORDER_POINT_TO", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_REORDER_QTY_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_REORDER_QTY_TO", CStr(-9.99999999999999E+15), True)
                        ' ALIAS1 and ALIAS2 are text fields, so they take the marker string.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ALIAS1", "#RAISE_FLAG:NULL;", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ALIAS2", "#RAISE_FLAG:NULL;", True)
                        ' The class ID uses the shared Long value.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_CAT_CLASS_ID", CStr(-9223372036854700000L), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LAUDIT_DATE_FROM", "1000-01-01 01:00:00.0000000", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LAUDIT_DATE_TO", "1000-01-01 01:00:00.0000000", True)
                        ' LINV_AUDIT_FROM and LINV_AUDIT_TO form a range pair but take the Long
                        ' value, not the Double one, so unlike the other ranges they are written
                        ' as plain digits.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LINV_AUDIT_FROM", CStr(-9223372036854700000L), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LINV_AUDIT_TO", CStr(-9223372036854700000L), True)
                        ' The image field is passed the text marker, the same as the other
                        ' text-like fields.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_IMAGE", "#RAISE_FLAG:NULL;", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_ALLOW_SR_DISCOUNT", CStr(0), True)
                        ' The loyalty range is a Double pair built like the price ranges.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LOYALTY_FROM", CStr(-9.99999999999999E+15), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_LOYALTY_TO", CStr(-9.99999999999999E+15), True)
                        ' The three EXTRA fields take the text marker.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_EXTRA1", "#RAISE_FLAG:NULL;", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_EXTRA2", "#RAISE_FLAG:NULL;", True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_EXTRA3", "#RAISE_FLAG:NULL;", True)
                        ' STATUS is the last entity field. The ordering, paging and credential
                        ' parameters added after it come at the end of the filter string, in the
                        ' order of these lines.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_PRODUCT_STATUS", CStr(0), True)
                        ' Skip-based pages only line up between requests when every request uses
                        ' the same order. Sorting by the key ascending keeps rows from repeating
                        ' or being missed across pages.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ORDER_FIELD", "CAT_PRODUCT_ID", True)
                        ' The direction is sent as the literal text "ASC". Changing the order
                        ' field or direction partway through a run would change which rows a given
                        ' skip lands on.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ORDER_TYPE", "ASC", True)
                        ' The skip is the page size times the page number. For example, PAGE_INDEX
                        ' 3 with LIMIT 250 sends PARAM_SKIP 750 and PARAM_LIMIT 250, which covers
                        ' rows 750 to 999 of the ordered list. The multiply widens LIMIT to Long,
                        ' so large page numbers do not overflow Integer.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_SKIP", CStr(LIMIT * PAGE_INDEX), True)
                        ' PARAM_LIMIT is CStr(LIMIT), so "250". PAGE_INDEX 0 sends PARAM_SKIP 0,
                        ' so the first request starts at the first row of the ordered list.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_LIMIT", CStr(LIMIT), True)
                        'ADD CREDENTIALS
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ACCOUNT_USERNAME", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        ' The credentials are read from the app config and decrypted on every
                        ' call, so each page and each retry sends them again.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ACCOUNT_PASSWORD", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        '---
                        PROGRESS_HANDLER(EntityName, "Downloading Records", Now)
                        ' The request is started here and not awaited, so CUS_IMPORT can return
                        ' before any response is handled. When CUS_SEND_REQUEST invokes the Async
                        ' Sub below, it passes the response text, an exception and a mapped array.
                        ' PARENT_FORM and 20000L are passed as its trailing arguments.
                        CUS_SEND_REQUEST(URL, FILENAME, FILTER,
                        Async Sub(HTTP_RESPONSE As String,
                                  HTTP_ERR As Exception,
                                  HTTP_MAP_ARRAY As MAPPED_ARRAY)
                            '########DISABLE CONTROL ON PARENT
                            CUS_CONTROL(PARENT_FORM, False)
                            ' Sql.Import._BASE_PRODUCT.CUS_SAVE is passed by AddressOf, so this
                            ' HTTP import is tied to the product save routine. The URL and this
                            ' delegate must name the same entity. RetryAction is handed over so a
                            ' failed response can restart this same page. Because the call is
                            ' awaited, the enabling call after it runs only once CUS_SAVE_PAGE has
                            ' finished, which keeps the parent form disabled for the whole save.
                            Await CUS_SAVE_PAGE(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, AddressOf Sql.Import._BASE_PRODUCT.CUS_SAVE, CALLBACK_HANDLER, PROGRESS_HANDLER, EntityName, RetryAction)
                            '########ENABLE CONTROL ON PARENT
                            CUS_CONTROL(PARENT_FORM, True)
                        End Sub, PARENT_FORM, 20000L)
                        '---
                    Catch ex As Exception
                        '
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        ' The exception text is shown to the calling screen as the progress
                        ' message before the retry starts.
                        PROGRESS_HANDLER(EntityName, ex.Message, Now)
                        '
                        RetryAction()
                        '
                    End Try
                End Sub
                '-----------------------------------------------------------------------------------------------------------------
                '--------------SECTION::IMP::HTTP::_BASE_PRODUCT::CUS_IMPORT[END]
                '-----------------------------------------------------------------------------------------------------------------
            End Class
            '-----------------------------------------------------------------------------------------------------------------
            '--------------SECTION::IMP::FILE::HTTP::PRODUCT[END]
            '-----------------------------------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------------------------------
            '--------------SECTION::IMP::FILE::HTTP::UoM[BEGIN]
            '-----------------------------------------------------------------------------------------------------------------
            Partial Public Class _BASE_UoM
                '-----------------------------------------------------------------------------------------------------------------
                '--------------SECTION::IMP::HTTP::_BASE_UoM::CUS_IMPORT[BEGIN]
                '-----------------------------------------------------------------------------------------------------------------
                Public Shared Sub CUS_IMPORT(ByVal CALLBACK_HANDLER As Action(Of Exception),
                                             ByVal PROGRESS_HANDLER As Action(Of String, String, Date),
                                             ByVal PARENT_FORM As Windows.Forms.Form,
                                             ByVal PAGE_INDEX As Long,
                                             ByVal RETRY_COUNT As Integer)
                    'RETRY
                    Dim URL As String = SERVER_URL + "/Category/uom/get"
                    Dim KEYS() As Long = {}
                    ' As in the product import, FILENAME is passed unchanged as the second
                    ' argument of CUS_SEND_REQUEST.
                    Dim FILENAME As String = ""
                    'NAME
                    Dim EntityName As String = "UoM"
                    Dim Records() As String = Nothing
                    ' Each REF_ADD_PARAMETER call below takes the current FILTER and returns the
                    ' extended string, which is stored back. The parameter order in the request
                    ' therefore follows the order of these lines.
                    Dim FILTER As String = ""
                    Dim OFFSET As Integer = 0
                    ' UoM rows are paged with the same 250-row step as products. This one value
                    ' feeds both PARAM_SKIP and PARAM_LIMIT, so changing it moves where every page
                    ' after the first starts.
                    Dim LIMIT As Integer = 250
                    ' The captured PAGE_INDEX and RETRY_COUNT are read when the retry runs, not
                    ' when this lambda is created.
                    Dim RetryAction As Action =
                    Sub()
                        '---
                        RETRY_COUNT = CUS_FAILURE_AND_RETRY(EntityName, RETRY_COUNT, PARENT_FORM, Sub() CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT), PROGRESS_HANDLER)
                        '---
                    End Sub
                    ' As with products, this Try covers only building the filter and starting the
                    ' request. A failed response is retried by CUS_SAVE_PAGE, which the callback awaits.
                    Try
                        '---
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_UOM_ID", CStr(-9223372036854700000L), True)
                        ' The description, the one text field here, gets the same marker string
                        ' used for text fields in the product import.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_UOM_DESCRIPTION", "#RAISE_FLAG:NULL;", True)
                        ' CStr(0) gives "0" for IS_ACTIVE, and STATUS on the next line takes the
                        ' same text.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_UOM_IS_ACTIVE", CStr(0), True)
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_CAT_UOM_STATUS", CStr(0), True)
                        ' Ordering by CAT_UOM_ID ascending keeps skip-based pages from repeating
                        ' or missing rows between requests.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ORDER_FIELD", "CAT_UOM_ID", True)
                        ' Together with the key field above, the ascending direction gives each
                        ' page a fixed position in the ordered list of UoM rows.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ORDER_TYPE", "ASC", True)
                        ' With LIMIT 250, PAGE_INDEX 2 sends PARAM_SKIP 500, which is the third
                        ' page.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_SKIP", CStr(LIMIT * PAGE_INDEX), True)
                        ' PAGE_INDEX 0 sends skip 0 and limit 250, which asks for rows 0 to 249.
                        ' PAGE_INDEX 1 moves the window to rows 250 to 499.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_LIMIT", CStr(LIMIT), True)
                        'ADD CREDENTIALS
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ACCOUNT_USERNAME", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        ' Credentials are decrypted again on every call, including each retry and
                        ' each further page.
                        FILTER = REF_ADD_PARAMETER(FILTER, "PARAM_ACCOUNT_PASSWORD", REF_AES_DECRYPT(REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)
                        '---
                        PROGRESS_HANDLER(EntityName, "Downloading Records", Now)
                        ' As with products, the request is started without being awaited. The
                        ' Async Sub below receives the response text, the exception and the mapped
                        ' array when CUS_SEND_REQUEST calls it.
                        CUS_SEND_REQUEST(URL, FILENAME, FILTER,
                        Async Sub(HTTP_RESPONSE As String,
                                  HTTP_ERR As Exception,
                                  HTTP_MAP_ARRAY As MAPPED_ARRAY)
                            '########DISABLE CONTROL ON PARENT
                            CUS_CONTROL(PARENT_FORM, False)
                            ' Sql.Import._BASE_UoM.CUS_SAVE is the save routine for this entity.
                            ' Putting another entity's routine here would send UoM rows through
                            ' the wrong save path. The Await keeps the parent form disabled until
                            ' CUS_SAVE_PAGE is done.
                            Await CUS_SAVE_PAGE(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, AddressOf Sql.Import._BASE_UoM.CUS_SAVE, CALLBACK_HANDLER, PROGRESS_HANDLER, EntityName, RetryAction)
                            '########ENABLE CONTROL ON PARENT
                            CUS_CONTROL(PARENT_FORM, True)
                        End Sub, PARENT_FORM, 20000L)
                        '---
                    Catch ex As Exception
                        '
                        VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        ' The error is logged at LOW level first, and then its message reaches the
                        ' caller's progress display. After that, RetryAction passes
                        ' CUS_FAILURE_AND_RETRY a lambda that reruns CUS_IMPORT for this same
                        ' PAGE_INDEX. It stores the returned value in RETRY_COUNT, so a rerun made
                        ' after that assignment receives the updated count.
                        PROGRESS_HANDLER(EntityName, ex.Message, Now)
                        '
                        RetryAction()
                        '
                    End Try
                End Sub
                '-----------------------------------------------------------------------------------------------------------------
                '--------------SECTION::IMP::HTTP::_BASE_UoM::CUS_IMPORT[END]
                '-----------------------------------------------------------------------------------------------------------------
            End Class
            '-----------------------------------------------------------------------------------------------------------------
            '--------------SECTION::IMP::FILE::HTTP::UoM[END]
            '-----------------------------------------------------------------------------------------------------------------
        End Class
    End Class
End Class
