Partial Public Class Toolkit
    Partial Public Class _DATETIME
        ''' <summary>
        ''' Will return predefined text value of DATE TIME variable
        ''' </summary>
        ''' <param name="DATE_TIME">Source DATE or TIME</param>
        ''' <param name="DATE_FORMAT_TYPE">
        ''' <![CDATA[
        ''' Date format type | Byte (parts are joined by DATE_FORMAT_SEPARATOR)
        '''	* 255 = none
        '''	* 0   = yy MM dd
        '''	* 1   = yy MMMM dd
        '''	* 2   = yyyy MM dd
        '''	* 3   = yyyy MMMM dd
        '''	* 4   = MM dd yy
        '''	* 5   = MM dd yyyy
        '''	* 6   = MM yy
        '''	* 7   = MM yyyy
        '''	* 8   = MMMM dd yy
        '''	* 9   = MMMM dd yyyy
        '''	* 10  = MMMM yy (always a space)
        '''	* 11  = MMMM yyyy
        '''	* 12  = dd MM yy
        '''	* 13  = dd MM yyyy
        '''	* 14  = dd MMMM yy
        '''	* 15  = dd MMMM yyyy
        '''	* 16  = dd MM
        '''	* 17  = dd MMMM
        '''	* 100 = yyyy
        '''	* 101 = MM
        '''	* 102 = MMMM
        '''	* 103 = dd
        '''	* 104 = dddd
        ''' ]]>
        ''' </param> 
        ''' <param name="TIME_FORMAT_TYPE">
        ''' <![CDATA[
        ''' Time format type | Byte
        '''	* 255 = none
        '''	* 0   = HH:mm:ss.ffffff
        '''	* 1   = HH:mm:ss
        '''	* 2   = HH:mm
        '''	* 3   = hh:mm:ss.ffffff tt
        '''	* 4   = hh:mm:ss tt
        '''	* 5   = hh:mm tt
        '''	* 6   = hh tt
        '''	* 100 = hh
        '''	* 101 = HH
        '''	* 102 = mm
        '''	* 103 = ss
        '''	* 104 = tt
        '''	* 105 = ffffff
        ''' ]]>
        ''' </param>
        ''' <param name="DATE_FORMAT_SEPARATOR">Separator</param>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_TO_STRING(ByVal DATE_TIME As System.DateTime, Optional ByVal DATE_FORMAT_TYPE As Byte = 2, Optional ByVal TIME_FORMAT_TYPE As Byte = 0, Optional ByVal DATE_FORMAT_SEPARATOR As String = " ") As String
            ' Formats with VB Format, so month names (MMMM) and weekday names (dddd) follow
            ' the current culture.
            Try
                Dim VAR_DATE_FORMAT_VALUE As String = ""
                Dim VAR_TIME_FORMAT_VALUE As String = ""
                'Date Section
                If DATE_FORMAT_TYPE = 0 Then
                    VAR_DATE_FORMAT_VALUE = "yy" & DATE_FORMAT_SEPARATOR & "MM" & DATE_FORMAT_SEPARATOR & "dd"
                ElseIf DATE_FORMAT_TYPE = 1 Then
                    VAR_DATE_FORMAT_VALUE = "yy" & DATE_FORMAT_SEPARATOR & "MMMM" & DATE_FORMAT_SEPARATOR & "dd"
                ElseIf DATE_FORMAT_TYPE = 2 Then
                    ' The separator goes only between date parts. With an empty separator,
                    ' code 2 gives yyyyMMdd, which is eight digits.
                    VAR_DATE_FORMAT_VALUE = "yyyy" & DATE_FORMAT_SEPARATOR & "MM" & DATE_FORMAT_SEPARATOR & "dd"
                ElseIf DATE_FORMAT_TYPE = 3 Then
                    VAR_DATE_FORMAT_VALUE = "yyyy" & DATE_FORMAT_SEPARATOR & "MMMM" & DATE_FORMAT_SEPARATOR & "dd"
                ElseIf DATE_FORMAT_TYPE = 4 Then
                    VAR_DATE_FORMAT_VALUE = "MM" & DATE_FORMAT_SEPARATOR & "dd" & DATE_FORMAT_SEPARATOR & "yy"
                ElseIf DATE_FORMAT_TYPE = 5 Then
                    VAR_DATE_FORMAT_VALUE = "MM" & DATE_FORMAT_SEPARATOR & "dd" & DATE_FORMAT_SEPARATOR & "yyyy"
                ElseIf DATE_FORMAT_TYPE = 6 Then
                    VAR_DATE_FORMAT_VALUE = "MM" & DATE_FORMAT_SEPARATOR & "yy"
                ElseIf DATE_FORMAT_TYPE = 7 Then
                    VAR_DATE_FORMAT_VALUE = "MM" & DATE_FORMAT_SEPARATOR & "yyyy"
                ElseIf DATE_FORMAT_TYPE = 8 Then
                    VAR_DATE_FORMAT_VALUE = "MMMM" & DATE_FORMAT_SEPARATOR & "dd" & DATE_FORMAT_SEPARATOR & "yy"
                ElseIf DATE_FORMAT_TYPE = 9 Then
                    VAR_DATE_FORMAT_VALUE = "MMMM" & DATE_FORMAT_SEPARATOR & "dd" & DATE_FORMAT_SEPARATOR & "yyyy"
                ElseIf DATE_FORMAT_TYPE = 10 Then
                    ' Code 10 ignores DATE_FORMAT_SEPARATOR and always puts a space between
                    ' month name and year.
                    VAR_DATE_FORMAT_VALUE = "MMMM yy"
                ElseIf DATE_FORMAT_TYPE = 11 Then
                    VAR_DATE_FORMAT_VALUE = "MMMM" & DATE_FORMAT_SEPARATOR & "yyyy"
                ElseIf DATE_FORMAT_TYPE = 12 Then
                    VAR_DATE_FORMAT_VALUE = "dd" & DATE_FORMAT_SEPARATOR & "MM" & DATE_FORMAT_SEPARATOR & "yy"
                ElseIf DATE_FORMAT_TYPE = 13 Then
                    VAR_DATE_FORMAT_VALUE = "dd" & DATE_FORMAT_SEPARATOR & "MM" & DATE_FORMAT_SEPARATOR & "yyyy"
                ElseIf DATE_FORMAT_TYPE = 14 Then
                    VAR_DATE_FORMAT_VALUE = "dd" & DATE_FORMAT_SEPARATOR & "MMMM" & DATE_FORMAT_SEPARATOR & "yy"
                ElseIf DATE_FORMAT_TYPE = 15 Then
                    VAR_DATE_FORMAT_VALUE = "dd" & DATE_FORMAT_SEPARATOR & "MMMM" & DATE_FORMAT_SEPARATOR & "yyyy"
                ElseIf DATE_FORMAT_TYPE = 16 Then
                    VAR_DATE_FORMAT_VALUE = "dd" & DATE_FORMAT_SEPARATOR & "MM"
                ElseIf DATE_FORMAT_TYPE = 17 Then
                    VAR_DATE_FORMAT_VALUE = "dd" & DATE_FORMAT_SEPARATOR & "MMMM"
                ElseIf DATE_FORMAT_TYPE = 100 Then
                    VAR_DATE_FORMAT_VALUE = "yyyy"
                ElseIf DATE_FORMAT_TYPE = 101 Then
                    VAR_DATE_FORMAT_VALUE = "MM"
                ElseIf DATE_FORMAT_TYPE = 102 Then
                    VAR_DATE_FORMAT_VALUE = "MMMM"
                ElseIf DATE_FORMAT_TYPE = 103 Then
                    VAR_DATE_FORMAT_VALUE = "dd"
                ElseIf DATE_FORMAT_TYPE = 104 Then
                    VAR_DATE_FORMAT_VALUE = "dddd"
                ElseIf DATE_FORMAT_TYPE = 255 Then
                    VAR_DATE_FORMAT_VALUE = ""
                Else
                    ArgumentValidator.VAR_UNSUPPORTED_TYPE(DATE_FORMAT_TYPE, "DATE_FORMAT_TYPE")
                End If
                'Time Section
                If TIME_FORMAT_TYPE = 0 Then
                    ' ffffff gives six fractional digits. The 24-hour HH codes give only
                    ' digits plus ':' and '.', which VAR_NOW_ALPHA32 relies on when it strips
                    ' separators.
                    VAR_TIME_FORMAT_VALUE = "HH:mm:ss.ffffff"
                ElseIf TIME_FORMAT_TYPE = 1 Then
                    VAR_TIME_FORMAT_VALUE = "HH:mm:ss"
                ElseIf TIME_FORMAT_TYPE = 2 Then
                    VAR_TIME_FORMAT_VALUE = "HH:mm"
                ElseIf TIME_FORMAT_TYPE = 3 Then
                    ' tt adds the culture's AM/PM designator, which can be empty in some
                    ' cultures and then leaves a trailing space.
                    VAR_TIME_FORMAT_VALUE = "hh:mm:ss.ffffff tt"
                ElseIf TIME_FORMAT_TYPE = 4 Then
                    VAR_TIME_FORMAT_VALUE = "hh:mm:ss tt"
                ElseIf TIME_FORMAT_TYPE = 5 Then
                    VAR_TIME_FORMAT_VALUE = "hh:mm tt"
                ElseIf TIME_FORMAT_TYPE = 6 Then
                    VAR_TIME_FORMAT_VALUE = "hh tt"
                ElseIf TIME_FORMAT_TYPE = 100 Then
                    VAR_TIME_FORMAT_VALUE = "hh"
                ElseIf TIME_FORMAT_TYPE = 101 Then
                    VAR_TIME_FORMAT_VALUE = "HH"
                ElseIf TIME_FORMAT_TYPE = 102 Then
                    VAR_TIME_FORMAT_VALUE = "mm"
                ElseIf TIME_FORMAT_TYPE = 103 Then
                    VAR_TIME_FORMAT_VALUE = "ss"
                ElseIf TIME_FORMAT_TYPE = 104 Then
                    VAR_TIME_FORMAT_VALUE = "tt"
                ElseIf TIME_FORMAT_TYPE = 105 Then
                    VAR_TIME_FORMAT_VALUE = "ffffff"
                ElseIf TIME_FORMAT_TYPE = 255 Then
                    VAR_TIME_FORMAT_VALUE = ""
                Else
                    ArgumentValidator.VAR_UNSUPPORTED_TYPE(TIME_FORMAT_TYPE, "TIME_FORMAT_TYPE")
                End If
                'Return Section
                If Not VariableChecks.VAR_ISSET(DATE_TIME) Then Return ""
                ' When one code is 255, only the other part is formatted. When both are 255,
                ' the result is an empty string.
                If StringHelper.VAR_IS_BLANK(VAR_DATE_FORMAT_VALUE, False) OrElse StringHelper.VAR_IS_BLANK(VAR_TIME_FORMAT_VALUE, False) Then
                    If Not StringHelper.VAR_IS_BLANK(VAR_DATE_FORMAT_VALUE, False) Then Return Format(DATE_TIME, VAR_DATE_FORMAT_VALUE)
                    If Not StringHelper.VAR_IS_BLANK(VAR_TIME_FORMAT_VALUE, False) Then Return Format(DATE_TIME, VAR_TIME_FORMAT_VALUE)
                    Return ""
                Else
                    ' Date and time are always joined by a single space, whatever
                    ' DATE_FORMAT_SEPARATOR is. Example: codes 2 and 1 with separator "-" give
                    ' yyyy-MM-dd HH:mm:ss.
                    Return Format(DATE_TIME, VAR_DATE_FORMAT_VALUE & " " & VAR_TIME_FORMAT_VALUE)
                End If
            Catch ex As System.Exception
                ' Errors are logged and then rethrown to the caller.
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Verifies if string is valid DateTime format
        ''' </summary>
        ''' <param name="DATE_TIME">String containing DateTime value</param>
        ''' <param name="SQL_QUICK_CHECK">Runs "Len()" check on the given Data type, enable for SQL Queries.
        ''' Quick Check is designed to be used in a MySQL Query where FIX is not applied.
        ''' This check is not designed to verify structure of given Date format; it only checks the Data Type.
        ''' Given this feature code to this is based on experience: DateTime validity on this correlates to value characted length.
        ''' It exists to quickly outtake most invalid formats. 
        ''' If String length, or given date format is not normal.</param>
        ''' <returns>Boolean</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_DATE_IS_VALID(ByVal DATE_TIME As String, Optional ByVal SQL_QUICK_CHECK As Boolean = False) As Boolean
            Try
                If SQL_QUICK_CHECK Then
                    ' Passes only if the length is 8 to 32 and the value contains "-", or the
                    ' length is 20 to 22 and it contains "/". A 10-character value with "/" is
                    ' therefore rejected before parsing.
                    If (Len(DATE_TIME) > 32 OrElse Len(DATE_TIME) < 8 OrElse Not StringHelper.VAR_CONTAINS(DATE_TIME, "-", False)) AndAlso (Len(DATE_TIME) < 20 OrElse Len(DATE_TIME) > 22 OrElse Not StringHelper.VAR_CONTAINS(DATE_TIME, "/", False)) Then
                        Return False
                    End If
                End If
                ' Parsing uses the VB conversion with the current culture. Any failure falls
                ' into the Catch and returns False; nothing is rethrown here.
                Dim DT_TEST As DateTime = CType(DATE_TIME, DateTime)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns latest date fron date array
        ''' </summary>
        ''' <param name="DATE_TIME">Date to compare array</param>
        ''' <returns>Date</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_MAX(ByVal DATE_TIME() As DateTime) As DateTime
            ' Entries failing VAR_ISSET are skipped. The start value Nothing is
            ' DateTime.MinValue, which is also returned for an empty array or when no entry is
            ' set. The strict comparison keeps the first of equal values. A Nothing array
            ' throws, and the error is logged and rethrown.
            Try
                Dim VAR_COUNTER As Integer = 0
                Dim VAR_DATE_HOLD As DateTime = Nothing
                While DATE_TIME.Count > VAR_COUNTER
                    If VariableChecks.VAR_ISSET(DATE_TIME(VAR_COUNTER)) AndAlso (Not VariableChecks.VAR_ISSET(VAR_DATE_HOLD) OrElse VAR_DATE_HOLD < DATE_TIME(VAR_COUNTER)) Then
                        VAR_DATE_HOLD = DATE_TIME(VAR_COUNTER)
                    End If
                    VAR_COUNTER += 1
                End While
                Return VAR_DATE_HOLD
            Catch ex As System.Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns oldest date fron date array
        ''' </summary>
        ''' <param name="DATE_TIME">Date to compare array</param>
        ''' <returns>Date</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_MIN(ByVal DATE_TIME() As DateTime) As DateTime
            ' Same scan as VAR_MAX with the comparison reversed. Empty or all-unset input
            ' likewise returns DateTime.MinValue.
            Try
                Dim VAR_COUNTER As Integer = 0
                Dim VAR_DATE_HOLD As DateTime = Nothing
                While DATE_TIME.Count > VAR_COUNTER
                    If VariableChecks.VAR_ISSET(DATE_TIME(VAR_COUNTER)) AndAlso (Not VariableChecks.VAR_ISSET(VAR_DATE_HOLD) OrElse VAR_DATE_HOLD > DATE_TIME(VAR_COUNTER)) Then
                        VAR_DATE_HOLD = DATE_TIME(VAR_COUNTER)
                    End If
                    VAR_COUNTER += 1
                End While
                Return VAR_DATE_HOLD
            Catch ex As System.Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns Now() Visual Basic type Date value in specific format, but converts to ALPHA32 leaving only number values.
        ''' Should provide unique value from original date. Provides in format YearMonthDay HourMinuteSecondMilisecond
        ''' </summary>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_NOW_ALPHA32(Optional ByVal MAKE_IT_SHORT As Boolean = False) As String
            Try
                Dim VAR_DATE_TRIM As String = "" 'Date Value will be Ecoded
                Dim VAR_TIME_TRIM As String = "" 'Time Value will be Ecoded
                ' Now is read once so the date and time parts come from the same instant.
                ' Reading it twice could pair one day's date with the next day's time around
                ' midnight.
                Dim NOW_DateTime As DateTime = Now() 'Holding Now Value
                'Make Date and Clean for Conversion
                VAR_DATE_TRIM = VAR_TO_STRING(NOW_DateTime, , 255, "")
                VAR_DATE_TRIM = Replace(VAR_DATE_TRIM, ":", "")
                VAR_DATE_TRIM = Replace(VAR_DATE_TRIM, ".", "")
                VAR_DATE_TRIM = Replace(VAR_DATE_TRIM, " ", "")
                VAR_DATE_TRIM = NumberHelper.VAR_TO_ALPHA32(VbConversions.NVALL(VAR_DATE_TRIM, ""), "0"c, 0)
                'Make Time and Clean for Conversion
                If Not MAKE_IT_SHORT Then
                    ' Full form becomes HHmmssffffff after separators are removed, twelve
                    ' digits. Short form becomes HHmmss, six digits, so codes made within the
                    ' same second are equal.
                    VAR_TIME_TRIM = VAR_TO_STRING(NOW_DateTime, 255, 0, "")
                Else
                    VAR_TIME_TRIM = _DATETIME.VAR_TO_STRING(NOW_DateTime, 255, 1, "")
                End If
                VAR_TIME_TRIM = Replace(VAR_TIME_TRIM, ":", "")
                VAR_TIME_TRIM = Replace(VAR_TIME_TRIM, ".", "")
                VAR_TIME_TRIM = Replace(VAR_TIME_TRIM, " ", "")
                VAR_TIME_TRIM = NumberHelper.VAR_TO_ALPHA32(VbConversions.NVALL(VAR_TIME_TRIM, ""), "0"c, 0)
                ' Date and time are converted separately and concatenated, so the total length
                ' depends on each converted part.
                Return VAR_DATE_TRIM + VAR_TIME_TRIM
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class
End Class
