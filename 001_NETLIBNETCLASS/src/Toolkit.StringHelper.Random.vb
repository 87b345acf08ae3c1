Imports System.IO.Compression
Imports System.Management
Imports System.Security.Cryptography


Imports System.IO.IsolatedStorage

Partial Public Class Toolkit

    Partial Public Class StringHelper

        ''' <summary>
        ''' Fix string to make files, folders or links safe.
        ''' </summary>
        ''' <param name="SOURCE_STRING">Source string.</param>
        ''' <returns>Fixed string.</returns>
        ''' <remarks>Replaces unsafe characters with '_'.</remarks>
        Public Shared Function VAR_FSO_SAFE(SOURCE_STRING As String) As String
            Try
                Dim RESULT As String = SOURCE_STRING
                RESULT = Replace(RESULT, "/", "_")
                RESULT = Replace(RESULT, "\", "_")
                RESULT = Replace(RESULT, ":", "_")
                RESULT = Replace(RESULT, "*", "_")
                RESULT = Replace(RESULT, "?", "_")
                RESULT = Replace(RESULT, "<", "_")
                RESULT = Replace(RESULT, ">", "_")
                RESULT = Replace(RESULT, "|", "_")
                RESULT = Replace(RESULT, ControlChars.Quote, "_")
                ' CrLf has to be replaced before Cr so that a Windows line break becomes a single
                ' "_". In the other order only the Cr would be replaced and the Lf would stay in
                ' the name.
                RESULT = Replace(RESULT, ControlChars.CrLf, "_")
                RESULT = Replace(RESULT, ControlChars.Cr, "_")
                Return RESULT

            Catch ex As Exception
                ' Errors are logged, not rethrown, and the caller gets the input back unchanged,
                ' so the result can still hold these characters.
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return SOURCE_STRING
            End Try
        End Function

        ''' <summary>
        ''' Trim the String at MAX_CHAR letter and append ellipses at the end.
        ''' </summary>
        ''' <param name="SOURCE_STRING"></param>
        ''' <param name="MAX_CHAR">Character limit before trimming.</param>
        ''' <returns></returns>
        Public Shared Function VAR_TRIM_AT(SOURCE_STRING As String, MAX_CHAR As Integer) As String
            ' A shortened result keeps MAX_CHAR - 5 characters plus three dots, so it is MAX_CHAR
            ' - 2 long. A 12-character string with MAX_CHAR 10 becomes 5 characters and "...", 8
            ' in all. A string of exactly MAX_CHAR is returned as it is, and MAX_CHAR 5 turns any
            ' longer string into just "...".
            If MAX_CHAR < 5 Then
                Throw _ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(NameOf(MAX_CHAR), "5", Double.MaxValue, False)))
            End If

            'if the length is over the maximum value,
            If Len(SOURCE_STRING) > MAX_CHAR Then
                'cut it short of the maximum value and add "..." at the end.
                SOURCE_STRING = Left(SOURCE_STRING, MAX_CHAR - 5) & "..."
            End If

            'return result.
            Return SOURCE_STRING
        End Function

        ''' <summary>
        ''' Generate a random string
        ''' </summary>
        ''' <param name="STRING_LENGTH">Length of the random string to produce.</param>
        ''' <param name="ALLOW_UCASE">Optional. Allow uppercase letters.</param>
        ''' <param name="ALLOW_LCASE">Optional. Allow lowercase letters.</param>
        ''' <param name="ALLOW_NUMBER">Optional. Allow numbers.</param>
        ''' <param name="ALLOW_SPECIAL_CHAR">Optional. Allow special characters.</param>
        ''' <param name="REMOVE_CONFUSING_CHARACTERS">Optional. Remove confusing characters.</param>
        ''' <returns></returns>
        Public Shared Function VAR_RANDOM_SPCHR(STRING_LENGTH As Integer,
                                   Optional ALLOW_UCASE As Boolean = True,
                                   Optional ALLOW_LCASE As Boolean = True,
                                   Optional ALLOW_NUMBER As Boolean = True,
                                   Optional ALLOW_SPECIAL_CHAR As Boolean = True,
                                   Optional REMOVE_CONFUSING_CHARACTERS As Boolean = False) As String
            If Not ALLOW_UCASE And Not ALLOW_LCASE And Not ALLOW_NUMBER Then
                Throw _ERROR.VAR_RAISERROR(New ArgumentException("Nothing to generate. Should enable at least one of the options."))
            End If
            Try
                Dim VAR_STRING As String = "", VAR_BATCH As String = ""
                Dim CONFUSING_CHARACTERS As Integer() = {36, 38, 40, 41, 43, 44, 58, 59, 60, 61, 62, 64, 123, 125, 126}

                CONFUSING_CHARACTERS = _ARRAY.VAR_SHUFFLE(CONFUSING_CHARACTERS)

                ' Each pass adds at most one character, and a removed character is drawn again on
                ' the next pass. The loop ends once the length reaches STRING_LENGTH, and zero or
                ' a negative length gives an empty string.
                Do While Len(VAR_STRING) < STRING_LENGTH
                    VAR_BATCH = ""
                    ' CONFUSING_CHARACTERS holds 15 codes at indexes 0 to 14. Despite its name, it
                    ' supplies the special characters here, not the ones being removed.
                    If ALLOW_SPECIAL_CHAR Then VAR_BATCH &= Chr(CONFUSING_CHARACTERS(NumberHelper.VAR_RANDOM(0, 14, 3)))
                    ' A batch holds one special character plus seven from VAR_RANDOM, and only the
                    ' first character after shuffling is kept, so a special character takes about
                    ' one position in eight.
                    VAR_BATCH &= VAR_RANDOM(7, ALLOW_UCASE, ALLOW_LCASE, ALLOW_NUMBER, REMOVE_CONFUSING_CHARACTERS)

                    VAR_STRING &= Left(VAR_SHUFFLE(VAR_BATCH), 1)

                    If REMOVE_CONFUSING_CHARACTERS Then
                        ' UCase makes the "O" test catch both "O" and "o". The letters "l", "I",
                        ' "g", "q" and "b" match only in the case shown.
                        If UCase(Right(VAR_STRING, 1)) = "O" OrElse Right(VAR_STRING, 1) = "l" OrElse Right(VAR_STRING, 1) = "I" OrElse Right(VAR_STRING, 1) = "g" OrElse Right(VAR_STRING, 1) = "q" OrElse Right(VAR_STRING, 1) = "b" Then
                            VAR_STRING = VAR_DRIGHT(VAR_STRING, 1)
                        End If
                    End If
                Loop

                Return VAR_STRING

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function


        ''' <summary>
        ''' Generate a random string
        ''' </summary>
        ''' <param name="STRING_LENGTH">Length of the random string to produce.</param>
        ''' <param name="ALLOW_UCASE">Optional. Allow uppercase letters.</param>
        ''' <param name="ALLOW_LCASE">Optional. Allow lowercase letters.</param>
        ''' <param name="ALLOW_NUMBER">Optional. Allow numbers.</param>
        ''' <param name="REMOVE_CONFUSING_CHARACTERS">Optional. Remove confusing characters.</param>
        ''' <returns></returns>
        Public Shared Function VAR_RANDOM(STRING_LENGTH As Integer,
                                   Optional ALLOW_UCASE As Boolean = True,
                                   Optional ALLOW_LCASE As Boolean = True,
                                   Optional ALLOW_NUMBER As Boolean = True,
                                   Optional REMOVE_CONFUSING_CHARACTERS As Boolean = False) As String
            If Not ALLOW_UCASE And Not ALLOW_LCASE And Not ALLOW_NUMBER Then
                Throw _ERROR.VAR_RAISERROR(New ArgumentException("Nothing to generate. Should enable at least one of the options."))
            End If
            Try
                Dim VAR_STRING As String = "", VAR_BATCH As String = ""

                Do While Len(VAR_STRING) < STRING_LENGTH
                    VAR_BATCH = ""

                    ' With all three sets on, a batch holds three uppercase letters, three
                    ' lowercase letters and one digit. Each position is then a letter six times in
                    ' seven and a digit once in seven. Turning a set off changes these weights:
                    ' digits only gives a batch of one digit.
                    If ALLOW_UCASE Then
                        ' 65 to 90 are the codes of "A" to "Z", 97 to 122 of "a" to "z", and 48 to
                        ' 57 of "0" to "9".
                        VAR_BATCH &= Chr(NumberHelper.VAR_RANDOM(65, 90, 3))
                        VAR_BATCH &= Chr(NumberHelper.VAR_RANDOM(65, 90, 3))
                        VAR_BATCH &= Chr(NumberHelper.VAR_RANDOM(65, 90, 3))
                    End If

                    If ALLOW_LCASE Then
                        VAR_BATCH &= Chr(NumberHelper.VAR_RANDOM(97, 122, 3))
                        VAR_BATCH &= Chr(NumberHelper.VAR_RANDOM(97, 122, 3))
                        VAR_BATCH &= Chr(NumberHelper.VAR_RANDOM(97, 122, 3))
                    End If

                    If ALLOW_NUMBER Then VAR_BATCH &= Chr(NumberHelper.VAR_RANDOM(48, 57, 3))

                    VAR_STRING &= Left(VAR_SHUFFLE(VAR_BATCH), 1)

                    If REMOVE_CONFUSING_CHARACTERS Then
                        If UCase(Right(VAR_STRING, 1)) = "O" OrElse Right(VAR_STRING, 1) = "l" OrElse Right(VAR_STRING, 1) = "I" OrElse Right(VAR_STRING, 1) = "g" OrElse Right(VAR_STRING, 1) = "q" OrElse Right(VAR_STRING, 1) = "b" Then
                            VAR_STRING = VAR_DRIGHT(VAR_STRING, 1)
                        End If
                    End If
                Loop

                Return VAR_STRING

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Reverse a string.
        ''' </summary>
        ''' <param name="STRING_VAR"></param>
        ''' <returns></returns>
        Public Shared Function VAR_REVERSE(STRING_VAR As String) As String
            Try
                ' Blank input and single characters are returned as the same instance.
                If VAR_IS_BLANK(STRING_VAR, True) OrElse Len(STRING_VAR) <= 1 Then Return STRING_VAR
                Dim charArray As Char() = Nothing
                ' Reversal works on UTF-16 code units, so surrogate pairs and combining marks come
                ' out in reversed order too.
                charArray = STRING_VAR.ToCharArray
                Array.Reverse(charArray)
                Return New String(charArray)
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Convert the strings' contents to LCASE.
        ''' </summary>
        ''' <param name="VAR_ARRAY"></param>
        ''' <returns></returns>
        Public Shared Function VAR_LCASE_ARRAY(VAR_ARRAY As String()) As String()
            ' The array is changed in place and the same instance is returned, so the caller's
            ' array is modified as well. An empty array comes back untouched.
            If _ARRAY.VAR_EMPTY(VAR_ARRAY) Then Return VAR_ARRAY
            Try
                Dim i As Integer = 0
                Do While VAR_ARRAY.Count > i
                    VAR_ARRAY(i) = LCase(VAR_ARRAY(i))
                    i += 1
                Loop
                Return VAR_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        '''  Convert the strings' contents to UCASE.
        ''' </summary>
        ''' <param name="VAR_ARRAY"></param>
        ''' <returns></returns>
        Public Shared Function VAR_UCASE_ARRAY(VAR_ARRAY As String()) As String()
            ' The array is changed in place and the same instance is returned, so the caller's
            ' array is modified as well.
            If _ARRAY.VAR_EMPTY(VAR_ARRAY) Then Return VAR_ARRAY
            Try
                Dim i As Integer = 0
                Do While VAR_ARRAY.Count > i
                    VAR_ARRAY(i) = UCase(VAR_ARRAY(i))
                    i += 1
                Loop
                Return VAR_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Determine if the string contains only HEX digits.
        ''' </summary>
        ''' <param name="STRING_VAR"></param>
        ''' <returns></returns>
        Public Shared Function VAR_IS_HEX(STRING_VAR As Object) As Boolean
            Try
                ' Blank input does not count as hexadecimal.
                If VAR_IS_BLANK(CStr(STRING_VAR), False) Then Return False

                ' The allowed list holds only uppercase "A" to "F", so lowercase hex digits or a
                ' "0x" prefix make the result False.
                If Not VAR_CONTAINS_EXCEPT(CStr(STRING_VAR),
                    New String() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D", "E", "F"}) Then Return True

                Return False
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        '''Convert escaped Unicode string to unicode string.
        ''' </summary>
        ''' <param name="ESCAPED_STRING">The string to unescape.</param>
        ''' <returns></returns>
        Public Shared Function VAR_UNICODE_UNESCAPE(ESCAPED_STRING As String) As Object
            Try
                'get the position of the first \u
                Dim i As Integer = 0
                Dim NUMERIC_FOUND As Boolean = False
                Dim CURRENT_NUMERIC As String = ""

                'loop while there is \u ahead and not exceeding the length of the string.
                Do While VAR_CONTAINS(ESCAPED_STRING, "\u", False) AndAlso Len(ESCAPED_STRING) > i AndAlso i >= 0
                    'if the numeric is not yet found,
                    If Not NUMERIC_FOUND Then
                        'get the index at current \u and add 2 to point to the next letter in the string at specific index.
                        i = ESCAPED_STRING.IndexOf("\u", i) + 2

                        'set numeric found to true.
                        'set current_numeric to empty string.
                        NUMERIC_FOUND = True : CURRENT_NUMERIC = ""
                    Else
                        'if numeric is found and the next letter is a hex digit (at most four),
                        If NUMERIC_FOUND AndAlso Len(CURRENT_NUMERIC) < 4 AndAlso VAR_IS_HEX(UCase(VAR_MID(ESCAPED_STRING, i + 1, 1))) Then
                            'append the letter to current_numeric.
                            CURRENT_NUMERIC &= VAR_MID(ESCAPED_STRING, i + 1, 1)
                        End If
                        'but if numeric is found and four digits are read or the next letter is not a hex digit, or current position is the end of the string,
                        If (NUMERIC_FOUND AndAlso (Len(CURRENT_NUMERIC) = 4 OrElse Not VAR_IS_HEX(UCase(VAR_MID(ESCAPED_STRING, i + 1, 1))))) OrElse (NUMERIC_FOUND AndAlso Len(ESCAPED_STRING) <= i + 1) Then
                            'replace the \u and hex code with the character it codes (a \u with no digits is dropped).
                            ESCAPED_STRING = Replace(ESCAPED_STRING, "\u" & CURRENT_NUMERIC, If(Len(CURRENT_NUMERIC) > 0, ChrW(Convert.ToInt32(CURRENT_NUMERIC, 16)), ""))
                            'the string got shorter, so search again from the start then set numeric found to false.
                            i = 0 : NUMERIC_FOUND = False
                        Else
                            'increment the position i.
                            i += 1
                        End If
                    End If
                Loop

                'return the result.
                Return ESCAPED_STRING
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        Public Class _CONST
            Public Const FLAG_SEPARATOR As String = "<##NETVC._STR._CONST.separator;>"
            Public Const FLAG_SLASH As String = "<##NETVC._STR._CONST.slash;>"
            Public Const FLAG_BSLASH As String = "<##NETVC._STR._CONST.bslash;>"
            Public Const FLAG_QUOTE As String = "<##NETVC._STR._CONST.qoute;>"
            Public Const FLAG_DQUOTE As String = "<##NETVC._STR._CONST.dqoute;>"
        End Class

    End Class 'Toolkit.StringHelper

End Class
