Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

''' <summary>
''' Lets callers write .REF_ADD(...) on a SqlParameterCollection (for example inside
''' With cmd.Parameters). A Module cannot sit inside a class, so it stands at namespace level,
''' in NETLIB.NETCLASS; projects that import NETLIB.NETCLASS get it. It hands over to
''' NETRC.SqlHelpers._PARAM.REF_ADD.
''' </summary>
Public Module SqlParameterExtensions

    <Extension()>
    Public Function REF_ADD(ByVal SQL_PARAMETER As SqlParameterCollection _
                 , ByVal PARAM_NAME As String _
                 , ByVal PARAM_TYPE As SqlDbType _
                 , ByVal PARAM_VALUE As Object _
                 , Optional ByVal PARAM_DIRECTION As ParameterDirection = ParameterDirection.Input _
                 , Optional ByVal PARAM_SIZE As Integer = -1 _
                 , Optional ByVal PARAM_PRECISION As Integer = -1 _
                 , Optional ByVal PARAM_SCALE As Integer = -1 _
                 , Optional ByVal AUTO_TRIM As Boolean = True) As SqlParameterCollection
        Return NETRC.SqlHelpers._PARAM.REF_ADD(SQL_PARAMETER, PARAM_NAME, PARAM_TYPE, PARAM_VALUE, PARAM_DIRECTION, PARAM_SIZE, PARAM_PRECISION, PARAM_SCALE, AUTO_TRIM)
    End Function

End Module
