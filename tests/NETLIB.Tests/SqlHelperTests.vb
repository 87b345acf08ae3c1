Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

' NETRC.SqlHelpers through stubs/SqlServer (TDS on 127.0.0.1:1433, MariaDB behind it). The
' tests keep their own table and procedures in database netlib_test, created through MySql.Data.
Public Class SqlHelperTests

    Private ReadOnly TEST_CS As String

    Public Sub New()
        Dim builder As New SqlConnectionStringBuilder(NETRC.AppConfig._SQL_CONNECTION_STRING)
        builder.InitialCatalog = "netlib_test"
        TEST_CS = builder.ConnectionString
        Using conn As New MySqlConnection("Server=127.0.0.1;Port=3306;Uid=netlib;Pwd=netlib;")
            conn.Open()
            For Each QUERY_TEXT As String In {"CREATE DATABASE IF NOT EXISTS netlib_test",
                             "CREATE TABLE IF NOT EXISTS netlib_test.SQLH_ITEM (ID INT PRIMARY KEY, NAME VARCHAR(50), PRICE DECIMAL(18,2))",
                             "DELETE FROM netlib_test.SQLH_ITEM",
                             "DROP PROCEDURE IF EXISTS netlib_test.SQLH_ITEM_SAVE",
                             "CREATE PROCEDURE netlib_test.SQLH_ITEM_SAVE(IN PARAM_ID INT, IN PARAM_NAME VARCHAR(50), IN PARAM_PRICE DECIMAL(18,2)) INSERT INTO SQLH_ITEM VALUES (PARAM_ID, PARAM_NAME, PARAM_PRICE)",
                             "DROP PROCEDURE IF EXISTS netlib_test.SQLH_ITEM_GET",
                             "CREATE PROCEDURE netlib_test.SQLH_ITEM_GET(IN PARAM_ID INT) SELECT ID, NAME, PRICE FROM SQLH_ITEM WHERE ID = PARAM_ID",
                             "DROP PROCEDURE IF EXISTS netlib_test.SQLH_FAIL",
                             "CREATE PROCEDURE netlib_test.SQLH_FAIL() SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'SQLH_FAIL raised'"}
                Using cmd As New MySqlCommand(QUERY_TEXT, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Private Sub SAVE(ByVal ID As Integer, ByVal NAME As String, Optional ByVal CONN As SqlConnection = Nothing, Optional ByVal TX As SqlTransaction = Nothing)
        Using cmd = NETRC.SqlHelpers._COMMAND.REF_SET_CONNECTION("", If(CONN, New SqlConnection(TEST_CS)), TX, Nothing)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandText = "SQLH_ITEM_SAVE"
            With cmd.Parameters
                .REF_ADD("PARAM_ID", SqlDbType.Int, ID)
                .REF_ADD("PARAM_NAME", SqlDbType.NVarChar, NAME, , 50)
                .REF_ADD("PARAM_PRICE", SqlDbType.Decimal, ID + 0.25, , , 18, 2)
            End With
            NETRC.SqlHelpers.REF_EXECUTE_NON_QUERY(cmd, Nothing, 0, True, False, False)
        End Using
    End Sub

    Private Function GET_NAME(ByVal ID As Integer, Optional ByVal CONN As SqlConnection = Nothing, Optional ByVal TX As SqlTransaction = Nothing) As Object
        Using cmd = NETRC.SqlHelpers._COMMAND.REF_SET_CONNECTION("SQLH_ITEM_GET", If(CONN, New SqlConnection(TEST_CS)), TX, Nothing)
            cmd.CommandType = CommandType.StoredProcedure
            NETRC.SqlHelpers._PARAM.REF_ADD(cmd.Parameters, "PARAM_ID", SqlDbType.Int, ID)
            Dim rows = NETRC.SqlHelpers.REF_EXECUTE_DATA_SET(cmd, Nothing, 0, True, False, False).Tables(0).Rows
            Return If(rows.Count = 0, Nothing, rows(0)("NAME"))
        End Using
    End Function

    <Fact>
    Public Sub AddsTypedParameters()
        Using cmd As New SqlCommand()
            With cmd.Parameters
                .REF_ADD("PARAM_ID", SqlDbType.Int, " 7 ")
                .REF_ADD("PARAM_NAME", SqlDbType.NVarChar, "  pen  ", , 50)
                .REF_ADD("PARAM_PRICE", SqlDbType.Decimal, "12.5", ParameterDirection.Input, -1, 18, 2)
                .REF_ADD("PARAM_AT", SqlDbType.DateTime2, New Date(2021, 3, 4, 5, 6, 7))
                .REF_ADD("PARAM_FLAG", SqlDbType.Bit, "1")
                .REF_ADD("PARAM_NONE", SqlDbType.BigInt, Nothing)
            End With
            NETRC.SqlHelpers._PARAM.REF_ADD_NULL_FLAG(cmd.Parameters, "PARAM_NULL", NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR("int"))
            NETRC.SqlHelpers._PARAM.REF_ADD_NULL_FLAG(cmd.Parameters, "PARAM_NULL_TEXT", SqlDbType.NVarChar, ParameterDirection.Input, 20)

            Dim p = cmd.Parameters
            Assert.Equal(7, p("PARAM_ID").Value)
            Assert.Equal("pen", p("PARAM_NAME").Value)
            Assert.Equal(50, p("PARAM_NAME").Size)
            Assert.Equal(12.5, p("PARAM_PRICE").Value)
            Assert.Equal(CByte(18), p("PARAM_PRICE").Precision)
            Assert.Equal(CByte(2), p("PARAM_PRICE").Scale)
            Assert.Equal(New Date(2021, 3, 4, 5, 6, 7), p("PARAM_AT").Value)
            Assert.Equal(True, p("PARAM_FLAG").Value)
            Assert.Equal(DBNull.Value, p("PARAM_NONE").Value)
            Assert.Equal(-2147483647, p("PARAM_NULL").Value)
            Assert.Equal("#RAISE_FLAG:NULL;", p("PARAM_NULL_TEXT").Value)
        End Using
        Assert.Equal(SqlDbType.NVarChar, NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR("nvarchar"))
        Assert.Equal(SqlDbType.VarChar, NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR("varchar"))
        Assert.Equal(SqlDbType.DateTime2, NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR("datetime2"))
        Assert.Equal(SqlDbType.BigInt, NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR("bigint"))
        Assert.Equal(SqlDbType.TinyInt, NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR("tinyint"))
        Assert.ThrowsAny(Of Exception)(Function() NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR("geometry"))
    End Sub

    <Fact>
    Public Sub RunsProceduresOnTheirOwnConnection()
        Dim conn As New SqlConnection(TEST_CS)
        SAVE(1, "pen", conn)
        Assert.Equal("pen", GET_NAME(1, conn))
        ' The execute calls opened the closed connection and closed it again.
        Assert.Equal(ConnectionState.Closed, conn.State)
        ' With no connection at all the command uses SQL_CONNECTION (database talvedex).
        Using cmd = NETRC.SqlHelpers._COMMAND.REF_SET_CONNECTION()
            cmd.CommandText = "SELECT DATABASE() AS DB"
            Assert.Equal("talvedex", NETRC.SqlHelpers.REF_EXECUTE_DATA_SET(cmd, Nothing, 0, False, False, True).Tables(0).Rows(0)("DB"))
        End Using
    End Sub

    <Fact>
    Public Sub RunsProceduresInsideCallersTransaction()
        Using conn = NETRC.SqlHelpers._CONNECTION.REF_CONNECT(TEST_CS, 0, False, False, False, False)
            Assert.Equal(ConnectionState.Open, conn.State)
            Using tx = conn.BeginTransaction()
                SAVE(2, "kept", conn, tx)
                Assert.Equal("kept", GET_NAME(2, conn, tx))
                tx.Commit()
            End Using
            Using tx = conn.BeginTransaction()
                SAVE(3, "dropped", conn, tx)
                tx.Rollback()
            End Using
            Assert.Equal(ConnectionState.Open, conn.State)
        End Using
        Assert.Equal("kept", GET_NAME(2))
        Assert.Null(GET_NAME(3))
    End Sub

    <Fact>
    Public Sub ListsProcedureParameters()
        Using ds = NETRC.SqlHelpers.StoredProcedures.REF_PARAMETERS("SQLH_ITEM_SAVE", New SqlConnection(TEST_CS))
            Dim rows = ds.Tables(0).Rows
            Assert.Equal(3, rows.Count)
            Assert.Equal("PARAM_ID,PARAM_NAME,PARAM_PRICE", String.Join(",", rows.Cast(Of DataRow).Select(Function(r) CStr(r("PARAMETER")))))
            Assert.Equal(SqlDbType.VarChar, NETRC.SqlHelpers._PARAM.REF_DB_TYPE_FROM_STR(rows(1)("DBTYPE")))
            Assert.Equal(50, CInt(rows(1)("LENGTH")))
            Assert.Equal(18, CInt(rows(2)("PRECISION")))
            Assert.Equal(2, CInt(rows(2)("SCALE")))
        End Using
    End Sub

    <Fact>
    Public Sub PagesThroughQuery()
        For ID = 10 To 14
            SAVE(ID, "item" & ID)
        Next
        Using cmd = NETRC.SqlHelpers._COMMAND.REF_SET_CONNECTION("SELECT ID, NAME FROM SQLH_ITEM WHERE ID >= @MIN_ID", New SqlConnection(TEST_CS), Nothing, Nothing)
            cmd.Parameters.REF_ADD("@MIN_ID", SqlDbType.Int, 10)
            Dim paging As New NETRC.SqlHelpers._PAGING(cmd, "ID", 2)
            Dim IDS = Function(ds As DataSet) String.Join(",", ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("ID"))))

            Assert.Equal(3L, paging.REF_GET_PAGING())
            Assert.Equal("10,11", IDS(paging.REF_MOVE_FIRST()))
            Assert.Null(paging.REF_MOVE_PREV())
            Assert.Equal("12,13", IDS(paging.REF_MOVE_NEXT()))
            Assert.Equal(2L, paging.REF_GET_CURRENT_PAGE())
            Assert.Equal("14", IDS(paging.REF_MOVE_LAST()))
            Assert.Null(paging.REF_MOVE_NEXT())
            Assert.Equal(3L, paging.REF_GET_CURRENT_PAGE())
            Assert.Equal("12,13", IDS(paging.REF_MOVE_AT(2)))
            Assert.Null(paging.REF_MOVE_AT(4))
        End Using
    End Sub

    <Fact>
    Public Sub RejectsBadArgumentsAndRaisesProcedureErrors()
        Dim p = New SqlCommand().Parameters
        Assert.Throws(Of NullReferenceException)(Function() NETRC.SqlHelpers._PARAM.REF_ADD(Nothing, "P", SqlDbType.Int, 1))
        Assert.Throws(Of ArgumentException)(Function() p.REF_ADD("", SqlDbType.Int, 1))
        Assert.Throws(Of ArgumentException)(Function() p.REF_ADD("P_TEXT", SqlDbType.NVarChar, "a", , 0))
        Assert.Throws(Of ArgumentException)(Function() p.REF_ADD("P_FLOAT", SqlDbType.Float, 1.5))
        Assert.Throws(Of ArgumentException)(Function() p.REF_ADD("P_DIR", SqlDbType.Int, 1, CType(99, ParameterDirection)))
        Assert.ThrowsAny(Of Exception)(Function() p.REF_ADD("P_NUM", SqlDbType.Int, "abc"))
        p.REF_ADD("P_ID", SqlDbType.Int, 1)
        Assert.Throws(Of ArgumentException)(Function() p.REF_ADD("P_ID", SqlDbType.Int, 2))

        Dim conn As New SqlConnection(TEST_CS)
        Using cmd = NETRC.SqlHelpers._COMMAND.REF_SET_CONNECTION("SQLH_FAIL", conn, Nothing, Nothing)
            cmd.CommandType = CommandType.StoredProcedure
            Dim ex = Assert.Throws(Of SqlException)(Function() NETRC.SqlHelpers.REF_EXECUTE_NON_QUERY(cmd, Nothing, 0, True, False, False))
            Assert.Contains("SQLH_FAIL raised", ex.Message)
            Assert.Equal(ConnectionState.Closed, conn.State)
        End Using
    End Sub

End Class
