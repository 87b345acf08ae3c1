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
            ''' How GET_ERROR_MESSAGE words a failed save: SqlClient_SqlException for errors the
            ''' database returned, SqlConnection for any other failure around the connection.
            ''' </summary>
            Private Enum ExceptionConnectionTypeEnum
                SqlConnection = 0
                SqlClient_SqlException = 1
            End Enum

            ''' <summary>
            ''' An open connection on the local database (AppConfig._SQL_CONNECTION_STRING). The
            ''' caller disposes it.
            ''' </summary>
            Private Shared Function CUS_SQL_CONNECTION_SYNC() As SqlConnection
                Dim SQL_CONNECTION As New SqlConnection(NETLIB.NETCLASS.NETRC.AppConfig._SQL_CONNECTION_STRING)
                SQL_CONNECTION.Open()
                Return SQL_CONNECTION
            End Function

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
                    Return NETLIB.NETCLASS.NETRC.AppConfig._SQL_CONNECTION_STRING
                Catch ex As Exception
                    NETLIB.NETCLASS.Toolkit.Logger.VAR_REPORT_ERROR(ex, 0, False)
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
            ''' Readable text of a failed save: every error the database returned with its number,
            ''' or the message of any other exception.
            ''' </summary>
            Private Shared Function GET_ERROR_MESSAGE(ByVal EX As Exception, ByVal EX_CONNECTION_TYPE As ExceptionConnectionTypeEnum) As String
                If EX_CONNECTION_TYPE = ExceptionConnectionTypeEnum.SqlClient_SqlException Then
                    Return String.Join(vbNewLine, DirectCast(EX, SqlException).Errors.Cast(Of SqlError).Select(Function(SQL_ERROR) "Error " & SQL_ERROR.Number & ": " & SQL_ERROR.Message))
                End If
                Return EX.Message
            End Function
        End Class
    End Class
End Class
