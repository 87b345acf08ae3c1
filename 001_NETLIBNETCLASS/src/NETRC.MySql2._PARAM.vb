' Builds and edits parameters in a MySqlParameterCollection, converting caller values into the
' form each MySqlDbType needs. REF_ADD does the core work. It validates the name, size, precision,
' scale and direction, converts the value by type (numbers, dates, Base64 text or images to bytes,
' plain text), then sets direction, precision, scale and size on the new entry. REF_ADD_NULL_FLAG
' and REF_ADD_INPUTS only choose values and types, then pass each parameter through REF_ADD, so
' its checks and conversions apply to them as well. REF_MODIFY changes an existing parameter's
' value using the type already stored on it. REF_GET and REF_READ look parameters up by name. All
' of them work on the caller's collection in place, and errors raised inside each Try block are
' logged and rethrown.
Imports System.Drawing
Imports MySql.Data.MySqlClient
Imports NETLIB.NETCLASS.Toolkit._ERROR
Imports NETLIB.NETCLASS.Toolkit.Logger

Partial Public Class NETRC


    Partial Public Class MySql2


#Region "SUB-CLASS PARAMETER HANDLER"

        Partial Public Class _PARAM



#Region "UPDATED SUBS"

            ''' <summary>
            ''' VAR_ADD INPUT PARAMETER
            ''' </summary>
            ''' <param name="SQL_PARAMETER">THE SQL PARAMETER VARIABLE</param>
            ''' <param name="PARAM_NAME">THE NAME OF THE PARAMETER</param>
            ''' <param name="PARAM_TYPE">THE TYPE OF THE PARAMETER</param>
            ''' <param name="PARAM_VALUE">THE VALUE OF THE PARAMETER</param>
            ''' <param name="PARAM_DIRECTION">THE DIRECTION OF THE PARAMETER</param>
            ''' <param name="PARAM_SIZE">THE SIZE OF THE PARAMETER</param>
            ''' <param name="PARAM_PRECISION">THE PRECISION OF THE PARAMETER</param>
            ''' <param name="PARAM_SCALE">THE SCALE OF THE PARAMETER</param>
            ''' <param name="AUTO_TRIM">APPLY AUTO TRIMING THE PARAMETER</param>
            ''' <remarks>MODIFIED DATE: 2016-MAY-15 08:17AM</remarks>
            Public Overloads Shared Function REF_ADD(ByVal SQL_PARAMETER As MySqlParameterCollection _
                 , ByVal PARAM_NAME As String _
                 , ByVal PARAM_TYPE As MySqlDbType _
                 , ByVal PARAM_VALUE As Object _
                 , Optional ByVal PARAM_DIRECTION As System.Data.ParameterDirection = ParameterDirection.Input _
                 , Optional ByVal PARAM_SIZE As Integer = -1,
                                                                                                       Optional ByVal PARAM_PRECISION As Integer = -1,
                                                                                                       Optional ByVal PARAM_SCALE As Integer = -1,
                                                                                                       Optional ByVal AUTO_TRIM As Boolean = True) As MySqlParameterCollection
                ' VALIDATION OF PARAMETER
                If SQL_PARAMETER Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_PARAMETER", False)))
                ' Len of Nothing is 0, so a null name is rejected here just like an empty one.
                If Len(PARAM_NAME) <= 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("PARAM_NAME", False)))
                ' Names must be unique in the collection, so adding a name that REF_IS_EXISTS
                ' already finds fails before anything is added; use REF_MODIFY to change an
                ' existing entry.
                If REF_IS_EXISTS(SQL_PARAMETER, PARAM_NAME) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS(PARAM_NAME, "", False)))
                If PARAM_TYPE = MySqlDbType.VarChar _
                 Or PARAM_TYPE = MySqlDbType.VarString _
                 Or PARAM_TYPE = MySqlDbType.DateTime Then
                    ' For these types a size must be 1 or more, or exactly -1 (the default); for
                    ' example a size of 0 or -5 throws, while -1 passes and is handled by the size
                    ' step further down.
                    If PARAM_SIZE < 1 And PARAM_SIZE <> -1 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(PARAM_NAME & "::PARAM_SIZE : (" & PARAM_SIZE & ")", 1, Int64.MaxValue, False)))
                End If
                ' A Double parameter must be given an explicit precision of at least 1, because
                ' the default of -1 fails this test.
                If PARAM_TYPE = MySqlDbType.Double And PARAM_PRECISION < 1 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(PARAM_NAME & "::PARAM_PRECISION(" & PARAM_PRECISION & ")", 1, 8000, False)))
                ' Likewise, a Double parameter needs an explicit scale of 0 or more, since the
                ' default of -1 throws here.
                If PARAM_TYPE = MySqlDbType.Double And PARAM_SCALE < 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(PARAM_NAME & "::PARAM_SCALE(" & PARAM_SCALE & ")", 1, 38, False)))
                ' The direction is checked before the Try block, so an invalid direction and the
                ' checks above are thrown straight to the caller without passing through this
                ' method's logging handler.
                If _SQLTOOLS.REF_DIRECTION_IS_VALID(PARAM_DIRECTION) <> True Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(PARAM_NAME & "::PARAM_DIRECTION(" & PARAM_DIRECTION & ")", False)))

                ' The step just before this Try trims the value when AUTO_TRIM is on. It runs CStr
                ' on any non-null value that is neither VarBinary nor a date, so the numeric
                ' branches below receive text rather than numbers in that case.
                Try
                    ' ADD INPUT TO PARAMETER
                    If AUTO_TRIM = True AndAlso PARAM_VALUE IsNot Nothing AndAlso PARAM_TYPE <> MySqlDbType.VarBinary AndAlso Toolkit.VariableChecks.VAR_IS_DATETIME(PARAM_VALUE) = False Then PARAM_VALUE = Toolkit.StringHelper.VAR_FIX(CStr(PARAM_VALUE), Nothing, -1L, -1L, "0", False)
                    ' A null value is stored as DBNull.Value, whatever the declared type, and
                    ' skips all of the per-type conversions below.
                    If PARAM_VALUE Is Nothing Then
                        ' ADD A NULL VALUE IF NULL
                        SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = DBNull.Value
                    Else
                        ' ADD PARAMETER BY CUSTOMIZING VALUE PER SQLDBTYPE
                        If PARAM_TYPE = MySqlDbType.Bit _
                        Or PARAM_TYPE = MySqlDbType.Byte _
                        Or PARAM_TYPE = MySqlDbType.Int16 _
                        Or PARAM_TYPE = MySqlDbType.Int24 _
                        Or PARAM_TYPE = MySqlDbType.Int32 _
                        Or PARAM_TYPE = MySqlDbType.Int64 _
                        Or PARAM_TYPE = MySqlDbType.UByte _
                        Or PARAM_TYPE = MySqlDbType.UInt16 _
                        Or PARAM_TYPE = MySqlDbType.UInt24 _
                        Or PARAM_TYPE = MySqlDbType.UInt32 _
                        Or PARAM_TYPE = MySqlDbType.UInt64 _
                        Or PARAM_TYPE = MySqlDbType.Float _
                        Or PARAM_TYPE = MySqlDbType.Decimal _
                        Or PARAM_TYPE = MySqlDbType.Double _
                        Then
                            ' VALIDATION
                            If Toolkit.NumberHelper.VAR_IS_NUMERIC(PARAM_VALUE) = False Then Throw VAR_RAISERROR(Of Exception)(New Exception(VAR_ARGUMENT_EXCEPTION_INVALID_ARGUMENT_TYPE("PARAM_VALUE : [" & PARAM_VALUE.ToString & "]", "Number", False)))

                            ' The value has already passed VAR_IS_NUMERIC, so each branch below
                            ' only chooses the conversion helper that matches the width of the
                            ' target type.
                            If PARAM_TYPE = MySqlDbType.Int64 _
                            Or PARAM_TYPE = MySqlDbType.UInt64 Then
                                ' Both 64-bit types go through VbConversions.NVALL, with an empty
                                ' string as its second argument.
                                SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = VbConversions.NVALL(PARAM_VALUE, "")
                            ElseIf PARAM_TYPE = MySqlDbType.Int32 _
                             Or PARAM_TYPE = MySqlDbType.UInt32 _
                             Then
                                ' Both 32-bit types go through NVALI.
                                SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = VbConversions.NVALI(PARAM_VALUE, "")
                            ElseIf PARAM_TYPE = MySqlDbType.Byte _
                             Or PARAM_TYPE = MySqlDbType.UByte Then
                                ' Signed and unsigned byte types go through NVALB.
                                SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = VbConversions.NVALB(PARAM_VALUE, "")
                            ElseIf PARAM_TYPE = MySqlDbType.Bit Then
                                ' Bit is stored as a Boolean produced by VAR_TO_BOOLEAN, not as a
                                ' number.
                                SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = Toolkit.NumberHelper.VAR_TO_BOOLEAN(PARAM_VALUE)
                            Else
                                ' INT16, INT24, UINT16, UINT24, FLOAT, DECIMAL AND DOUBLE ALL END UP HERE.
                                SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = Toolkit.NumberHelper.VAR_NUMBER_VALUE(PARAM_VALUE, "")
                            End If

                        ElseIf PARAM_TYPE = MySqlDbType.Year _
                        Or PARAM_TYPE = MySqlDbType.Date _
                        Or PARAM_TYPE = MySqlDbType.DateTime _
                        Or PARAM_TYPE = MySqlDbType.Time _
                        Or PARAM_TYPE = MySqlDbType.Timestamp _
                        Then
                            ' Year is converted here together with the other date types, and
                            ' VAR_DATE_VAL is given a fixed date as its second argument.
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = Toolkit._DATETIME.VAR_DATE_VAL(PARAM_VALUE, CDate("2016-01-01 00:00:00.000000"))

                        ElseIf PARAM_TYPE = MySqlDbType.VarBinary Then
                            ' The value starts as a zero-length array, so an empty string or a
                            ' value that is neither a string nor an image stores zero bytes rather
                            ' than DBNull.
                            Dim bytesDate As Byte() = New Byte(-1) {}

                            If TypeOf PARAM_VALUE Is String Then
                                If Len(DirectCast(PARAM_VALUE, String)) > 0 Then
                                    ' Strings are taken as Base64. Text that is not valid Base64
                                    ' makes FromBase64String throw a FormatException, which the
                                    ' handler below logs and rethrows.
                                    bytesDate = Convert.FromBase64String(CStr(PARAM_VALUE))
                                End If
                            ElseIf TypeOf PARAM_VALUE Is Image _
                             Or TypeOf PARAM_VALUE Is Bitmap Then
                                ' Bitmap derives from Image, so the Image test alone already
                                ' covers both, and the cast to Image succeeds for either.
                                bytesDate = Toolkit._IMAGE.VAR_TO_BYTE_ARRAY(DirectCast(PARAM_VALUE, Image))
                            End If

                            ' The bytes are stored as they are; REF_READ turns them back into
                            ' Base64 when the value is read.
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = bytesDate
                            ' The caller's size is replaced by the byte count, and the size step
                            ' below then applies it. For example, 3 bytes give size 3; zero bytes
                            ' give size 0, which is only applied when AUTO_TRIM is False (see the
                            ' size step).
                            PARAM_SIZE = bytesDate.Length
                        Else
                            ' Every other type is cast to String. A non-string value throws
                            ' InvalidCastException here, but with AUTO_TRIM on the value is
                            ' usually already a string from the trim step.
                            SQL_PARAMETER.Add(PARAM_NAME, PARAM_TYPE).Value = DirectCast(PARAM_VALUE, String)

                        End If

                    End If

                    ' ADD VALUES FOR PARAMTER SQL
                    SQL_PARAMETER(PARAM_NAME).Direction = PARAM_DIRECTION
                    ' Precision is applied only when it is 1 or more, so the default of -1 leaves
                    ' the provider's own setting alone.
                    If PARAM_PRECISION >= 1 Then SQL_PARAMETER(PARAM_NAME).Precision = PARAM_PRECISION
                    ' Scale is applied only when it is 0 or more.
                    If PARAM_SCALE >= 0 Then SQL_PARAMETER(PARAM_NAME).Scale = PARAM_SCALE
                    ' CInt(True) is -1 and CInt(False) is 0. So with AUTO_TRIM on, the default
                    ' size of -1 satisfies this test for every type, and with AUTO_TRIM off a size
                    ' of 0 does. The text-type clause applies -1 to text types whatever AUTO_TRIM
                    ' is.
                    If (PARAM_SIZE >= 1 OrElse PARAM_SIZE = CInt(AUTO_TRIM)) _
                        OrElse (PARAM_SIZE = -1 _
                            AndAlso (PARAM_TYPE = MySqlDbType.VarChar _
                                    Or PARAM_TYPE = MySqlDbType.VarString _
                                    Or PARAM_TYPE = MySqlDbType.TinyText _
                                    Or PARAM_TYPE = MySqlDbType.MediumText _
                                    Or PARAM_TYPE = MySqlDbType.Text _
                                    Or PARAM_TYPE = MySqlDbType.LongText)) Then
                        ' The entry is looked up again by name because the Add calls above did not
                        ' keep a reference to it.
                        SQL_PARAMETER(PARAM_NAME).Size = PARAM_SIZE
                    End If

                    ' The same collection that was passed in is returned, so calls can be chained.
                    Return SQL_PARAMETER
                Catch ex As Exception
                    ' The failure is logged at LOW level along with the parameter name, then
                    ' rethrown so the caller still sees it.
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True)
                    VAR_COMMENTS("", "PARAM_NAME: " & PARAM_NAME)
                    VAR_BR()
                    Throw ex
                End Try
            End Function


            ''' <summary>
            ''' VAR_ADD INPUT PARAMETER
            ''' </summary>
            ''' <param name="SQL_PARAMETER">THE SQL PARAMETER VARIABLE</param>
            ''' <param name="PARAM_NAME">THE NAME OF THE PARAMETER</param>
            ''' <param name="PARAM_TYPE">THE TYPE OF THE PARAMETER</param>
            ''' <param name="PARAM_DIRECTION">THE DIRECTION OF THE PARAMETER</param>
            ''' <param name="PARAM_SIZE">THE SIZE OF THE PARAMETER</param>
            ''' <param name="PARAM_PRECISION">THE PRECISION OF THE PARAMETER</param>
            ''' <param name="PARAM_SCALE">THE SCALE OF THE PARAMETER</param>
            ''' <param name="AUTO_TRIM">APPLY AUTO TRIMING THE PARAMETER</param>
            ''' <remarks>MODIFIED DATE: 2016-MAY-15 08:17AM</remarks>
            Public Overloads Shared Sub REF_ADD_NULL_FLAG(ByVal SQL_PARAMETER As MySqlParameterCollection _
                                             , ByVal PARAM_NAME As String _
                                             , ByVal PARAM_TYPE As MySqlDbType _
                                             , Optional ByVal PARAM_DIRECTION As System.Data.ParameterDirection = ParameterDirection.Input _
                                             , Optional ByVal PARAM_SIZE As Integer = -1 _
                                             , Optional ByVal PARAM_PRECISION As Integer = -1 _
                                             , Optional ByVal PARAM_SCALE As Integer = -1 _
                                             , Optional ByVal AUTO_TRIM As Boolean = True)
                ' Picks a fixed sentinel value for the declared type and passes it to REF_ADD, so
                ' the entry carries a recognisable placeholder instead of a real value.
                Try
                    ' Any type not listed below keeps Nothing, which REF_ADD stores as
                    ' DBNull.Value.
                    Dim NULL_FLAG_VALUE As Object = Nothing
                    ' CHECK PARAMTER
                    If PARAM_TYPE = MySqlDbType.Date _
                     Or PARAM_TYPE = MySqlDbType.DateTime _
                     Or PARAM_TYPE = MySqlDbType.Time _
                     Or PARAM_TYPE = MySqlDbType.Timestamp _
                     Then
                        ' The date sentinel is produced by parsing a fixed text date with
                        ' VAR_DATE_VAL, with Date.MinValue as the second argument.
                        NULL_FLAG_VALUE = Toolkit._DATETIME.VAR_DATE_VAL("1000-01-01 01:00:00.0000000", Date.MinValue)

                    ElseIf PARAM_TYPE = MySqlDbType.Int64 Then
                        ' Fixed Int64 sentinel; its value has no meaning beyond being this
                        ' placeholder.
                        NULL_FLAG_VALUE = -9223372036854700000L

                    ElseIf PARAM_TYPE = MySqlDbType.Bit Then
                        ' For Bit, False is the only placeholder, so it cannot be told apart from
                        ' a real False.
                        NULL_FLAG_VALUE = CBool(False)

                    ElseIf PARAM_TYPE = MySqlDbType.Decimal Then
                        ' The Decimal sentinel is a Double literal, and it goes through REF_ADD's
                        ' numeric branch like any other number.
                        NULL_FLAG_VALUE = -9.99999999999999E+15

                    ElseIf PARAM_TYPE = MySqlDbType.Int32 Then
                        ' Fixed Int32 sentinel.
                        NULL_FLAG_VALUE = -2147483647

                    ElseIf PARAM_TYPE = MySqlDbType.Byte Then
                        ' For Byte the placeholder is 0, so it cannot be told apart from a real 0.
                        NULL_FLAG_VALUE = 0

                    ElseIf PARAM_TYPE = MySqlDbType.VarChar _
                     OrElse PARAM_TYPE = MySqlDbType.Text _
                     OrElse PARAM_TYPE = MySqlDbType.MediumText Then
                        ' The text types share one marker string, which REF_ADD trims and casts
                        ' like any other text.
                        NULL_FLAG_VALUE = "#RAISE_FLAG:NULL;"
                    End If

                    ' REF_ADD's checks all apply here, so a duplicate name, or a Double without
                    ' precision and scale, still throws.
                    REF_ADD(SQL_PARAMETER, PARAM_NAME, PARAM_TYPE, NULL_FLAG_VALUE, PARAM_DIRECTION, PARAM_SIZE, PARAM_PRECISION, PARAM_SCALE, AUTO_TRIM)

                Catch ex As Exception
                    ' Errors raised inside REF_ADD's own Try block are logged there and then
                    ' logged again here; its validation errors are logged only here.
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True)
                    Throw ex
                End Try


            End Sub

            ''' <summary>
            ''' ADD INPUT SQL PARAMETER
            ''' </summary>
            ''' <param name="SQL_PARAMETER">SQL PARAMETER COLLECTION OBJECT</param>
            ''' <param name="PARAM_NAME_LIST">LIST OF PARAMETER NAME LIST</param>
            ''' <param name="PARAM_TYPE_LIST">LIST OF PARAMETER TYPE LIST</param>
            ''' <param name="PARAM_VALUE_LIST">LIST OF PARAMETER VALUE LIST</param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Overloads Shared Function REF_ADD_INPUTS(ByVal SQL_PARAMETER As MySqlParameterCollection _
                               , ByVal PARAM_NAME_LIST As String() _
                               , ByVal PARAM_TYPE_LIST As SqlDbType() _
                               , ByVal PARAM_VALUE_LIST As String() _
                               , Optional ByVal AUTO_TRIM As Boolean = True) As MySqlParameterCollection
                ' VALIDATION OF PARAMETER
                If SQL_PARAMETER Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_PARAMETER")))
                ' Each of the three arrays must be non-null and non-empty; a null array throws
                ' NullReferenceException and an empty one throws ArgumentException.
                If PARAM_NAME_LIST Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("PARAM_NAME_LIST")))
                If PARAM_NAME_LIST.Count <= 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("PARAM_NAME_LIST")))
                If PARAM_TYPE_LIST Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("PARAM_TYPE_LIST")))
                If PARAM_TYPE_LIST.Count <= 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("PARAM_TYPE_LIST")))
                If PARAM_VALUE_LIST Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("PARAM_VALUE_LIST")))
                If PARAM_VALUE_LIST.Count <= 0 Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("PARAM_VALUE_LIST")))
                ' There must be exactly as many values as names, and at least as many types. For
                ' example, 2 names, 3 types and 2 values passes, and the third type is ignored; 3
                ' names with 2 types fails.
                If PARAM_NAME_LIST.Count > PARAM_TYPE_LIST.Count Or PARAM_NAME_LIST.Count <> PARAM_VALUE_LIST.Count Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH("PARAM_NAME_LIST : " & PARAM_NAME_LIST.Count & " / PARAM_TYPE_LIST : " & PARAM_TYPE_LIST.Count & " / PARAM_VALUE_LIST : " & PARAM_VALUE_LIST.Count)))

                ' The loop variables are reused on each pass; TYPE starts at 0 and is overwritten
                ' before each use.
                Try
                    Dim NAME As String = ""
                    Dim TYPE As MySqlDbType = 0
                    Dim VALUE As String = ""
                    ' The loop is driven by the name array, which the count check above keeps no
                    ' longer than the type and value arrays.
                    For a As Integer = 0 To PARAM_NAME_LIST.Length - 1
                        NAME = PARAM_NAME_LIST(a)
                        ' THE SQLDBTYPE IS CONVERTED TO MYSQLDBTYPE BY ITS NAME.
                        TYPE = REF_DB_TYPE_FROM_STR(PARAM_TYPE_LIST(a).ToString)

                        ' Values arrive as strings, so REF_ADD's numeric and date branches must
                        ' parse them.
                        VALUE = PARAM_VALUE_LIST(a)
                        ' Each entry is added as Input with REF_ADD's default size, precision and
                        ' scale. A failure part-way through leaves the parameters already added in
                        ' the collection.
                        REF_ADD(SQL_PARAMETER, NAME, TYPE, VALUE, ParameterDirection.Input)
                    Next
                    ' The same collection is returned after every name has been added.
                    Return SQL_PARAMETER
                Catch ex As Exception
                    ' Logged with the default arguments of VAR_REPORT_ERROR, then rethrown.
                    VAR_REPORT_ERROR(ex)
                    Throw ex
                End Try
            End Function

#End Region


#Region "FOR DEPRECATION"
            ''' <summary>
            ''' Modify parameter
            ''' </summary>
            ''' <param name="SQL_PARAMETER"></param>
            ''' <param name="PARAM_NAME"></param>
            ''' <param name="PARAM_VALUE"></param>
            ''' <remarks></remarks>
            Public Shared Sub REF_MODIFY(ByVal SQL_PARAMETER As MySqlParameterCollection _
                      , ByVal PARAM_NAME As String _
                      , ByVal PARAM_VALUE As Object)
                ' VALIDATION OF PARAMETER
                If SQL_PARAMETER Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_PARAMETER", False)))
                ' Here an empty or null name throws NullReferenceException, whereas REF_ADD throws
                ' ArgumentException for the same input.
                If Len(PARAM_NAME) <= 0 Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("PARAM_NAME", False)))
                ' Unlike REF_ADD, the name must already exist; a missing name throws rather than
                ' adding a new entry.
                If Not REF_IS_EXISTS(SQL_PARAMETER, PARAM_NAME) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND(PARAM_NAME, "SQL_PARAMETER", False)))
                Try
                    ' The value is converted by the type already stored on the parameter, so the
                    ' caller cannot change the type here. There is no AUTO_TRIM step and no
                    ' numeric check, unlike REF_ADD.
                    Dim PARAM_TYPE As MySqlDbType = SQL_PARAMETER.Item(PARAM_NAME).MySqlDbType

                    ' CHECK PARAMTER
                    If PARAM_TYPE = MySqlDbType.Bit _
                     Or PARAM_TYPE = MySqlDbType.Byte _
                     Or PARAM_TYPE = MySqlDbType.Int16 _
                     Or PARAM_TYPE = MySqlDbType.Int24 _
                     Or PARAM_TYPE = MySqlDbType.Int32 _
                     Or PARAM_TYPE = MySqlDbType.Int64 _
                     Or PARAM_TYPE = MySqlDbType.UByte _
                     Or PARAM_TYPE = MySqlDbType.UInt16 _
                     Or PARAM_TYPE = MySqlDbType.UInt24 _
                     Or PARAM_TYPE = MySqlDbType.UInt32 _
                     Or PARAM_TYPE = MySqlDbType.UInt64 _
                     Or PARAM_TYPE = MySqlDbType.Float _
                     Or PARAM_TYPE = MySqlDbType.Decimal _
                     Or PARAM_TYPE = MySqlDbType.Double _
                     Then

                        ' Only the 64-bit types get their own conversion here.
                        If PARAM_TYPE = MySqlDbType.Int64 _
                       Or PARAM_TYPE = MySqlDbType.UInt64 _
                       Then
                            SQL_PARAMETER.Item(PARAM_NAME).Value = VbConversions.NVALL(PARAM_VALUE, "")

                        Else
                            ' Every other numeric type, including Bit and Byte, goes through
                            ' VAR_NUMBER_VALUE. REF_ADD instead stores Bit as a Boolean and Byte
                            ' through NVALB.
                            SQL_PARAMETER.Item(PARAM_NAME).Value = Toolkit.NumberHelper.VAR_NUMBER_VALUE(PARAM_VALUE, "")
                        End If

                    ElseIf PARAM_TYPE = MySqlDbType.Date _
                     Or PARAM_TYPE = MySqlDbType.DateTime _
                     Or PARAM_TYPE = MySqlDbType.Time _
                     Or PARAM_TYPE = MySqlDbType.Timestamp _
                     Then
                        ' ADD PARAMETER
                        SQL_PARAMETER.Item(PARAM_NAME).Value = Toolkit._DATETIME.VAR_DATE_VAL(PARAM_VALUE, CDate("2016-01-01 00:00:00.000000"))
                    ElseIf PARAM_TYPE = MySqlDbType.VarBinary Then
                        ' As in REF_ADD, the value starts as a zero-length array, so an empty or
                        ' unsupported value stores zero bytes.
                        Dim bytesDate As Byte() = New Byte(-1) {}

                        ' Strings are decoded from Base64, so the Base64 text that REF_READ
                        ' returns can be written back unchanged.
                        If TypeOf PARAM_VALUE Is String Then
                            If Len(DirectCast(PARAM_VALUE, String)) > 0 Then
                                ' Invalid Base64 throws a FormatException, which is logged and
                                ' rethrown below.
                                bytesDate = Convert.FromBase64String(CStr(PARAM_VALUE))
                            End If
                        ElseIf TypeOf PARAM_VALUE Is Image _
                         Or TypeOf PARAM_VALUE Is Bitmap Then
                            ' Images, including Bitmaps, are converted to bytes with the same
                            ' helper REF_ADD uses.
                            bytesDate = Toolkit._IMAGE.VAR_TO_BYTE_ARRAY(DirectCast(PARAM_VALUE, Image))
                        End If

                        ' The new bytes replace the old value.
                        SQL_PARAMETER.Item(PARAM_NAME).Value = bytesDate
                        ' Here the size is always set to the byte count, including 0, without
                        ' REF_ADD's size test.
                        SQL_PARAMETER.Item(PARAM_NAME).Size = bytesDate.Length
                    Else
                        ' Year and every other type not listed above land here and are cast to
                        ' String. A null value becomes Nothing rather than DBNull.Value, and a
                        ' non-string value throws InvalidCastException.
                        SQL_PARAMETER.Item(PARAM_NAME).Value = DirectCast(PARAM_VALUE, String)

                    End If

                Catch ex As Exception
                    ' Logged at LOW level and rethrown.
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' used to retrieve sql_paramter
            ''' </summary>
            ''' <param name="SQL_PARAMETER"></param>
            ''' <param name="PARAM_NAME"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Overloads Shared Function REF_GET(ByVal SQL_PARAMETER As MySqlParameterCollection _
                                                     , ByVal PARAM_NAME As String) As MySqlParameter
                ' VALIDATION OF PARAMETER
                If SQL_PARAMETER Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_PARAMETER", False)))
                ' A null or empty name throws before the lookup.
                If Len(PARAM_NAME) <= 0 Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("PARAM_NAME", False)))
                ' The lookup runs inside the Try, so errors raised by the collection are logged
                ' before being rethrown.
                Try
                    ' A missing name returns Nothing rather than throwing, so callers must check
                    ' the result for Nothing.
                    If Not SQL_PARAMETER.Contains(PARAM_NAME) Then Return Nothing
                    ' Returns the entry stored in the collection.
                    Return SQL_PARAMETER.Item(PARAM_NAME)
                Catch ex As Exception
                    ' Logged at LOW level and rethrown.
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' used to read the value of a sql_parameter
            ''' </summary>
            ''' <param name="SQL_PARAMETER"></param>
            ''' <param name="PARAM_NAME"></param>
            ''' <returns></returns>
            ''' <remarks></remarks>
            Public Overloads Shared Function REF_READ(ByVal SQL_PARAMETER As MySqlParameterCollection _
                                                      , ByVal PARAM_NAME As String) As String
                ' VALIDATION OF PARAMETER
                If SQL_PARAMETER Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SQL_PARAMETER", False)))
                ' A null or empty name throws before the lookup.
                If Len(PARAM_NAME) <= 0 Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("PARAM_NAME", False)))
                ' Reading happens inside the Try, so conversion errors are logged before being
                ' rethrown.
                Try
                    ' A missing name returns an empty string, so a caller cannot tell it apart
                    ' from a null or empty value.
                    If Not SQL_PARAMETER.Contains(PARAM_NAME) Then Return ""
                    ' The stored MySqlDbType, not the runtime type of the value, decides whether
                    ' the bytes are encoded.
                    If SQL_PARAMETER.Item(PARAM_NAME).MySqlDbType = MySqlDbType.VarBinary Then
                        ' BINARY VALUES ARE RETURNED AS BASE64, THE SAME FORM REF_ADD ACCEPTS FOR
                        ' VARBINARY. A DBNULL VALUE READS AS AN EMPTY STRING.
                        Return Convert.ToBase64String(If(TryCast(SQL_PARAMETER.Item(PARAM_NAME).Value, Byte()), New Byte() {}))
                    Else
                        ' A DBNULL OR UNSET VALUE READS AS AN EMPTY STRING.
                        Return Convert.ToString(SQL_PARAMETER.Item(PARAM_NAME).Value)
                    End If
                Catch ex As Exception
                    ' Logged at LOW level and rethrown.
                    VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

#End Region

        End Class

#End Region


    End Class

End Class
