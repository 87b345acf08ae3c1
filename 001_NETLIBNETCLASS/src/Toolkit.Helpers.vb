Partial Public Class Toolkit

    ''' <summary>
    ''' Levels passed to Logger.VAR_REPORT_ERROR as ERROR_LEVEL. HIGH and above show a popup.
    ''' </summary>
    Public Enum eLOG_LEVEL
        LOW = 0
        MODERATE = 10
        HIGH = 100
    End Enum

    Partial Public Class NumberHelper

        Private Shared RANDOM_GENERATOR As New Random()

        ''' <summary>
        ''' Random whole number from MIN_VALUE to MAX_VALUE, both ends included. Every caller
        ''' passes 3 as RANDOM_OPTION; it does not change the result.
        ''' </summary>
        Public Shared Function VAR_RANDOM(ByVal MIN_VALUE As Integer, ByVal MAX_VALUE As Integer, ByVal RANDOM_OPTION As Integer) As Integer
            SyncLock RANDOM_GENERATOR
                Return RANDOM_GENERATOR.Next(MIN_VALUE, MAX_VALUE + 1)
            End SyncLock
        End Function

        ''' <summary>
        ''' Lenient conversion: "TRUE" in any case, True and any non-zero number give True;
        ''' "FALSE", zero, blanks, Nothing and DBNull give False.
        ''' </summary>
        Public Shared Function VAR_TO_BOOLEAN(ByVal VALUE_TO_CONVERT As Object) As Boolean
            Try
                Return VAR_NUMBER_VALUE(VALUE_TO_CONVERT, "") <> 0
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Number of digits in the value, sign and decimal point left out: -12.5 gives 3.
        ''' </summary>
        Public Shared Function VAR_NUMERIC_LENGTH(ByVal NUMERIC_VAL As Object) As Integer
            Try
                Return CStr(VAR_NUMBER_VALUE(NUMERIC_VAL, "")).Count(Function(c) Char.IsDigit(c))
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

    End Class

    Partial Public Class StringHelper

        ''' <summary>
        ''' Deletes DELETE_COUNT characters from the left and returns the rest; "" when the
        ''' string is Nothing or not longer than DELETE_COUNT.
        ''' </summary>
        Public Shared Function VAR_DLEFT(ByVal STRING_VAR As String, ByVal DELETE_COUNT As Integer) As String
            If Len(STRING_VAR) <= DELETE_COUNT Then Return ""
            Return Mid(STRING_VAR, DELETE_COUNT + 1)
        End Function

        ''' <summary>
        ''' Deletes DELETE_COUNT characters from the right and returns the rest.
        ''' </summary>
        Public Shared Function VAR_DRIGHT(ByVal STRING_VAR As String, ByVal DELETE_COUNT As Integer) As String
            If Len(STRING_VAR) <= DELETE_COUNT Then Return ""
            Return Left(STRING_VAR, Len(STRING_VAR) - DELETE_COUNT)
        End Function

        ''' <summary>
        ''' Null-safe Left: VAR_LEFT("abcdef", 2) gives "ab".
        ''' </summary>
        Public Shared Function VAR_LEFT(ByVal STRING_VAR As String, ByVal LENGTH As Integer) As String
            If LENGTH <= 0 Then Return ""
            Return Left(STRING_VAR, LENGTH)
        End Function

        ''' <summary>
        ''' Null-safe Right: VAR_RIGHT("abcdef", 2) gives "ef".
        ''' </summary>
        Public Shared Function VAR_RIGHT(ByVal STRING_VAR As String, ByVal LENGTH As Integer) As String
            If LENGTH <= 0 Then Return ""
            Return Right(STRING_VAR, LENGTH)
        End Function

        ''' <summary>
        ''' Null-safe Mid with a 1-based START_INDEX; "" past the end.
        ''' </summary>
        Public Shared Function VAR_MID(ByVal STRING_VAR As String, ByVal START_INDEX As Integer, ByVal LENGTH As Integer) As String
            If START_INDEX < 1 OrElse LENGTH <= 0 Then Return ""
            Return Mid(STRING_VAR, START_INDEX, LENGTH)
        End Function

    End Class
End Class
