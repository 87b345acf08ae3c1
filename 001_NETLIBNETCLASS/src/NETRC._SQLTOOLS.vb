Partial Public Class NETRC

    ''' <summary>
    ''' Small checks shared by the MySQL and SQL Server parameter helpers.
    ''' </summary>
    Public Class _SQLTOOLS

        Public Shared Function REF_DIRECTION_IS_VALID(ByVal PARAM_DIRECTION As ParameterDirection) As Boolean
            Return [Enum].IsDefined(GetType(ParameterDirection), PARAM_DIRECTION)
        End Function

        ''' <summary>
        ''' "Input", "Output", "InputOutput" or "ReturnValue"; the number for any other value.
        ''' </summary>
        Public Shared Function REF_DIRECTION_TO_STRING(ByVal PARAM_DIRECTION As ParameterDirection) As String
            Return PARAM_DIRECTION.ToString
        End Function

        Public Class _FLAG

            ''' <summary>
            ''' The date REF_ADD_NULL_FLAG stores for "no date".
            ''' </summary>
            Private Shared ReadOnly NULL_DATETIME As Date = New Date(1000, 1, 1, 1, 0, 0)

            ''' <summary>
            ''' True for the null-placeholder date 1000-01-01 01:00:00, and also for Date.MinValue
            ''' when INCLUDE_MIN_VALUE is True.
            ''' </summary>
            Public Shared Function IS_NULL_DATETIME(ByVal DATE_VALUE As Date, ByVal INCLUDE_MIN_VALUE As Boolean) As Boolean
                If DATE_VALUE = NULL_DATETIME Then Return True
                Return INCLUDE_MIN_VALUE AndAlso DATE_VALUE = Date.MinValue
            End Function

        End Class

    End Class

End Class
