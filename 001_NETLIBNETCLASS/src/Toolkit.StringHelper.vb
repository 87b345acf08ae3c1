' Shared string helpers for Toolkit.StringHelper: taking text from between markers, replacing text
' everywhere or at the first, last, leading or trailing spot, joining strings onto array elements,
' testing for substrings, and trimming whitespace. VAR_TEXT_BETWEEN (start/end form) and
' VAR_ALL_TEXT_BETWEEN both go through the private VAR_TEXT_BETWEEN_RAW, which returns a match
' together with the index to resume from. Most lookups first screen input with VAR_CONTAINS and
' then locate positions with String.IndexOf. No fields are kept, so calls share no state, and each
' Try block logs any exception at the LOW level and rethrows it.
Imports System.Data.SqlClient
Imports System.Xml.Serialization
Imports MySql.Data
Imports MySql.Data.MySqlClient
Imports System.Security.Permissions
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Partial Public Class Toolkit
    Partial Public Class StringHelper
        ''' <summary>
        ''' Returns the CHAR_LENGTH characters that follow the first START_STRING. For "abc:12345"
        ''' with ":" and 3, IndexOf gives 3 and STRING_END is 3 + 1 + 3 = 7. The length 9 is at
        ''' least 7, so Mid from 1-based position 5 for 3 characters gives "123".
        ''' </summary>
        Public Shared Function VAR_TEXT_BETWEEN(ByVal STRING_SET As String, ByVal START_STRING As String, ByVal CHAR_LENGTH As Integer) As String
            ArgumentValidator.VAR_VALIDATE_NULL(STRING_SET, "STRING_SET")
            ArgumentValidator.VAR_VALIDATE_NULL(CHAR_LENGTH, "CHAR_LENGTH")

            Try
                Dim STRING_START As Integer
                Dim STRING_END As Integer

                ' VAR_CONTAINS ignores case by default but IndexOf does not, so a START_STRING
                ' that matches only in another case passes this guard, gets -1 from IndexOf and
                ' ends at the Nothing return below.
                If VAR_CONTAINS(STRING_SET, START_STRING) = False Then Return Nothing
                If Len(STRING_SET) = 0 Then Return Nothing
                STRING_START = 0
                STRING_END = 0

                STRING_START = STRING_SET.IndexOf(START_STRING)
                STRING_END = STRING_START + Len(START_STRING) + CHAR_LENGTH

                ' The length test rejects a match that leaves fewer than CHAR_LENGTH characters
                ' after START_STRING, returning Nothing rather than a shorter piece.
                If STRING_START > -1 AndAlso STRING_END > -1 AndAlso STRING_START < STRING_END AndAlso Len(STRING_SET) >= STRING_END Then
                    Return Mid(STRING_SET, STRING_START + START_STRING.Length + 1, STRING_END - STRING_START - START_STRING.Length)
                End If

                Return Nothing
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Finds the first START_STRING at or after SKIP_INDEX and the first END_STRING beginning
        ''' after it. Returns a two-element array holding the text between them and the 0-based
        ''' index just past END_STRING, so a caller can resume there. Returns Nothing when either
        ''' marker is missing or they are out of order.
        ''' </summary>
        Private Shared Function VAR_TEXT_BETWEEN_RAW(ByVal STRING_SET As String, ByVal START_STRING As String, ByVal END_STRING As String, ByVal SKIP_INDEX As Integer) As String()
            ArgumentValidator.VAR_VALIDATE_NULL(STRING_SET, "STRING_SET")
            ArgumentValidator.VAR_VALIDATE_NULL(END_STRING, "END_STRING")

            Try
                Dim STRING_START As Integer
                Dim STRING_END As Integer

                If VAR_CONTAINS(STRING_SET, START_STRING) = False Then Return Nothing
                If VAR_CONTAINS(STRING_SET, END_STRING) = False Then Return Nothing
                If Len(STRING_SET) = 0 Then Return Nothing
                STRING_START = STRING_SET.IndexOf(START_STRING, SKIP_INDEX)
                ' The END_STRING search starts after the whole START_STRING, so with equal markers
                ' as in "|a|" the closing "|" at 2 is found, not the opening one at 0.
                STRING_END = STRING_SET.IndexOf(END_STRING, STRING_START + Len(START_STRING))

                If STRING_START > -1 AndAlso STRING_END > -1 AndAlso STRING_START < STRING_END Then
                    ' Element 1 is an Integer stored into a String array, so it is held as text
                    ' and callers convert it back with NVALI.
                    Dim _RETURN As String() : ReDim _RETURN(1)

                    _RETURN(0) = Mid(STRING_SET, STRING_START + START_STRING.Length + 1, STRING_END - STRING_START - START_STRING.Length)
                    ' For "a[b]c" with "[" and "]", the start is 1 and the end is 3, so element 0
                    ' is "b" and element 1 is 3 + 1 = 4.
                    _RETURN(1) = STRING_END + Len(END_STRING)

                    Return _RETURN
                End If

                Return Nothing
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Keeps only the text of the first pair; Nothing as SKIP_INDEX means the search starts at
        ''' index 0.
        ''' </summary>
        Public Shared Function VAR_TEXT_BETWEEN(ByVal STRING_SET As String, ByVal START_STRING As String, ByVal END_STRING As String) As String
            ArgumentValidator.VAR_VALIDATE_NULL(STRING_SET, "STRING_SET")
            ArgumentValidator.VAR_VALIDATE_NULL(END_STRING, "END_STRING")

            Try
                Dim TEMP_RETURN As String() = VAR_TEXT_BETWEEN_RAW(STRING_SET, START_STRING, END_STRING, Nothing)

                If VariableChecks.VAR_ISSET(TEMP_RETURN) = True Then Return TEMP_RETURN(0)
                Return Nothing
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Collects the text of every non-overlapping pair from left to right, each search resuming
        ''' just past the previous END_STRING. For "[a][b]" with "[" and "]", the first call yields
        ''' "a" and 3; 3 + 1 is under 6, so the search resumes at 3 and yields "b" and 6; 6 + 1
        ''' reaches 6, so the result is {"a", "b"}.
        ''' </summary>
        Public Shared Function VAR_ALL_TEXT_BETWEEN(ByVal STRING_SET As String, ByVal START_STRING As String, ByVal END_STRING As String) As String()
            ArgumentValidator.VAR_VALIDATE_NULL(START_STRING, "START_STRING")
            ArgumentValidator.VAR_VALIDATE_NULL(END_STRING, "END_STRING")

            Try
                ' A missing marker gives Nothing, while markers that are present but never form an
                ' ordered pair give the empty array made below.
                If VAR_CONTAINS(STRING_SET, START_STRING) = False Then Return Nothing
                If VAR_CONTAINS(STRING_SET, END_STRING) = False Then Return Nothing
                If Len(STRING_SET) = 0 Then Return Nothing
                Dim I As Integer : I = 0
                Dim X As Integer : X = 0
                Dim TEMP_RETURN As String() = VAR_TEXT_BETWEEN_RAW(STRING_SET, START_STRING, END_STRING, Nothing)
                Dim _RETURN As String() : ReDim _RETURN(-1)

                Do While VariableChecks.VAR_ISSET(TEMP_RETURN) = True
                    _RETURN = _ARRAY.VAR_PUSH(_RETURN, TEMP_RETURN(0))
                    ' Ends the loop without another search once the text left after the resume
                    ' index is no longer than START_STRING.
                    If VbConversions.NVALI(TEMP_RETURN(1), "") + Len(START_STRING) >= Len(STRING_SET) Then Exit Do

                    TEMP_RETURN = VAR_TEXT_BETWEEN_RAW(STRING_SET, START_STRING, END_STRING, VbConversions.NVALI(TEMP_RETURN(1), ""))
                Loop

                Return _RETURN
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Finds the first END_STRING, then walks backwards to the nearest START_STRING before it
        ''' and returns the text between them. The 0-based IndexOf result is reused as a 1-based Mid
        ''' position. For "x[ab]y" with "[" and "]", END_STRING is at 4 and the scan starts at 3,
        ''' finding "[" at 1-based 2. Mid then takes 4 - 2 - 1 + 1 = 2 characters from position 3,
        ''' giving "ab".
        ''' </summary>
        Public Shared Function VAR_TEXT_BETWEEN_REVERSE(ByVal STRING_SET As String, ByVal START_STRING As String, ByVal END_STRING As String) As String
            ArgumentValidator.VAR_VALIDATE_NULL(START_STRING, "START_STRING")
            ArgumentValidator.VAR_VALIDATE_NULL(END_STRING, "END_STRING")

            Try
                If VAR_IS_BLANK(STRING_SET, True) = True Then Return Nothing
                If VAR_CONTAINS(STRING_SET, START_STRING) = False OrElse VAR_CONTAINS(STRING_SET, END_STRING) = False Then Return Nothing

                Dim _RETURN As String : _RETURN = Nothing
                Dim STRING_END As Int64
                Dim STRING_START As Int64
                STRING_START = STRING_SET.IndexOf(END_STRING)
                STRING_END = STRING_START
                STRING_START = STRING_START - Len(START_STRING)

                ' The scan stops once the 1-based position drops below Len(START_STRING), and
                ' _RETURN stays Nothing if no match was met.
                Do While STRING_START >= Len(START_STRING)
                    If Mid(STRING_SET, STRING_START, Len(START_STRING)) = START_STRING Then
                        _RETURN = Mid(STRING_SET, STRING_START + Len(START_STRING), STRING_END - STRING_START - Len(START_STRING) + 1)
                        Exit Do
                    End If

                    STRING_START = STRING_START - 1
                Loop

                Return _RETURN
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Applies each FIND_STRING(I)/REPLACE_STRING(I) pair in array order through the
        ''' single-pair overload, so later pairs also see text made by earlier ones. With {"a", "b"}
        ''' and {"b", "c"}, "ab" becomes "bb" and then "cc".
        ''' </summary>
        Public Shared Function VAR_REPLACE(STRING_SET As String, FIND_STRING() As String, REPLACE_STRING() As String)
            ArgumentValidator.VAR_VALIDATE_EMPTY(FIND_STRING, "FIND_STRING")
            ArgumentValidator.VAR_VALIDATE_EMPTY(REPLACE_STRING, "REPLACE_STRING")
            ArgumentValidator.VAR_VALIDATE_MATCH_SIZE({FIND_STRING.Length, REPLACE_STRING.Length}, {"FIND_STRING.Length", "REPLACE_STRING.Length"})

            Try
                Dim TEMP_STRING As String
                Dim I As Integer : I = Nothing

                TEMP_STRING = STRING_SET
                Do While FIND_STRING.Length > I
                    TEMP_STRING = VAR_REPLACE(TEMP_STRING, FIND_STRING(I), REPLACE_STRING(I))

                    I = I + 1
                Loop

                Return TEMP_STRING
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Setting both flags throws before the Try block, so that error is not passed to the
        ''' Logger call in the Catch block.
        ''' </summary>
        Public Shared Function VAR_REPLACE(ByVal STRING_SET As String, ByVal FIND_STRING As String, ByVal REPLACE_STRING As String, Optional ByVal ONLY_FIRST_ITEM As Boolean = Nothing, Optional ByVal ONLY_LAST_ITEM As Boolean = Nothing)
            ArgumentValidator.VAR_VALIDATE_NULL(FIND_STRING, "FIND_STRING")

            If (ONLY_FIRST_ITEM = True AndAlso ONLY_LAST_ITEM = True) Then Throw _ERROR.VAR_RAISERROR(New Exception("Cannot assign TRUE to both [ONLY_FIRST_ITEM] and [ONLY_LAST_ITEM]."))

            Try
                ' Both early returns give STRING_SET back unchanged. VAR_CONTAINS ignores case
                ' while Replace and IndexOf below do not, so a match that differs only in case
                ' also leaves the text as it was.
                If VAR_IS_BLANK(STRING_SET, False) = True Then Return STRING_SET
                If VAR_CONTAINS(STRING_SET, FIND_STRING) = False Then Return STRING_SET

                If ONLY_FIRST_ITEM = False AndAlso ONLY_LAST_ITEM = False Then Return Replace(STRING_SET, FIND_STRING, REPLACE_STRING)

                Dim RESULT As Integer
                Dim POSTION As Integer

                '
                ' LOOP THROUGH THE STRING AND READJUST THE POSTION
                ' 
                POSTION = STRING_SET.IndexOf(FIND_STRING)
                If POSTION < 0 Then Return STRING_SET
                RESULT = POSTION
                ' In last-item mode, each pass searches from just past the current match and moves
                ' POSTION forward until nothing more is found. For "a-b-c" with "-" and "+",
                ' POSTION goes 1 then 3, and the search from 4 returns -1, giving "a-b+c".
                ' First-item mode skips the loop and gives "a+b-c".
                Do While (ONLY_LAST_ITEM = True AndAlso RESULT >= 0)
                    RESULT = STRING_SET.IndexOf(FIND_STRING, POSTION + FIND_STRING.Length)

                    If RESULT >= 0 Then
                        POSTION = RESULT
                    End If
                Loop

                Return STRING_SET.Substring(0, POSTION) & REPLACE_STRING & STRING_SET.Substring(POSTION + FIND_STRING.Length)
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The prefix test uses VAR_CONTAINS_LEFT's default, which ignores case, so "ABc" with "ab"
        ''' also qualifies. REPLACE_STRING is placed before whatever VAR_DLEFT returns for the
        ''' prefix length.
        ''' </summary>
        Public Shared Function VAR_REPLACE_LEFT(ByVal STRING_SET As String, ByVal FIND_STRING As String, ByVal REPLACE_STRING As String) As String
            ArgumentValidator.VAR_VALIDATE_NULL(FIND_STRING, "FIND_STRING")

            Try
                If VAR_IS_BLANK(STRING_SET, False) = True Then Return STRING_SET
                If VAR_CONTAINS_LEFT(STRING_SET, FIND_STRING) = False Then Return STRING_SET
                Return REPLACE_STRING & VAR_DLEFT(STRING_SET, Len(FIND_STRING))
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Suffix counterpart of VAR_REPLACE_LEFT: the case-insensitive VAR_CONTAINS_RIGHT test
        ''' decides, and REPLACE_STRING follows VAR_DRIGHT's result for the suffix length.
        ''' </summary>
        Public Shared Function VAR_REPLACE_RIGHT(ByVal STRING_SET As String, ByVal FIND_STRING As String, ByVal REPLACE_STRING As String) As String
            ArgumentValidator.VAR_VALIDATE_NULL(FIND_STRING, "FIND_STRING")

            Try
                If VAR_IS_BLANK(STRING_SET, False) = True Then Return STRING_SET
                If VAR_CONTAINS_RIGHT(STRING_SET, FIND_STRING) = False Then Return STRING_SET
                Return VAR_DRIGHT(STRING_SET, Len(FIND_STRING)) & REPLACE_STRING
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The array reference is shared with the caller even though it is passed ByVal, so the
        ''' caller's elements are rewritten in place and the same array is returned. A Nothing array
        ''' runs zero iterations and comes back as Nothing.
        ''' </summary>
        Public Shared Function VAR_CONCAT(ByVal BEGINNING_STRING() As String, ByVal MIDDLE_STRING As String, Optional ByVal END_STRING As String = "") As String()
            Try
                Dim I As Integer

                For I = 0 To If(BEGINNING_STRING Is Nothing, 0, BEGINNING_STRING.Count) - 1
                    BEGINNING_STRING(I) = BEGINNING_STRING(I) & MIDDLE_STRING & END_STRING
                Next

                Return BEGINNING_STRING
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Count is read here without a Nothing check, so a Nothing MIDDLE_STRING raises an
        ''' exception that is logged and rethrown; otherwise the caller's elements are rewritten in
        ''' place.
        ''' </summary>
        Public Shared Function VAR_CONCAT(ByVal BEGINNING_STRING As String, ByVal MIDDLE_STRING() As String, Optional ByVal END_STRING As String = "") As String()
            Try
                Dim I As Integer

                For I = 0 To MIDDLE_STRING.Count - 1
                    MIDDLE_STRING(I) = BEGINNING_STRING & MIDDLE_STRING(I) & END_STRING
                Next

                Return MIDDLE_STRING
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Nothing for END_STRING is treated as zero items and returned as is.
        ''' </summary>
        Public Shared Function VAR_CONCAT(ByVal BEGINNING_STRING As String, ByVal MIDDLE_STRING As String, ByVal END_STRING() As String) As String()
            Try
                Dim I As Integer

                For I = 0 To If(END_STRING Is Nothing, 0, END_STRING.Count) - 1
                    END_STRING(I) = BEGINNING_STRING & MIDDLE_STRING & END_STRING(I)
                Next

                Return END_STRING
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The &amp; operator treats Nothing as an empty string, so any argument may be Nothing.
        ''' </summary>
        Public Shared Function VAR_CONCAT(ByVal BEGINNING_STRING As String, ByVal MIDDLE_STRING As String, Optional ByVal END_STRING As String = "") As String
            Try
                Return BEGINNING_STRING & MIDDLE_STRING & END_STRING
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Detects a substring by removing every occurrence with Replace and checking whether the
        ''' text changed. Without CASE_SENSITIVE both sides are upper-cased first, so "Hello"
        ''' contains "ELL". An empty FIND_STRING leaves the text unchanged, so the result is False.
        ''' </summary>
        Public Shared Function VAR_CONTAINS(ByVal SET_TEXT As String, ByVal FIND_STRING As String, Optional ByVal CASE_SENSITIVE As Boolean = False) As Boolean
            Try
                If CASE_SENSITIVE = True AndAlso Replace(SET_TEXT, FIND_STRING, "") <> SET_TEXT Then Return True
                If CASE_SENSITIVE = False AndAlso Replace(UCase(SET_TEXT), UCase(FIND_STRING), "") <> UCase(SET_TEXT) Then Return True
                Return False
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' With CHECK_FOR_COMPLETE_MATCH False this returns True at the first term found; with True
        ''' it returns False at the first term missing. An empty FIND_STRING array gives False in
        ''' both modes, because the final True needs at least one term.
        ''' </summary>
        Public Shared Function VAR_CONTAINS(ByVal SET_TEXT As String, ByVal FIND_STRING() As String, ByVal CHECK_FOR_COMPLETE_MATCH As Boolean, Optional ByVal CASE_SENSITIVE As Boolean = False) As Boolean
            Try
                Dim I As Integer : I = Nothing

                Do While FIND_STRING.Count > I
                    If VAR_CONTAINS(SET_TEXT, FIND_STRING(I), CASE_SENSITIVE) = True AndAlso CHECK_FOR_COMPLETE_MATCH = False Then Return True
                    If VAR_CONTAINS(SET_TEXT, FIND_STRING(I), CASE_SENSITIVE) = False AndAlso CHECK_FOR_COMPLETE_MATCH = True Then Return False

                    I = I + 1
                Loop

                If CHECK_FOR_COMPLETE_MATCH = True AndAlso FIND_STRING.Count > 0 Then Return True
                Return False
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The length guard makes a FIND_STRING longer than SET_TEXT return False. An empty
        ''' FIND_STRING returns True, since Left with length 0 is empty on both sides.
        ''' </summary>
        Public Shared Function VAR_CONTAINS_LEFT(ByVal SET_TEXT As String, ByVal FIND_STRING As String, Optional ByVal CASE_SENSITIVE As Boolean = False) As Boolean
            Try
                If Len(SET_TEXT) >= Len(FIND_STRING) AndAlso CASE_SENSITIVE = True AndAlso Left(SET_TEXT, Len(FIND_STRING)) = FIND_STRING Then Return True
                If Len(SET_TEXT) >= Len(FIND_STRING) AndAlso CASE_SENSITIVE = False AndAlso Left(UCase(SET_TEXT), Len(FIND_STRING)) = UCase(FIND_STRING) Then Return True
                Return False
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Same test as VAR_CONTAINS_LEFT on the last characters, so "FILE.TXT" ends with ".txt"
        ''' unless CASE_SENSITIVE is True.
        ''' </summary>
        Public Shared Function VAR_CONTAINS_RIGHT(ByVal SET_TEXT As String, ByVal FIND_STRING As String, Optional ByVal CASE_SENSITIVE As Boolean = False) As Boolean
            Try
                If Len(SET_TEXT) >= Len(FIND_STRING) AndAlso CASE_SENSITIVE = True AndAlso Right(SET_TEXT, Len(FIND_STRING)) = FIND_STRING Then Return True
                If Len(SET_TEXT) >= Len(FIND_STRING) AndAlso CASE_SENSITIVE = False AndAlso Right(UCase(SET_TEXT), Len(FIND_STRING)) = UCase(FIND_STRING) Then Return True
                Return False
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Tells whether STRING_SET holds anything besides the listed substrings: each entry is
        ''' removed in list order by a case-sensitive Replace, and True means text remains. Removal
        ''' can join fragments, so "aabb" with {"ab"} leaves "ab" and returns True, while "abc" with
        ''' {"a", "bc"} leaves nothing and returns False.
        ''' </summary>
        Public Shared Function VAR_CONTAINS_EXCEPT(ByVal STRING_SET As String, ByVal CONTAINS_LIST() As String) As Boolean
            ArgumentValidator.VAR_VALIDATE_EMPTY(CONTAINS_LIST, "CONTAINS_LIST")

            Try
                Dim I As Int64

                If VAR_IS_BLANK(STRING_SET, True) Then Return False

                I = 0
                ' Stops early once nothing is left, since further removals cannot change the
                ' answer.
                Do While CONTAINS_LIST.Length > I AndAlso VAR_IS_BLANK(STRING_SET, False) = False
                    STRING_SET = Replace(STRING_SET, CONTAINS_LIST(I), "")

                    I = I + 1
                Loop

                If VAR_IS_BLANK(STRING_SET, False) = True Then Return False
                Return True
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Passes every element through VAR_FIX with the same trim, size and fill settings and a
        ''' final False, writing the results back into the caller's array.
        ''' </summary>
        Public Shared Function VAR_FIX_ARRAY(ByVal SET_TEXT() As String, Optional ByVal TRIM_CHARACTERS() As String = Nothing, Optional ByVal MIN_SIZE As Int64 = -1, Optional ByVal MAX_SIZE As Int64 = -1, Optional ByVal FILL_VALUE As String = "0") As String()
            Try
                Dim SET_ITEMS As Int32 : SET_ITEMS = 0

                Do While SET_TEXT.Count > SET_ITEMS
                    SET_TEXT(SET_ITEMS) = VAR_FIX(SET_TEXT(SET_ITEMS), TRIM_CHARACTERS, MIN_SIZE, MAX_SIZE, FILL_VALUE, False)
                    SET_ITEMS = SET_ITEMS + 1
                Loop

                Return SET_TEXT
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        Public Shared Function VAR_TRIM(ByVal STRING_VAR As String) As String
            Try
                STRING_VAR = VAR_LTRIM(STRING_VAR)
                STRING_VAR = VAR_RTRIM(STRING_VAR)

                Return STRING_VAR
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        Public Shared Function VAR_RTRIM(ByVal STRING_VAR As String) As String
            Try
                STRING_VAR = RTrim(STRING_VAR)

                ' AndAlso binds tighter than OrElse, so this reads as one trailing tab, space, CR
                ' or LF, or a trailing CrLf pair. RTrim only drops spaces, so "ab \t" still ends
                ' in a tab after it, which is why the loop runs.
                Do While Len(STRING_VAR) >= 1 AndAlso (Right(STRING_VAR, 1) = vbTab OrElse Right(STRING_VAR, 1) = " " OrElse Right(STRING_VAR, 1) = vbLf OrElse Right(STRING_VAR, 1) = vbCr) OrElse Len(STRING_VAR) >= 2 AndAlso Right(STRING_VAR, 2) = vbCrLf
                    If Len(STRING_VAR) >= 1 AndAlso (Right(STRING_VAR, 1) = vbTab OrElse Right(STRING_VAR, 1) = " " OrElse Right(STRING_VAR, 1) = vbLf OrElse Right(STRING_VAR, 1) = vbCr) Then
                        STRING_VAR = VAR_DRIGHT(STRING_VAR, 1)
                    ElseIf Len(STRING_VAR) >= 2 AndAlso Right(STRING_VAR, 2) = vbCrLf Then
                        STRING_VAR = VAR_DRIGHT(STRING_VAR, 2)
                    End If

                    ' Trailing spaces uncovered by the removal are dropped before the condition is
                    ' checked again.
                    STRING_VAR = RTrim(STRING_VAR)
                Loop

                Return STRING_VAR
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Front-side mirror of VAR_RTRIM: LTrim drops leading spaces, and the loop hands the
        ''' string to VAR_DLEFT while it still starts with a tab, space, CR or LF.
        ''' </summary>
        Public Shared Function VAR_LTRIM(ByVal STRING_VAR As String) As String
            Try
                STRING_VAR = LTrim(STRING_VAR)

                Do While Len(STRING_VAR) >= 1 AndAlso (Left(STRING_VAR, 1) = vbTab OrElse Left(STRING_VAR, 1) = " " OrElse Left(STRING_VAR, 1) = vbLf OrElse Left(STRING_VAR, 1) = vbCr) OrElse Len(STRING_VAR) >= 2 AndAlso Left(STRING_VAR, 2) = vbCrLf
                    If Len(STRING_VAR) >= 1 AndAlso (Left(STRING_VAR, 1) = vbTab OrElse Left(STRING_VAR, 1) = " " OrElse Left(STRING_VAR, 1) = vbLf OrElse Left(STRING_VAR, 1) = vbCr) Then
                        STRING_VAR = VAR_DLEFT(STRING_VAR, 1)
                    ElseIf Len(STRING_VAR) >= 2 AndAlso Left(STRING_VAR, 2) = vbCrLf Then
                        STRING_VAR = VAR_DLEFT(STRING_VAR, 2)
                    End If

                    STRING_VAR = LTrim(STRING_VAR)
                Loop

                Return STRING_VAR
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class
End Class
