' Builds and reads string-to-string dictionaries and parses text of the "[key, value]" shape that
' KeyValuePair.ToString produces. VAR_ADD_ITEM validates one pair and adds it, creating the
' dictionary when Nothing is passed. VAR_ADD_ITEM_AS_ARRAY feeds each row of a two-column array
' through it. VAR_READ_DICTIONARY_VALUE goes the other way and turns bracketed text into a key and
' a value, and VAR_IS_DICTIONARY_VALUE wraps it as a yes/no test. Methods with a Try block log
' failures at LOW level and rethrow them.
Partial Public Class Toolkit
    Public Class _DICTIONARY
        ''' <summary>
        ''' Adding new key pair value to existing Dictionary
        ''' </summary>
        ''' <param name="ITEM_DICTIONARY">Dictionary to add new pair</param>
        ''' <param name="ITEM_KEY">Item key</param>
        ''' <param name="ITEM_VALUE">Item Value</param>
        ''' <returns>Dictionary(Of String, String)</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_ADD_ITEM(ByVal ITEM_DICTIONARY As Dictionary(Of String, String), ByVal ITEM_KEY As String, ByVal ITEM_VALUE As String) As Dictionary(Of String, String)
            ' These argument checks sit outside the Try, so the Catch below does not log them.
            If StringHelper.VAR_IS_BLANK(ITEM_KEY, False) Then Throw _ERROR.VAR_RAISERROR(New System.ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_NULL("ITEM_KEY", False)))
            ' Len returns 0 for Nothing as well as for an empty string, so both are rejected.
            If Len(ITEM_VALUE) <= 0 Then Throw _ERROR.VAR_RAISERROR(New System.ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_NULL("ITEM_VALUE", False)))
            ' A key may not start with "[" and a value may not end with "]". These are the
            ' characters that open and close the text VAR_READ_DICTIONARY_VALUE accepts.
            If StringHelper.VAR_CONTAINS_LEFT(ITEM_KEY, "[", False) Then Throw _ERROR.VAR_RAISERROR(New System.ArgumentException("System reserved character found. Starting with `[` in the ITEM_KEY is not allowed. Given:" & ITEM_KEY))
            If StringHelper.VAR_CONTAINS_RIGHT(ITEM_VALUE, "]", False) Then Throw _ERROR.VAR_RAISERROR(New System.ArgumentException("System reserved character found. Ending with `]` in the ITEM_VALUE is not allowed. Given:" & ITEM_VALUE))
            Try
                ' Passing Nothing creates a new dictionary. Because the parameter is ByVal, the
                ' caller only gets it through the return value, and VAR_ADD_ITEM_AS_ARRAY relies
                ' on this to start its build.
                If ITEM_DICTIONARY Is Nothing Then ITEM_DICTIONARY = New Dictionary(Of String, String)
                ' Dictionary.Add throws on a duplicate key instead of overwriting it, and that
                ' error is logged and rethrown.
                ITEM_DICTIONARY.Add(ITEM_KEY, ITEM_VALUE)
                Return ITEM_DICTIONARY
            Catch ex As System.Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Creates Dictionary object from ARRAY
        ''' </summary>
        ''' <param name="ITEM_ARRAY">Array, dimension Array(x, 2)</param>
        ''' <returns>Dictionary(Of String, String)</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_ADD_ITEM_AS_ARRAY(ByVal ITEM_ARRAY(,) As String) As Dictionary(Of String, String)
            If ITEM_ARRAY Is Nothing Then Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("ITEM_ARRAY", False)))
            ' GetLength(1) is the column count, so a 3x2 array passes and a 3x3 array is refused.
            If ITEM_ARRAY.GetLength(1) <> 2 Then Throw _ERROR.VAR_RAISERROR(New ArgumentException("Array is not supported for Dictionary format. Should have Array(x, 2) size.", "ITEM_ARRAY"))
            Try
                ' Stays Nothing until the first VAR_ADD_ITEM call, so an array with zero rows
                ' returns Nothing, not an empty dictionary.
                Dim VAR_DICTIONARY As Dictionary(Of String, String) = Nothing
                Dim VAR_COUNT As Integer = 0
                While ITEM_ARRAY.GetLength(0) > VAR_COUNT
                    ' Column 0 is the key and column 1 the value. Every row goes through
                    ' VAR_ADD_ITEM's checks, so one bad or duplicate row aborts the whole build.
                    VAR_DICTIONARY = VAR_ADD_ITEM(VAR_DICTIONARY, ITEM_ARRAY(VAR_COUNT, 0), ITEM_ARRAY(VAR_COUNT, 1))
                    VAR_COUNT += 1
                End While
                Return VAR_DICTIONARY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns KeyPair.KEY value of Dictionary 
        ''' </summary>
        ''' <param name="LIST_ITEM">For each Dictionary KeyPair Item</param>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_GET_KEY(ByVal LIST_ITEM As Object) As String
            If LIST_ITEM Is Nothing Then Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("LIST_ITEM", False)))
            Try
                ' The implicit conversion fails for anything that is not KeyValuePair(Of String,
                ' String), and the Catch logs and rethrows that failure.
                Dim VAR_KEY_PAIR As KeyValuePair(Of String, String) = LIST_ITEM
                Return VAR_KEY_PAIR.Key
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Verifies if String value is Dictionary
        ''' </summary>
        ''' <param name="STRING_VALUE">Value to check</param>
        ''' <returns>Boolean</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_IS_DICTIONARY_VALUE(ByVal STRING_VALUE As String) As Boolean
            ' An exception raised while parsing is not caught here and reaches the caller instead
            ' of giving False.
            If VAR_READ_DICTIONARY_VALUE(STRING_VALUE) Is Nothing Then Return False
            Return True
        End Function
        ''' <summary>
        ''' Splits String into KeyPair DICTIONARY value
        ''' </summary>
        ''' <param name="STRING_VALUE">String input</param>
        ''' <returns>KeyPair array of String</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_READ_DICTIONARY_VALUE(ByVal STRING_VALUE As String) As String()
            Try
                'Check if possibly Dictionary String
                If Len(STRING_VALUE) <= 0 OrElse Left(STRING_VALUE, 1) <> "[" OrElse Right(STRING_VALUE, 1) <> "]" Then Return Nothing
                ' StringHelper.VAR_COUNT must report exactly 1 for the ", " separator; any other
                ' result rejects the string.
                If StringHelper.VAR_COUNT(STRING_VALUE, ", ") <> 1 Then Return Nothing
                Dim VAR_PARTIAL_STRING As String = ""
                VAR_PARTIAL_STRING = StringHelper.VAR_FIX(STRING_VALUE, {"[", "]"}, -1, -1, "0", False)
                ' Splitting "a, b" on ", " gives {"a", "b"}.
                Dim VAR_KEY_PAIR_ITEM() As String = Split(VAR_PARTIAL_STRING, ", ")
                ' Calls _ARRAY.VAR_POP with 1 until no more than two elements remain. When the
                ' split already gives two parts, the loop body never runs.
                While VAR_KEY_PAIR_ITEM.Length > 2
                    VAR_KEY_PAIR_ITEM = _ARRAY.VAR_POP(VAR_KEY_PAIR_ITEM, 1)
                End While
                ' Element 0 is the key and element 1 is the value.
                Return VAR_KEY_PAIR_ITEM
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class
End Class
