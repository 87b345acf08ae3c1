Partial Public Class Toolkit
    ''' <summary>
    ''' Standard error messages. Every builder returns the message text and, when SHOW_ALERT is
    ''' True, also shows it to the user. VAR_RAISERROR hands back what it is given, unlogged,
    ''' so callers write Throw VAR_RAISERROR(New X(...)).
    ''' </summary>
    Public Class _ERROR

        ''' <summary>
        ''' Returns ERR unchanged and does not log it: throws raised through here are not
        ''' reported by Logger. ERR may be any type (one caller passes a String).
        ''' </summary>
        Public Shared Function VAR_RAISERROR(Of T)(ByVal ERR As T) As T
            Return ERR
        End Function

        ''' <summary>
        ''' Shows MESSAGE in a popup when SHOW_ALERT is True, and returns it.
        ''' </summary>
        Private Shared Function ERR_MESSAGE_ALERT(ByVal MESSAGE As String, ByVal SHOW_ALERT As Boolean) As String
            If SHOW_ALERT Then MsgBox(MESSAGE, vbExclamation + vbOKOnly, "Error")
            Return MESSAGE
        End Function

        Public Shared Function VAR_NULL_REFERENCE_EXCEPTION(ByVal VAR_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " is not set to an instance of an object.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_NULL(ByVal VAR_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " cannot be null or empty.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(ByVal VAR_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " is not supported.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND(ByVal ITEM_NAME As String, ByVal CONTAINER_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(ITEM_NAME & " was not found in " & CONTAINER_NAME, SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT(ByVal VAR_NAME As String, ByVal EXPECTED_FORMAT As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " has an invalid format. Expected format: " & EXPECTED_FORMAT, SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_UNAVAILABLE(ByVal VAR_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " is unavailable.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(ByVal VAR_NAME As String, ByVal MIN_VALUE As Object, ByVal MAX_VALUE As Object, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " is out of range. Value must be from " & CStr(MIN_VALUE) & " to " & CStr(MAX_VALUE) & ".", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH(ByVal VAR_NAMES As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT("The item counts of " & VAR_NAMES & " do not match.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_INVALID_LENGTH(ByVal VAR_NAME As String, ByVal MIN_LENGTH As Long, ByVal MAX_LENGTH As Long, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " has an invalid length. Length must be from " & MIN_LENGTH & " to " & MAX_LENGTH & " characters.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS(ByVal ITEM_NAME As String, ByVal CONTAINER_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            ' Callers often pass a blank container, so the message then names only the item.
            If Len(CONTAINER_NAME) > 0 Then Return ERR_MESSAGE_ALERT(ITEM_NAME & " already exists in " & CONTAINER_NAME, SHOW_ALERT)
            Return ERR_MESSAGE_ALERT(ITEM_NAME & " already exists.", SHOW_ALERT)
        End Function
        ''' <summary>
        ''' Same message as VAR_ARGUMENT_EXCEPTION_RESERVED_KEYWORD, under the name some callers use.
        ''' </summary>
        Public Shared Function VAR_ARGUMENT_RESERVED_KEYWORD(ByVal VAR_NAME As String, ByVal KEYWORD As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return VAR_ARGUMENT_EXCEPTION_RESERVED_KEYWORD(VAR_NAME, KEYWORD, SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_RESERVED_KEYWORD(ByVal VAR_NAME As String, ByVal KEYWORD As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " cannot use the reserved keyword: " & KEYWORD, SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_INVALID_VALUE(ByVal VAR_NAME As String, ByVal EXPECTED_VALUE As Object, Optional ByVal SHOW_ALERT As Boolean = False) As String
            ' Nothing as the expected value gives the message without an expectation.
            If EXPECTED_VALUE Is Nothing Then Return ERR_MESSAGE_ALERT(VAR_NAME & " has an invalid value.", SHOW_ALERT)
            Return ERR_MESSAGE_ALERT(VAR_NAME & " has an invalid value. Expected: " & CStr(EXPECTED_VALUE), SHOW_ALERT)
        End Function
        Public Shared Function VAR_EXCEPTION_OUT_OF_MEMORY(ByVal VAR_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " has no room left.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_OUT_OF_RANGE_EXCEPTION(ByVal VAR_NAME As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " is out of range.", SHOW_ALERT)
        End Function
        Public Shared Function VAR_ARGUMENT_EXCEPTION_INVALID_ARGUMENT_TYPE(ByVal VAR_NAME As String, ByVal EXPECTED_TYPE As String, Optional ByVal SHOW_ALERT As Boolean = False) As String
            Return ERR_MESSAGE_ALERT(VAR_NAME & " has an invalid type. Expected type: " & EXPECTED_TYPE, SHOW_ALERT)
        End Function

    End Class
End Class
