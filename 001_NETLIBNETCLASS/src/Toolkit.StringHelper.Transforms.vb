' Pads, trims, counts, blank-checks, chops into fixed pieces or word-bounded lines, decodes Base64
' and hex, strips punctuation, shuffles and converts between strings and arrays. Most methods wrap
' their work in Try; failures are reported through Logger.VAR_REPORT_ERROR and then either
' rethrown or turned into a fallback such as "", 0, False or the input. The methods build on each
' other: VAR_FIX pads through VAR_FILL, VAR_CHOP_WITH and VAR_HEX_DECODE split with VAR_CHOP,
' VAR_CHOP_WITH filters with VAR_IS_BLANK, and VAR_SHUFFLE round-trips through VAR_STR_TO_ARRAY
' and VAR_ARRAY_TO_STR. Array growth and shrinking go through _ARRAY helpers whose results are
' assigned back each time.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Toolkit
    Partial Public Class StringHelper

        ''' <summary>
        ''' Pads STRING_VAR by repeatedly adding the whole FILL_VALUE on the left, or on the right
        ''' when FILL_RIGHT is set, until its length reaches MIN_SIZE; an unset input is treated as
        ''' "". Nothing is cut, so a multi-character fill can overshoot: "7" with MIN_SIZE 4 and
        ''' FILL_VALUE "00" goes to "007" and then to "00007", which is five characters. Input
        ''' already at or past MIN_SIZE comes back unchanged.
        ''' </summary>
        Public Shared Function VAR_FILL(STRING_VAR As String, MIN_SIZE As Integer, FILL_VALUE As String, Optional FILL_RIGHT As Boolean = False) As String
            Call ArgumentValidator.VAR_VALIDATE_RANGE(MIN_SIZE, "MIN_SIZE", 1, Integer.MaxValue)
            Call ArgumentValidator.VAR_VALIDATE_NULL(FILL_VALUE, "FILL_VALUE")
            Try
                If (Not VariableChecks.VAR_ISSET(STRING_VAR)) Then
                    STRING_VAR = ""
                End If
                Do While (MIN_SIZE > Len(STRING_VAR))
                    If (Not FILL_RIGHT) Then
                        STRING_VAR = (FILL_VALUE & STRING_VAR)
                    Else
                        STRING_VAR = (STRING_VAR & FILL_VALUE)
                    End If
                Loop
                Return (STRING_VAR)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw (ex)
            End Try
        End Function

        '''<summary>
        ''' Validates a string with a set of given rules. 
        '''</summary>
        Public Shared Function VAR_FIX(SET_TEXT As String, Optional TRIM_CHARACTERS As String() = Nothing, Optional MIN_SIZE As Long = (-1), Optional MAX_SIZE As Long = (-1), Optional FILL_VALUE As String = "0", Optional FILL_RIGHT As Boolean = False) As String
            ' Only a null or whitespace input with no positive MIN_SIZE short-circuits to "";
            ' blank input with MIN_SIZE 3 continues and comes back as "000" with the default fill.
            If (Not (Not String.IsNullOrWhiteSpace(SET_TEXT) OrElse (MIN_SIZE > 0))) Then
                Return ("") 'Just return empty as null version.
            End If
            ' The size pair is rejected only when MIN_SIZE is in use and MAX_SIZE is at least 1;
            ' MIN_SIZE 5 with MAX_SIZE 0 passes, and the truncation below then cuts the padded
            ' text down to "".
            If ((MIN_SIZE >= 0) AndAlso (MIN_SIZE > MAX_SIZE) AndAlso (MAX_SIZE >= 1)) Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_VALUE("MIN_SIZE : " & MIN_SIZE & " / MAX_SIZE : " & MAX_SIZE, Nothing, False)))
            End If
            ' FILL_VALUE is checked even when no padding will be needed; Len of Nothing is 0, so
            ' Nothing is rejected along with "".
            If (Len(FILL_VALUE) <= 0) Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("FILL_VALUE", False)))
            End If
            Try
                Dim STRING_VAR As String = If(SET_TEXT, "").Trim()
                STRING_VAR = VAR_LTRIM(STRING_VAR)
                STRING_VAR = VAR_RTRIM(STRING_VAR)
                Dim INDEX As Integer = 0
                ' Each TRIM_CHARACTERS entry is trimmed from both ends in array order, using only
                ' its first character, and earlier characters are not revisited, so order matters:
                ' {"-","0"} turns "-007-" into "7", while {"0","-"} only reaches "007".
                Do While ((Not (TRIM_CHARACTERS Is Nothing)) AndAlso (TRIM_CHARACTERS.Count > INDEX))
                    If (Len(STRING_VAR) <= 0) Then   'Just to speed it up. Do not trim extra if this is already 0.
                        Exit Do
                    End If
                    STRING_VAR = STRING_VAR.Trim(CType(TRIM_CHARACTERS(INDEX), Char))
                    INDEX += 1
                Loop
                ' Padding runs before truncation, so MAX_SIZE cuts an overshooting fill from the
                ' right end: "7" with MIN_SIZE 4, MAX_SIZE 4, FILL_VALUE "00" and FILL_RIGHT gives
                ' "70000" and then "7000".
                If (MIN_SIZE > Len(STRING_VAR)) Then
                    STRING_VAR = VAR_FILL(STRING_VAR, MIN_SIZE, FILL_VALUE, FILL_RIGHT)
                End If
                ' Left keeps the start of the text, so "12345" with MAX_SIZE 3 becomes "123". A
                ' negative MAX_SIZE, which is the default, turns the cap off.
                If ((MAX_SIZE >= 0) AndAlso (Len(STRING_VAR) > MAX_SIZE)) Then
                    STRING_VAR = Left(STRING_VAR, MAX_SIZE)
                End If
                Return (STRING_VAR)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Counts non-overlapping occurrences by deleting them all and dividing the lost length by
        ''' the length of FIND_STRING. For example, "banana" with "an" shrinks from 6 to 2
        ''' characters, so the result is 4 / 2 = 2. Errors are logged and give 0.
        ''' </summary>
        Public Shared Function VAR_COUNT(SOURCE_STRING As String, FIND_STRING As String) As Long
            Try
                Dim FIXED_STRING As String = Replace(SOURCE_STRING, FIND_STRING, "")
                ' An empty FIND_STRING leaves the text unchanged, so this early return also keeps
                ' the division below from using a zero divisor; a null SOURCE_STRING likewise
                ' yields 0.
                If (Len(SOURCE_STRING) = Len(FIXED_STRING)) Then   'if nothing changed, then its zero
                    Return (0)
                End If
                Return (((Len(SOURCE_STRING) - Len(FIXED_STRING)) / Len(FIND_STRING)))
            Catch ex As System.Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
            End Try
            Return (0)
        End Function

        ''' <summary>
        ''' Text counts as blank when it is unset or, by default, when nothing is left after
        ''' removing spaces, the full-width space, tabs, line breaks and the marks . , ` ~ " and ';
        ''' so "., ~" is blank. With ALLOW_SPECIAL_CHARACTERS set, those marks count as content and
        ''' only null or whitespace text is blank.
        ''' </summary>
        Public Shared Function VAR_IS_BLANK(SET_TEXT As String, Optional ALLOW_SPECIAL_CHARACTERS As Boolean = False) As Boolean
            If (Not VariableChecks.VAR_ISSET(SET_TEXT)) Then
                Return (True)
            End If
            Dim SET_DATA As String = SET_TEXT
            If (Not ALLOW_SPECIAL_CHARACTERS) Then
                SET_DATA = Replace(SET_DATA, " ", "")
                SET_DATA = Replace(SET_DATA, "　", "")   'Very special character allowed for IME
                SET_DATA = Replace(SET_DATA, vbTab, "")
                SET_DATA = Replace(SET_DATA, vbLf, "")
                SET_DATA = Replace(SET_DATA, vbCr, "")
                SET_DATA = Replace(SET_DATA, ".", "")
                SET_DATA = Replace(SET_DATA, ",", "")
                SET_DATA = Replace(SET_DATA, "`", "")
                SET_DATA = Replace(SET_DATA, "~", "")
                SET_DATA = Replace(SET_DATA, """", "")
                SET_DATA = Replace(SET_DATA, "'", "")
            End If
            If (String.IsNullOrWhiteSpace(SET_DATA)) Then
                Return (True)
            End If
            Return (False)
        End Function

        ''' <summary>
        ''' Splits the text into pieces of CHOP_SIZE characters, where the last piece may be
        ''' shorter; empty or null text gives an empty array.
        ''' </summary>
        Public Shared Function VAR_CHOP(STRING_VAR As String, CHOP_SIZE As Integer) As String()
            Try
                If (Len(STRING_VAR) <= 0) Then
                    Return (New String() {})
                End If
                ' The array gets one slot more than VAR_STRIP_DECIMAL returns for length /
                ' CHOP_SIZE, leaving room for a trailing partial piece; slots that end up unused
                ' are removed below.
                Dim CHARACTER_COUNT As Integer = (NumberHelper.VAR_STRIP_DECIMAL(Len(STRING_VAR) / CHOP_SIZE) + 1)
                Dim SET_WORDS As String() = New String(CHARACTER_COUNT - 1) {}
                Dim INDEX As Integer = 0
                Do While (SET_WORDS.Count > INDEX)
                    SET_WORDS(INDEX) = Left(STRING_VAR, CHOP_SIZE)
                    If (Len(STRING_VAR) > CHOP_SIZE) Then
                        STRING_VAR = VAR_DLEFT(STRING_VAR, CHOP_SIZE)
                    Else
                        ' Once the remainder fits in one piece it is stored, and ReDim Preserve
                        ' shrinks the array to INDEX + 1 entries, so no Nothing slot is returned.
                        ' VAR_HEX_DECODE relies on this, since an empty slot there would fail its
                        ' length check.
                        SET_WORDS(INDEX) = STRING_VAR
                        ReDim Preserve SET_WORDS(INDEX)
                        Exit Do
                    End If
                    INDEX += 1
                Loop
                Return (SET_WORDS)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Rejoins the VAR_CHOP pieces with DIVIDER_CHAR, so "abcdef" with 2 and "-" gives
        ''' "ab-cd-ef". Pieces that VAR_IS_BLANK judges blank are dropped altogether, including ones
        ''' made only of spaces or marks such as ".,", so their characters vanish from the output.
        ''' </summary>
        Public Shared Function VAR_CHOP_WITH(STRING_VAR As String, CHOP_SIZE As Integer, DIVIDER_CHAR As String) As String
            Call ArgumentValidator.VAR_VALIDATE_NULL(DIVIDER_CHAR, "DIVIDER_CHAR")
            Try
                Dim SET_STRING As String = ""
                Dim SET_WORD As String() = VAR_CHOP(STRING_VAR, CHOP_SIZE)
                Dim INDEX As Integer = 0
                Do While (SET_WORD.Count > INDEX)
                    If (Not VAR_IS_BLANK(SET_WORD(INDEX))) Then
                        ' The divider goes only between kept pieces, never before the first; a
                        ' kept piece is never blank, so SET_STRING stays non-blank once set.
                        If (VAR_IS_BLANK(SET_STRING)) Then
                            SET_STRING = SET_WORD(INDEX)
                        Else
                            SET_STRING = (SET_STRING & DIVIDER_CHAR & SET_WORD(INDEX))
                        End If
                    End If
                    INDEX += 1
                Loop
                Return (SET_STRING)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Wraps text into lines of at most CHOP_SIZE characters. It breaks after punctuation or
        ''' whitespace where it can and hard-cuts pieces that are too long for a line of their own.
        ''' </summary>
        Public Shared Function VAR_CHOP_BY_WORDS(STRING_VAR As String, CHOP_SIZE As Integer) As String()
            Call ArgumentValidator.VAR_VALIDATE_NULL(STRING_VAR, "STRING_VAR")
            Try
                If (Len(STRING_VAR) <= CHOP_SIZE) Then
                    Return (New String() {STRING_VAR})
                End If
                ' The lookbehind splits just after each period, comma, semicolon or whitespace
                ' character, so separators stay at the end of the preceding piece and joining all
                ' pieces gives back the original text.
                Dim SET_WORDS As String() = Regex.Split(STRING_VAR, "(?<=[.,;\s])")
                Dim SET_LINES As String() = New String() {}
                Dim SET_LINE As String = ""
                Do While (SET_WORDS.Length > 0)
                    ' A piece longer than CHOP_SIZE that starts a line is cut: its first CHOP_SIZE
                    ' characters become a line by themselves, and VAR_DLEFT leaves the rest in
                    ' place for the next pass.
                    If ((Len(SET_LINE) <= 0) AndAlso (Len(SET_WORDS(0)) > CHOP_SIZE)) Then
                        SET_LINE = Left(SET_WORDS(0), CHOP_SIZE)
                        SET_WORDS(0) = VAR_DLEFT(SET_WORDS(0), CHOP_SIZE)
                        SET_LINES = _ARRAY.VAR_PUSH(SET_LINES, SET_LINE)
                        SET_LINE = ""
                    ElseIf ((Len(SET_LINE) + Len(SET_WORDS(0))) > CHOP_SIZE) Then
                        SET_LINES = _ARRAY.VAR_PUSH(SET_LINES, SET_LINE)
                        SET_LINE = ""
                    Else
                        SET_LINE = (SET_LINE & SET_WORDS(0))
                        SET_WORDS = _ARRAY.VAR_SHIFT(SET_WORDS, 1)
                    End If
                Loop
                ' Pushes whatever remains after the last piece so the tail is not lost.
                If (Len(SET_LINE) > 0) Then
                    SET_LINES = _ARRAY.VAR_PUSH(SET_LINES, SET_LINE)
                    SET_LINE = ""
                End If
                Return (SET_LINES)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw (ex)
            End Try
        End Function

#Region "Encoding / Decoding"

        ''' <summary>
        ''' Decodes the input and returns False if decoding throws, which covers null and malformed
        ''' input. Empty input decodes to nothing and counts as encoded, while non-empty input that
        ''' decodes to zero bytes, such as text made only of whitespace, counts as not encoded.
        ''' </summary>
        Public Shared Function VAR_BASE64_IS_ENCODED(BASE64_ENCODED_STRING As String) As Boolean
            Try
                Dim SET_TEMP As String = Encoding.ASCII.GetString(Convert.FromBase64String(BASE64_ENCODED_STRING))
                If ((Len(BASE64_ENCODED_STRING) > 0) And (Len(SET_TEMP) <= 0)) Then
                    Return (False)
                End If
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function

        'Don't use this for binary
        Public Shared Function VAR_BASE64_ENCODE(SOURCE_STRING As Object) As String
            Try
                ' Text is turned into bytes with ASCII, so characters outside 7-bit ASCII become
                ' "?" before encoding and do not come back on decoding. On failure the error is
                ' logged and "" is returned.
                Return (Convert.ToBase64String(Encoding.ASCII.GetBytes(SOURCE_STRING)))
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
            End Try
            Return ("")
        End Function

        Public Shared Function VAR_HEX_DECODE(HEX_VALUE As String) As String
            Call ArgumentValidator.VAR_VALIDATE_NULL(HEX_VALUE, "HEX_VALUE")
            Try
                Dim SET_STRING As String = ""
                ' VAR_CHOP splits the hex text into two-character pairs; an odd length leaves a
                ' one-character final pair, which raises the format error. Each pair is parsed in
                ' base 16 into a byte and turned into a character with Chr, so "414243" decodes to
                ' "ABC". Empty input yields "".
                Dim SET_CHARACTER As String() = VAR_CHOP(HEX_VALUE, 2)
                Do While (SET_CHARACTER.Count > 0)
                    If (Len(SET_CHARACTER(0)) <> 2) Then
                        Throw New Exception("HEX is in invalid format. [" & SET_CHARACTER(0) & "]")
                    End If
                    SET_STRING = (SET_STRING & Chr(Convert.ToByte(SET_CHARACTER(0), 16)))
                    SET_CHARACTER = _ARRAY.VAR_SHIFT(SET_CHARACTER, 1)
                Loop
                Return (SET_STRING)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Convert from a base64 encoded string.
        ''' </summary>
        Public Shared Function VAR_BASE64_DECODE(BASE64_ENCODED_STRING As String) As String
            Try
                ' Bytes are read back as ASCII, so any byte above 127 decodes as "?". On bad input
                ' the error, the method name and the input are logged and "" is returned, the same
                ' as for empty input, so callers cannot tell the two apart from the result.
                Return (Encoding.ASCII.GetString(Convert.FromBase64String(BASE64_ENCODED_STRING)))
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, True)
                Call Logger.VAR_COMMENTS(System.Reflection.MethodBase.GetCurrentMethod().Name, BASE64_ENCODED_STRING)
                Call Logger.VAR_BR()
            End Try
            Return ("")
        End Function

#End Region
        'Check if variable string is a valid path.
        Public Shared Function VAR_IS_PATH(STRING_PATH As String) As Boolean
            Try
                ' The check only tests whether Path.GetFullPath accepts the text, not whether the
                ' path exists. Null, empty or otherwise rejected input comes back False.
                Dim SET_STRING As String = Path.GetFullPath(STRING_PATH)   'You can do this by checking the Path.GetFullPath returning an exception.
                Return (True)
            Catch ex As Exception
            End Try
            Return (False)
        End Function

        'Special characters are basically not alphanumeric.
        Public Shared Function VAR_STRIP_SPECIAL_CHARS(STRING_VAR As String) As String
            Try
                ' With special characters allowed, VAR_IS_BLANK only catches null or whitespace
                ' text, which is returned untouched rather than stripped, so "  " stays "  ".
                If (VAR_IS_BLANK(STRING_VAR, True)) Then
                    Return (STRING_VAR)   'Actually already clean
                End If
                ' Only the characters listed here are removed, with CR LF pairs first; other
                ' non-alphanumeric characters, such as the full-width space or non-ASCII symbols,
                ' pass through.
                STRING_VAR = Replace(STRING_VAR, vbCrLf, "")
                STRING_VAR = Replace(STRING_VAR, " ", "") 'blank
                STRING_VAR = Replace(STRING_VAR, vbTab, "") 'tab
                STRING_VAR = Replace(STRING_VAR, vbLf, "") 'line feed
                STRING_VAR = Replace(STRING_VAR, vbCr, "") 'carriage return
                STRING_VAR = Replace(STRING_VAR, "`", "")
                STRING_VAR = Replace(STRING_VAR, "~", "")
                STRING_VAR = Replace(STRING_VAR, "!", "")
                STRING_VAR = Replace(STRING_VAR, "@", "")
                STRING_VAR = Replace(STRING_VAR, "#", "")
                STRING_VAR = Replace(STRING_VAR, "$", "")
                STRING_VAR = Replace(STRING_VAR, "%", "")
                STRING_VAR = Replace(STRING_VAR, "^", "")
                STRING_VAR = Replace(STRING_VAR, "&", "")
                STRING_VAR = Replace(STRING_VAR, "*", "")
                STRING_VAR = Replace(STRING_VAR, "(", "")
                STRING_VAR = Replace(STRING_VAR, ")", "")
                STRING_VAR = Replace(STRING_VAR, "-", "")
                STRING_VAR = Replace(STRING_VAR, "_", "")
                STRING_VAR = Replace(STRING_VAR, "=", "")
                STRING_VAR = Replace(STRING_VAR, "+", "")
                STRING_VAR = Replace(STRING_VAR, "[", "")
                STRING_VAR = Replace(STRING_VAR, "{", "")
                STRING_VAR = Replace(STRING_VAR, "]", "")
                STRING_VAR = Replace(STRING_VAR, "}", "")
                STRING_VAR = Replace(STRING_VAR, ";", "")
                STRING_VAR = Replace(STRING_VAR, ":", "")
                STRING_VAR = Replace(STRING_VAR, "'", "")
                STRING_VAR = Replace(STRING_VAR, """", "")
                STRING_VAR = Replace(STRING_VAR, "\", "")
                STRING_VAR = Replace(STRING_VAR, "|", "")
                STRING_VAR = Replace(STRING_VAR, ",", "")
                STRING_VAR = Replace(STRING_VAR, "<", "")
                STRING_VAR = Replace(STRING_VAR, ".", "")
                STRING_VAR = Replace(STRING_VAR, ">", "")
                STRING_VAR = Replace(STRING_VAR, "/", "")
                STRING_VAR = Replace(STRING_VAR, "?", "")
                Return (STRING_VAR)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw (ex)
            End Try
        End Function

        Public Shared Function VAR_SHUFFLE(SOURCE_STRING As String) As String
            Try
                ' The text is split into one-character pieces, shuffled by _ARRAY.VAR_SHUFFLE and
                ' joined with no separator. If anything throws, the error is logged and the
                ' original text is returned unshuffled.
                Dim SET_STRING As String() = VAR_STR_TO_ARRAY(SOURCE_STRING, 1)
                SET_STRING = _ARRAY.VAR_SHUFFLE(SET_STRING)
                Return (VAR_ARRAY_TO_STR(SET_STRING, "", False))
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
            End Try
            Return (SOURCE_STRING)
        End Function

#Region "To Types"

        Public Shared Function VAR_TO_STRING(SOURCE_DATA As Object) As String
            Try
                ' A null SOURCE_DATA throws here; the error is logged and rethrown rather than
                ' turned into "".
                Return (SOURCE_DATA.ToString())
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Throw (ex)
            End Try
        End Function

        ''' <summary>
        ''' Cuts the text into SPLIT_LENGTH-character pieces from the left, growing the array one
        ''' push at a time, so "abcde" with 2 gives "ab", "cd" and "e". Failures are logged and
        ''' return an empty array.
        ''' </summary>
        Public Shared Function VAR_STR_TO_ARRAY(SOURCE_STRING As String, SPLIT_LENGTH As Long) As String()
            Try
                Dim SET_ARRAY As String() = New String() {}
                Do While (Len(SOURCE_STRING) > 0)
                    If (Len(SOURCE_STRING) >= SPLIT_LENGTH) Then
                        SET_ARRAY = _ARRAY.VAR_PUSH(SET_ARRAY, Left(SOURCE_STRING, SPLIT_LENGTH))
                    Else
                        SET_ARRAY = _ARRAY.VAR_PUSH(SET_ARRAY, SOURCE_STRING)
                    End If
                    ' Right keeps the unprocessed tail; Math.Max clamps its length at 0, so a
                    ' short last piece empties the text and ends the loop.
                    SOURCE_STRING = Right(SOURCE_STRING, Math.Max(0, Len(SOURCE_STRING) - SPLIT_LENGTH))
                Loop
                Return (SET_ARRAY)
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
            End Try
            Return (New String() {})
        End Function

        ''' <summary>
        ''' Joins the elements in their original order with SEPARATOR_STRING by taking the last
        ''' element, prepending it and popping it until the array is empty. {"a", "", "c"} gives
        ''' "a,,c", or "a,c" when IGNORE_NULLS drops elements of zero length, Nothing included. A
        ''' null array throws on Length and, like an empty one, yields "".
        ''' </summary>
        Public Shared Function VAR_ARRAY_TO_STR(Of T)(STRING_ARRAY As T(), Optional SEPARATOR_STRING As String = ",", Optional IGNORE_NULLS As Boolean = False) As String
            Try
                Dim SET_STRING As String = Nothing
                Do While (STRING_ARRAY.Length > 0)
                    If ((Not IGNORE_NULLS) OrElse (Len(CObj(STRING_ARRAY((STRING_ARRAY.Length - 1)))) > 0)) Then
                        ' SET_STRING stays Nothing until the first kept element, which tells "no
                        ' element yet" apart from a kept element that converts to "", so no
                        ' leading or trailing separator is added.
                        If (SET_STRING Is Nothing) Then
                            SET_STRING = Convert.ToString(STRING_ARRAY((STRING_ARRAY.Length - 1)))
                        Else
                            SET_STRING = (Convert.ToString(STRING_ARRAY((STRING_ARRAY.Length - 1))) & SEPARATOR_STRING & SET_STRING)
                        End If
                    End If
                    STRING_ARRAY = _ARRAY.VAR_POP(STRING_ARRAY, 1)
                Loop
                Return (If(SET_STRING, ""))
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
            End Try
            Return ("")
        End Function

#End Region

        Public Shared Function VAR_STR_TO_CLIPBOARD(STRING_TO_COPY As String) As Boolean
            Try
                ' Any failure, such as a null string or a thread the clipboard cannot be used
                ' from, is swallowed and reported only as False.
                Clipboard.SetText(STRING_TO_COPY)
                Return (True)
            Catch ex As Exception
            End Try
            Return (False)
        End Function

        Public Shared Function VAR_HTML_SAFE(SOURCE_STRING As String) As String
            Try
                'We have to keep our ampersands first, because it is itself.
                Dim SET_STRING As String = SOURCE_STRING
                ' Already escaped input is escaped again: "&lt;" becomes "&amp;lt;".
                SET_STRING = Replace(SET_STRING, "&", "&amp;")
                SET_STRING = Replace(SET_STRING, "<", "&lt;")
                SET_STRING = Replace(SET_STRING, ">", "&gt;")
                ' The <br /> tags are inserted after < and > are escaped so that their own
                ' brackets survive. CR LF pairs are handled before lone CRs so each pair becomes
                ' one tag, and a lone LF is left as it is.
                SET_STRING = Replace(SET_STRING, vbCrLf, "<br />")
                SET_STRING = Replace(SET_STRING, vbCr, "<br />")
                Return (SET_STRING)
            Catch ex As System.Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
            End Try
            Return (SOURCE_STRING)
        End Function

    End Class

End Class
