Imports MySql.Data.MySqlClient

' Test support for MySql.Data 6.9.12 on MariaDB 10.10 and later: MariaDB lists its UCA-14
' collations with a NULL id and charset, which MySql.Data cannot read while it opens a
' connection, and it names utf8mb3 a charset MySql.Data does not know. A connection string with
' "commandinterceptors=NETLIB.Tests.MariaDbCollationInterceptor,NETLIB.Tests" answers that one
' SHOW COLLATION with the collations that have an id, utf8mb3 named utf8.
Public Class MariaDbCollationInterceptor
    Inherits BaseCommandInterceptor

    Public Overrides Function ExecuteReader(ByVal sql As String, ByVal behavior As CommandBehavior, ByRef returnValue As MySqlDataReader) As Boolean
        If Not String.Equals(sql, "SHOW COLLATION", StringComparison.OrdinalIgnoreCase) Then Return False
        Using cmd As New MySqlCommand("SELECT ID AS id, REPLACE(CHARACTER_SET_NAME, 'utf8mb3', 'utf8') AS charset FROM INFORMATION_SCHEMA.COLLATIONS WHERE ID IS NOT NULL", ActiveConnection)
            returnValue = cmd.ExecuteReader(behavior)
        End Using
        Return True
    End Function

End Class
