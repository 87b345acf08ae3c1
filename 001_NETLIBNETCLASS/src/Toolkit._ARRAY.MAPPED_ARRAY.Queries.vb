' Adds logging, DataSet conversion and loading from a DataSet, a form control or a grid row to
' MAPPED_ARRAY. Shared helpers pull one key's value out of every MAPPED_ARRAY in a list into a
' typed array, one slot per entry. MAPPED_ARRAY_LIST turns a list into newline-separated text,
' parses that text back, and finds entries by key and value. The Control and DataGridViewRow
' loaders first build a DataSet and pass it to the DataSet loader, which is the only place here
' where values are written with VAR_SET. Each Try block logs the caught exception at
' eLOG_LEVEL.LOW through Toolkit.Logger and rethrows it, so callers still see the failure.
Partial Public Class Toolkit

	Partial Public Class _ARRAY

		Partial Public Class MAPPED_ARRAY

#Region "FUNCTION"
			''' <summary>
			''' Writes one VAR_COMMENTS line per key, in VAR_KEYS order, after VAR_IS_VALID has
			''' confirmed the structure. A blank LOG_TITLE puts "[index] : key" in the header and
			''' the bare value in the message. A non-blank title becomes the header, and the index
			''' and key move into the message instead.
			''' </summary>
			Public Sub VAR_LOG(LOG_TITLE As String, Optional KEEP_LINE_SHORT As Boolean = False, Optional ADD_LINE_BREAKS_IF_GREATER_THAN As Integer = 2)
				If VAR_IS_VALID() = False Then Throw Toolkit._ERROR.VAR_RAISERROR(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))
				Try
					Dim CONTENT() As String = Nothing
					Dim LOG_HEADER As String = ""
					Dim LOG_VALUE As String = ""
					Dim COUNTER As Long = 0
					Dim MAPPED_KEY() As String = VAR_KEYS()

					' COUNTER starts at 0, so every key is logged, and the loop leaves COUNTER
					' equal to the key count.
					While MAPPED_KEY.Count > COUNTER
						' An unset value is logged as the literal text "NULL" rather than being
						' converted with ToString.
						If Toolkit.VariableChecks.VAR_ISSET(VAR_READ(MAPPED_KEY(COUNTER))) = False Then
							LOG_HEADER = VAR_LOG_HEADER(LOG_TITLE, COUNTER, MAPPED_KEY(COUNTER))
							LOG_VALUE = VAR_LOG_VALUE(LOG_TITLE, "NULL", COUNTER, MAPPED_KEY(COUNTER))
						Else
							If Toolkit.StringHelper.VAR_IS_BLANK(VAR_READ(MAPPED_KEY(COUNTER)).ToString, False) = False Then
								' A stored value that is already a preformatted log line, meaning
								' exactly one LOG_DIVIDER_FLAG so that Split yields two parts, is
								' logged as its own header and message. Any other part count falls
								' back to the title, index and key formatting.
								CONTENT = Split(VAR_READ(MAPPED_KEY(COUNTER)).ToString, Toolkit.Logger.LOG_DIVIDER_FLAG)
								If CONTENT.Count <> 2 Then
									LOG_HEADER = VAR_LOG_HEADER(LOG_TITLE, COUNTER, MAPPED_KEY(COUNTER))
									LOG_VALUE = VAR_LOG_VALUE(LOG_TITLE, VAR_READ(MAPPED_KEY(COUNTER)).ToString, COUNTER, MAPPED_KEY(COUNTER))
								Else
									LOG_HEADER = CONTENT(0)
									LOG_VALUE = CONTENT(1)
								End If
							Else
								LOG_HEADER = VAR_LOG_HEADER(LOG_TITLE, COUNTER, MAPPED_KEY(COUNTER))
								LOG_VALUE = VAR_LOG_VALUE(LOG_TITLE, "", COUNTER, MAPPED_KEY(COUNTER))

							End If
						End If
						' Newlines become spaces before VAR_FIX is applied with the 300 argument,
						' so each value stays on one log line.
						If KEEP_LINE_SHORT = True Then
							LOG_VALUE = Replace(LOG_VALUE, vbNewLine, " ")
							LOG_VALUE = Toolkit.StringHelper.VAR_FIX(LOG_VALUE, Nothing, -1, 300, "0", False)
						End If
						Toolkit.Logger.VAR_COMMENTS(LOG_HEADER, LOG_VALUE)
						COUNTER += 1
					End While
					' The comparison is >=. With the default of 2, a map holding two keys already
					' gets a trailing VAR_BR, while a map holding one key does not.
					If COUNTER >= ADD_LINE_BREAKS_IF_GREATER_THAN Then Toolkit.Logger.VAR_BR()
				Catch ex As Exception
					' Errors are reported at LOW level without stopping the logger, then rethrown
					' to the caller.
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Sub
			''' <summary>
			''' Example: with a blank title, index 3 and key "ID", the header is "[3] : ID". With
			''' any non-blank title, the title is returned unchanged.
			''' </summary>
			Private Function VAR_LOG_HEADER(LOG_TITLE As String, PARAMETER_INDEX As Integer, PARAMETER_KEY As String) As String
				Try
					If Toolkit.StringHelper.VAR_IS_BLANK(LOG_TITLE, False) Then
						Return "[" & PARAMETER_INDEX & "] : " & PARAMETER_KEY
					Else
						Return LOG_TITLE
					End If
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Function
			''' <summary>
			''' Mirrors VAR_LOG_HEADER: whichever of the two carries the title, the other carries
			''' the index and key, so that information appears once per line.
			''' </summary>
			Private Function VAR_LOG_VALUE(LOG_TITLE As String, LOG_VALUE As String, PARAMETER_INDEX As Integer, PARAMETER_KEY As String) As String
				Try
					If Toolkit.StringHelper.VAR_IS_BLANK(LOG_TITLE, False) Then
						Return LOG_VALUE
					Else
						Dim LOG_MESSAGE As String = ""
						Dim FLAG_LENGTH As Integer = 0
						' Example: index 0, key "ID" and value "5" give "[0] : ID )" followed by a
						' run of spaces and then "5".
						LOG_MESSAGE = "[" & PARAMETER_INDEX & "] : " & PARAMETER_KEY & " )                         " & LOG_VALUE
						Return LOG_MESSAGE
					End If
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Function
#End Region


#Region "ARRAY"
			''' <summary>
			''' Drops the binding that VAR_IS_READY checks through VAR_ISSET.
			''' </summary>
			Public Sub VAR_DISPOSE()
				BINDED_MAPPED_ARRAY = Nothing
			End Sub
			Public Function VAR_IS_READY() As Boolean
				Return Toolkit.VariableChecks.VAR_ISSET(BINDED_MAPPED_ARRAY)
			End Function
			''' <summary>
			''' Builds one table, named by VAR_NAME, with string columns KEY and VALUE. Each row's
			''' value is read by the position that VAR_INDEX reports for its key.
			''' </summary>
			Public Function VAR_TO_DATASET() As DataSet
				Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")
				Try
					Dim DATA_SET_HOLDER As New DataSet
					Dim MAPPED_KEY() As String = VAR_KEYS()
					Dim PARAMETER_INDEX As Integer = -1
					Dim LOOP_COUNT As Integer = MAPPED_KEY.Count
					Dim COUNTER As Integer = 1

					DATA_SET_HOLDER.Tables.Add(VAR_NAME())
					DATA_SET_HOLDER.Tables(0).Columns.Add("KEY")
					DATA_SET_HOLDER.Tables(0).Columns.Add("VALUE")

					' COUNTER starts at 1, so the key at position 0 of VAR_KEYS gets no row. For
					' keys {A, B, C}, only B and C are written.
					While LOOP_COUNT > COUNTER
						PARAMETER_INDEX = VAR_INDEX(MAPPED_KEY(COUNTER))
						DATA_SET_HOLDER.Tables(0).Rows.Add(MAPPED_KEY(COUNTER), VAR_READ(PARAMETER_INDEX))
						COUNTER += 1
					End While
					Return DATA_SET_HOLDER
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Function
			''' <summary>
			''' Fills existing keys from same-named fields of DATA_SET and never adds keys. Like
			''' VAR_TO_DATASET, it starts at key position 1 and stops before VAR_COUNT.
			''' </summary>
			Public Sub VAR_ADD_FROM_QUERY(DATA_SET As DataSet, Optional IGNORE_MAPPED_ARRAY_EXTENSION As String = Nothing)
				Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, "DATA_SET")
				Try
					Dim FIELD_NAME As String = ""
					Dim FIELD_KEY As String = ""
					Dim VALUE As Object = Nothing
					Dim COUNTER As Long = 1
					Dim LOOP_COUNT As Long = VAR_COUNT()

					While LOOP_COUNT > COUNTER
						' VAR_KEYS is called again on each pass. FIELD_KEY keeps the original key
						' for VAR_SET, while FIELD_NAME may be shortened for the DataSet lookup.
						FIELD_NAME = VAR_KEYS()(COUNTER)
						FIELD_KEY = FIELD_NAME

						' When an extension is given, a match on the left side takes priority.
						' Only one side is trimmed, by Len(extension) through VAR_DLEFT or
						' VAR_DRIGHT, so a key carrying the extension on both ends keeps the
						' right-hand copy.
						If Toolkit.StringHelper.VAR_IS_BLANK(IGNORE_MAPPED_ARRAY_EXTENSION, False) = False Then
							If Toolkit.StringHelper.VAR_CONTAINS_LEFT(FIELD_NAME, IGNORE_MAPPED_ARRAY_EXTENSION, False) Then
								FIELD_NAME = Toolkit.StringHelper.VAR_DLEFT(FIELD_NAME, Len(IGNORE_MAPPED_ARRAY_EXTENSION))
							ElseIf Toolkit.StringHelper.VAR_CONTAINS_RIGHT(FIELD_NAME, IGNORE_MAPPED_ARRAY_EXTENSION, False) Then
								FIELD_NAME = Toolkit.StringHelper.VAR_DRIGHT(FIELD_NAME, Len(IGNORE_MAPPED_ARRAY_EXTENSION))
							End If
						End If

						' Keys with no matching field in DATA_SET are skipped and keep their
						' current value, so a partial DataSet never raises an error here.
						If NETRC._DATASET._READER.REF_IS_FIELD_EXISTS(DATA_SET, FIELD_NAME) = False Then
							COUNTER += 1
							Continue While
						End If

						' The value is fetched under the possibly trimmed field name but stored
						' under the untrimmed key.
						VAR_SET(FIELD_KEY, NETRC._DATASET._READER.REF_FETCH(DATA_SET, FIELD_NAME))
						COUNTER += 1
					End While
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Sub
			''' <summary>
			''' CUSTOM_BOOLEAN_VALUE is used only by CTL_TO_DATASET when the form is turned into a
			''' DataSet. Key matching then follows the DataSet overload.
			''' </summary>
			Public Sub VAR_ADD_FROM_QUERY(FORM_CONTROL As Control, Optional IGNORE_MAPPED_ARRAY_EXTENSION As String = Nothing, Optional CUSTOM_BOOLEAN_VALUE() As String = Nothing)
				Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FORM_CONTROL, "FORM_CONTROL")
				Try
					Dim DATASET As DataSet = NETOC._FORM.CTL_TO_DATASET(FORM_CONTROL, CUSTOM_BOOLEAN_VALUE)
					VAR_ADD_FROM_QUERY(DATASET, IGNORE_MAPPED_ARRAY_EXTENSION)
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Sub
			''' <summary>
			''' IGNORE_COLUMN_EXTENSION applies while the row's columns are turned into a DataSet.
			''' IGNORE_MAPPED_ARRAY_EXTENSION applies afterwards, when keys are matched to those
			''' fields.
			''' </summary>
			Public Sub VAR_ADD_FROM_QUERY(DATAGRIDVIEW_ROW As DataGridViewRow, Optional IGNORE_COLUMN_EXTENSION As String = Nothing, Optional IGNORE_MAPPED_ARRAY_EXTENSION As String = Nothing, Optional CUSTOM_BOOLEAN_VALUE() As String = Nothing)
				Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATAGRIDVIEW_ROW, "DATAGRIDVIEW_ROW")
				Try
					Dim DATASET As DataSet = NETOC.DataGridViewHelpers._ROWS.CTL_TO_DATASET(DATAGRIDVIEW_ROW, IGNORE_COLUMN_EXTENSION, CUSTOM_BOOLEAN_VALUE)
					VAR_ADD_FROM_QUERY(DATASET, IGNORE_MAPPED_ARRAY_EXTENSION)
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Sub
#End Region


			''' <summary>
			''' Every function here returns an array the same length as MAPPED_LIST, where slot i
			''' holds entry i's value for PARAMETER_KEY. A single entry lacking the key aborts the
			''' whole call with an item-not-found error that names that entry's index.
			''' </summary>
			Public Class _READER

				''' <summary>
				''' Values are converted with ToString, so an entry holding Nothing under the key
				''' makes the call fail instead of yielding an empty slot.
				''' </summary>
				Public Shared Function REF_FETCH_STRING_ARRAY(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As String()
					Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAPPED_LIST, "MAPPED_LIST")
					Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PARAMETER_KEY, "PARAMETER_KEY")

					Try
						Dim PARAMETER_INDEX As Integer = 0
						' New String(Count - 1) {} sizes the array to exactly Count slots, because
						' VB array bounds are upper indexes.
						Dim OUT_PARAMETER() As String = New String(MAPPED_LIST.Count - 1) {}

						While OUT_PARAMETER.Count > PARAMETER_INDEX
							' The check happens before VAR_READ, so a missing key is reported with
							' its list position rather than surfacing as a read failure.
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							OUT_PARAMETER(PARAMETER_INDEX) = MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY).ToString
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function
				Public Shared Function VAR_TO_INT_ARRAY(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As Integer()
					Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAPPED_LIST, "MAPPED_LIST")
					Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PARAMETER_KEY, "PARAMETER_KEY")

					Try
						Dim PARAMETER_INDEX As Integer = 0
						Dim OUT_PARAMETER() As Integer = New Integer(MAPPED_LIST.Count - 1) {}

						While OUT_PARAMETER.Count > PARAMETER_INDEX
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							' Each value goes through VbConversions.NVALI with "" as the second
							' argument. The long, double and byte variants below follow the same
							' pattern with NVALL, NVAL and NVALB.
							OUT_PARAMETER(PARAMETER_INDEX) = VbConversions.NVALI(MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY), "")
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function
				Public Shared Function VAR_TO_LONG_ARRAY(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As Long()
					Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAPPED_LIST, "MAPPED_LIST")
					Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PARAMETER_KEY, "PARAMETER_KEY")

					Try
						Dim PARAMETER_INDEX As Integer = 0
						Dim OUT_PARAMETER() As Long = New Long(MAPPED_LIST.Count - 1) {}

						While OUT_PARAMETER.Count > PARAMETER_INDEX
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							OUT_PARAMETER(PARAMETER_INDEX) = VbConversions.NVALL(MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY), "")
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function
				''' <summary>
				''' Unlike the three functions above, this one and the rest have no up-front
				''' VAR_VALIDATE calls, so bad arguments surface only from inside the loop.
				''' </summary>
				Public Shared Function VAR_TO_DOUBLE_ARRAY(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As Double()
					Try
						Dim PARAMETER_INDEX As Integer = 0
						Dim OUT_PARAMETER() As Double = New Double(MAPPED_LIST.Count - 1) {}

						While OUT_PARAMETER.Count > PARAMETER_INDEX
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							OUT_PARAMETER(PARAMETER_INDEX) = VbConversions.NVAL(MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY), "")
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function
				Public Shared Function VAR_TO_BYTE_ARRAY(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As Byte()
					Try
						Dim PARAMETER_INDEX As Integer = 0
						Dim OUT_PARAMETER() As Byte = New Byte(MAPPED_LIST.Count - 1) {}

						While OUT_PARAMETER.Count > PARAMETER_INDEX
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							OUT_PARAMETER(PARAMETER_INDEX) = VbConversions.NVALB(MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY), "")
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function
				''' <summary>
				''' NVALBOOL takes no second argument, unlike the numeric converters.
				''' </summary>
				Public Shared Function VAR_TO_BOOLEAN_ARRAY(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As Boolean()
					Try
						Dim PARAMETER_INDEX As Integer = 0
						Dim OUT_PARAMETER() As Boolean = New Boolean(MAPPED_LIST.Count - 1) {}
						While OUT_PARAMETER.Count > PARAMETER_INDEX
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							OUT_PARAMETER(PARAMETER_INDEX) = VbConversions.NVALBOOL(MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY))
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function
				Public Shared Function VAR_TO_DATETIME_ARRAY(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As DateTime()
					Try
						Dim PARAMETER_INDEX As Integer = 0
						Dim OUT_PARAMETER() As DateTime = New DateTime(MAPPED_LIST.Count - 1) {}
						Dim PARAMETER_VALUE As Object = Nothing

						While OUT_PARAMETER.Count > PARAMETER_INDEX
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							PARAMETER_VALUE = MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY)
							' A missing value becomes whatever VAR_DATE_VAL yields for the fixed
							' text "1000-01-01 01:00:00.0000000". DateTime.MinValue is supplied as
							' its fallback.
							If PARAMETER_VALUE Is Nothing Then
								OUT_PARAMETER(PARAMETER_INDEX) = Toolkit._DATETIME.VAR_DATE_VAL("1000-01-01 01:00:00.0000000", DateTime.MinValue)
							ElseIf (TypeOf (PARAMETER_VALUE) Is DateTime OrElse TypeOf (PARAMETER_VALUE) Is DateTime?) Then
								OUT_PARAMETER(PARAMETER_INDEX) = Toolkit._DATETIME.VAR_DATE_VAL(PARAMETER_VALUE, DateTime.MinValue)
							Else
								OUT_PARAMETER(PARAMETER_INDEX) = Toolkit._DATETIME.VAR_DATE_VAL(PARAMETER_VALUE.ToString, DateTime.MinValue)
							End If
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function
				''' <summary>
				''' Returns the raw values from VAR_READ without conversion, so Nothing values are
				''' kept as Nothing.
				''' </summary>
				Public Shared Function VAR_TO_OBJECT(MAPPED_LIST() As MAPPED_ARRAY, PARAMETER_KEY As String) As Object()
					Try
						Dim PARAMETER_INDEX As Integer = 0
						Dim OUT_PARAMETER() As Object = New Object(MAPPED_LIST.Count - 1) {}
						While OUT_PARAMETER.Count > PARAMETER_INDEX
							If MAPPED_LIST(PARAMETER_INDEX).VAR_CONTAINS_KEY(PARAMETER_KEY) = False Then
								Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY", "MAPPED_LIST(" & PARAMETER_INDEX & ")", False))
							End If
							OUT_PARAMETER(PARAMETER_INDEX) = MAPPED_LIST(PARAMETER_INDEX).VAR_READ(PARAMETER_KEY)
							PARAMETER_INDEX += 1
						End While
						Return OUT_PARAMETER
					Catch ex As Exception
						Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
						Throw ex
					End Try
				End Function

			End Class

		End Class

		Partial Public Class MAPPED_ARRAY_LIST

#Region "IMPORT, EXPORT"
			''' <summary>
			''' Serializes one MAPPED_ARRAY per line, using VAR_TO_STRING("&amp;") for each entry.
			''' An array that VAR_EMPTY reports as empty gives "".
			''' </summary>
			Public Shared Function VAR_EXPORT(MAP_ARRAY_DATA() As MAPPED_ARRAY) As String
				Try
					If VAR_EMPTY(MAP_ARRAY_DATA) Then Return ""

					Dim CONTENT_HOLDER As String = ""
					Dim CONTENT As String = ""
					Dim COUNTER As Integer = 0

					While MAP_ARRAY_DATA.Count > COUNTER
						CONTENT = MAP_ARRAY_DATA(COUNTER).VAR_TO_STRING("&")
						' A newline inside an entry would split it into two lines on VAR_IMPORT,
						' so such content is rejected with an exception instead.
						If Toolkit.StringHelper.VAR_CONTAINS(CONTENT, vbNewLine, False) Then
							Throw New Exception("MapArray contains new line.")
						Else
							' Every line, the last included, ends in vbNewLine. Two entries give
							' content0 & vbNewLine & content1 & vbNewLine.
							CONTENT_HOLDER &= CONTENT & vbNewLine
						End If
						COUNTER += 1
					End While
					Return CONTENT_HOLDER
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Function
			''' <summary>
			''' Reverses VAR_EXPORT, with one MAPPED_ARRAY per line built by VAR_TO_MAP_ARRAY and
			''' collected with VAR_PUSH. Blank input returns an empty array rather than Nothing.
			''' </summary>
			Public Shared Function VAR_IMPORT(EXPORTED_DATA As String) As MAPPED_ARRAY()
				Try
					If Toolkit.StringHelper.VAR_IS_BLANK(EXPORTED_DATA, False) Then Return New MAPPED_ARRAY() {}

					Dim MAP_ARRAY_DATA() As MAPPED_ARRAY = New MAPPED_ARRAY() {}
					Dim CONTENTS() As String = Nothing
					Dim MAPPED_ARRAY_DATA As MAPPED_ARRAY = Nothing
					Dim CONTENT As String = ""
					Dim COUNTER As Integer = 0

					' Text without vbNewLine is treated as a single line, so a lone VAR_TO_STRING
					' result imports as a one-element array.
					If Toolkit.StringHelper.VAR_CONTAINS(EXPORTED_DATA, vbNewLine, False) = False Then
						CONTENTS = {EXPORTED_DATA}
					Else
						CONTENTS = EXPORTED_DATA.Split(vbNewLine)
					End If

					While CONTENTS.Count > COUNTER
						' Pieces that VAR_IS_BLANK reports blank, such as the tail left by the
						' trailing vbNewLine from VAR_EXPORT, add no entry.
						If Toolkit.StringHelper.VAR_IS_BLANK(CONTENTS(COUNTER), False) Then
							COUNTER += 1
							Continue While
						End If

						' Each line passes through VAR_FIX with -1 limits before parsing, and the
						' cleaned text is written back into CONTENTS.
						CONTENTS(COUNTER) = Toolkit.StringHelper.VAR_FIX(CONTENTS(COUNTER), Nothing, -1, -1, "0", False)
						MAPPED_ARRAY_DATA = MAPPED_ARRAY.VAR_TO_MAP_ARRAY(CONTENTS(COUNTER), Nothing)
						MAP_ARRAY_DATA = VAR_PUSH(MAP_ARRAY_DATA, MAPPED_ARRAY_DATA)
						COUNTER += 1
					End While
					Return MAP_ARRAY_DATA
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Function
#End Region

#Region "SEARCH"
			''' <summary>
			''' True exactly when VAR_INDEX_OF finds a match, so it shares the same comparison
			''' rules.
			''' </summary>
			Public Shared Function VAR_CONTAINS(MAP_ARRAY_DATA() As MAPPED_ARRAY, KEY_NAME As String, FIND_VALUE As Object) As Boolean
				Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(KEY_NAME, "KEY_NAME")
				Try
					If VAR_INDEX_OF(MAP_ARRAY_DATA, KEY_NAME, FIND_VALUE) >= 0 Then
						Return True
					Else
						Return False
					End If
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Function
			''' <summary>
			''' Linear scan that returns the first matching position, or -1 when nothing matches,
			''' including for an empty array. Example: values 3, 5, 5 under KEY_NAME with FIND_VALUE
			''' 5 return 1.
			''' </summary>
			Public Shared Function VAR_INDEX_OF(MAP_ARRAY_DATA() As MAPPED_ARRAY, KEY_NAME As String, FIND_VALUE As Object) As Integer
				Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(KEY_NAME, "KEY_NAME")
				Try
					Dim COUNTER As Integer = 0

					While MAP_ARRAY_DATA.Count > COUNTER
						' The comparison is the VB = operator between two Objects, so it follows
						' VB's late-bound equality rules rather than reference identity.
						If MAP_ARRAY_DATA(COUNTER).VAR_READ(KEY_NAME) = FIND_VALUE Then
							Return COUNTER
						End If
						COUNTER += 1
					End While
					Return -1
				Catch ex As Exception
					Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
					Throw ex
				End Try
			End Function
#End Region

		End Class

	End Class

End Class
