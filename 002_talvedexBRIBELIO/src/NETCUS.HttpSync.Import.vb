Imports System.Data.SqlClient

Partial Public Class NETCUS
    Partial Public Class HttpSync
        Partial Public Class Import
            ''' <summary>
            ''' The job being stopped. An import whose title equals _ACTIVE_TITLE saves no further
            ''' page while _ACTIVE_STATUS is 1 and _ACTIVE_LINE is 0.
            ''' </summary>
            Public Shared _ACTIVE_TITLE As String = ""
            Public Shared _ACTIVE_STATUS As Integer = 0
            Public Shared _ACTIVE_LINE As Integer = 0

            ''' <summary>
            ''' The kind of a failed save, as its callers classify it for GET_ERROR_MESSAGE:
            ''' SqlClient_SqlException for errors the database returned, SqlConnection for any other.
            ''' </summary>
            Private Enum ExceptionConnectionTypeEnum
                SqlConnection = 0
                SqlClient_SqlException = 1
            End Enum

            ''' <summary>
            ''' Turns the controls of PARENT_FORM off (False) while a page is saved and on again
            ''' (True) after it. Without a form there is nothing to turn.
            ''' </summary>
            Private Shared Sub CUS_CONTROL(ByVal PARENT_FORM As Form, ByVal IS_ENABLED As Boolean)
                If PARENT_FORM Is Nothing Then Return
                For Each FORM_CONTROL As Control In PARENT_FORM.Controls
                    FORM_CONTROL.Enabled = IS_ENABLED
                Next
            End Sub

            ''' <summary>
            ''' The local database connection string. When it cannot be read, the error is reported,
            ''' handed to ERROR_HANDLER when there is one, and "" is returned.
            ''' </summary>
            Private Shared Function GET_CONNECTION_STRING(ByVal PARENT_FORM As Form, ByVal ERROR_HANDLER As Action(Of Exception)) As String
                Try
                    Return NETRC.AppConfig._SQL_CONNECTION_STRING
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                    If Not ERROR_HANDLER Is Nothing Then ERROR_HANDLER(ex)
                    Return ""
                End Try
            End Function

            ''' <summary>
            ''' Runs the actions one after the other on a worker thread, off the form's thread. The
            ''' caller awaits the returned task; an action that throws ends it with that exception.
            ''' </summary>
            Private Shared Function AwaitCLR(ByVal CLR_ACTIONS As Action()) As Task
                Return Task.Run(Sub()
                                    For Each CLR_ACTION As Action In CLR_ACTIONS
                                        CLR_ACTION()
                                    Next
                                End Sub)
            End Function

            ''' <summary>
            ''' Readable text of a failed save: the exception's message, which for a SqlException holds
            ''' every error the database returned.
            ''' </summary>
            Private Shared Function GET_ERROR_MESSAGE(ByVal EX As Exception, ByVal EX_CONNECTION_TYPE As ExceptionConnectionTypeEnum) As String
                Return EX.Message
            End Function

            ''' <summary>
            ''' One page's reply, handled as the user import handles it (NETCUS.HTTP.vb): a transport
            ''' error retries the same page, a reply is handed on with Nothing, a page with records is
            ''' saved by SAVE_ACTION in one transaction and then "CALL-IT-AGAIN!" asks for the next
            ''' page, and a page with no records ends. A failed save is rolled back and reported, not
            ''' retried.
            ''' </summary>
            Private Shared Async Function CUS_SAVE_PAGE(ByVal HTTP_RESPONSE As String, ByVal HTTP_ERR As Exception, ByVal HTTP_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY,
                                                  ByVal SAVE_ACTION As Action(Of String(), SqlConnection, SqlTransaction),
                                                  ByVal CALLBACK_HANDLER As Action(Of Exception), ByVal PROGRESS_HANDLER As Action(Of String, String, Date),
                                                  ByVal PROGRESS_LABEL As String, ByVal RETRY_HANDLER As Action) As Task
                Dim ACTION_STATE As Boolean = False
                Try
                    Dim PAGE_RECORDS As String() = CUS_PAGE_RECORDS(HTTP_RESPONSE, HTTP_ERR, HTTP_MAP_ARRAY, CALLBACK_HANDLER, PROGRESS_HANDLER, PROGRESS_LABEL, RETRY_HANDLER)
                    If PAGE_RECORDS IsNot Nothing Then
                        Using LOCAL_SQL As New SqlConnection(NETRC.AppConfig._SQL_CONNECTION_STRING)
                            Await LOCAL_SQL.OpenAsync()
                            Using MODULE_TRANSACTION As SqlTransaction = LOCAL_SQL.BeginTransaction
                                Try
                                    Await Task.Run(Sub()
                                                       SAVE_ACTION(PAGE_RECORDS, LOCAL_SQL, MODULE_TRANSACTION)
                                                       MODULE_TRANSACTION.Commit()
                                                   End Sub)
                                    ACTION_STATE = True
                                    PROGRESS_HANDLER(PROGRESS_LABEL, "Record saved.", Now())
                                Catch ex As Exception
                                    MODULE_TRANSACTION.Rollback()
                                    VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                                    PROGRESS_HANDLER(PROGRESS_LABEL, ex.Message, Now())
                                End Try
                            End Using
                        End Using
                    End If
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, Toolkit.eLOG_LEVEL.LOW, False)
                    PROGRESS_HANDLER(PROGRESS_LABEL, ex.Message, Now())
                    RETRY_HANDLER()
                End Try
                If ACTION_STATE Then CALLBACK_HANDLER(New Exception("CALL-IT-AGAIN!"))
            End Function

            ''' <summary>
            ''' The start of a page's reply (CUS_SAVE_PAGE, and the new-stock-line, bundle and price imports): a transport error is reported and
            ''' the same page retried, a reply is handed on with Nothing, and the page's records come
            ''' back wrapped for CUS_SAVE. Nothing when there is nothing to save, which ends the page.
            ''' </summary>
            Private Shared Function CUS_PAGE_RECORDS(ByVal HTTP_RESPONSE As String, ByVal HTTP_ERR As Exception, ByVal HTTP_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY,
                                                     ByVal CALLBACK_HANDLER As Action(Of Exception), ByVal PROGRESS_HANDLER As Action(Of String, String, Date),
                                                     ByVal PROGRESS_LABEL As String, ByVal RETRY_HANDLER As Action) As String()
                If HTTP_ERR IsNot Nothing Then
                    VAR_REPORT_ERROR(HTTP_ERR, Toolkit.eLOG_LEVEL.LOW, False)
                    PROGRESS_HANDLER(PROGRESS_LABEL, HTTP_ERR.Message, Now)
                    RETRY_HANDLER()
                    Return Nothing
                End If
                If HTTP_MAP_ARRAY Is Nothing Then Return Nothing
                If Not CALLBACK_HANDLER Is Nothing Then CALLBACK_HANDLER(Nothing)
                If HTTP_MAP_ARRAY.VAR_TOTAL_RECORD > 0 Then Return New String() {HTTP_RESPONSE}
                Return Nothing
            End Function
        End Class
    End Class
End Class
