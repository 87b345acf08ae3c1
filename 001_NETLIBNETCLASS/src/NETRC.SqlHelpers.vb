Imports System.Data.SqlClient
Imports NETLIB.NETCLASS.Toolkit._ERROR
Imports NETLIB.NETCLASS.Toolkit.Logger

Partial Public Class NETRC
    ''' <summary>
    ''' The SQL Server (System.Data.SqlClient) twin of MySql2. Parameters, commands, connections,
    ''' execution, the stored procedure parameter list and the paging data source. The default
    ''' connection is connectionStrings SQL_CONNECTION.
    ''' </summary>
    Partial Public Class SqlHelpers

#Region "EXECUTE"

        ''' <summary>
        ''' Runs SQL_COMMAND and returns the number of rows it changed. A closed connection is
        ''' opened for the call and closed again after it; an open one (for example one holding a
        ''' transaction) is left open. A failure is logged and thrown.
        ''' LOG_TITLE titles the log lines, ERROR_LEVEL and DO_NOT_BREAK_LINE go to
        ''' Logger.VAR_REPORT_ERROR, LOG_PARAMETERS_ON_ERROR adds the command text and parameter
        ''' names to the log on failure, LOG_EXECUTION logs the command text before it runs.
        ''' </summary>
        Public Shared Function REF_EXECUTE_NON_QUERY(ByVal SQL_COMMAND As SqlCommand,
                                                     Optional ByVal LOG_TITLE As String = Nothing,
                                                     Optional ByVal ERROR_LEVEL As Integer = 0,
                                                     Optional ByVal LOG_PARAMETERS_ON_ERROR As Boolean = True,
                                                     Optional ByVal DO_NOT_BREAK_LINE As Boolean = False,
                                                     Optional ByVal LOG_EXECUTION As Boolean = False) As Integer
            Return REF_EXECUTE(SQL_COMMAND, LOG_TITLE, ERROR_LEVEL, LOG_PARAMETERS_ON_ERROR, DO_NOT_BREAK_LINE, LOG_EXECUTION, Function() SQL_COMMAND.ExecuteNonQuery())
        End Function

        ''' <summary>
        ''' Runs SQL_COMMAND and returns every result set in one DataSet. Arguments and connection
        ''' handling as REF_EXECUTE_NON_QUERY.
        ''' </summary>
        Public Shared Function REF_EXECUTE_DATA_SET(ByVal SQL_COMMAND As SqlCommand,
                                                    Optional ByVal LOG_TITLE As String = Nothing,
                                                    Optional ByVal ERROR_LEVEL As Integer = 0,
                                                    Optional ByVal LOG_PARAMETERS_ON_ERROR As Boolean = True,
                                                    Optional ByVal DO_NOT_BREAK_LINE As Boolean = False,
                                                    Optional ByVal LOG_EXECUTION As Boolean = False) As DataSet
            Return REF_EXECUTE(SQL_COMMAND, LOG_TITLE, ERROR_LEVEL, LOG_PARAMETERS_ON_ERROR, DO_NOT_BREAK_LINE, LOG_EXECUTION,
                               Function()
                                   Dim eans_Result As New DataSet
                                   Using eobjAdapter As New SqlDataAdapter(SQL_COMMAND)
                                       eobjAdapter.Fill(eans_Result)
                                   End Using
                                   Return eans_Result
                               End Function)
        End Function

        ''' <summary>
        ''' The frame both execute calls share: argument checks, a closed connection opened for the
        ''' call only, logging, and the failure thrown on.
        ''' </summary>
        Private Shared Function REF_EXECUTE(Of T)(ByVal SQL_COMMAND As SqlCommand, ByVal LOG_TITLE As String, ByVal ERROR_LEVEL As Integer,
                                                  ByVal LOG_PARAMETERS_ON_ERROR As Boolean, ByVal DO_NOT_BREAK_LINE As Boolean,
                                                  ByVal LOG_EXECUTION As Boolean, ByVal RUN_COMMAND As Func(Of T)) As T
            If SQL_COMMAND Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_COMMAND", False)))
            If SQL_COMMAND.Connection Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_COMMAND.Connection", False)))

            Dim OPENED_HERE As Boolean = False
            Try
                If LOG_EXECUTION Then VAR_COMMENTS(LOG_TITLE, "EXECUTE: " & SQL_COMMAND.CommandText)
                If SQL_COMMAND.Connection.State <> ConnectionState.Open Then
                    SQL_COMMAND.Connection.Open()
                    OPENED_HERE = True
                End If
                Return RUN_COMMAND()
            Catch ex As Exception
                VAR_REPORT_ERROR(ex, ERROR_LEVEL, DO_NOT_BREAK_LINE)
                If LOG_PARAMETERS_ON_ERROR Then VAR_COMMENTS(LOG_TITLE, "COMMAND: " & SQL_COMMAND.CommandText & " PARAMETERS: " & REF_PARAMETER_NAMES(SQL_COMMAND))
                Throw ex
            Finally
                If OPENED_HERE Then SQL_COMMAND.Connection.Close()
            End Try
        End Function

        ' NAMES ONLY, SO NO PASSWORD VALUE REACHES THE LOG.
        Private Shared Function REF_PARAMETER_NAMES(ByVal SQL_COMMAND As SqlCommand) As String
            Dim eans_Names As New List(Of String)
            For Each eobjParam As SqlParameter In SQL_COMMAND.Parameters
                eans_Names.Add(eobjParam.ParameterName)
            Next
            Return String.Join(", ", eans_Names)
        End Function

#End Region

#Region "COMMAND / CONNECTION"

        Public Class _COMMAND

            ''' <summary>
            ''' Returns a new command with COMMAND_TEXT, bound to SQL_CONNECTION and
            ''' SQL_TRANSACTION. With no connection it takes the transaction's connection, and
            ''' with neither it gets a new (closed) connection of its own on CONNECTION_STRING, or
            ''' on SQL_CONNECTION of the config when that is blank. The execute calls open and close
            ''' such a connection themselves.
            ''' </summary>
            Public Shared Function REF_SET_CONNECTION(Optional ByVal COMMAND_TEXT As String = "",
                                                      Optional ByVal SQL_CONNECTION As SqlConnection = Nothing,
                                                      Optional ByVal SQL_TRANSACTION As SqlTransaction = Nothing,
                                                      Optional ByVal CONNECTION_STRING As String = Nothing) As SqlCommand
                Try
                    If SQL_CONNECTION Is Nothing AndAlso SQL_TRANSACTION IsNot Nothing Then SQL_CONNECTION = SQL_TRANSACTION.Connection
                    If SQL_CONNECTION Is Nothing Then
                        If Len(CONNECTION_STRING) <= 0 Then CONNECTION_STRING = AppConfig._SQL_CONNECTION_STRING
                        SQL_CONNECTION = New SqlConnection(CONNECTION_STRING)
                    End If

                    Dim eans_Command As New SqlCommand(COMMAND_TEXT, SQL_CONNECTION)
                    If SQL_TRANSACTION IsNot Nothing Then eans_Command.Transaction = SQL_TRANSACTION
                    Return eans_Command
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

        Public Class _CONNECTION

            ''' <summary>
            ''' Returns an OPEN connection on CONNECTION_STRING, or on SQL_CONNECTION of the config
            ''' when that is blank, so a transaction can begin at once. The caller disposes it.
            ''' ERROR_LEVEL and DO_NOT_BREAK_LINE go to Logger.VAR_REPORT_ERROR on failure,
            ''' LOG_ON_ERROR adds the server and database to the log, LOG_EXECUTION logs them
            ''' before connecting, KEEP_CLOSED returns the connection without opening it.
            ''' </summary>
            Public Shared Function REF_CONNECT(Optional ByVal CONNECTION_STRING As String = "",
                                               Optional ByVal ERROR_LEVEL As Integer = 0,
                                               Optional ByVal LOG_ON_ERROR As Boolean = False,
                                               Optional ByVal DO_NOT_BREAK_LINE As Boolean = False,
                                               Optional ByVal LOG_EXECUTION As Boolean = False,
                                               Optional ByVal KEEP_CLOSED As Boolean = False) As SqlConnection
                If Len(CONNECTION_STRING) <= 0 Then CONNECTION_STRING = AppConfig._SQL_CONNECTION_STRING
                Dim eans_Connection As New SqlConnection(CONNECTION_STRING)
                Try
                    If LOG_EXECUTION Then VAR_COMMENTS("", "CONNECT: " & eans_Connection.DataSource & " / " & eans_Connection.Database)
                    If Not KEEP_CLOSED Then eans_Connection.Open()
                    Return eans_Connection
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, ERROR_LEVEL, DO_NOT_BREAK_LINE)
                    If LOG_ON_ERROR Then VAR_COMMENTS("", "CONNECT: " & eans_Connection.DataSource & " / " & eans_Connection.Database)
                    eans_Connection.Dispose()
                    Throw ex
                End Try
            End Function

        End Class

#End Region

#Region "PARAMETERS"

        Public Class _PARAM

            ''' <summary>
            ''' ADD A PARAMETER; TWIN OF MySql2._PARAM.REF_ADD
            ''' </summary>
            ''' <param name="SQL_PARAMETER">THE SQL PARAMETER VARIABLE</param>
            ''' <param name="PARAM_NAME">THE NAME OF THE PARAMETER</param>
            ''' <param name="PARAM_TYPE">THE TYPE OF THE PARAMETER</param>
            ''' <param name="PARAM_VALUE">THE VALUE OF THE PARAMETER</param>
            ''' <param name="PARAM_DIRECTION">THE DIRECTION OF THE PARAMETER</param>
            ''' <param name="PARAM_SIZE">THE SIZE OF THE PARAMETER</param>
            ''' <param name="PARAM_PRECISION">THE PRECISION OF THE PARAMETER</param>
            ''' <param name="PARAM_SCALE">THE SCALE OF THE PARAMETER</param>
            ''' <param name="AUTO_TRIM">APPLY AUTO TRIMING THE PARAMETER</param>
            Public Shared Function REF_ADD(ByVal SQL_PARAMETER As SqlParameterCollection _
                 , ByVal PARAM_NAME As String _
                 , ByVal PARAM_TYPE As SqlDbType _
                 , ByVal PARAM_VALUE As Object _
                 , Optional ByVal PARAM_DIRECTION As ParameterDirection = ParameterDirection.Input _
                 , Optional ByVal PARAM_SIZE As Integer = -1 _
                 , Optional ByVal PARAM_PRECISION As Integer = -1 _
                 , Optional ByVal PARAM_SCALE As Integer = -1 _
                 , Optional ByVal AUTO_TRIM As Boolean = True) As SqlParameterCollection
                ' VALIDATION OF PARAMETER
                If SQL_PARAMETER Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_PARAMETER", False)))
                If Len(PARAM_NAME) <= 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("PARAM_NAME", False)))
                If SQL_PARAMETER.Contains(PARAM_NAME) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS(PARAM_NAME, "", False)))
                If PARAM_TYPE = SqlDbType.VarChar _
                 Or PARAM_TYPE = SqlDbType.NVarChar _
                 Or PARAM_TYPE = SqlDbType.DateTime Then
                    ' -1 MEANS NO SIZE GIVEN AND IS ALLOWED.
                    If PARAM_SIZE < 1 And PARAM_SIZE <> -1 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(PARAM_NAME & "::PARAM_SIZE : (" & PARAM_SIZE & ")", 1, Int64.MaxValue, False)))
                End If
                ' FLOAT IS SQL SERVER'S DOUBLE: IT NEEDS AN EXPLICIT PRECISION AND SCALE.
                If PARAM_TYPE = SqlDbType.Float And PARAM_PRECISION < 1 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(PARAM_NAME & "::PARAM_PRECISION(" & PARAM_PRECISION & ")", 1, 8000, False)))
                If PARAM_TYPE = SqlDbType.Float And PARAM_SCALE < 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(PARAM_NAME & "::PARAM_SCALE(" & PARAM_SCALE & ")", 1, 38, False)))
                If _SQLTOOLS.REF_DIRECTION_IS_VALID(PARAM_DIRECTION) <> True Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(PARAM_NAME & "::PARAM_DIRECTION(" & PARAM_DIRECTION & ")", False)))

                Try
                    Dim IS_BINARY As Boolean = (PARAM_TYPE = SqlDbType.VarBinary Or PARAM_TYPE = SqlDbType.Binary Or PARAM_TYPE = SqlDbType.Image)
                    ' NOTHING STAYS NOTHING AND IS STORED AS DBNULL BELOW.
                    If AUTO_TRIM = True AndAlso PARAM_VALUE IsNot Nothing AndAlso Not IS_BINARY AndAlso Toolkit.VariableChecks.VAR_IS_DATETIME(PARAM_VALUE) = False Then PARAM_VALUE = Toolkit.StringHelper.VAR_FIX(CStr(PARAM_VALUE), Nothing, -1L, -1L, "0", False)
                    If PARAM_VALUE Is Nothing Then
                        SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = DBNull.Value
                    ElseIf PARAM_TYPE = SqlDbType.Bit _
                        Or PARAM_TYPE = SqlDbType.TinyInt _
                        Or PARAM_TYPE = SqlDbType.SmallInt _
                        Or PARAM_TYPE = SqlDbType.Int _
                        Or PARAM_TYPE = SqlDbType.BigInt _
                        Or PARAM_TYPE = SqlDbType.Real _
                        Or PARAM_TYPE = SqlDbType.Float _
                        Or PARAM_TYPE = SqlDbType.Decimal _
                        Or PARAM_TYPE = SqlDbType.Money _
                        Or PARAM_TYPE = SqlDbType.SmallMoney Then
                        If Toolkit.NumberHelper.VAR_IS_NUMERIC(PARAM_VALUE) = False Then Throw VAR_RAISERROR(Of Exception)(New Exception(VAR_ARGUMENT_EXCEPTION_INVALID_ARGUMENT_TYPE("PARAM_VALUE : [" & PARAM_VALUE.ToString & "]", "Number", False)))

                        If PARAM_TYPE = SqlDbType.BigInt Then
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = VbConversions.NVALL(PARAM_VALUE, "")
                        ElseIf PARAM_TYPE = SqlDbType.Int Then
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = VbConversions.NVALI(PARAM_VALUE, "")
                        ElseIf PARAM_TYPE = SqlDbType.TinyInt Then
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = VbConversions.NVALB(PARAM_VALUE, "")
                        ElseIf PARAM_TYPE = SqlDbType.Bit Then
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = Toolkit.NumberHelper.VAR_TO_BOOLEAN(PARAM_VALUE)
                        Else
                            ' SMALLINT, REAL, FLOAT, DECIMAL, MONEY AND SMALLMONEY.
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = Toolkit.NumberHelper.VAR_NUMBER_VALUE(PARAM_VALUE, "")
                        End If

                    ElseIf PARAM_TYPE = SqlDbType.Date _
                        Or PARAM_TYPE = SqlDbType.DateTime _
                        Or PARAM_TYPE = SqlDbType.DateTime2 _
                        Or PARAM_TYPE = SqlDbType.SmallDateTime Then
                        SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = Toolkit._DATETIME.VAR_DATE_VAL(PARAM_VALUE, CDate("2016-01-01 00:00:00.000000"))

                    ElseIf PARAM_TYPE = SqlDbType.Time Then
                        ' SQLCLIENT TAKES A TIMESPAN FOR TIME.
                        SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = Toolkit._DATETIME.VAR_DATE_VAL(PARAM_VALUE, CDate("2016-01-01 00:00:00.000000")).TimeOfDay

                    ElseIf IS_BINARY Then
                        ' BASE64 TEXT OR AN IMAGE; ANYTHING ELSE IS STORED AS ZERO BYTES.
                        Dim bytesDate As Byte() = New Byte(-1) {}
                        If TypeOf PARAM_VALUE Is String Then
                            If Len(DirectCast(PARAM_VALUE, String)) > 0 Then bytesDate = Convert.FromBase64String(CStr(PARAM_VALUE))
                        ElseIf TypeOf PARAM_VALUE Is Image Then
                            bytesDate = Toolkit._IMAGE.VAR_TO_BYTE_ARRAY(DirectCast(PARAM_VALUE, Image))
                        End If
                        SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = bytesDate
                        PARAM_SIZE = bytesDate.Length
                    Else
                        ' ONLY A STRING VALUE PASSES DIRECTCAST.
                        SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = DirectCast(PARAM_VALUE, String)
                    End If

                    SQL_PARAMETER(PARAM_NAME).Direction = PARAM_DIRECTION
                    If PARAM_PRECISION >= 1 Then SQL_PARAMETER(PARAM_NAME).Precision = CByte(PARAM_PRECISION)
                    If PARAM_SCALE >= 0 Then SQL_PARAMETER(PARAM_NAME).Scale = CByte(PARAM_SCALE)
                    ' SAME SIZE RULE AS THE MYSQL TWIN: -1 ON A VARIABLE-LENGTH TYPE IS (MAX).
                    If (PARAM_SIZE >= 1 OrElse PARAM_SIZE = CInt(AUTO_TRIM)) _
                        OrElse (PARAM_SIZE = -1 _
                            AndAlso (PARAM_TYPE = SqlDbType.VarChar _
                                    Or PARAM_TYPE = SqlDbType.NVarChar _
                                    Or PARAM_TYPE = SqlDbType.Text _
                                    Or PARAM_TYPE = SqlDbType.NText)) Then
                        SQL_PARAMETER(PARAM_NAME).Size = PARAM_SIZE
                    End If

                    Return SQL_PARAMETER
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True)
                    VAR_COMMENTS("", "PARAM_NAME: " & PARAM_NAME)
                    VAR_BR()
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' ADDS A TYPED PLACEHOLDER THAT STANDS FOR NULL; TWIN OF MySql2._PARAM.REF_ADD_NULL_FLAG.
            ''' </summary>
            Public Shared Sub REF_ADD_NULL_FLAG(ByVal SQL_PARAMETER As SqlParameterCollection _
                                             , ByVal PARAM_NAME As String _
                                             , ByVal PARAM_TYPE As SqlDbType _
                                             , Optional ByVal PARAM_DIRECTION As ParameterDirection = ParameterDirection.Input _
                                             , Optional ByVal PARAM_SIZE As Integer = -1 _
                                             , Optional ByVal PARAM_PRECISION As Integer = -1 _
                                             , Optional ByVal PARAM_SCALE As Integer = -1 _
                                             , Optional ByVal AUTO_TRIM As Boolean = True)
                Try
                    ' TYPES NOT LISTED BELOW KEEP NOTHING AND ARE ADDED AS DBNULL.
                    Dim NULL_FLAG_VALUE As Object = Nothing
                    If PARAM_TYPE = SqlDbType.Date _
                     Or PARAM_TYPE = SqlDbType.DateTime _
                     Or PARAM_TYPE = SqlDbType.DateTime2 _
                     Or PARAM_TYPE = SqlDbType.SmallDateTime _
                     Or PARAM_TYPE = SqlDbType.Time Then
                        ' THE SAME PLACEHOLDER DATE AS THE MYSQL TWIN (_SQLTOOLS._FLAG.IS_NULL_DATETIME).
                        NULL_FLAG_VALUE = Toolkit._DATETIME.VAR_DATE_VAL("1000-01-01 01:00:00.0000000", Date.MinValue)
                    ElseIf PARAM_TYPE = SqlDbType.BigInt Then
                        NULL_FLAG_VALUE = -9223372036854700000L
                    ElseIf PARAM_TYPE = SqlDbType.Bit Then
                        NULL_FLAG_VALUE = CBool(False)
                    ElseIf PARAM_TYPE = SqlDbType.Decimal Then
                        NULL_FLAG_VALUE = -9.99999999999999E+15
                    ElseIf PARAM_TYPE = SqlDbType.Int Then
                        NULL_FLAG_VALUE = -2147483647
                    ElseIf PARAM_TYPE = SqlDbType.TinyInt Then
                        NULL_FLAG_VALUE = 0
                    ElseIf PARAM_TYPE = SqlDbType.VarChar _
                     OrElse PARAM_TYPE = SqlDbType.NVarChar _
                     OrElse PARAM_TYPE = SqlDbType.Text _
                     OrElse PARAM_TYPE = SqlDbType.NText Then
                        NULL_FLAG_VALUE = "#RAISE_FLAG:NULL;"
                    End If

                    ' ALL CHECKS OF REF_ADD APPLY TO THE PLACEHOLDER TOO.
                    REF_ADD(SQL_PARAMETER, PARAM_NAME, PARAM_TYPE, NULL_FLAG_VALUE, PARAM_DIRECTION, PARAM_SIZE, PARAM_PRECISION, PARAM_SCALE, AUTO_TRIM)
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Type name, as SQL Server (or the MariaDB store behind the stand-in) reports it, to
            ''' SqlDbType. Each test is a substring match ignoring case and the first hit wins, so
            ''' longer names stand above any shorter name they contain.
            ''' </summary>
            Public Shared Function REF_DB_TYPE_FROM_STR(ByVal STR_DB_TYPE As String) As SqlDbType
                Try
                    Dim eobjNames As String() = {"BigInt", "SmallInt", "TinyInt", "MediumInt", "Int",
                                                 "VarBinary", "Binary", "Blob", "Image",
                                                 "NVarChar", "VarChar", "NChar", "Char", "NText", "Text",
                                                 "SmallDateTime", "DateTime2", "DateTime", "Timestamp", "Date", "Time",
                                                 "Decimal", "Numeric", "SmallMoney", "Money", "Float", "Double", "Real",
                                                 "Bit", "UniqueIdentifier", "Xml"}
                    Dim eobjTypes As SqlDbType() = {SqlDbType.BigInt, SqlDbType.SmallInt, SqlDbType.TinyInt, SqlDbType.Int, SqlDbType.Int,
                                                    SqlDbType.VarBinary, SqlDbType.Binary, SqlDbType.VarBinary, SqlDbType.Image,
                                                    SqlDbType.NVarChar, SqlDbType.VarChar, SqlDbType.NChar, SqlDbType.Char, SqlDbType.NText, SqlDbType.Text,
                                                    SqlDbType.SmallDateTime, SqlDbType.DateTime2, SqlDbType.DateTime, SqlDbType.DateTime, SqlDbType.Date, SqlDbType.Time,
                                                    SqlDbType.Decimal, SqlDbType.Decimal, SqlDbType.SmallMoney, SqlDbType.Money, SqlDbType.Float, SqlDbType.Float, SqlDbType.Real,
                                                    SqlDbType.Bit, SqlDbType.UniqueIdentifier, SqlDbType.Xml}
                    For dblIndex As Integer = 0 To eobjNames.Length - 1
                        If Toolkit.StringHelper.VAR_CONTAINS(STR_DB_TYPE, eobjNames(dblIndex), False) Then Return eobjTypes(dblIndex)
                    Next
                    ' A NAME THAT MATCHES NONE IS AN ERROR, NOT A DEFAULT TYPE.
                    Throw New Exception(VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("SqlDbType : " & STR_DB_TYPE, False))
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

#End Region

#Region "STORED PROCEDURES"

        Public Class StoredProcedures

            ''' <summary>
            ''' The parameters of procedure PROCEDURE_NAME, in order, as columns PARAMETER, DBTYPE,
            ''' LENGTH, PRECISION and SCALE. Plain INFORMATION_SCHEMA SQL, so it also runs on the
            ''' MariaDB store behind the SQL Server stand-in.
            ''' </summary>
            Public Shared Function REF_PARAMETERS(ByVal PROCEDURE_NAME As String, Optional ByVal SQL_CONNECTION As SqlConnection = Nothing,
                                                  Optional ByVal SQL_TRANSACTION As SqlTransaction = Nothing) As DataSet
                ' A TRANSACTION WITH NO CONNECTION IS REJECTED BEFORE ANY COMMAND IS BUILT.
                If SQL_TRANSACTION IsNot Nothing AndAlso SQL_TRANSACTION.Connection Is Nothing Then
                    Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_TRANSACTION.Connection", False)))
                End If

                Try
                    Using eobjSqlCommand = _COMMAND.REF_SET_CONNECTION("", SQL_CONNECTION, SQL_TRANSACTION, Nothing)
                        With eobjSqlCommand
                            .CommandType = CommandType.Text
                            .CommandText = "SELECT PARAMETER_NAME AS ""PARAMETER"", DATA_TYPE AS ""DBTYPE"", COALESCE(CHARACTER_MAXIMUM_LENGTH, 0) AS ""LENGTH"", " &
                                           "COALESCE(NUMERIC_PRECISION, 0) AS ""PRECISION"", COALESCE(NUMERIC_SCALE, 0) AS ""SCALE"" " &
                                           "FROM INFORMATION_SCHEMA.PARAMETERS WHERE SPECIFIC_NAME = @PROCEDURE_NAME AND ORDINAL_POSITION > 0 " &
                                           "ORDER BY ORDINAL_POSITION"
                            _PARAM.REF_ADD(.Parameters, "@PROCEDURE_NAME", SqlDbType.NVarChar, PROCEDURE_NAME, ParameterDirection.Input, 128)

                            Return REF_EXECUTE_DATA_SET(eobjSqlCommand, Nothing, 0, False, True, False)
                        End With
                    End Using
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                    Throw ex
                End Try
            End Function

        End Class

#End Region

#Region "PAGING"

        ''' <summary>
        ''' The data side of NETOC.SqlHelper._PAGING: pages through the rows of a query command
        ''' (SQL_COMMAND's text and parameters, its connection and transaction) in ORDER_BY order,
        ''' PAGE_SIZE rows a page. Each move returns the page as a DataSet, or Nothing when there
        ''' is no such page, and makes it the current page (pages count from 1; 0 before the first
        ''' move).
        ''' </summary>
        Public Class _PAGING

            Private ReadOnly PAGE_COMMAND As SqlCommand
            Private ReadOnly PAGE_ORDER_BY As String
            Private ReadOnly PAGE_SIZE As Long
            Private PAGE_CURRENT As Long = 0

            Public Sub New(ByVal SQL_COMMAND As SqlCommand, ByVal ORDER_BY As String, ByVal PAGE_SIZE As Long)
                If SQL_COMMAND Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_COMMAND", False)))
                If Len(ORDER_BY) <= 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("ORDER_BY", False)))
                If PAGE_SIZE < 1 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE("PAGE_SIZE : (" & PAGE_SIZE & ")", 1, Int64.MaxValue, False)))
                Me.PAGE_COMMAND = SQL_COMMAND
                Me.PAGE_ORDER_BY = ORDER_BY
                Me.PAGE_SIZE = PAGE_SIZE
            End Sub

            ' A NEW COMMAND ON THE QUERY'S CONNECTION AND TRANSACTION, WITH COPIES OF ITS PARAMETERS.
            Private Function REF_NEW_COMMAND(ByVal COMMAND_TEXT As String) As SqlCommand
                Dim eans_Command As SqlCommand = _COMMAND.REF_SET_CONNECTION(COMMAND_TEXT, PAGE_COMMAND.Connection, PAGE_COMMAND.Transaction, Nothing)
                For Each eobjParam As SqlParameter In PAGE_COMMAND.Parameters
                    eans_Command.Parameters.Add(DirectCast(DirectCast(eobjParam, ICloneable).Clone(), SqlParameter))
                Next
                Return eans_Command
            End Function

            ''' <summary>
            ''' The number of pages the query fills now; 0 when it has no rows.
            ''' </summary>
            Public Function REF_GET_PAGING() As Long
                Try
                    Using eobjCommand = REF_NEW_COMMAND("SELECT COUNT(*) AS ROW_COUNT FROM (" & PAGE_COMMAND.CommandText & ") AS PAGING_QUERY")
                        Using eobjResult = REF_EXECUTE_DATA_SET(eobjCommand, Nothing, 0, True, False, False)
                            Dim ROW_COUNT As Long = VbConversions.NVALL(eobjResult.Tables(0).Rows(0)(0), "")
                            Return (ROW_COUNT + PAGE_SIZE - 1) \ PAGE_SIZE
                        End Using
                    End Using
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            Public Function REF_GET_CURRENT_PAGE() As Long
                Return PAGE_CURRENT
            End Function

            Public Function REF_MOVE_FIRST() As DataSet
                Return REF_MOVE_AT(1)
            End Function

            Public Function REF_MOVE_PREV() As DataSet
                Return REF_MOVE_AT(PAGE_CURRENT - 1)
            End Function

            Public Function REF_MOVE_NEXT() As DataSet
                Return REF_MOVE_AT(PAGE_CURRENT + 1)
            End Function

            Public Function REF_MOVE_LAST() As DataSet
                Return REF_MOVE_AT(REF_GET_PAGING())
            End Function

            ''' <summary>
            ''' Page PAGE_NUMBER (from 1), or Nothing, with the current page unchanged, when the
            ''' query has no such page.
            ''' </summary>
            Public Function REF_MOVE_AT(ByVal PAGE_NUMBER As Long) As DataSet
                Try
                    If PAGE_NUMBER < 1 OrElse PAGE_NUMBER > REF_GET_PAGING() Then Return Nothing

                    Using eobjCommand = REF_NEW_COMMAND("SELECT * FROM (" & PAGE_COMMAND.CommandText & ") AS PAGING_QUERY ORDER BY " & PAGE_ORDER_BY &
                                                        " OFFSET @PAGING_OFFSET ROWS FETCH NEXT @PAGING_SIZE ROWS ONLY")
                        eobjCommand.Parameters.Add("@PAGING_OFFSET", SqlDbType.BigInt).Value = (PAGE_NUMBER - 1) * PAGE_SIZE
                        eobjCommand.Parameters.Add("@PAGING_SIZE", SqlDbType.BigInt).Value = PAGE_SIZE
                        Dim eans_Page As DataSet = REF_EXECUTE_DATA_SET(eobjCommand, Nothing, 0, True, False, False)
                        PAGE_CURRENT = PAGE_NUMBER
                        Return eans_Page
                    End Using
                Catch ex As Exception
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

#End Region

    End Class
End Class
