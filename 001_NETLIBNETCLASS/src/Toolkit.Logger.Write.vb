' Writes the toolkit's HTML log and provides small numeric string helpers. Each public logging
' call passes through VAR_WRITE_LOG, which adds the entry to LOG_DATA_SET and works out the time
' since the last reset point in TOOL_LAST_TIMESTAMP. It then builds an HTML block, adds it to
' LOG_HISTORY and appends it through REF_TEXTFILE_WRITE_LOG to a file named from
' APPLICATION_STARTED. A locked file makes that writer reschedule itself through
' REF_POST_DELAYED_LOG, while VAR_REPORT_ERROR builds several entries, a short stack walk and an
' optional message box on top of the same path. NumberHelper holds checks for numeric types and
' text, and a cleaner for currency-formatted strings.
Imports System.Data.SqlClient
Imports System.Reflection

Imports System.Threading
Imports NETLIB.NETCLASS.NETRC.FileStorage
Imports System.IO
Imports NETLIB.NETCLASS.NETRC
Imports System.Runtime.CompilerServices
Imports System.Linq.Expressions
Imports Microsoft.Win32
Imports System.ComponentModel
Partial Public Class Toolkit
    Partial Public Class Logger

        ''' <summary>
        ''' Returns True on every path, so a log that can't be written is skipped without notice.
        ''' VAR_PREPARE_LOG is called before LOG_DATA_SET is touched, and the table rows and
        ''' TOOL_LAST_TIMESTAMP are updated even when the file steps below end the call early.
        ''' </summary>
        Private Shared Function VAR_WRITE_LOG(ByVal LOG_TYPE As String, ByVal LOG_TITLE As String, ByVal LOG_MESSAGE As String) As Boolean
            VAR_PREPARE_LOG()
            Dim VAR_TIME_SPAN As String = ""
            Dim LOG_CONTENT As String = ""
            Dim ELA_TIMESTAMP As String = ""
            ' An empty type adds blank rows and leaves TOOL_LAST_TIMESTAMP and the elapsed value
            ' untouched, so the block written for it is empty.
            If Len(LOG_TYPE) = 0 Then
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TYPE", "")
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TITLE", "")
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_MESSAGE", "")
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TIME", "")
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TIME_SPAN", "")
            Else
                'SET ON THE TABLE 
                Dim CURRENT_TIMESTAMP As Date = Now
                ' Each field goes in as its own name/value row, so every call adds five rows to
                ' LOG_TABLE.
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TYPE", LOG_TYPE)
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TITLE", "[" & LOG_TITLE & "]:")
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_MESSAGE", LOG_MESSAGE)
                LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TIME", CURRENT_TIMESTAMP.TimeOfDay)
                ' The first entry (TOOL_LAST_TIMESTAMP still at the default Date), BR and
                ' TRACKTIME all record 0.000 and restart the clock, so the entries after them
                ' measure from that point.
                If TOOL_LAST_TIMESTAMP = Nothing OrElse UCase(LOG_TYPE) = "BR" OrElse UCase(LOG_TYPE) = "TRACKTIME" Then
                    'ELAPSED TIME CAN ONLY BE CALCULATED BETWEEN TRACKTIME AND ANOTHER ENTRYTYPE
                    LOG_DATA_SET.Tables("LOG_TABLE").Rows.Add("LOG_TIME_SPAN", "0.000")
                    ELA_TIMESTAMP = "0.000"
                    TOOL_LAST_TIMESTAMP = CURRENT_TIMESTAMP
                Else
                    ' The difference comes back as a string; a positive value is divided by 1000
                    ' and shown with up to eight decimals, so 1500 becomes 1.5, while zero or a
                    ' negative value shows as 0.000.
                    ELA_TIMESTAMP = _DATETIME.VAR_DATEDIFF(10, TOOL_LAST_TIMESTAMP, CURRENT_TIMESTAMP)
                    If VbConversions.NVAL(ELA_TIMESTAMP, "") > 0 Then
                        ELA_TIMESTAMP = Format(VbConversions.NVALL(ELA_TIMESTAMP, "") / 1000, "0.########")
                    Else
                        ELA_TIMESTAMP = "0.000"
                    End If
                    ' Every typed entry moves the clock forward, so each span is measured from the
                    ' previous entry, not only from the last TRACKTIME.
                    TOOL_LAST_TIMESTAMP = CURRENT_TIMESTAMP
                End If
            End If

            'IF THE LOG DIRECTORY DOES NOT EXISTS, CREATE A NEW ONE
            'CHECK IF THE DIRECTORY IS FOR A WRITABLE DIRECTORY
            'IF +READONLY THEN DO NOT CREATE THE FOLDER
            If Directory.Exists(_APP.REF_PATH & "\log") = False AndAlso _DIRECTORY.REF_IS_READ_ONLY(_APP.REF_PATH()) = False Then
                ' The folder is created only when REF_IS_READ_ONLY reports the application path
                ' writable; otherwise the file checks below end the call.
                Directory.CreateDirectory(_APP.REF_PATH & "\log")
            End If

            'EACH LOG FILE START DATE IS THE LOGIC APPLICATION DATE USER TO USE THE TOOL
            Dim FILE_NAME As String = APPLICATION_STARTED.Year & "-" & APPLICATION_STARTED.Month & "-" & APPLICATION_STARTED.Day & "_" & APPLICATION_STARTED.Hour & "." & APPLICATION_STARTED.Minute & "." & APPLICATION_STARTED.Second & ".html"

            'CHECK IF THE SOURCE DIRECTORY IS READONLY 
            If _FILE.REF_READONLY(_APP.REF_PATH & "\" & _APP.REF_EXENAME) = True Then
                ' A read-only executable ends the call here, after the table rows and timestamp
                ' are already recorded but before LOG_HISTORY changes.
                Return True
            End If

            ' Any failure while creating the file is swallowed and reported as success.
            Try
                'CREATE THE FILE IF THE FILE DIDNT EXIST
                If File.Exists(_APP.REF_PATH & "\log\" & FILE_NAME) = False AndAlso _DIRECTORY.REF_IS_READ_ONLY(_APP.REF_PATH & "\log") = False Then
                    File.CreateText(_APP.REF_PATH & "\log\" & FILE_NAME).Close()
                End If
            Catch ex As Exception
                Return True
            End Try

            ' Catches the cases where the log folder is read-only or missing, so no file was
            ' created and nothing is appended.
            If File.Exists(_APP.REF_PATH & "\log\" & FILE_NAME) = False Then
                Return True
            End If

            'FORMAT CSS ON START OF THE LOG
            If Len(LOG_HISTORY) <= 0 Then
                ' LOG_HISTORY collects every block written so far, so only the first block written
                ' in the process carries the stylesheet at the top of the file.
                LOG_CONTENT = LOG_CSS_STYLE
            End If

            'FORMAT THE ENTRY
            LOG_CONTENT &= "<div class=""LOG_BLOCK"">" & vbNewLine
            ' Types are compared in upper case, so the mixed-case names the public wrappers pass
            ' match here. The four styled branches differ only in their CSS class suffix, and each
            ' puts title, message, time and elapsed value through StringHelper.VAR_HTML_SAFE.
            If UCase(LOG_TYPE) = "COMMENT" Or UCase(LOG_TYPE) = "TRACKTIME" Then
                LOG_CONTENT &= "   <div class=""HEADER_COM"">" & StringHelper.VAR_HTML_SAFE(LOG_TITLE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_COM""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""CONTENT_COM"">" & StringHelper.VAR_HTML_SAFE(LOG_MESSAGE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_COM""> | </div>" & vbNewLine
                ' Reads the clock again, so this time can trail the LOG_TIME row recorded above.
                LOG_CONTENT &= "   <div class=""FOOTER_COM"">" & StringHelper.VAR_HTML_SAFE(Now.TimeOfDay.ToString()) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_COM""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""FOOTER_COM"">" & StringHelper.VAR_HTML_SAFE(ELA_TIMESTAMP) & "</div>" & vbNewLine
            ElseIf UCase(LOG_TYPE) = "INFORMATION" Then
                LOG_CONTENT &= "   <div class=""HEADER_INFO"">" & StringHelper.VAR_HTML_SAFE(LOG_TITLE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_INFO""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""CONTENT_INFO"">" & StringHelper.VAR_HTML_SAFE(LOG_MESSAGE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_INFO""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""FOOTER_INFO"">" & StringHelper.VAR_HTML_SAFE(Now.TimeOfDay.ToString()) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_INFO""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""FOOTER_INFO"">" & StringHelper.VAR_HTML_SAFE(ELA_TIMESTAMP) & "</div>" & vbNewLine
            ElseIf UCase(LOG_TYPE) = "ERROR" Then
                LOG_CONTENT &= "   <div class=""HEADER_ERR"">" & StringHelper.VAR_HTML_SAFE(LOG_TITLE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_ERR""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""CONTENT_ERR"">" & StringHelper.VAR_HTML_SAFE(LOG_MESSAGE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_ERR""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""FOOTER_ERR"">" & StringHelper.VAR_HTML_SAFE(Now.TimeOfDay.ToString()) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_ERR""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""FOOTER_ERR"">" & StringHelper.VAR_HTML_SAFE(ELA_TIMESTAMP) & "</div>" & vbNewLine
            ElseIf UCase(LOG_TYPE) = "WARNING" Then
                LOG_CONTENT &= "   <div class=""HEADER_WAR"">" & StringHelper.VAR_HTML_SAFE(LOG_TITLE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_WAR""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""CONTENT_WAR"">" & StringHelper.VAR_HTML_SAFE(LOG_MESSAGE) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_WAR""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""FOOTER_WAR"">" & StringHelper.VAR_HTML_SAFE(Now.TimeOfDay.ToString()) & "</div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""DIV_WAR""> | </div>" & vbNewLine
                LOG_CONTENT &= "   <div class=""FOOTER_WAR"">" & StringHelper.VAR_HTML_SAFE(ELA_TIMESTAMP) & "</div>" & vbNewLine
            Else
                ' BR gives a block holding only a line break; any other unlisted type, the empty
                ' type included, gives an empty block.
                If UCase(LOG_TYPE) = "BR" OrElse
                UCase(LOG_TYPE) = "TRACKTIME" Then
                    LOG_CONTENT &= "<br />" & vbNewLine
                End If
            End If
            LOG_CONTENT &= "</div>" & vbNewLine

            ' History is appended before the file write, so it keeps the entry even if every write
            ' attempt fails.
            LOG_HISTORY &= LOG_CONTENT
            REF_TEXTFILE_WRITE_LOG(FILE_NAME, LOG_CONTENT, 0)

            Return True

        End Function

        ''' <summary>
        ''' Appends one entry to the log file. An IOException, such as a lock held elsewhere,
        ''' schedules another attempt one second later; only attempts numbered 0 to 4 may retry, so
        ''' at most six writes are tried before the entry is dropped. A retried entry can land after
        ''' entries written in the meantime, while other exceptions go back to the caller.
        ''' </summary>
        Private Shared Sub REF_TEXTFILE_WRITE_LOG(ByVal FILE_NAME As String, ByVal STRING_NEW_ENTRY As String, ByVal RETRY_ATTEMPT As Integer)
            Try
                Using SW As StreamWriter = File.AppendText(_APP.REF_PATH & "\log\" & FILE_NAME)
                    SW.WriteLine(STRING_NEW_ENTRY)
                    SW.Close()
                End Using
            Catch ex As System.IO.IOException
                If RETRY_ATTEMPT < 5 Then
                    'RETRY AFTER A SECOND IF LOCKED
                    REF_POST_DELAYED_LOG(
                    Sub()
                        REF_TEXTFILE_WRITE_LOG(FILE_NAME, STRING_NEW_ENTRY, RETRY_ATTEMPT + 1)
                    End Sub, 1000)
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' Waits on a thread-pool task and then runs the callback, without blocking the caller; as
        ''' an Async Sub it can't be awaited, and the debugger steps over it.
        ''' </summary>
        <DebuggerStepThrough()>
        Private Shared Async Sub REF_POST_DELAYED_LOG(ByVal CALLBACK_METHOD As System.Action, ByVal DELAY_IN_MILLISECONDS As Int64)
            Await Task.Run(Sub() Threading.Thread.Sleep(CInt(DELAY_IN_MILLISECONDS)))
            CALLBACK_METHOD()
        End Sub
        ''' <summary>
        ''' Writes a BR entry, which resets the elapsed clock and adds a line-break block.
        ''' </summary>
        Public Shared Sub VAR_BR()
            VAR_WRITE_LOG("BR", "", "")
        End Sub
        ''' <summary>
        ''' An empty or Nothing title is replaced with _APP.REF_CALLER_NAME(1); VAR_INFO, VAR_ERROR
        ''' and VAR_WARNING use the same fallback.
        ''' </summary>
        Public Shared Sub VAR_COMMENTS(ByVal LOG_TITLE As String, ByVal LOG_MESSAGE As String)
            If Not Len(LOG_TITLE) > 0 Then LOG_TITLE = _APP.REF_CALLER_NAME(1)
            VAR_WRITE_LOG("Comment", LOG_TITLE, LOG_MESSAGE)
        End Sub
        Public Shared Sub VAR_INFO(ByVal LOG_TITLE As String, ByVal LOG_MESSAGE As String)
            If Not Len(LOG_TITLE) > 0 Then LOG_TITLE = _APP.REF_CALLER_NAME(1)
            VAR_WRITE_LOG("Information", LOG_TITLE, LOG_MESSAGE)
        End Sub

        Public Shared Sub VAR_ERROR(ByVal LOG_TITLE As String, ByVal LOG_MESSAGE As String)
            If Not Len(LOG_TITLE) > 0 Then LOG_TITLE = _APP.REF_CALLER_NAME(1)
            VAR_WRITE_LOG("Error", LOG_TITLE, LOG_MESSAGE)

        End Sub

        Public Shared Sub VAR_WARNING(ByVal LOG_TITLE As String, ByVal LOG_MESSAGE As String)
            If Not Len(LOG_TITLE) > 0 Then LOG_TITLE = _APP.REF_CALLER_NAME(1)
            VAR_WRITE_LOG("Warning", LOG_TITLE, LOG_MESSAGE)
        End Sub

        ''' <summary>
        ''' Logs an exception or a string as Error entries, plus Comment entries for the stack. Any
        ''' other ERR_DATA type, Nothing included, logs an empty message. The message box appears
        ''' only when ERROR_LEVEL is at least eLOG_LEVEL.HIGH and NETSET.BACKGROUND_MODE is off.
        ''' </summary>
        Public Shared Sub VAR_REPORT_ERROR(ByVal ERR_DATA As Object, Optional ByVal ERROR_LEVEL As Integer = 0, Optional DO_NOT_BREAK_LINE As Boolean = False)

            'REPORT ERROR REPORTED FROM CATCHES
            Dim ERR As Exception = Nothing
            Dim ERR_SOURCE As String = ""
            Dim ERR_TITLE As String = _APP.REF_CALLER_NAME(1)
            If TypeOf ERR_DATA Is Exception Then
                ERR = TryCast(ERR_DATA, Exception)
                ERR_SOURCE = ERR.Message
                'PREVENT DUPLICATED ERROR REPORTING 
                If LOG_ERROR_CACHE Is ERR Then
                    Return
                Else
                    LOG_ERROR_CACHE = ERR
                End If
            ElseIf TypeOf ERR_DATA Is String Then
                ' Strings never touch LOG_ERROR_CACHE, so they neither get deduplicated nor reset
                ' the check.
                ERR_SOURCE = TryCast(ERR_DATA, String)
            End If

            VAR_ERROR(ERR_TITLE, ERR_SOURCE)

            Dim ERR_PATH_CALLER As String = _APP.REF_CALLER_FILE(1)
            Dim ERR_LINE_CALLER As String = _APP.REF_CALLER_FILE_LINE(1)
            ' The line number is added only when both path and line are non-empty; when the path
            ' is empty, no Path entry is written.
            If Len(ERR_PATH_CALLER) > 0 AndAlso Len(ERR_LINE_CALLER) > 0 Then
                VAR_ERROR("Path", ERR_PATH_CALLER & " [Line : " & ERR_LINE_CALLER & "]")
            ElseIf Len(ERR_PATH_CALLER) > 0 Then
                VAR_ERROR("Path", ERR_PATH_CALLER)
            End If

            Dim CURRENT_METHOD_NAME As String = ""
            ' Walks at most eight frames, indexes 2 through 9 counted from this method, and stops
            ' early when a frame or its method is missing. Each name that is kept becomes a
            ' Comment whose title falls back to the caller name.
            Dim CURRENT_FRAME As Integer = 2
            Dim NF As New StackFrame(CURRENT_FRAME, True)
            Do While VariableChecks.VAR_ISSET(NF) AndAlso VariableChecks.VAR_ISSET(NF.GetMethod) AndAlso CURRENT_FRAME < 10
                CURRENT_METHOD_NAME = NF.GetMethod.Name
                If Not CURRENT_METHOD_NAME = "MoveNext" And
                            Not CURRENT_METHOD_NAME = "InvokeMoveNext" And
                            Not CURRENT_METHOD_NAME = "RunInternal" And
                            Not CURRENT_METHOD_NAME = "Run" Then
                    'IGNORE COMMON CLR LOOP METHODS
                    VAR_COMMENTS("", "STACK TRACE (" & CURRENT_FRAME & ") : " & CURRENT_METHOD_NAME)
                End If
                CURRENT_FRAME += 1
                NF = New StackFrame(CURRENT_FRAME, True)
            Loop

            ' ToString carries the type, message and stack trace, so this entry repeats the
            ' message logged above.
            If ERR IsNot Nothing Then VAR_ERROR("", "FULL DETAILS: " & vbNewLine & ERR.ToString)

            ' The BR also resets the elapsed clock for whatever is logged next.
            If Not DO_NOT_BREAK_LINE Then VAR_BR()

            'POPUP WARNING WHEN NOT BACKGROUND REPORT ONLY
            If Not ERROR_LEVEL >= eLOG_LEVEL.HIGH OrElse NETSET.BACKGROUND_MODE Then Return
            ' Debug mode adds the caller name to the box; both forms show ERR_SOURCE, which is
            ' empty for unrecognized ERR_DATA.
            If Not NETSET.DEBUG_MODE Then
                MsgBox("Encountered an error: " & vbNewLine & ERR_SOURCE, vbExclamation + vbOKOnly, "Error")
            Else
                MsgBox(ERR_TITLE & vbNewLine & "Encountered an error: " & vbNewLine & ERR_SOURCE, vbExclamation + vbOKOnly, "Error")
            End If

        End Sub

        ''' <summary>
        ''' Returns the Win32 NativeErrorCode, or -1. Casting any other exception type throws
        ''' InvalidCastException, which the catch turns into -1, and Nothing casts to Nothing and
        ''' returns -1 through the check below.
        ''' </summary>
        Public Shared Function ERR_GET_NUMBER(ByVal ERR As Exception) As Int64
            Try
                Dim ERR_NUM As Int64 = -1
                Dim OSERR = CType(ERR, System.ComponentModel.Win32Exception)
                If OSERR Is Nothing Then Return -1
                ' NativeErrorCode is the Win32 error number, not the HRESULT inherited from
                ' ExternalException.
                ERR_NUM = OSERR.NativeErrorCode
                Return ERR_NUM
            Catch ex As Exception
                Return -1
            End Try
        End Function


    End Class
    Partial Public Class NumberHelper

        Private Shared ALPHA32_REPRESENTATION() As String = New String() _
       {"A", "B", "C", "D", "E", "F", "G", "H", "J",
       "K", "L", "M", "N", "P", "Q", "R", "S", "T",
       "U", "V", "W", "X", "Y", "Z", "2", "3", "4",
       "5", "6", "7", "8", "9"}
        Private Shared ALPHA64_REPRESENTATION() As String = New String() _
       {"A", "B", "C", "D", "E", "F", "G", "H", "I",
       "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S",
       "T", "U", "V", "W", "X", "Y", "Z", "a", "b", "c",
       "d", "e", "f", "g", "h", "i", "j", "k", "l", "m",
       "n", "o", "p", "q", "r", "s", "t", "u", "v", "w",
       "x", "y", "z", "0", "1", "2", "3", "4", "5", "6",
       "7", "8", "9", "+", "/"}

        ''' <summary>
        ''' Drops the fraction toward zero after VbConversions.NVAL converts the value, so 2.7 gives
        ''' 2 and -2.7 gives -2.
        ''' </summary>
        Public Shared Function VAR_STRIP_DECIMAL(ByVal NUMERIC_VALUE As Object) As Int64
            Try
                Return CLng(Math.Truncate(VbConversions.NVAL(NUMERIC_VALUE, "")))
            Catch ex As Exception
                Return NUMERIC_VALUE
            End Try
        End Function
        ''' <summary>
        ''' Only Byte, Short, Integer, Long and Double count as numeric types, so Single, Decimal
        ''' and the unsigned types return False, as does Nothing. A String passes if IsNumeric
        ''' accepts it, if it equals the text of its own VAR_NUMBER_VALUE result, or if it reads
        ''' TRUE or FALSE in any case.
        ''' </summary>
        Public Shared Function VAR_IS_NUMERIC(ByVal INPUT_VALUE As Object) As Boolean
            Try
                If TypeOf INPUT_VALUE Is Byte OrElse TypeOf INPUT_VALUE Is Short OrElse TypeOf INPUT_VALUE Is Integer OrElse TypeOf INPUT_VALUE Is Long OrElse TypeOf INPUT_VALUE Is Double Then Return True
                If TypeOf INPUT_VALUE Is String Then
                    Dim STR As String = CType(INPUT_VALUE, String)
                    If IsNumeric(STR) Then Return True
                    If STR = VAR_NUMBER_VALUE(STR, "").ToString Then Return True
                    If UCase(STR) = "TRUE" OrElse UCase(STR) = "FALSE" Then Return True
                    Return False
                End If
                Return False
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Strips every space and comma anywhere in the string, then trims and removes leading
        ''' currency signs, so " $1,234.50 " becomes "$1234.50" and then "1234.50". A comma used as
        ''' a decimal mark is removed too, so "1,5" gives "15". Text that is blank after the
        ''' removals returns an empty string.
        ''' </summary>
        Public Shared Function VAR_TRIM(ByVal STRING_VAL As String) As String
            Try
                'REMOVE ALL SPACES
                STRING_VAL = Replace(STRING_VAL, " ", "")

                'REMOVE THOUSANDS SEPARATOR
                STRING_VAL = Replace(STRING_VAL, ",", "")

                If StringHelper.VAR_IS_BLANK(STRING_VAL, False) Then Return ""

                'BASIC TRIM
                STRING_VAL = STRING_VAL.Trim

                'REMOVE MINIMUM CHARACTERS
                STRING_VAL = STRING_VAL.TrimStart("$"c)
                ' TrimStart removes only leading characters, in this order: "$$5" gives "5".
                ' Then the yen sign (U+00A5) and the peso sign (U+20B1); a letter "P" stays.
                STRING_VAL = STRING_VAL.TrimStart(ChrW(&HA5))
                STRING_VAL = STRING_VAL.TrimStart(ChrW(&H20B1))

                Return STRING_VAL
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

    End Class
End Class
