' Toolkit nests two helper classes: _COLOR turns a Color into an "#RRGGBB" string, and _DATETIME
' works out interval differences, day and month boundaries, year, month and week ranges, and
' converts loose input into a DateTime. Several boundary methods write a timestamp as text and
' read it back with CDate, so they rely on the current culture accepting what was written. The
' String overloads of the day-boundary methods go through VAR_DATE_VAL, which returns a fallback
' date instead of throwing on bad input. Most methods log failures through Logger.VAR_REPORT_ERROR
' and rethrow, but VAR_DATE_VAL only logs or swallows and never rethrows.
Partial Public Class Toolkit

	Partial Public Class _COLOR

		Public Shared Function VAR_TO_HEX(ByVal COLOR_VAL As System.Drawing.Color) As String

			Try
				' Alpha is dropped and each channel becomes two uppercase hex digits, so R=255,
				' G=10, B=200 gives "#FF0AC8".
				Return String.Format("#{0:X2}{1:X2}{2:X2}", COLOR_VAL.R, COLOR_VAL.G, COLOR_VAL.B)
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try

		End Function

	End Class

	Partial Public Class _DATETIME

		''' <summary>
		''' VAR_DATEDIFF accepts only these seven codes; any other value, such as 1 or 3, reaches
		''' its final Else and throws.
		''' </summary>
		Public Const DATE_INTERVAL_YEAR As Integer = &H0
		Public Const DATE_INTERVAL_MONTH As Integer = &H2
		Public Const DATE_INTERVAL_DAY As Integer = &H4
		Public Const DATE_INTERVAL_HOUR As Integer = &H7
		Public Const DATE_INTERVAL_MINUTES As Integer = &H8
		Public Const DATE_INTERVAL_SECOND As Integer = &H9
		Public Const DATE_INTERVAL_MILLISECOND As Integer = &HA

		''' <summary>
		''' Codes 0x00 to 0x11 name combined day, month and year layouts, codes from 0x64 name a
		''' single component, and 0xFF marks the date as hidden.
		''' </summary>
		Public Const FORMAT_DATE_YY_MM_DD As Byte = &H0
		Public Const FORMAT_DATE_YY_MMMM_DD As Byte = &H1
		Public Const FORMAT_DATE_YYYY_MM_DD As Byte = &H2
		Public Const FORMAT_DATE_YYYY_MMMM_DD As Byte = &H3
		Public Const FORMAT_DATE_MM_DD_YY As Byte = &H4
		Public Const FORMAT_DATE_MM_DD_YYYY As Byte = &H5
		Public Const FORMAT_DATE_MM_YY As Byte = &H6
		Public Const FORMAT_DATE_MM_YYYY As Byte = &H7
		Public Const FORMAT_DATE_MMMM_DD_YY As Byte = &H8
		Public Const FORMAT_DATE_MMMM_DD_YYYY As Byte = &H9
		Public Const FORMAT_DATE_MMMM_YY As Byte = &HA
		Public Const FORMAT_DATE_MMMM_YYYY As Byte = &HB
		Public Const FORMAT_DATE_DD_MM_YY As Byte = &HC
		Public Const FORMAT_DATE_DD_MM_YYYY As Byte = &HD
		Public Const FORMAT_DATE_DD_MMMM_YY As Byte = &HE
		Public Const FORMAT_DATE_DD_MMMM_YYYY As Byte = &HF
		Public Const FORMAT_DATE_DD_MM As Byte = &H10
		Public Const FORMAT_DATE_DD_MMMM As Byte = &H11
		Public Const FORMAT_DATE_YEAR_ONLY As Byte = &H64
		Public Const FORMAT_DATE_MONTH_SHORT_ONLY As Byte = &H65
		Public Const FORMAT_DATE_MONTH_LONG_ONLY As Byte = &H66
		Public Const FORMAT_DATE_DAY_ONLY As Byte = &H67
		Public Const FORMAT_DATE_WEEK_ONLY As Byte = &H68
		Public Const FORMAT_DATE_HIDDEN As Byte = &HFF

		''' <summary>
		''' The time codes use the same grouping: low values for combined layouts, 0x64 upward for a
		''' single part, and 0xFF for hidden.
		''' </summary>
		Public Const FORMAT_TIME_HH_mm_ss_ffffff As Byte = &H0
		Public Const FORMAT_TIME_HH_mm_ss As Byte = &H1
		Public Const FORMAT_TIME_HH_mm As Byte = &H2
		Public Const FORMAT_TIME_hh_mm_ss_ffffff_tt As Byte = &H3
		Public Const FORMAT_TIME_hh_mm_ss_tt As Byte = &H4
		Public Const FORMAT_TIME_hh_mm_tt As Byte = &H5
		Public Const FORMAT_TIME_hh_tt As Byte = &H6
		Public Const FORMAT_TIME_HOUR_12_ONLY As Byte = &H64
		Public Const FORMAT_TIME_HOUR_24_ONLY As Byte = &H65
		Public Const FORMAT_TIME_MUNITE_ONLY As Byte = &H66
		Public Const FORMAT_TIME_SECONDS_ONLY As Byte = &H67
		Public Const FORMAT_TIME_AM_PM_ONLY As Byte = &H68
		Public Const FORMAT_TIME_MILISECONDS_ONLY As Byte = &H69
		Public Const FORMAT_TIME_HIDDEN As Byte = &HFF

		''' <summary>
		''' Returns the distance between the two moments in the chosen unit, with Math.Abs making
		''' argument order irrelevant.
		''' </summary>
		Public Shared Function VAR_DATEDIFF(ByVal DATE_INTERVAL As Integer, ByVal DATETIME_1 As DateTime, DATETIME_2 As DateTime) As Long
			Try
				If DATE_INTERVAL = DATE_INTERVAL_YEAR Then
					' DateDiff counts calendar year boundaries rather than elapsed time, so 31 Dec
					' 23:59 to 1 Jan 00:00 gives 1.
					VAR_DATEDIFF = Math.Abs(DateDiff(DateInterval.Year, DATETIME_1, DATETIME_2))
				ElseIf DATE_INTERVAL = DATE_INTERVAL_MONTH Then
					VAR_DATEDIFF = Math.Abs(DateDiff(DateInterval.Month, DATETIME_1, DATETIME_2))
				ElseIf DATE_INTERVAL = DATE_INTERVAL_DAY Then
					VAR_DATEDIFF = Math.Abs(DateDiff(DateInterval.Day, DATETIME_1, DATETIME_2))
				ElseIf DATE_INTERVAL = DATE_INTERVAL_HOUR Then
					VAR_DATEDIFF = Math.Abs(DateDiff(DateInterval.Hour, DATETIME_1, DATETIME_2))
				ElseIf DATE_INTERVAL = DATE_INTERVAL_MINUTES Then
					VAR_DATEDIFF = Math.Abs(DateDiff(DateInterval.Minute, DATETIME_1, DATETIME_2))
				ElseIf DATE_INTERVAL = DATE_INTERVAL_SECOND Then
					VAR_DATEDIFF = Math.Abs(DateDiff(DateInterval.Second, DATETIME_1, DATETIME_2))
				ElseIf DATE_INTERVAL = DATE_INTERVAL_MILLISECOND Then
					' DateDiff has no millisecond unit, so the later value is subtracted from the
					' earlier to keep the TimeSpan positive, and the Double TotalMilliseconds is
					' rounded when stored in the Long result.
					If DATETIME_1 > DATETIME_2 Then
						VAR_DATEDIFF = (DATETIME_1 - DATETIME_2).TotalMilliseconds
					Else
						VAR_DATEDIFF = (DATETIME_2 - DATETIME_1).TotalMilliseconds
					End If
				Else
					' Thrown inside the Try, so the Catch below logs it before rethrowing.
					Throw New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("DATE_INTERVAL : " & DATE_INTERVAL, False))
				End If
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		Public Shared Function VAR_BEGIN_OF_DAY(ByVal DATE_VAL As String) As DateTime
			Call ArgumentValidator.VAR_VALIDATE_NULL(DATE_VAL, NameOf(DATE_VAL))

			Try
				' VAR_DATE_VAL does not throw on unreadable text but returns its default fallback,
				' DateTime.MinValue, so a bad string yields midnight of 1 Jan year 1.
				Return VAR_BEGIN_OF_DAY(VAR_DATE_VAL(DATE_VAL))
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		Public Shared Function VAR_BEGIN_OF_DAY(ByVal DATE_VAL As DateTime) As DateTime
			Call ArgumentValidator.VAR_VALIDATE_NULL(DATE_VAL, NameOf(DATE_VAL))

			Try
				' Writes the date part as text and re-parses it with midnight appended, which
				' drops the time of day.
				VAR_BEGIN_OF_DAY = CDate(Format(DATE_VAL, "yyyy-MM-dd") & " 00:00:00.000000")
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		Public Shared Function VAR_END_OF_DAY(ByVal DATE_VAL As String) As DateTime
			Call ArgumentValidator.VAR_VALIDATE_NULL(DATE_VAL, NameOf(DATE_VAL))

			Try
				Return VAR_END_OF_DAY(VAR_DATE_VAL(DATE_VAL))
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		Public Shared Function VAR_END_OF_DAY(ByVal DATE_VAL As DateTime) As DateTime
			Call ArgumentValidator.VAR_VALIDATE_NULL(DATE_VAL, NameOf(DATE_VAL))

			Try
				' Six fractional digits stop at 23:59:59.999999, so a time inside that day's final
				' microsecond compares greater than the result; the range methods below append
				' seven digits instead.
				VAR_END_OF_DAY = CDate(Format(DATE_VAL, "yyyy-MM-dd") & " 23:59:59.999999")
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		Public Shared Function VAR_BEGIN_OF_MONTH(ByVal DATE_VAL As DateTime) As DateTime
			Call ArgumentValidator.VAR_VALIDATE_NULL(DATE_VAL, NameOf(DATE_VAL))

			Try
				Return New DateTime(DATE_VAL.Year, DATE_VAL.Month, 1, 0, 0, 0, 0)
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		Public Shared Function VAR_END_OF_MONTH(ByVal DATE_VAL As DateTime) As DateTime
			Call ArgumentValidator.VAR_VALIDATE_NULL(DATE_VAL, NameOf(DATE_VAL))

			Try
				' Starting from day 1 before AddMonths avoids month-end clamping; 10 Feb 2024
				' becomes 1 Feb 23:59:59.999, then 1 Mar, then 29 Feb 23:59:59.999.
				Dim MID_DATE As New DateTime(DATE_VAL.Year, DATE_VAL.Month, 1, 23, 59, 59, 999)
				Return MID_DATE.AddMonths(1).AddDays(-1)
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		Public Shared Function VAR_CHANGE_TIME(ByVal DATE_VAL As DateTime, ByVal TIME_VAL As String) As DateTime
			Call ArgumentValidator.VAR_VALIDATE_NULL(TIME_VAL, NameOf(TIME_VAL))
			' The colon check sits outside the Try, so this error is not logged by the Catch
			' below.
			If StringHelper.VAR_CONTAINS(TIME_VAL, ":", False) = False Then Throw _ERROR.VAR_RAISERROR(New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT(NameOf(TIME_VAL), "System Time Format (HH:mm:ss)", False)))

			Try
				' Month and day are not zero-padded, so 5 Mar 2024 with "14:30" becomes "2024-3-5
				' 14:30" and is parsed by CDate in the current culture.
				Return CDate(DATE_VAL.Year & "-" & DATE_VAL.Month & "-" & DATE_VAL.Day & " " & TIME_VAL)
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Year Range (Begining : 01 Jan of Year / End : LAST 31 DECEMBER of YEAR)
		''' </summary>
		''' <param name="REFERRED_DATETIME">PARENT DATE</param>
		Public Shared Function VAR_YEAR_RANGE(Optional ByVal REFERRED_DATETIME As DateTime = Nothing) As DateTime()
			Try
				' Nothing for a DateTime is DateTime.MinValue, so an explicit MinValue argument is
				' also replaced by the current time.
				If REFERRED_DATETIME = Nothing Then REFERRED_DATETIME = Now

				Dim DATETIME_BEGIN As DateTime = CDate(REFERRED_DATETIME.Year & "-01-01 00:00:00.0000000")
				' One year ahead minus one day gives 31 Dec; its date text, joined with seven
				' fractional digits, parses back to the day's last tick.
				Dim DATETIME_END As DateTime = CDate(DATETIME_BEGIN.AddYears(1).AddDays(-1).Date & " 23:59:59.9999999")

				Return {DATETIME_BEGIN, DATETIME_END}
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Month Range (Begining : 1st Day of Month MM / End : LAST Day of Month MM ///// Example : 01 Jan to 31 Jan)
		''' </summary>
		''' <param name="REFERRED_DATETIME">PARENT DATE</param>
		Public Shared Function VAR_MONTH_RANGE(Optional ByVal REFERRED_DATETIME As DateTime = Nothing) As DateTime()
			Try
				If REFERRED_DATETIME = Nothing Then REFERRED_DATETIME = Now

				Dim DATETIME_TEMP As New DateTime(REFERRED_DATETIME.Year, REFERRED_DATETIME.Month, 1)
				Dim DATETIME_BEGIN As DateTime = CDate(DATETIME_TEMP.Date & " 00:00:00.0000000")
				' Adding a month to the 1st and stepping back a day finds the month's last day, so
				' 15 Feb 2024 gives 1 Feb 00:00 to 29 Feb 23:59:59.9999999.
				DATETIME_TEMP = DATETIME_BEGIN.AddMonths(1).AddDays(-1)
				Dim DATETIME_END As DateTime = CDate(DATETIME_TEMP.Date & " 23:59:59.9999999")
				Return {DATETIME_BEGIN, DATETIME_END}
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		''' <summary>
		''' Week Range (Begining : Sunday of the week / End : Saturday of the week)
		''' </summary>
		''' <param name="REFERRED_DATETIME">PARENT DATE</param>
		Public Shared Function VAR_WEEK_RANGE(Optional ByVal REFERRED_DATETIME As DateTime = Nothing, Optional BEGINNING_DAY_OF_WEEK As DayOfWeek = DayOfWeek.Sunday) As DateTime()
			Try
				If REFERRED_DATETIME = Nothing Then REFERRED_DATETIME = Now

				' Days back to the chosen first weekday: a Wednesday (3) with a Monday (1) start
				' gives 2, while a Sunday (0) gives -1, wrapped to 6 so the range starts on the
				' previous Monday.
				Dim DAY_OF_WEEK As Integer = REFERRED_DATETIME.DayOfWeek - BEGINNING_DAY_OF_WEEK
				If DAY_OF_WEEK < 0 Then DAY_OF_WEEK += 7

				Dim MID_TEMP As DateTime = REFERRED_DATETIME.AddDays(-1 * DAY_OF_WEEK)
				Dim DATETIME_BEGIN As DateTime = CDate(MID_TEMP.Date & " 00:00:00.0000000")
				MID_TEMP = DATETIME_BEGIN.AddDays(6)
				Dim DATETIME_END As DateTime = CDate(MID_TEMP.Date & " 23:59:59.9999999")
				Return {DATETIME_BEGIN, DATETIME_END}
			Catch ex As Exception
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
				Throw ex
			End Try
		End Function

		''' <summary>
		''' DateTime input is returned unchanged, and text is tried against fixed en-US layouts
		''' before a culture-dependent CDate parse; on failure SET_DATE_IF_FAILED comes back, which
		''' defaults to DateTime.MinValue.
		''' </summary>
		Public Shared Function VAR_DATE_VAL(ByVal DATE_TIME As Object, Optional ByVal SET_DATE_IF_FAILED As DateTime = Nothing) As DateTime
			Try
				' This seed is never returned, since TryParseExact overwrites its out argument on
				' both success and failure.
				Dim DATE_VALUE As DateTime = CDate("1000-01-01 00:00:00.000000")

				If TypeOf (DATE_TIME) Is DateTime Then
					VAR_DATE_VAL = DirectCast(DATE_TIME, DateTime)
				Else
					' Any object that is neither a DateTime nor a String fails this cast and falls
					' to the InvalidCastException handler.
					Dim STR_DATE = DirectCast(DATE_TIME, String)
					Dim FORMAT_ARR() = {
						"MM/dd/yyyy hh:mm:ss.fffffff tt", "MM/dd/yyyy hh:mm:ss.ffffff tt", "MM/dd/yyyy hh:mm:ss.fff tt", "MM/dd/yyyy hh:mm:ss tt",
						"MM/dd/yyyy hh.mm.ss.fffffff tt", "MM/dd/yyyy hh.mm.ss.ffffff tt", "MM/dd/yyyy hh.mm.ss.fff tt", "MM/dd/yyyy hh.mm.ss tt",
						"MM/dd/yyyy HH:mm:ss.fffffff", "MM/dd/yyyy HH:mm:ss.ffffff", "MM/dd/yyyy HH:mm:ss.fff", "MM/dd/yyyy HH:mm:ss",
						"MM/dd/yyyy HH.mm.ss.fffffff", "MM/dd/yyyy HH.mm.ss.ffffff", "MM/dd/yyyy HH.mm.ss.fff", "MM/dd/yyyy HH.mm.ss",
						"yyyy-MM-dd hh:mm:ss.fffffff tt", "yyyy-MM-dd hh:mm:ss.ffffff tt", "yyyy-MM-dd hh:mm:ss.fff tt", "yyyy-MM-dd hh:mm:ss tt",
						"yyyy-MM-dd hh.mm.ss.fffffff tt", "yyyy-MM-dd hh.mm.ss.ffffff tt", "yyyy-MM-dd hh.mm.ss.fff tt", "yyyy-MM-dd hh.mm.ss tt",
						"yyyy-MM-dd HH:mm:ss.fffffff", "yyyy-MM-dd HH:mm:ss.ffffff", "yyyy-MM-dd HH:mm:ss.fff", "yyyy-MM-dd HH:mm:ss",
						"yyyy-MM-dd HH.mm.ss.fffffff", "yyyy-MM-dd HH.mm.ss.ffffff", "yyyy-MM-dd HH.mm.ss.fff", "yyyy-MM-dd HH.mm.ss", "yyyy-MM-dd"
					}
					' The layouts need two-digit month and day, so "2024-03-05 14:30:00" matches
					' here while "3/5/2024" goes on to CDate; on a match DATE_VALUE already holds
					' the result, leaving this branch empty.
					If DateTime.TryParseExact(STR_DATE, FORMAT_ARR, New System.Globalization.CultureInfo("en-US"), Globalization.DateTimeStyles.None, DATE_VALUE) Then

					Else
						DATE_VALUE = CDate(DirectCast(DATE_TIME, String))
					End If

					VAR_DATE_VAL = DATE_VALUE
				End If

			Catch ex As InvalidCastException
				' CDate also raises InvalidCastException for text it cannot read, so both
				' unparsable strings and wrong types return the fallback here without logging.
				VAR_DATE_VAL = SET_DATE_IF_FAILED
			Catch ex As Exception
				' Any other exception is logged at moderate level but still returns the fallback
				' instead of rethrowing.
				Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
				VAR_DATE_VAL = SET_DATE_IF_FAILED
			End Try
		End Function

	End Class

End Class
