' Downloads product categories and pricing schemes from the configured server one page at a time,
' and declares status and audit code constants. Each CUS_IMPORT builds a query from filter,
' ordering, paging and credential parameters, then sends it to its endpoint. The response goes to
' CUS_SAVE_PAGE together with the matching Sql.Import CUS_SAVE method. Any failure goes through a
' per-call retry closure that calls CUS_FAILURE_AND_RETRY, which reports progress and schedules
' the same page again. The attempt count travels as a parameter into each re-invocation, so the
' wait grows with every failure of that page.
Partial Public Class NETCUS
    Public Const STATUS_INACTIVE = 1
    Public Const STATUS_ACTIVE = 2
    Public Const STATUS_CLOSED = 3

    Public Const AUDIT_SAVE = 1
    Public Const AUDIT_DELETE = 2
    Public Const AUDIT_DENY = 3


#Region "CUS_HTTP"
    Partial Public Class HttpSync

#Region "CUS_IMP"
        Partial Public Class Import
            ''' <summary>
            ''' Raises the attempt count by one only while it is 60 or less, so it stops at 61. It
            ''' then reports the failure and schedules CALLBACK_METHOD through REF_POST_DELAYED with
            ''' PARENT_FORM after count × 10 seconds. Example: count 0 becomes 1 and waits 10 000
            ''' ms, count 3 becomes 4 and waits 40 000 ms, and from 61 onward every wait is 610 000
            ''' ms.
            ''' </summary>
            Private Shared Function CUS_FAILURE_AND_RETRY(ByVal PROGRESS_LABEL As String, ByVal RETRY_COUNT As Integer, ByVal PARENT_FORM As Windows.Forms.Form, ByVal CALLBACK_METHOD As Action, ByVal PROGRESS_HANDLER As Action(Of String, String, Date))
                If (RETRY_COUNT <= 60) Then RETRY_COUNT = RETRY_COUNT + 1

                PROGRESS_HANDLER(PROGRESS_LABEL, "-- Request Failed --", Now())
                PROGRESS_HANDLER(PROGRESS_LABEL, "System will retry in " & RETRY_COUNT * 10 & " seconds", Now())

                ' The delay argument is in milliseconds, hence the extra factor of 1000 over the
                ' seconds shown in the progress line.
                NETLIB.NETCLASS.NETRC._THREAD.REF_POST_DELAYED(CALLBACK_METHOD, RETRY_COUNT * 10 * 1000, PARENT_FORM)

                ' RETRY_COUNT is ByVal, so the caller only sees the raised count if it stores this
                ' return value.
                Return RETRY_COUNT
            End Function

#Region "_BASE_CATEGORY"
            ''' <summary>
            ''' Fetches one page of product categories, sorted by ID in ascending order, and retries
            ''' the same page when building or sending the request throws or the transport fails.
            ''' </summary>
            Public Class _BASE_CATEGORY

                ''' <summary>
                ''' Requests page PAGE_INDEX, where page 0 starts at row 0, and hands the result to
                ''' CUS_SAVE_PAGE. RETRY_COUNT is the number of failed attempts so far and sets the
                ''' length of the next wait.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(ByVal CALLBACK_HANDLER As Action(Of Exception), _
                                             ByVal PROGRESS_HANDLER As Action(Of String, String, Date), _
                                             ByVal PARENT_FORM As Windows.Forms.Form, _
                                             ByVal PAGE_INDEX As Long, _
                                             ByVal RETRY_COUNT As Integer)

                    ' The path is joined to SERVER_URL without adding a separator, so the base
                    ' value must not already end in a slash.
                    Dim HTTP_URL As String = NETLIB.NETCLASS.NETSET.SERVER_URL & "/Category/prodcat/get"
                    Dim PARAM_FORM_VIEW_ID() As Long = {}
                    Dim HTTP_RESPONSE_TITLE As String = ""
                    Dim PROGRESS_FUNCTION As String = "Category"
                    Dim PARAMETERS_LIST() As String = Nothing

                    Dim HTTP_QUERY As String = ""
                    Dim QUERY_SKIP As Integer = 0
                    ' Page size, used both as PARAM_LIMIT and as the multiplier for PARAM_SKIP, so
                    ' pages stay contiguous if it changes.
                    Dim QUERY_LIMIT As Integer = 250

                    ' The closure captures RETRY_COUNT and PAGE_INDEX and writes the raised count
                    ' back into the captured variable before the delayed lambda runs, so the
                    ' re-call of CUS_IMPORT for the same page starts with it. Example: a first
                    ' failure at count 0 stores 1, and if the retry fails too, the next wait is 20
                    ' seconds.
                    Dim RETRY_OP_HANDLER As Action = Sub()
                                                         RETRY_COUNT = CUS_FAILURE_AND_RETRY(PROGRESS_FUNCTION, RETRY_COUNT, PARENT_FORM, _
                                                                                   Sub()
                                                                                       CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT)
                                                                                   End Sub, PROGRESS_HANDLER)
                                                     End Sub

                    ' Only exceptions thrown while the query is built or the send is started reach
                    ' this Catch; the response callback runs outside this Try and has its own.
                    Try
                        ' REF_ADD_PARAMETER returns the query extended by one parameter, so every
                        ' call must assign its result back to HTTP_QUERY or that parameter is
                        ' lost.
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRODCAT_ID", -9223372036854700000, True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRODCAT_DESCRIPTION", "#RAISE_FLAG:NULL;", True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRODCAT_IS_ACTIVE", 0, True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRODCAT_STATUS", 0, True)
                        ' Ordering by ID ascending gives skip and limit a fixed row order, so
                        ' consecutive page indexes do not overlap while the data is unchanged.
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ORDER_FIELD", "CAT_PRODCAT_ID", True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ORDER_TYPE", "ASC", True)
                        ' PARAM_SKIP = 250 × PAGE_INDEX. Page 0 skips 0, and page 3 skips 750 and
                        ' asks for rows 751 to 1000 of the sorted set.
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_SKIP", QUERY_LIMIT * PAGE_INDEX, True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_LIMIT", QUERY_LIMIT, True)

                        ' Credentials are read from app config and decrypted on every attempt. A
                        ' changed config value therefore applies on the next retry, and a throw
                        ' here is caught below and retried like a send failure.
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ACCOUNT_USERNAME", NETLIB.NETCLASS.NETRC.RecordCrypto.REF_AES_DECRYPT(NETLIB.NETCLASS.NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ACCOUNT_PASSWORD", NETLIB.NETCLASS.NETRC.RecordCrypto.REF_AES_DECRYPT(NETLIB.NETCLASS.NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)

                        ' SEND REQUEST
                        PROGRESS_HANDLER(PROGRESS_FUNCTION, "Downloading Records", Now())
                        NETLIB.NETCLASS.NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(HTTP_URL, _
                                                                            HTTP_RESPONSE_TITLE, _
                                                                            HTTP_QUERY, _
    Async Sub(HTTP_RESPONSE As String, _
    HTTP_ERR As Exception, _
    HTTP_MAP_ARRAY As NETLIB.NETCLASS.Toolkit._ARRAY.MAPPED_ARRAY)
        ' The response, any transport error and the mapped array go to CUS_SAVE_PAGE along with
        ' this type's CUS_SAVE and RETRY_OP_HANDLER, so any retry it invokes reuses this page
        ' index and the current count.
        Await CUS_SAVE_PAGE(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, AddressOf NETCUS.Sql.Import._BASE_CATEGORY.CUS_SAVE, CALLBACK_HANDLER, PROGRESS_HANDLER, PROGRESS_FUNCTION, RETRY_OP_HANDLER)
                                                                            End Sub, PARENT_FORM, 20000L)
                    Catch ex As Exception
                        ' Logged at LOW level, and the message is shown under the Category label
                        ' before the same page is scheduled again.
                        NETLIB.NETCLASS.Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER(PROGRESS_FUNCTION, ex.Message, Now())
                        RETRY_OP_HANDLER()
                    End Try

                End Sub

            End Class ' ===================================================================================================================== _BASE_CATEGORY
#End Region

#Region "_BASE_PRICING_SCHEME"
            ''' <summary>
            ''' Same flow as _BASE_CATEGORY, but against the pricescheme endpoint with PRICESCME
            ''' field names, ordered by CAT_PRICESCME_ID and saved through
            ''' Sql.Import._BASE_PRICING_SCHEME.CUS_SAVE.
            ''' </summary>
            Public Class _BASE_PRICING_SCHEME

                ''' <summary>
                ''' PAGE_INDEX and RETRY_COUNT behave as in the category import: page n starts at
                ''' row 250 × n, and each failure lengthens the wait by 10 seconds, up to 610
                ''' seconds.
                ''' </summary>
                Public Shared Sub CUS_IMPORT(ByVal CALLBACK_HANDLER As Action(Of Exception), _
                                             ByVal PROGRESS_HANDLER As Action(Of String, String, Date), _
                                             ByVal PARENT_FORM As Windows.Forms.Form, _
                                             ByVal PAGE_INDEX As Long, _
                                             ByVal RETRY_COUNT As Integer)

                    Dim HTTP_URL As String = NETLIB.NETCLASS.NETSET.SERVER_URL & "/Category/pricescheme/get"
                    Dim PARAM_FORM_VIEW_ID() As Long = {}
                    Dim HTTP_RESPONSE_TITLE As String = ""
                    Dim PROGRESS_FUNCTION As String = "Pricing Scheme"
                    Dim PARAMETERS_LIST() As String = Nothing

                    Dim HTTP_QUERY As String = ""
                    Dim QUERY_SKIP As Integer = 0
                    Dim QUERY_LIMIT As Integer = 250

                    ' Stores the raised count in the captured RETRY_COUNT, so the delayed re-call
                    ' carries it with the unchanged PAGE_INDEX.
                    Dim RETRY_OP_HANDLER As Action = Sub()
                                                         RETRY_COUNT = CUS_FAILURE_AND_RETRY(PROGRESS_FUNCTION, RETRY_COUNT, PARENT_FORM, _
                                                                                   Sub()
                                                                                       CUS_IMPORT(CALLBACK_HANDLER, PROGRESS_HANDLER, PARENT_FORM, PAGE_INDEX, RETRY_COUNT)
                                                                                   End Sub, PROGRESS_HANDLER)
                                                     End Sub

                    ' Covers building the query, reading and decrypting credentials, and starting
                    ' the send; a throw in any of these steps is logged and the page is retried.
                    Try
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRICESCME_ID", -9223372036854700000, True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRICESCME_DESCRIPTION", "#RAISE_FLAG:NULL;", True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRICESCME_IS_ACTIVE", 0, True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_CAT_PRICESCME_STATUS", 0, True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ORDER_FIELD", "CAT_PRICESCME_ID", True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ORDER_TYPE", "ASC", True)
                        ' With 250 rows per page, page 1 skips 250 and page 4 skips 1000.
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_SKIP", QUERY_LIMIT * PAGE_INDEX, True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_LIMIT", QUERY_LIMIT, True)

                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ACCOUNT_USERNAME", NETLIB.NETCLASS.NETRC.RecordCrypto.REF_AES_DECRYPT(NETLIB.NETCLASS.NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_USERNAME"), "#default_key", True), True)
                        HTTP_QUERY = NETLIB.NETCLASS.NETRC.HttpParams.REF_ADD_PARAMETER(HTTP_QUERY, "PARAM_ACCOUNT_PASSWORD", NETLIB.NETCLASS.NETRC.RecordCrypto.REF_AES_DECRYPT(NETLIB.NETCLASS.NETRC.AppConfig.REF_READ_APPCONFIG("CLIENT_PASSWORD"), "#default_key", True), True)

                        ' SEND REQUEST
                        PROGRESS_HANDLER(PROGRESS_FUNCTION, "Downloading Records", Now())
                        NETLIB.NETCLASS.NETCC._HTTP_BRIDGE.CUS_SEND_REQUEST(HTTP_URL, _
                                                                            HTTP_RESPONSE_TITLE, _
                                                                            HTTP_QUERY, _
    Async Sub(HTTP_RESPONSE As String, _
    HTTP_ERR As Exception, _
    HTTP_MAP_ARRAY As NETLIB.NETCLASS.Toolkit._ARRAY.MAPPED_ARRAY)
        ' Passes the "Pricing Scheme" label and this type's CUS_SAVE to CUS_SAVE_PAGE, together
        ' with the retry closure for this page.
        Await CUS_SAVE_PAGE(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, AddressOf NETCUS.Sql.Import._BASE_PRICING_SCHEME.CUS_SAVE, CALLBACK_HANDLER, PROGRESS_HANDLER, PROGRESS_FUNCTION, RETRY_OP_HANDLER)
                                                                            End Sub, PARENT_FORM, 20000L)
                    Catch ex As Exception
                        ' Logged at LOW level and shown under the Pricing Scheme label; the retry
                        ' closure then schedules this page again.
                        NETLIB.NETCLASS.Toolkit.Logger.VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                        PROGRESS_HANDLER(PROGRESS_FUNCTION, ex.Message, Now())
                        RETRY_OP_HANDLER()
                    End Try

                End Sub

            End Class ' ===================================================================================================================== _BASE_PRICINGSCHEME
#End Region

#Region "_BASE_PRODUCT"
            Partial Public Class _BASE_PRODUCT

            End Class ' ===================================================================================================================== _BASE_PRODUCT
#End Region

        End Class

#End Region

    End Class

#End Region

End Class
