Imports MySql.Data.MySqlClient

' NETRC.MySql2 against MariaDB (127.0.0.1:3306) with a plain connection string. The tests keep their own table
' and procedures in database netlib_test, which they create through MySql.Data as netlib/netlib.
Public Class MySqlHelperTests

    ''' <summary>
    ''' No database is named, so the constructor can create netlib_test before anything connects to
    ''' it.
    ''' </summary>
    Private Const SERVER As String = "Server=127.0.0.1;Port=3306;Uid=netlib;Pwd=netlib;"
    ''' <summary>
    ''' Adds netlib_test to the server string for the tests that call its procedures.
    ''' </summary>
    Private Const TEST_DB As String = SERVER & "Database=netlib_test;"

    ''' <summary>
    ''' Runs before every test, since xUnit makes a new instance each time. IF NOT EXISTS and DROP
    ''' ... IF EXISTS let the table and both procedures be set up again without failing.
    ''' </summary>
    Public Sub New()
        Using conn As New MySqlConnection(SERVER)
            conn.Open()
            ' The database script comes from REF_CREATE_DATABASE itself. MYH_ECHO upserts a row
            ' and returns it with ID doubled as TWICE, and MYH_FAIL always raises SQLSTATE 45000
            ' with a fixed message.
            For Each QUERY_TEXT As String In {NETRC.MySql2._SCRIPT.REF_CREATE_DATABASE("netlib_test", True),
                             "CREATE TABLE IF NOT EXISTS netlib_test.MYH_ITEM (ID INT PRIMARY KEY, NAME VARCHAR(50))",
                             "DROP PROCEDURE IF EXISTS netlib_test.MYH_ECHO",
                             "CREATE PROCEDURE netlib_test.MYH_ECHO(IN P_ID INT, IN P_NAME VARCHAR(50)) BEGIN REPLACE INTO MYH_ITEM VALUES (P_ID, P_NAME); SELECT ID, NAME, ID * 2 AS TWICE FROM MYH_ITEM WHERE ID = P_ID; END",
                             "DROP PROCEDURE IF EXISTS netlib_test.MYH_FAIL",
                             "CREATE PROCEDURE netlib_test.MYH_FAIL() SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'MYH_FAIL raised'"}
                ' Each script runs as its own command on the one open connection.
                Using cmd As New MySqlCommand(QUERY_TEXT, conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub AddsTypedParametersAndReadsThemBack()
        ' A bare command's parameter collection. Nothing executes it, so only how REF_ADD converts
        ' and stores values is checked.
        Dim params = New MySqlCommand().Parameters
        ' Text values are trimmed and converted to the parameter's type. The asserts expect " 12 "
        ' to become the Int32 12 and "  bob  " to read back as "bob".
        NETRC.MySql2._PARAM.REF_ADD(params, "P_ID", MySqlDbType.Int32, " 12 ")
        NETRC.MySql2._PARAM.REF_ADD(params, "P_NAME", MySqlDbType.VarChar, "  bob  ", ParameterDirection.Input, 50)
        NETRC.MySql2._PARAM.REF_ADD(params, "P_WHEN", MySqlDbType.DateTime, New Date(2020, 5, 6, 7, 8, 9))
        ' A Base64 string for a binary type is stored as bytes. REF_READ turns them back into
        ' Base64, so bytes 1, 2, 3 read as "AQID".
        NETRC.MySql2._PARAM.REF_ADD(params, "P_BYTES", MySqlDbType.VarBinary, Convert.ToBase64String({1, 2, 3}))
        ' A "1" given for Bit is expected to be stored as True.
        NETRC.MySql2._PARAM.REF_ADD(params, "P_FLAG", MySqlDbType.Bit, "1")
        ' Nothing is stored as DBNull. For the binary parameter below, REF_READ then gives "".
        NETRC.MySql2._PARAM.REF_ADD(params, "P_NONE", MySqlDbType.Int32, Nothing)
        NETRC.MySql2._PARAM.REF_ADD(params, "P_NO_BYTES", MySqlDbType.VarBinary, Nothing)
        ' The Double is added with the trailing arguments shown. The same add without them is
        ' expected to throw ArgumentException in the next test.
        NETRC.MySql2._PARAM.REF_ADD(params, "P_RATE", MySqlDbType.Double, 1.5, ParameterDirection.Input, -1, 10, 2, False)
        ' Null flags store markers, not DBNull. The Int32 one holds -2147483647 and the text one
        ' "#RAISE_FLAG:NULL;".
        NETRC.MySql2._PARAM.REF_ADD_NULL_FLAG(params, "P_NULL_INT", MySqlDbType.Int32)
        NETRC.MySql2._PARAM.REF_ADD_NULL_FLAG(params, "P_NULL_TEXT", MySqlDbType.VarChar, ParameterDirection.Input, 20)
        ' The type list may be longer than the names; SqlDbType names map to MySqlDbType.
        NETRC.MySql2._PARAM.REF_ADD_INPUTS(params, {"P_A", "P_B"}, {SqlDbType.Int, SqlDbType.NVarChar, SqlDbType.Bit}, {"5", "x"})

        Assert.Equal(12, params("P_ID").Value)
        Assert.Equal("bob", NETRC.MySql2._PARAM.REF_READ(params, "P_NAME"))
        Assert.Equal(50, params("P_NAME").Size)
        Assert.Equal(New Date(2020, 5, 6, 7, 8, 9), params("P_WHEN").Value)
        Assert.Equal("AQID", NETRC.MySql2._PARAM.REF_READ(params, "P_BYTES"))
        Assert.Equal(True, params("P_FLAG").Value)
        Assert.Equal(DBNull.Value, params("P_NONE").Value)
        Assert.Equal("", NETRC.MySql2._PARAM.REF_READ(params, "P_NO_BYTES"))
        Assert.Equal(1.5, params("P_RATE").Value)
        Assert.Equal(-2147483647, params("P_NULL_INT").Value)
        Assert.Equal("#RAISE_FLAG:NULL;", NETRC.MySql2._PARAM.REF_READ(params, "P_NULL_TEXT"))
        Assert.Equal(MySqlDbType.Int32, params("P_A").MySqlDbType)
        Assert.Equal(MySqlDbType.VarChar, params("P_B").MySqlDbType)

        ' The Int32 parameter now holds 40, yet REF_READ returns text, so it reads back as "40".
        NETRC.MySql2._PARAM.REF_MODIFY(params, "P_ID", "40")
        Assert.Equal("40", NETRC.MySql2._PARAM.REF_READ(params, "P_ID"))
        NETRC.MySql2._PARAM.REF_MODIFY(params, "P_RATE", 2.25)
        Assert.Equal(2.25, params("P_RATE").Value)
        ' Setting Nothing reads back as empty text, not as Nothing.
        NETRC.MySql2._PARAM.REF_MODIFY(params, "P_NAME", Nothing)
        Assert.Equal("", NETRC.MySql2._PARAM.REF_READ(params, "P_NAME"))
        ' Every parameter is described, the unset and the DBNull binary ones too.
        Assert.Equal(params.Count, NETRC.MySql2._PARAM.REF_TO_STR_ARRAY(params).Length)
        Assert.Same(params("P_NAME"), NETRC.MySql2._PARAM.REF_GET(params, "P_NAME"))
        ' A missing name gives Nothing from REF_GET and "" from REF_READ, rather than throwing.
        Assert.Null(NETRC.MySql2._PARAM.REF_GET(params, "P_MISSING"))
        Assert.Equal("", NETRC.MySql2._PARAM.REF_READ(params, "P_MISSING"))
    End Sub

    <Fact>
    Public Sub ExecutesProcedureIntoDataSetOnItsOwnConnection()
        Using conn As New MySqlConnection(TEST_DB)
            ' With empty text the command is built on conn. Its type and text are set afterwards.
            Using cmd = NETRC.MySql2._COMMAND.REF_SET_CONNECTION("", conn, Nothing, Nothing)
                cmd.CommandType = CommandType.StoredProcedure
                cmd.CommandText = "MYH_ECHO"
                NETRC.MySql2._PARAM.REF_ADD(cmd.Parameters, "P_ID", MySqlDbType.Int32, 21)
                NETRC.MySql2._PARAM.REF_ADD(cmd.Parameters, "P_NAME", MySqlDbType.VarChar, "ann", ParameterDirection.Input, 50)

                ' MYH_ECHO's SELECT arrives as table 0, with TWICE = 21 * 2 = 42.
                Using ds = NETRC.MySql2.REF_EXECUTE_DATA_SET(cmd, Nothing, 0, False, True, False)
                    Assert.Equal("ann", ds.Tables(0).Rows(0)("NAME"))
                    Assert.Equal(42L, CLng(ds.Tables(0).Rows(0)("TWICE")))
                End Using
                ' The connection it opened is closed again.
                Assert.Equal(ConnectionState.Closed, conn.State)
            End Using
        End Using
        ' Without a connection the command gets its own on MYSQL_CONNECTION.
        Using cmd = NETRC.MySql2._COMMAND.REF_SET_CONNECTION("SELECT DATABASE() AS DB", Nothing, Nothing, Nothing)
            ' With no connection given, the helper uses MYSQL_CONNECTION. The test expects that
            ' database to be the program's own, not netlib_test.
            Assert.Equal("talvedex", NETRC.MySql2.REF_EXECUTE_DATA_SET(cmd, Nothing, 0, False, True, False).Tables(0).Rows(0)("DB"))
        End Using
    End Sub

    <Fact>
    Public Sub RejectsBadArgumentsAndRaisesProcedureErrors()
        Dim params = New MySqlCommand().Parameters
        ' A Nothing collection surfaces as NullReferenceException, not ArgumentException.
        Assert.Throws(Of NullReferenceException)(Sub() NETRC.MySql2._PARAM.REF_ADD(Nothing, "P", MySqlDbType.Int32, 1))
        ' An empty name, a VarChar of size 0 and a Double without the extra arguments are each
        ' refused with ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() NETRC.MySql2._PARAM.REF_ADD(params, "", MySqlDbType.Int32, 1))
        Assert.Throws(Of ArgumentException)(Sub() NETRC.MySql2._PARAM.REF_ADD(params, "P_TEXT", MySqlDbType.VarChar, "a", ParameterDirection.Input, 0))
        Assert.Throws(Of ArgumentException)(Sub() NETRC.MySql2._PARAM.REF_ADD(params, "P_DBL", MySqlDbType.Double, 1.5))
        ' A non-numeric text for Int32 must throw, with no particular exception type required.
        Assert.ThrowsAny(Of Exception)(Sub() NETRC.MySql2._PARAM.REF_ADD(params, "P_NUM", MySqlDbType.Int32, "abc"))
        NETRC.MySql2._PARAM.REF_ADD(params, "P_ID", MySqlDbType.Int32, 1)
        ' A second parameter with a name already in the collection is refused.
        Assert.Throws(Of ArgumentException)(Sub() NETRC.MySql2._PARAM.REF_ADD(params, "P_ID", MySqlDbType.Int32, 2))
        ' A type list shorter than the names is refused.
        Assert.Throws(Of ArgumentException)(Sub() NETRC.MySql2._PARAM.REF_ADD_INPUTS(params, {"P_X", "P_Y"}, {SqlDbType.Int}, {"1", "2"}))

        Using conn As New MySqlConnection(TEST_DB)
            Using cmd = NETRC.MySql2._COMMAND.REF_SET_CONNECTION("MYH_FAIL", conn, Nothing, Nothing)
                cmd.CommandType = CommandType.StoredProcedure
                ' The procedure's SIGNAL comes back as a MySqlException carrying its message text.
                ' The connection the helper opened is closed again even on this failure.
                Dim ex = Assert.Throws(Of MySqlException)(Sub() NETRC.MySql2.REF_EXECUTE_DATA_SET(cmd, Nothing, 0, False, True, False))
                Assert.Contains("MYH_FAIL raised", ex.Message)
                Assert.Equal(ConnectionState.Closed, conn.State)
            End Using
        End Using
    End Sub

End Class
