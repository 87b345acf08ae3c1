' Holds shared date-range helpers for WinForms pickers. CTL_SET_VALUE clamps a value into a
' DateTimePicker's allowed range before assigning it. _DATESET defines numeric range flags and
' fills a ComboBox with them. It then turns either the combo's selection or an explicit flag into
' From/To picker values, using week, month and year helpers. The combo stores each flag's string
' form as its value, and CTL_DATESET_ASSIGN parses it back to a number.
Partial Public Class NETOC
    Public Class DateColumnConverter

        ''' <summary>
        ''' Any value that VAR_DATE_VAL turns into a date is clamped before assignment.
        ''' DateTimePicker.Value throws when given a date outside MinDate..MaxDate, so writing it
        ''' directly could fail.
        ''' </summary>
        Public Shared Sub CTL_SET_VALUE(ByVal DTP_CONTROL As DateTimePicker, ByVal DATETIME_VALUE As Object)
            ' control
            If DTP_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DTP_CONTROL", False)))

            ' process
            Try
                Dim PROCESS_DATE As DateTime = Toolkit._DATETIME.VAR_DATE_VAL(DATETIME_VALUE, Nothing)

                ' Example: a value before the picker's MinDate becomes MinDate, and one after
                ' MaxDate becomes MaxDate. Anything in between is kept as is.
                If PROCESS_DATE < DTP_CONTROL.MinDate Then PROCESS_DATE = DTP_CONTROL.MinDate
                If PROCESS_DATE > DTP_CONTROL.MaxDate Then PROCESS_DATE = DTP_CONTROL.MaxDate

                DTP_CONTROL.Value = PROCESS_DATE
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

        Public Class _DATESET

            ''' <summary>
            ''' Each flag is stored in the combo as its ToString form and compared as an Integer in
            ''' CTL_DATESET_ASSIGN. Changing a value here changes both the stored item value and the
            ''' branch that reacts to it.
            ''' </summary>
            Public Shared ReadOnly FLAG_TODAY As Integer = 1
            Public Shared ReadOnly FLAG_YESTERDAY As Integer = 2
            Public Shared ReadOnly FLAG_THIS_WEEK As Integer = 3
            Public Shared ReadOnly FLAG_LAST_WEEK As Integer = 4
            Public Shared ReadOnly FLAG_THIS_MONTH As Integer = 5
            Public Shared ReadOnly FLAG_LAST_MONTH As Integer = 6
            Public Shared ReadOnly FLAG_THIS_YEAR As Integer = 7
            Public Shared ReadOnly FLAG_LAST_YEAR As Integer = 8
            Public Shared ReadOnly FLAG_ANY_DATE As Integer = 9
            Public Shared ReadOnly FLAG_RECENT_MONTH As Integer = 10
            Public Shared ReadOnly FLAG_RECENT_YEAR As Integer = 20

            Public Shared Sub CTL_CREATE_LIST(ByVal COMBOBOX_CONTROL As ComboBox)
                ' control
                If COMBOBOX_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBOBOX_CONTROL", False)))

                ' process
                Try
                    ' While the list is filled, the combo stays disabled. CTL_DATESET_ASSIGN exits
                    ' at once for a disabled combo, so any selection change raised during filling
                    ' does not touch the pickers.
                    COMBOBOX_CONTROL.Enabled = False
                    NETOC.ComboBoxHelper.CTL_CLEAR(COMBOBOX_CONTROL)

                    ' Items appear in the order they are added, so "Recent Months" (flag 10) sits
                    ' between "Last Month" and "This Year" regardless of flag value.
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_TODAY.ToString, "Today", True, False, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_YESTERDAY.ToString, "Yesterday", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_THIS_WEEK.ToString, "This Week", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_LAST_WEEK.ToString, "Last Week", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_THIS_MONTH.ToString, "This Month", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_LAST_MONTH.ToString, "Last Month", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_RECENT_MONTH.ToString, "Recent Months", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_THIS_YEAR.ToString, "This Year", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_LAST_YEAR.ToString, "Last Year", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_RECENT_YEAR.ToString, "Recent Years", True, True, False)
                    NETOC.ComboBoxHelper.CTL_ADD(COMBOBOX_CONTROL, FLAG_ANY_DATE.ToString, "Any Date", True, True, False)

                    COMBOBOX_CONTROL.Enabled = True
                    ' The combo is re-enabled before the default is selected. A CTL_DATESET_ASSIGN
                    ' call triggered by this selection therefore passes the Enabled check and
                    ' applies "This Week".
                    COMBOBOX_CONTROL.SelectedValue = FLAG_THIS_WEEK.ToString
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' The flag comes from the combo's selected value when a combo is given; this overrides
            ''' DATESET_FLAG. Otherwise DATESET_FLAG is used as passed.
            ''' </summary>
            Public Shared Sub CTL_DATESET_ASSIGN(ByVal FROM_DTP As DateTimePicker, ByVal TO_DTP As DateTimePicker, Optional ByVal COMBOBOX_CONTROL As ComboBox = Nothing, Optional ByVal DATESET_FLAG As Integer = -1)
                ' view
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FROM_DTP, "FROM_DTP")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TO_DTP, "TO_DTP")

                ' control
                Dim _NULL_COUNT As Integer

                ' Without a combo, the flag must be positive. Calling with neither a combo nor a
                ' positive flag raises a NullReferenceException naming COMBOBOX_CONTROL.
                If COMBOBOX_CONTROL Is Nothing AndAlso DATESET_FLAG <= 0 Then
                    _NULL_COUNT = 1
                Else
                    _NULL_COUNT = 0
                End If

                If _NULL_COUNT <> 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBOBOX_CONTROL", False)))
                ' A disabled combo means the list is being filled, so the call silently does
                ' nothing.
                If COMBOBOX_CONTROL IsNot Nothing AndAlso COMBOBOX_CONTROL.Enabled = False Then Exit Sub

                ' process
                Try
                    ' The pickers' Enabled states are saved here and restored after assignment, so
                    ' a picker that was disabled before the call stays disabled.
                    Dim _FROM_ENABLED As Boolean = FROM_DTP.Enabled
                    Dim _TO_ENABLED As Boolean = TO_DTP.Enabled

                    If COMBOBOX_CONTROL IsNot Nothing Then DATESET_FLAG = Toolkit.NumberHelper.VAR_NUMBER_VALUE(COMBOBOX_CONTROL.SelectedValue, "")

                    FROM_DTP.Enabled = False
                    TO_DTP.Enabled = False

                    ' A flag matching no branch, such as 0 or 11, leaves both pickers unchanged.
                    If DATESET_FLAG = FLAG_TODAY Then
                        ' Here a Date is concatenated with text. VB's Date-to-string conversion
                        ' omits a midnight time, so the text is the date plus the given time. It
                        ' is parsed back to a Date under the current culture on assignment, giving
                        ' start and end of today.
                        FROM_DTP.Value = DateAndTime.Now.Date & " 00:00:00.0000000"
                        TO_DTP.Value = DateAndTime.Now.Date & " 23:59:59.9999999"
                    ElseIf DATESET_FLAG = FLAG_YESTERDAY Then
                        FROM_DTP.Value = DateAndTime.Now.AddDays(-1).Date & " 00:00:00.0000000"
                        TO_DTP.Value = DateAndTime.Now.AddDays(-1).Date & " 23:59:59.9999999"
                    ElseIf DATESET_FLAG = FLAG_THIS_WEEK Then
                        AssignWeek(FROM_DTP, TO_DTP, 0)
                    ElseIf DATESET_FLAG = FLAG_LAST_WEEK Then
                        AssignWeek(FROM_DTP, TO_DTP, -1)
                    ElseIf DATESET_FLAG = FLAG_THIS_MONTH Then
                        CTL_MONTH(FROM_DTP, TO_DTP, 0)
                    ElseIf DATESET_FLAG = FLAG_LAST_MONTH Then
                        CTL_MONTH(FROM_DTP, TO_DTP, -1)
                    ElseIf DATESET_FLAG = FLAG_RECENT_MONTH Then
                        ' AddMonths clamps the day, so on 31 May three months back gives the last
                        ' day of February, which is still in the intended start month.
                        FROM_DTP.Value = Toolkit._DATETIME.VAR_BEGIN_OF_MONTH(DateAndTime.Now.AddMonths(-3).Date)
                        TO_DTP.Value = Toolkit._DATETIME.VAR_END_OF_MONTH(DateAndTime.Now)
                    ElseIf DATESET_FLAG = FLAG_THIS_YEAR Then
                        CTL_YEAR(FROM_DTP, TO_DTP, 0)
                    ElseIf DATESET_FLAG = FLAG_LAST_YEAR Then
                        CTL_YEAR(FROM_DTP, TO_DTP, -1)
                    ElseIf DATESET_FLAG = FLAG_RECENT_YEAR Then
                        ' The Date constructor's last argument is milliseconds. In year Y this
                        ' spans 1 January of Y-3 through 31 December of Y at 23:59:59.999, which
                        ' is four calendar years.
                        FROM_DTP.Value = New Date(DateAndTime.Now.AddYears(-3).Year, 1, 1, 0, 0, 0, 0)
                        TO_DTP.Value = New Date(DateAndTime.Now.Year, 12, 31, 23, 59, 59, 999)
                    ElseIf DATESET_FLAG = FLAG_ANY_DATE Then
                        ' "Any date" opens the range to the full span each picker allows.
                        FROM_DTP.Value = FROM_DTP.MinDate
                        TO_DTP.Value = TO_DTP.MaxDate
                    End If

                    FROM_DTP.Enabled = _FROM_ENABLED
                    TO_DTP.Enabled = _TO_ENABLED
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' WEEK_ADD shifts today by whole weeks (-1 means 7 days back) before the range is
            ''' computed, with Sunday passed as the week start. The helper's result is read as a
            ''' two-element array: element 0 is the start, element 1 the end.
            ''' </summary>
            Public Shared Sub AssignWeek(ByVal FROM_DTP As DateTimePicker, ByVal TO_DTP As DateTimePicker, Optional ByVal WEEK_ADD As Integer = 0)
                ' control
                If FROM_DTP Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("FROM_DTP", False)))
                If TO_DTP Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("TO_DTP", False)))

                ' process
                Try
                    Dim DTM_RANGE() As Date = Toolkit._DATETIME.VAR_WEEK_RANGE(DateAndTime.Now.AddDays(WEEK_ADD * 7), DayOfWeek.Sunday)

                    FROM_DTP.Value = DTM_RANGE(0)
                    TO_DTP.Value = DTM_RANGE(1)
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            Public Shared Sub CTL_MONTH(ByVal FROM_DTP As DateTimePicker, ByVal TO_DTP As DateTimePicker, Optional ByVal MONTH_ADD As Integer = 0)
                ' control
                If FROM_DTP Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("FROM_DTP", False)))
                If TO_DTP Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("TO_DTP", False)))

                ' process
                Try
                    ' AddMonths clamps the day, so -1 on 31 March gives the last day of February.
                    ' The range is therefore built for the previous month and never skips one.
                    Dim DTM_RANGE() As Date = Toolkit._DATETIME.VAR_MONTH_RANGE(DateAndTime.Now.AddMonths(MONTH_ADD))

                    FROM_DTP.Value = DTM_RANGE(0)
                    TO_DTP.Value = DTM_RANGE(1)
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            Public Shared Sub CTL_YEAR(ByVal FROM_DTP As DateTimePicker, ByVal TO_DTP As DateTimePicker, Optional ByVal YEAR_ADD As Integer = 0)
                ' control
                If FROM_DTP Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("FROM_DTP", False)))
                If TO_DTP Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("TO_DTP", False)))

                ' process
                Try
                    ' AddYears clamps 29 February to 28 February, so -1 from a leap day still
                    ' lands in the previous year.
                    Dim DTM_RANGE() As Date = Toolkit._DATETIME.VAR_YEAR_RANGE(DateAndTime.Now.AddYears(YEAR_ADD))

                    FROM_DTP.Value = DTM_RANGE(0)
                    TO_DTP.Value = DTM_RANGE(1)
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

        End Class

    End Class
End Class
