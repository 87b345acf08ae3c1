' Converts loosely typed values into numbers and builds text and codes from them: numbers,
' booleans and strings become a Double, and strings may carry a currency code, a bracketed
' negative or a K/M/G/T size suffix. VAR_NUMBER_VALUE is the shared entry point, and the clamped
' Long, Integer and byte-range conversions, the format helpers and the currency-to-words functions
' all pass through it. The ALPHA32 and ALPHA64 functions instead encode and decode whole numbers
' as strings drawn from ALPHA32_REPRESENTATION or ALPHA64_REPRESENTATION, and the encoder and
' decoder agree on digit order. Most methods log through Logger.VAR_REPORT_ERROR and then rethrow,
' and no mutable state is kept between calls.
Partial Public Class Toolkit
    Partial Public Class NumberHelper
        Public Shared Function VAR_NUMBER_VALUE(INPUT_VAL As Object, Optional CURRENCY_CODE As String = "") As Double
            Try
                ' Database nulls and Nothing give 0 before any type test, so the later branches
                ' always have a real object to inspect.
                If IsDBNull(INPUT_VAL) OrElse INPUT_VAL Is Nothing OrElse INPUT_VAL = Nothing Then
                    Return 0
                End If

                'IF ALREADY A NUMBER RETURN THE DOUBLE FORMAT'
                If TypeOf (INPUT_VAL) Is Byte OrElse TypeOf (INPUT_VAL) Is Short OrElse TypeOf (INPUT_VAL) Is Integer OrElse
                        TypeOf (INPUT_VAL) Is Long OrElse TypeOf (INPUT_VAL) Is Single OrElse TypeOf (INPUT_VAL) Is Double OrElse
                            TypeOf (INPUT_VAL) Is Decimal Then
                    ' Every numeric primitive is widened with CDbl, so very large Long or Decimal
                    ' values are rounded to Double precision.
                    Return CDbl(INPUT_VAL)
                ElseIf TypeOf (INPUT_VAL) Is Boolean Then
                    ' Booleans map to 1 for True and 0 for False, the same as the "TRUE" and
                    ' "FALSE" strings handled further down.
                    If CBool(INPUT_VAL) = True Then
                        Return 1
                    Else
                        Return 0
                    End If
                ElseIf Not TypeOf (INPUT_VAL) Is String Then
                    ' Any type other than the numerics, Boolean and String is refused here, for
                    ' example a Char or a Date, and the Catch below logs it and rethrows.
                    Throw New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("INPUT_VAL", False))
                End If


            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Logger.VAR_COMMENTS("INPUT_VAL", INPUT_VAL.ToString)
                Logger.VAR_COMMENTS("CURRENCY_CODE", CURRENCY_CODE)
                Throw ex
            End Try


            ' x and X are the same variable because VB names ignore case; it is declared outside
            ' the Try so the Catch can log the trimmed text rather than the raw input.
            Dim x As String = ""
            Dim y As Double
            Try

                'CONVERT ALL对象 TO STRING'
                x = VAR_TRIM(CStr(INPUT_VAL))

                'BASIC TEXT CONVERSION'
                If StringHelper.VAR_IS_BLANK(X, False) Then
                    ' Blank text, and the words NULL, TRUE and FALSE in any letter case, are
                    ' settled before any numeric parsing.
                    Return 0
                ElseIf UCase(X) = "NULL" Then
                    Return 0
                ElseIf UCase(X) = "TRUE" Then
                    Return 1
                ElseIf UCase(X) = "FALSE" Then
                    Return 0
                End If

                ' Every occurrence of the code is removed, so "USD12" with code "USD" leaves "12";
                ' an empty code skips this step.
                If Len(CURRENCY_CODE) > 0 Then
                    X = Replace(X, CURRENCY_CODE, "")
                End If

                ' Accounting-style brackets mean a negative, so "(12.50)" yields -12.5. Size
                ' suffixes are not applied on this path: "(2K)" gives -2, because Val stops
                ' reading at the K.
                If StringHelper.VAR_CONTAINS_LEFT(X, "(", False) And StringHelper.VAR_CONTAINS_RIGHT(X, ")", False) Then
                    Dim X1 As String = StringHelper.VAR_TEXT_BETWEEN(X, "(", ")")
                    ' Brackets with nothing between them count as zero.
                    If Len(X1) > 0 Then
                        Return Val(X1) * -1
                    Else
                        Return 0
                    End If
                End If

                ' Val reads only the leading number and stops at the first character it cannot
                ' use, so "1,000" gives 1 and "12.5MB" gives 12.5.
                y = Val(X)
                ' Zero and text that Val cannot read return here; negatives are scaled like
                ' positives, so "-2K" gives -2048.
                If y = 0 Then
                    Return y
                End If

                ' Suffixes are tested from largest to smallest and the first match wins, with
                ' binary multiples of 1024: "1.5G" gives 1.5 × 1073741824 = 1610612736. The
                ' product is computed in Double, so it cannot overflow.
                If StringHelper.VAR_CONTAINS_RIGHT(X, "T", False) OrElse StringHelper.VAR_CONTAINS_RIGHT(X, "TB", False) Then
                    Return y * 1024 * 1024 * 1024 * 1024
                ElseIf StringHelper.VAR_CONTAINS_RIGHT(X, "G", False) OrElse StringHelper.VAR_CONTAINS_RIGHT(X, "GB", False) Then
                    Return y * 1024 * 1024 * 1024
                ElseIf StringHelper.VAR_CONTAINS_RIGHT(X, "M", False) OrElse StringHelper.VAR_CONTAINS_RIGHT(X, "MB", False) Then
                    Return y * 1024 * 1024
                ElseIf StringHelper.VAR_CONTAINS_RIGHT(X, "K", False) OrElse StringHelper.VAR_CONTAINS_RIGHT(X, "KB", False) Then
                    Return y * 1024
                End If

                'DEFAULT RESULT'
                Return y

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Logger.VAR_COMMENTS("INPUT_VAL", X)
                Logger.VAR_COMMENTS("CURRENCY_CODE", CURRENCY_CODE)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_LONG_VALUE(TEXT_TO_CONVERT As Object, Optional CURRENCY_CODE As String = "") As Long
            Try
                Dim X As Double = VAR_NUMBER_VALUE(TEXT_TO_CONVERT, CURRENCY_CODE)
                ' Out-of-range doubles are clamped to the Long limits instead of failing, for
                ' example "9999T".
                If X >= Long.MaxValue Then
                    Return Long.MaxValue
                ElseIf X <= Long.MinValue Then
                    Return Long.MinValue
                Else
                    ' Values inside the range are converted with CType, which rounds halves to
                    ' even: 2.5 becomes 2 and 3.5 becomes 4.
                    Return CType(X, Long)
                End If
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Logger.VAR_COMMENTS("TEXT_TO_CONVERT", CStr(TEXT_TO_CONVERT))
                Logger.VAR_COMMENTS("CURRENCY_CODE", CURRENCY_CODE)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_INTEGER_VALUE(TEXT_TO_CONVERT As Object, Optional CURRENCY_CODE As String = "") As Integer
            Try
                Dim X As Double = VAR_NUMBER_VALUE(TEXT_TO_CONVERT, CURRENCY_CODE)
                ' Clamped the same way as VAR_LONG_VALUE, so "3G" (3221225472) returns
                ' Integer.MaxValue.
                If X >= Integer.MaxValue Then
                    Return Integer.MaxValue
                ElseIf X <= Integer.MinValue Then
                    Return Integer.MinValue
                Else
                    Return CType(X, Integer)
                End If
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Logger.VAR_COMMENTS("TEXT_TO_CONVERT", CStr(TEXT_TO_CONVERT))
                Logger.VAR_COMMENTS("CURRENCY_CODE", CURRENCY_CODE)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Clamps to 0..255 but returns an Integer. Rounding has already happened in
        ''' VAR_LONG_VALUE, so "300" gives 255, "-5" and "(4)" give 0, and "12.5" gives 12.
        ''' </summary>
        Public Shared Function VAR_BYTE_VALUE(TEXT_TO_CONVERT As Object, Optional CURRENCY_CODE As String = "") As Integer
            Try
                Dim X As Long = VAR_LONG_VALUE(TEXT_TO_CONVERT, CURRENCY_CODE)
                If X >= CLng(255) Then
                    Return 255
                ElseIf X <= CLng(0) Then
                    Return 0
                Else
                    Return CInt(X)
                End If
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Logger.VAR_COMMENTS("TEXT_TO_CONVERT", CStr(TEXT_TO_CONVERT))
                Logger.VAR_COMMENTS("CURRENCY_CODE", CURRENCY_CODE)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_PERCENT_FORMAT(INPUT_VALUE As Object) As String
            ' The value is not multiplied by 100: 0.5 becomes "0.50%" and 1234.5 becomes
            ' "1,234.50%". There is no Try here, so errors reach the caller without being logged.
            ' Group and decimal symbols follow the current culture.
            Return Format(VAR_NUMBER_VALUE(INPUT_VALUE), "#,##0.00") & "%"
        End Function
        Public Shared Function VAR_DOUBLE_FORMAT(INPUT_VALUE As Object) As String
            Try
                ' Always two decimal places with grouping, so "2K" becomes "2,048.00".
                Return Format(VAR_NUMBER_VALUE(INPUT_VALUE), "#,##0.00")
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_LONG_FORMAT(INPUT_VALUE As Object) As String
            Try
                ' No decimal places are shown, so 1234.4 becomes "1,234".
                Return Format(VAR_NUMBER_VALUE(INPUT_VALUE), "#,##0")
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_TO_ALPHA32(NUMERIC_ID As Object, Optional FILL_CHARACTER As Char = CChar("0"), Optional MIN_SIZE As Integer = 0) As String
            ' This check sits outside the Try, so a blank fill character throws without being
            ' logged.
            If StringHelper.VAR_IS_BLANK(CStr(FILL_CHARACTER), False) Then Throw _ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_NULL("FILL_CHARACTER", False)))
            Try

                'CHECK FILL CHARACTER RESERVED KEYWORD'
                If ALPHA32_REPRESENTATION.Contains(CStr(FILL_CHARACTER)) Then
                    Throw New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_RESERVED_KEYWORD("FILL_CHARACTER", NameOf(FILL_CHARACTER), False))
                End If

                Dim ALPHA32_RESULT As String = ""
                Dim CONVERT_NUM As Long = CLng(VbConversions.NVAL(NUMERIC_ID, ""))
                Dim LOOP_MOD_VAR As Long = 0
                ' Each pass appends the digit for the remainder, so the least significant digit
                ' ends up leftmost. With a table of 32 entries, 70 gives remainder 6 and then 2,
                ' producing table(6) followed by table(2). Zero and negative values skip the loop
                ' and give an empty string.
                Do While CONVERT_NUM > 0
                    LOOP_MOD_VAR = CONVERT_NUM Mod ALPHA32_REPRESENTATION.Count
                    ALPHA32_RESULT &= ALPHA32_REPRESENTATION(LOOP_MOD_VAR)
                    ' Taking the remainder off first leaves an exact multiple, so the division
                    ' yields a whole quotient for CLng.
                    CONVERT_NUM = CLng((CONVERT_NUM - LOOP_MOD_VAR) / ALPHA32_REPRESENTATION.Count)
                Loop

                ' Padding goes on the left up to MIN_SIZE and never truncates longer results; a
                ' MIN_SIZE of 0 or less adds nothing.
                Do While Len(ALPHA32_RESULT) < MIN_SIZE
                    ALPHA32_RESULT = FILL_CHARACTER & ALPHA32_RESULT
                Loop

                Return ALPHA32_RESULT

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_FROM_ALPHA32(ALPHA32_STRING As String, Optional FILL_CHARACTER As Char = CChar("0")) As Long
            Try

                ' Fill characters are removed wherever they appear. The encoder forbids them as
                ' digits, so this drops only padding.
                ALPHA32_STRING = Replace(ALPHA32_STRING, CStr(FILL_CHARACTER), "")

                Dim ALPHA32_WORKING_STRING As String = ""
                Dim ALPHA32_RESULT As Long = 0

                ALPHA32_WORKING_STRING = ALPHA32_STRING
                ' The string is read from its last character inward while the running total is
                ' multiplied by the table size, so the rightmost character becomes most
                ' significant. This reverses the encoder's order: table(6) followed by table(2)
                ' gives 2 × 32 + 6 = 70. An empty string returns 0, and a result past Long range
                ' raises an overflow, which is logged and rethrown.
                Do While Len(ALPHA32_WORKING_STRING) >= 1
                    ALPHA32_RESULT = ALPHA32_RESULT * ALPHA32_REPRESENTATION.Count() + _ARRAY.VAR_INDEX_OF(ALPHA32_REPRESENTATION, Right(ALPHA32_WORKING_STRING, 1), False)
                    ALPHA32_WORKING_STRING = StringHelper.VAR_DRIGHT(ALPHA32_WORKING_STRING, 1)
                Loop

                Return ALPHA32_RESULT

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function
        ''' <summary>
        ''' Works the same way as VAR_TO_ALPHA32 but uses ALPHA64_REPRESENTATION, with "=" as the
        ''' default fill.
        ''' </summary>
        Public Shared Function VAR_TO_ALPHA64(NUMERIC_ID As Object, Optional FILL_CHARACTER As Char = CChar("="), Optional MIN_SIZE As Integer = 0) As String
            If StringHelper.VAR_IS_BLANK(CStr(FILL_CHARACTER), False) Then Throw _ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_NULL("FILL_CHARACTER", False)))
            Try

                'CHECK FILL CHARACTER RESERVED KEYWORD'
                If ALPHA64_REPRESENTATION.Contains(CStr(FILL_CHARACTER)) Then
                    Throw New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_RESERVED_KEYWORD("FILL_CHARACTER", CStr(FILL_CHARACTER), False))
                End If

                Dim ALPHA64_RESULT As String = ""
                Dim CONVERT_NUM As Long = CLng(VbConversions.NVAL(NUMERIC_ID, ""))
                Dim LOOP_MOD_VAR As Long = 0
                Do While CONVERT_NUM > 0
                    LOOP_MOD_VAR = CONVERT_NUM Mod ALPHA64_REPRESENTATION.Count
                    ALPHA64_RESULT &= ALPHA64_REPRESENTATION(LOOP_MOD_VAR)
                    CONVERT_NUM = CLng((CONVERT_NUM - LOOP_MOD_VAR) / ALPHA64_REPRESENTATION.Count)
                Loop

                Do While Len(ALPHA64_RESULT) < MIN_SIZE
                    ALPHA64_RESULT = FILL_CHARACTER & ALPHA64_RESULT
                Loop

                Return ALPHA64_RESULT

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Mirrors VAR_FROM_ALPHA32 over ALPHA64_REPRESENTATION, except that True is passed to
        ''' VAR_INDEX_OF.
        ''' </summary>
        Public Shared Function VAR_FROM_ALPHA64(ALPHA64_STRING As String, Optional FILL_CHARACTER As Char = CChar("=")) As Long
            Try

                ALPHA64_STRING = Replace(ALPHA64_STRING, CStr(FILL_CHARACTER), "")

                Dim ALPHA64_WORKING_STRING As String = ""
                Dim ALPHA64_RESULT As Long = 0

                ALPHA64_WORKING_STRING = ALPHA64_STRING
                Do While Len(ALPHA64_WORKING_STRING) >= 1
                    ALPHA64_RESULT = ALPHA64_RESULT * ALPHA64_REPRESENTATION.Count() + _ARRAY.VAR_INDEX_OF(ALPHA64_REPRESENTATION, Right(ALPHA64_WORKING_STRING, 1), True)
                    ALPHA64_WORKING_STRING = StringHelper.VAR_DRIGHT(ALPHA64_WORKING_STRING, 1)
                Loop

                Return ALPHA64_RESULT

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Function
        Public Shared Function VAR_CURRENCY_TO_WORDS(INPUT_VALUE As Object,
                                                     Optional NEGATIVE_REP As String = "Minus",
                                                     Optional DECIMAL_REP As String = "",
                                                     Optional CURRENCY_NAME As String = "",
                                                     Optional UCASE_RESULT As Boolean = False,
                                                     Optional USE_FRACTION_FOR_DECIMAL As Boolean = False) As String
            Try

                Dim result As String = ""
                Dim RDEC As Decimal = 0
                ' The input is parsed with no currency code, so text still carrying a currency
                ' symbol is read only as far as Val allows.
                Dim RWHOLE As Decimal = CDec(VAR_NUMBER_VALUE(INPUT_VALUE, ""))

                ' The sign is turned into NEGATIVE_REP and the rest of the method works on the
                ' absolute value.
                If RWHOLE < 0 Then
                    result = NEGATIVE_REP & " "
                    RWHOLE = RWHOLE * -1
                End If


                Dim RWHOLE_PART As Decimal = VAR_STRIP_DECIMAL(RWHOLE)

                result &= VAR_CURRENCY_TO_WORDS_WHOLE(RWHOLE_PART)
                ' (RWHOLE Mod 1) * 100 expresses the fraction in hundredths, so 12.34 gives 34
                ' before VAR_STRIP_DECIMAL.
                RDEC = VAR_STRIP_DECIMAL((RWHOLE Mod 1) * 100)

                'DECIDE HOW TO HANDLE REMAINDER'
                If Not StringHelper.VAR_IS_BLANK(CURRENCY_NAME, False) AndAlso (RDEC = 0 Or Not USE_FRACTION_FOR_DECIMAL) Then
                    result &= " " & CURRENCY_NAME
                End If

                ' In word mode, 12.34 with CURRENCY_NAME "Dollars" and DECIMAL_REP "Cents" reads
                ' "Twelve Dollars And Thirty Four Cents".
                If RDEC <> 0 AndAlso Not (USE_FRACTION_FOR_DECIMAL) Then
                    result &= " And " & VAR_CURRENCY_TO_WORDS_DECIMAL(RDEC, USE_FRACTION_FOR_DECIMAL)
                    If Not StringHelper.VAR_IS_BLANK(DECIMAL_REP, False) Then result &= " " & DECIMAL_REP
                End If

                ' In fraction mode the same input reads "Twelve And 34/100 Dollars".
                If RDEC <> 0 AndAlso USE_FRACTION_FOR_DECIMAL Then
                    result &= " And " & VAR_CURRENCY_TO_WORDS_DECIMAL(RDEC, USE_FRACTION_FOR_DECIMAL) & " " & CURRENCY_NAME
                End If

                ' Upper-casing covers the whole result, including NEGATIVE_REP, the currency name
                ' and DECIMAL_REP.
                If UCASE_RESULT Then Return UCase(result)
                Return result

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Private Shared Function VAR_CURRENCY_TO_WORDS_DECIMAL(INPUT_VALUE As Object, USE_FRACTION As Boolean) As String
            Try

                Dim rdec As Decimal = CDec(VAR_NUMBER_VALUE(INPUT_VALUE, ""))
                ' Fraction mode returns immediately with the raw hundredths over 100, without
                ' turning them into words.
                If USE_FRACTION Then Return CStr(INPUT_VALUE & "/100")
                ' Indexing with rdec - 1 assumes rdec is at least 1; the caller only reaches here
                ' when the hundredths are nonzero.
                If rdec < 20 Then
                    Dim uDecPlace() As String = New String() {"One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten", "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
                    Return uDecPlace(CInt(rdec - 1))
                ElseIf rdec < 100 Then
                    Dim uDecPlace() As String = New String() {"Ten", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
                    If (rdec Mod 10) > 0 Then
                        Return uDecPlace(VAR_STRIP_DECIMAL(rdec / 10) - 1) & " " & VAR_CURRENCY_TO_WORDS_WHOLE(rdec Mod 10)
                    Else
                        Return uDecPlace(VAR_STRIP_DECIMAL(rdec / 10) - 1)
                    End If
                Else
                    ' Hundredths never reach 100 from VAR_CURRENCY_TO_WORDS, so a value of 100 or
                    ' more is treated as an error.
                    Throw New Exception("Unexpected Range: " & rdec)
                End If

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Private Shared Function VAR_CURRENCY_TO_WORDS_WHOLE(INPUT_VALUE As Object) As String
            Try

                Dim rdec As Decimal = CDec(VAR_NUMBER_VALUE(INPUT_VALUE, ""))
                ' "Zero" can only come from the top-level call. Each branch below recurses on a
                ' remainder only when that remainder is above 0.
                If rdec = 0 Then Return "Zero"
                If rdec < 20 Then
                    Dim uDecPlace() As String = New String() {"One", "Two", "Three", "Four", "Five", "Six", "Seven", "Eight", "Nine", "Ten", "Eleven", "Twelve", "Thirteen", "Fourteen", "Fifteen", "Sixteen", "Seventeen", "Eighteen", "Nineteen"}
                    Return uDecPlace(CInt(rdec - 1))
                ElseIf rdec < 100 Then
                    Dim uDecPlace() As String = New String() {"Ten", "Twenty", "Thirty", "Forty", "Fifty", "Sixty", "Seventy", "Eighty", "Ninety"}
                    If (rdec Mod 10) > 0 Then
                        Return uDecPlace(VAR_STRIP_DECIMAL(rdec / 10) - 1) & " " & VAR_CURRENCY_TO_WORDS_WHOLE(rdec Mod 10)
                    Else
                        Return uDecPlace(VAR_STRIP_DECIMAL(rdec / 10) - 1)
                    End If
                ElseIf rdec < 1000 Then
                    If (rdec Mod 100) > 0 Then
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 100)) & " Hundred " & VAR_CURRENCY_TO_WORDS_WHOLE(rdec Mod 100)
                    Else
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 100)) & " Hundred"
                    End If
                ElseIf rdec < 1000000 Then
                    If (rdec Mod 1000) > 0 Then
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000)) & " Thousand " & VAR_CURRENCY_TO_WORDS_WHOLE(rdec Mod 1000)
                    Else
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000)) & " Thousand"
                    End If
                ElseIf rdec < 1000000000 Then
                    If (rdec Mod 1000000) > 0 Then
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000000)) & " Million " & VAR_CURRENCY_TO_WORDS_WHOLE(rdec Mod 1000000)
                    Else
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000000)) & " Million"
                    End If
                ElseIf rdec < 1000000000000D Then ' 1e12
                    If (rdec Mod 1000000000) > 0 Then
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000000000)) & " Billion " & VAR_CURRENCY_TO_WORDS_WHOLE(rdec Mod 1000000000)
                    Else
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000000000)) & " Billion"
                    End If
                Else
                    If (rdec Mod 1000000000000D) > 0 Then
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000000000000D)) & " Trillion " & VAR_CURRENCY_TO_WORDS_WHOLE(rdec Mod 1000000000000D)
                    Else
                        Return VAR_CURRENCY_TO_WORDS_WHOLE(VAR_STRIP_DECIMAL(rdec / 1000000000000D)) & " Trillion"
                    End If
                End If

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_CURRENCY_FORMAT(INPUT_VALUE As Object, Optional DECIMAL_SIZE As Byte = 2, Optional CURRENCY_CODE As String = "") As String
            Try

                ' The decimal part of the pattern is built by VAR_FIX from DECIMAL_SIZE and the
                ' fill "0", and the number is parsed without a currency code.
                Dim result As String = Format(VAR_NUMBER_VALUE(INPUT_VALUE), "#,##0." & StringHelper.VAR_FIX("", Nothing, DECIMAL_SIZE, -1, "0", False))

                ' Negatives are shown in accounting brackets with the code outside them: -1234.5
                ' with code "$" gives "$(1,234.50)" at two places.
                If VAR_NUMBER_VALUE(INPUT_VALUE) < 0 Then
                    ' A negative that NVAL reads as zero once formatted, such as -0.001 at two
                    ' places, is returned without brackets.
                    If VbConversions.NVAL(result, "") = 0 Then
                        Return CURRENCY_CODE & result
                    End If
                    ' The minus sign is dropped because the brackets now carry the sign.
                    result = Replace(result, "-", "")
                    Return CURRENCY_CODE & "(" & result & ")"
                End If

                Return CURRENCY_CODE & result

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Logger.VAR_COMMENTS("INPUT_VALUE", INPUT_VALUE.ToString)
                Logger.VAR_COMMENTS("DECIMAL_SIZE", CStr(DECIMAL_SIZE))
                Logger.VAR_COMMENTS("CURRENCY_CODE", CURRENCY_CODE)
                Throw ex
            End Try
        End Function
    End Class
End Class
