Imports System.Configuration
Imports MySql.Data.MySqlClient

Partial Public Class NETRC
    ''' <summary>
    ''' MySql2 members that the rest of this class calls: building a command on a connection and
    ''' running it into a DataSet. The default connection is connectionStrings MYSQL_CONNECTION.
    ''' </summary>
    Partial Public Class MySql2

        ''' <summary>
        ''' The connection string used when a caller gives no connection.
        ''' </summary>
        Private Shared ReadOnly Property _MYSQL_CONNECTION_STRING As String
            Get
                Return ConfigurationManager.ConnectionStrings("MYSQL_CONNECTION").ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' Runs SQL_COMMAND and returns every result set in one DataSet. A closed connection is
        ''' opened for the call and closed again after it; an open one (for example one holding a
        ''' transaction) is left open. A failure is logged and thrown.
        ''' LOG_TITLE titles the log lines, ERROR_LEVEL and DO_NOT_BREAK_LINE go to
        ''' Logger.VAR_REPORT_ERROR, LOG_PARAMETERS_ON_ERROR adds the command text and parameter
        ''' names to the log on failure, LOG_EXECUTION logs the command text before it runs.
        ''' </summary>
        Public Shared Function REF_EXECUTE_DATA_SET(ByVal SQL_COMMAND As MySqlCommand,
                                                    Optional ByVal LOG_TITLE As String = Nothing,
                                                    Optional ByVal ERROR_LEVEL As Integer = 0,
                                                    Optional ByVal LOG_PARAMETERS_ON_ERROR As Boolean = True,
                                                    Optional ByVal DO_NOT_BREAK_LINE As Boolean = False,
                                                    Optional ByVal LOG_EXECUTION As Boolean = False) As DataSet
            If SQL_COMMAND Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQL_COMMAND", False)))
            If SQL_COMMAND.Connection Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQL_COMMAND.Connection", False)))

            Dim OPENED_HERE As Boolean = False
            Try
                If LOG_EXECUTION Then Toolkit.Logger.VAR_COMMENTS(LOG_TITLE, "EXECUTE: " & SQL_COMMAND.CommandText)
                If SQL_COMMAND.Connection.State <> ConnectionState.Open Then
                    SQL_COMMAND.Connection.Open()
                    OPENED_HERE = True
                End If

                Dim eans_Result As New DataSet
                Using eobjAdapter As New MySqlDataAdapter(SQL_COMMAND)
                    eobjAdapter.Fill(eans_Result)
                End Using
                Return eans_Result
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, ERROR_LEVEL, DO_NOT_BREAK_LINE)
                If LOG_PARAMETERS_ON_ERROR Then Toolkit.Logger.VAR_COMMENTS(LOG_TITLE, "COMMAND: " & SQL_COMMAND.CommandText & " PARAMETERS: " & String.Join(", ", _PARAM.REF_TO_STR_ARRAY(SQL_COMMAND.Parameters, True)))
                Throw ex
            Finally
                If OPENED_HERE Then SQL_COMMAND.Connection.Close()
            End Try
        End Function

        Partial Public Class _COMMAND

            ''' <summary>
            ''' Returns a new command with COMMAND_TEXT, bound to SQL_CONNECTION and
            ''' SQL_TRANSACTION. With no connection it takes the transaction's connection, and
            ''' with neither it gets a new (closed) connection of its own on CONNECTION_STRING, or
            ''' on MYSQL_CONNECTION when that is blank.
            ''' </summary>
            Public Shared Function REF_SET_CONNECTION(Optional ByVal COMMAND_TEXT As String = "",
                                                      Optional ByVal SQL_CONNECTION As MySqlConnection = Nothing,
                                                      Optional ByVal SQL_TRANSACTION As MySqlTransaction = Nothing,
                                                      Optional ByVal CONNECTION_STRING As String = Nothing) As MySqlCommand
                Try
                    If SQL_CONNECTION Is Nothing AndAlso SQL_TRANSACTION IsNot Nothing Then SQL_CONNECTION = SQL_TRANSACTION.Connection
                    If SQL_CONNECTION Is Nothing Then
                        If Len(CONNECTION_STRING) <= 0 Then CONNECTION_STRING = _MYSQL_CONNECTION_STRING
                        SQL_CONNECTION = New MySqlConnection(CONNECTION_STRING)
                    End If

                    Dim eans_Command As New MySqlCommand(COMMAND_TEXT, SQL_CONNECTION)
                    If SQL_TRANSACTION IsNot Nothing Then eans_Command.Transaction = SQL_TRANSACTION
                    Return eans_Command
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

    End Class
End Class
