Partial Public Class Toolkit
    ''' <summary>
    ''' Argument checks that callers run before their Try blocks. Each check throws through
    ''' _ERROR.VAR_RAISERROR, so nothing here is logged. None of them returns a value.
    ''' </summary>
    Public Class ArgumentValidator

        ''' <summary>
        ''' Throws NullReferenceException when VALUE is Nothing. A boxed value type is never Nothing.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_NULL(ByVal VALUE As Object, ByVal VAR_NAME As String)
            If VALUE Is Nothing Then Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION(VAR_NAME, False)))
        End Sub

        ''' <summary>
        ''' Throws ArgumentOutOfRangeException when VALUE is below MIN_VALUE or above MAX_VALUE;
        ''' both ends are allowed.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_RANGE(ByVal VALUE As Double, ByVal VAR_NAME As String, ByVal MIN_VALUE As Double, ByVal MAX_VALUE As Double)
            If VALUE < MIN_VALUE OrElse VALUE > MAX_VALUE Then Throw _ERROR.VAR_RAISERROR(New ArgumentOutOfRangeException(VAR_NAME, VALUE, _ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(VAR_NAME, MIN_VALUE, MAX_VALUE, False)))
        End Sub

        ''' <summary>
        ''' Throws ArgumentException when the array is Nothing or has no items.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_EMPTY(Of T)(ByVal ARRAY_VAR() As T, ByVal VAR_NAME As String)
            If ARRAY_VAR Is Nothing OrElse ARRAY_VAR.Length <= 0 Then Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_NULL(VAR_NAME, False), VAR_NAME))
        End Sub

        ''' <summary>
        ''' Always throws: callers reach it only after their own lookup of ITEM_VALUE failed.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_ITEM_NOT_EXISTS(ByVal ITEM_VALUE As String, ByVal ITEM_NAME As String, ByVal CONTAINER_NAME As String)
            Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND(ITEM_NAME & " [" & ITEM_VALUE & "]", CONTAINER_NAME, False), ITEM_NAME))
        End Sub

        ''' <summary>
        ''' Always throws: callers reach it when VALUE matched none of their cases.
        ''' </summary>
        Public Shared Sub VAR_UNSUPPORTED_TYPE(ByVal VALUE As Object, ByVal VAR_NAME As String)
            Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(VAR_NAME & " [" & CStr(VALUE) & "]", False), VAR_NAME))
        End Sub

        ''' <summary>
        ''' Throws ArgumentException when the sizes are not all the same.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_MATCH_SIZE(ByVal SIZES() As Integer, ByVal VAR_NAMES() As String)
            For Each SIZE As Integer In SIZES
                If SIZE <> SIZES(0) Then Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH(Join(VAR_NAMES, " / "), False)))
            Next
        End Sub

        ''' <summary>
        ''' Throws FileNotFoundException when no file exists at FILE_PATH.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_FILE_NOT_EXISTS(ByVal FILE_PATH As String, ByVal VAR_NAME As String)
            If Not System.IO.File.Exists(FILE_PATH) Then Throw _ERROR.VAR_RAISERROR(New System.IO.FileNotFoundException(_ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND(VAR_NAME & " [" & FILE_PATH & "]", "the file system", False), FILE_PATH))
        End Sub

        ''' <summary>
        ''' Throws ObjectDisposedException when the object is Nothing or a disposed control.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_DISPOSED(ByVal OBJECT_VAR As Object, ByVal VAR_NAME As String)
            If OBJECT_VAR Is Nothing OrElse (TypeOf OBJECT_VAR Is Control AndAlso CType(OBJECT_VAR, Control).IsDisposed) Then
                Throw _ERROR.VAR_RAISERROR(New ObjectDisposedException(VAR_NAME, _ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE(VAR_NAME, False)))
            End If
        End Sub

        ''' <summary>
        ''' Warns on the console, without throwing, when both values are equal.
        ''' </summary>
        Public Shared Sub VAR_SAME_ENTRY(ByVal VALUE_1 As Object, ByVal VAR_NAME_1 As String, ByVal VALUE_2 As Object, ByVal VAR_NAME_2 As String)
            If Object.Equals(VALUE_1, VALUE_2) Then Console.WriteLine("Warning: " & VAR_NAME_1 & " and " & VAR_NAME_2 & " hold the same value.")
        End Sub

        ''' <summary>
        ''' Throws ArgumentException when a value is not in the allowed list; case is ignored.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_LIST(ByVal VALUES() As String, ByVal ALLOWED_VALUES() As String, ByVal VAR_NAME As String)
            For Each VALUE As String In VALUES
                If Not ALLOWED_VALUES.Contains(VALUE, StringComparer.OrdinalIgnoreCase) Then
                    Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(VAR_NAME & " [" & VALUE & "]", False), VAR_NAME))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Always throws: callers reach it after finding VALUE already present.
        ''' </summary>
        Public Shared Sub VAR_ALREADY_EXISTS(ByVal VALUE As Object, ByVal VAR_NAME As String)
            Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS(VAR_NAME & " [" & CStr(VALUE) & "]", "", False), VAR_NAME))
        End Sub

        ''' <summary>
        ''' Always throws: callers reach it after their own format check failed.
        ''' </summary>
        Public Shared Sub VAR_VALIDATE_FORMAT(ByVal VAR_NAME As String, ByVal EXPECTED_FORMAT As String)
            Throw _ERROR.VAR_RAISERROR(New FormatException(_ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT(VAR_NAME, EXPECTED_FORMAT, False)))
        End Sub

    End Class
End Class
