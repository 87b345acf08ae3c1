' Provides shared helpers for one-dimensional arrays: dropping unset or duplicate items, replacing
' text in every string, logging each element, converting elements to typed arrays through their
' string form, filling new arrays with one value, and filtering strings by match. The filtering
' methods scan twice, first counting the survivors and then copying them into an array of exactly
' that size. Every method that catches an error reports it to Logger at LOW level and rethrows it.
' Checks made through ArgumentValidator run before the Try, so their exceptions are not logged
' here. VAR_REPLACE and VAR_REMOVE_DUPLICATES write into the caller's array, so the caller sees
' those changes. MAPPED_ARRAY keeps a name in the first row of a two-column table and sorts by
' that name.
Partial Public Class Toolkit

    Partial Public Class _ARRAY


        ''' <summary>
        ''' Keeps items that VariableChecks.VAR_ISSET accepts and, when REMOVE_STRING_IS_BLANKS is
        ''' True, drops items whose text StringHelper.VAR_IS_BLANK reports blank. A Nothing or
        ''' zero-length input comes back unchanged.
        ''' </summary>
        Public Shared Function VAR_REMOVE_NULLS(Of T As IComparable)(ByVal VAR_ARRAY As T(), Optional ByVal REMOVE_STRING_IS_BLANKS As Boolean = False) As T()
            Try
                If (VAR_ARRAY IsNot Nothing AndAlso VAR_ARRAY.Count > 0) = False Then Return VAR_ARRAY


                ' ML walks the input and MT counts the items that will be kept. The test in this
                ' loop must match the test in the copy loop below, or the output size and the
                ' number of items copied will disagree.
                Dim ML As Integer = 0, MT As Integer = 0
                Do While VAR_ARRAY.Length > ML
                    If VariableChecks.VAR_ISSET(VAR_ARRAY(ML)) AndAlso (REMOVE_STRING_IS_BLANKS = False OrElse StringHelper.VAR_IS_BLANK(VAR_ARRAY(ML).ToString, False) = False) Then MT += 1
                    ML += 1
                Loop

                ' If nothing is dropped, the same array instance is returned rather than a copy.
                ' If everything is dropped, a new empty array is returned.
                If VAR_ARRAY.Length = MT Then
                    Return VAR_ARRAY
                ElseIf MT <= 0 Then
                    Return {}
                End If

                ' Example: if VAR_ISSET rejects only the middle item of three, MT is 2, MJ has
                ' indices 0 and 1, and the two kept items are copied in their original order.
                Dim MJ(MT - 1) As T
                ML = 0 : MT = 0
                ' The MJ.Length guard stops the scan once every counted slot is filled, so
                ' trailing rejected items are never visited.
                Do While VAR_ARRAY.Length > ML AndAlso MJ.Length > MT
                    If VariableChecks.VAR_ISSET(VAR_ARRAY(ML)) AndAlso (REMOVE_STRING_IS_BLANKS = False OrElse StringHelper.VAR_IS_BLANK(VAR_ARRAY(ML).ToString, False) = False) Then
                        MJ(MT) = VAR_ARRAY(ML)
                        MT += 1
                    End If
                    ML += 1
                Loop

                Return MJ
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Drops Nothing items and repeated values, keeping the last copy of each value. As it
        ''' goes, it sets the dropped slots of the caller's array to Nothing.
        ''' </summary>
        Public Shared Function VAR_REMOVE_DUPLICATES(Of T As IComparable)(ByVal VAR_ARRAY As T()) As T()
            Try
                If (VAR_ARRAY IsNot Nothing AndAlso VAR_ARRAY.Count > 0) = False Then Return VAR_ARRAY

                Dim MINI_STORAGE As T = Nothing, MI As Integer = 0, MJ As Integer = 0
                ' DUPLICATE_FLAGS marks each index to drop, and MJ counts them so that the output
                ' can be sized before any copying.
                Dim DUPLICATE_FLAGS(VAR_ARRAY.Count - 1) As Boolean
                Do While VAR_ARRAY.Count > MI
                    MINI_STORAGE = VAR_ARRAY(MI)
                    ' The search starts after the current index, so it only finds a match at
                    ' another index, never the item itself.
                    ' Because the later copy is still present, an earlier occurrence is
                    ' cleared and counted. The last occurrence of each value is the one kept.
                    ' Example: {"a","b","a"} gives MJ = 1 and the output {"b","a"}.
                    If MINI_STORAGE Is Nothing OrElse Array.IndexOf(VAR_ARRAY, MINI_STORAGE, MI + 1) >= 0 Then
                        ' Clearing the slot cannot hide a later match, because each search only
                        ' looks forward from MI + 1. On the last index the start equals the
                        ' length, which Array.IndexOf accepts and answers with -1.
                        VAR_ARRAY(MI) = Nothing
                        DUPLICATE_FLAGS(MI) = True
                        MJ += 1
                    End If

                    MI += 1
                Loop


                ' The output length is the input length minus the dropped count. If every item is
                ' Nothing, the upper bound is -1 and the array is empty.
                Dim OUTPUT_ARRAY(VAR_ARRAY.Count - MJ - 1) As T
                MI = 0 : MJ = 0
                Do While VAR_ARRAY.Count > MI
                    ' Only slots not flagged above are copied, which skips the cleared
                    ' duplicates.
                    If DUPLICATE_FLAGS(MI) = False Then
                        OUTPUT_ARRAY(MJ) = VAR_ARRAY(MI)
                        MJ += 1
                    End If
                    MI += 1
                Loop

                Return OUTPUT_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Runs the Visual Basic Replace function on each element and writes the result back into
        ''' the caller's array. The returned array is that same instance. Both checks run before the
        ''' Try, so a rejected argument is not logged here.
        ''' </summary>
        Public Shared Function VAR_REPLACE(VAR_ARRAY() As String,
                               FIND_VALUE As String, REPLACE_VALUE As String) As String()

            ArgumentValidator.VAR_VALIDATE_NULL(VAR_ARRAY, "VAR_ARRAY")
            ArgumentValidator.VAR_VALIDATE_NULL(FIND_VALUE, "FIND_VALUE")

            Try

                Dim X As Long = 0
                Do While VAR_ARRAY.Count > X
                    VAR_ARRAY(X) = Replace(VAR_ARRAY(X), FIND_VALUE, REPLACE_VALUE)
                    X += 1
                Loop

                Return VAR_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Writes one Logger.VAR_COMMENTS line per element, labelled with its index. When
        ''' VariableChecks.VAR_EMPTY reports the array empty, it writes a single EMPTY line under
        ''' LOG_TITLE and returns.
        ''' </summary>
        Public Shared Sub VAR_LOG(Of T)(ByVal LOG_TITLE As String,
                               ByVal VAR_ARRAY() As T,
                               Optional KEEP_LINE_SHORT As Boolean = False,
                               Optional ByVal ADD_LINE_BREAKS_IF_GREATER_THAN As Integer = 2)
            Try
                If VariableChecks.VAR_EMPTY(Of T)(VAR_ARRAY) = True Then
                    Logger.VAR_COMMENTS(LOG_TITLE, "EMPTY") : Exit Sub
                End If

                Dim OUT_SPLIT() As String = Nothing
                Dim L_TITLE As String = ""
                Dim L_COMMENTS As String = ""

                Dim X As Long = 0
                Do While VAR_ARRAY.Count > X
                    ' An unset element logs as its index followed by NULL. A blank element logs as
                    ' just its index.
                    If VariableChecks.VAR_ISSET(VAR_ARRAY(X)) = False Then
                        L_TITLE = LOG_TITLE : L_COMMENTS = X & ") NULL"
                    ElseIf StringHelper.VAR_IS_BLANK(VAR_ARRAY(X).ToString, True) = False Then
                        ' An element whose text splits on Logger.LOG_DIVIDER_FLAG into exactly two
                        ' parts supplies its own title and comment. For example, title, divider,
                        ' then detail logs as title with detail. Any other number of parts logs
                        ' the whole text under LOG_TITLE with the index prefix.
                        OUT_SPLIT = Split(VAR_ARRAY(X).ToString, Logger.LOG_DIVIDER_FLAG)

                        If OUT_SPLIT.Count <> 2 Then
                            L_TITLE = LOG_TITLE : L_COMMENTS = X & ") " & VAR_ARRAY(X).ToString
                        Else
                            L_TITLE = OUT_SPLIT(0) : L_COMMENTS = OUT_SPLIT(1)
                        End If
                    Else
                        L_TITLE = LOG_TITLE : L_COMMENTS = X & ") "
                    End If

                    ' When KEEP_LINE_SHORT is set, line breaks become spaces so that each element
                    ' stays on one log line. The text then goes through StringHelper.VAR_FIX with
                    ' 300 as an argument.
                    If KEEP_LINE_SHORT Then
                        L_COMMENTS = Replace(L_COMMENTS, vbNewLine, " ")
                        L_COMMENTS = StringHelper.VAR_FIX(L_COMMENTS, Nothing, -1, 300, "0", False)
                    End If

                    Logger.VAR_COMMENTS(L_TITLE, L_COMMENTS)
                    X += 1
                Loop

                ' X ends equal to the element count, so the break is written when the count is at
                ' least the threshold. With the default of 2, an array of two items gets a break
                ' and a single item does not.
                If X >= ADD_LINE_BREAKS_IF_GREATER_THAN Then Logger.VAR_BR()

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub


        ''' <summary>
        ''' Converts each element with ToString. A Nothing array returns Nothing, and a zero-length
        ''' array returns a new array of length one.
        ''' </summary>
        Public Shared Function VAR_TO_STRING_ARRAY(Of T As IComparable)(ByVal VAR_ARRAY As T()) As String()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New String(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As String

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = VAR_ARRAY(X).ToString
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Each element's text goes through VbConversions.NVALI with an empty second argument. The
        ''' null and zero-length cases match VAR_TO_STRING_ARRAY.
        ''' </summary>
        Public Shared Function VAR_TO_INT_ARRAY(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Integer()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New Integer(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As Integer

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = VbConversions.NVALI(VAR_ARRAY(X).ToString, "")
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Works like VAR_TO_INT_ARRAY, but parses each element's text with VbConversions.NVALL
        ''' into Long values.
        ''' </summary>
        Public Shared Function VAR_TO_LONG_ARRAY(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Long()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New Long(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As Long

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = VbConversions.NVALL(VAR_ARRAY(X).ToString, "")
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Works like VAR_TO_INT_ARRAY, but parses each element's text with VbConversions.NVAL into
        ''' Double values.
        ''' </summary>
        Public Shared Function VAR_TO_DOUBLE_ARRAY(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Double()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New Double(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As Double

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = VbConversions.NVAL(VAR_ARRAY(X).ToString, "")
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Works like VAR_TO_INT_ARRAY, but parses each element's text with VbConversions.NVALB
        ''' into Byte values.
        ''' </summary>
        Public Shared Function VAR_TO_BYTE_ARRAY(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Byte()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New Byte(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As Byte

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = VbConversions.NVALB(VAR_ARRAY(X).ToString, "")
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Each element's text goes through NumberHelper.VAR_TO_BOOLEAN. The null and zero-length
        ''' cases match the other conversions.
        ''' </summary>
        Public Shared Function VAR_TO_BOOLEAN_ARRAY(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Boolean()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New Boolean(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As Boolean

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = NumberHelper.VAR_TO_BOOLEAN(VAR_ARRAY(X).ToString)
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Every element goes through _DATETIME.VAR_DATE_VAL with Date.MinValue as the fallback.
        ''' Which overload is used depends on the element.
        ''' </summary>
        Public Shared Function VAR_TO_DATETIME_ARRAY(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Date()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New Date(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As Date

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    ' A Nothing element does not call ToString; instead it converts the fixed date
                    ' text written here.
                    If VAR_ARRAY(X) Is Nothing Then
                        O_ARRAY(X) = _DATETIME.VAR_DATE_VAL("1000-01-01 01:00:00.0000000", Date.MinValue)
                    ElseIf TypeOf (VAR_ARRAY(X)) Is Date OrElse TypeOf (VAR_ARRAY(X)) Is DateTime Then
                        ' Elements that are already dates are passed as Object, so they skip a
                        ' round trip through text.
                        O_ARRAY(X) = _DATETIME.VAR_DATE_VAL(CObj(VAR_ARRAY(X)), Date.MinValue)
                    Else
                        O_ARRAY(X) = _DATETIME.VAR_DATE_VAL(VAR_ARRAY(X).ToString, Date.MinValue)
                    End If

                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Copies each element into an Object array, so value-type elements are boxed. Nothing
        ''' elements stay Nothing.
        ''' </summary>
        Public Shared Function VAR_TO_OBJECT(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Object()
            Try
                If VAR_ARRAY Is Nothing Then Return Nothing
                If VAR_ARRAY.Count <= 0 Then Return New Object(0) {}

                Dim O_ARRAY(VAR_ARRAY.Count - 1) As Object

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    If VAR_ARRAY(X) Is Nothing Then
                        O_ARRAY(X) = Nothing
                    Else
                        O_ARRAY(X) = VAR_ARRAY(X)
                    End If

                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' ARRAY_LENGTH is checked against 1 through Int32.MaxValue before anything is allocated.
        ''' Each slot then gets the same reference to POPULATE_VALUE.
        ''' </summary>
        Public Shared Function VAR_POPULATE_STRING(ByVal ARRAY_LENGTH As Integer, ByVal POPULATE_VALUE As String) As String()
            ArgumentValidator.VAR_VALIDATE_RANGE(ARRAY_LENGTH, "ARRAY_LENGTH", 1, Int32.MaxValue)

            Try
                Dim O_ARRAY(ARRAY_LENGTH - 1) As String

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = POPULATE_VALUE
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Same pattern as VAR_POPULATE_STRING, filling an Integer array.
        ''' </summary>
        Public Shared Function VAR_POPULATE_INTEGER(ByVal ARRAY_LENGTH As Integer, ByVal POPULATE_VALUE As Integer) As Integer()
            ArgumentValidator.VAR_VALIDATE_RANGE(ARRAY_LENGTH, "ARRAY_LENGTH", 1, Int32.MaxValue)

            Try
                Dim O_ARRAY(ARRAY_LENGTH - 1) As Integer

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = POPULATE_VALUE
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Same pattern as VAR_POPULATE_STRING, filling a Long array.
        ''' </summary>
        Public Shared Function VAR_POPULATE_LONG(ByVal ARRAY_LENGTH As Integer, ByVal POPULATE_VALUE As Long) As Long()
            ArgumentValidator.VAR_VALIDATE_RANGE(ARRAY_LENGTH, "ARRAY_LENGTH", 1, Int32.MaxValue)

            Try
                Dim O_ARRAY(ARRAY_LENGTH - 1) As Long

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = POPULATE_VALUE
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Same pattern as VAR_POPULATE_STRING, filling a Double array.
        ''' </summary>
        Public Shared Function VAR_POPULATE_DOUBLE(ByVal ARRAY_LENGTH As Integer, ByVal POPULATE_VALUE As Double) As Double()
            ArgumentValidator.VAR_VALIDATE_RANGE(ARRAY_LENGTH, "ARRAY_LENGTH", 1, Int32.MaxValue)

            Try
                Dim O_ARRAY(ARRAY_LENGTH - 1) As Double

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = POPULATE_VALUE
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' POPULATE_VALUE is a Double. CByte rounds it to the nearest whole number, with halves
        ''' going to the even number, so 2.5 gives 2 and 3.5 gives 4. A value that rounds outside 0
        ''' to 255 raises OverflowException, which is logged and rethrown.
        ''' </summary>
        Public Shared Function VAR_POPULATE_BYTE(ByVal ARRAY_LENGTH As Integer, ByVal POPULATE_VALUE As Double) As Byte()
            ArgumentValidator.VAR_VALIDATE_RANGE(ARRAY_LENGTH, "ARRAY_LENGTH", 1, Int32.MaxValue)

            Try
                Dim O_ARRAY(ARRAY_LENGTH - 1) As Byte

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    ' CByte is applied again for every slot, so an out-of-range value fails on the
                    ' first slot.
                    O_ARRAY(X) = CByte(POPULATE_VALUE)
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Same pattern as VAR_POPULATE_STRING, filling a Boolean array.
        ''' </summary>
        Public Shared Function VAR_POPULATE_BOOLEAN(ByVal ARRAY_LENGTH As Integer, ByVal POPULATE_VALUE As Boolean) As Boolean()
            ArgumentValidator.VAR_VALIDATE_RANGE(ARRAY_LENGTH, "ARRAY_LENGTH", 1, Int32.MaxValue)

            Try
                Dim O_ARRAY(ARRAY_LENGTH - 1) As Boolean

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = POPULATE_VALUE
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Same pattern as VAR_POPULATE_STRING, filling a Date array.
        ''' </summary>
        Public Shared Function VAR_POPULATE_DATETIME(ByVal ARRAY_LENGTH As Integer, ByVal POPULATE_VALUE As Date) As Date()
            ArgumentValidator.VAR_VALIDATE_RANGE(ARRAY_LENGTH, "ARRAY_LENGTH", 1, Int32.MaxValue)

            Try
                Dim O_ARRAY(ARRAY_LENGTH - 1) As Date

                Dim X As Integer = 0
                Do While O_ARRAY.Count > X
                    O_ARRAY(X) = POPULATE_VALUE
                    X += 1
                Loop

                Return O_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the matching elements in their original order, with duplicates kept. Each match
        ''' is appended through VAR_PUSH and the result reassigned to BIND_ARRAY. No match gives an
        ''' empty array.
        ''' </summary>
        Public Shared Function VAR_WHERE_STRING(ByVal ARRAY_VAR() As String,
                                        ByVal FIND_STRING As String,
                                        Optional ByVal CASE_SENSITIVE As Boolean = False,
                                        Optional ByVal USE_LIKE As Boolean = False) As String()
            Try
                Dim BIND_ARRAY() As String = {}

                Dim X As Integer = 0
                Do While X < ARRAY_VAR.Count
                    ' With USE_LIKE, a substring match found by StringHelper.VAR_CONTAINS is
                    ' enough. If it finds none, the element can still pass through the exact-match
                    ' tests below.
                    If USE_LIKE AndAlso StringHelper.VAR_CONTAINS(ARRAY_VAR(X), FIND_STRING, CASE_SENSITIVE) Then
                        BIND_ARRAY = VAR_PUSH(Of String)(BIND_ARRAY, ARRAY_VAR(X))

                    ElseIf CASE_SENSITIVE AndAlso ARRAY_VAR(X) = FIND_STRING Then
                        BIND_ARRAY = VAR_PUSH(Of String)(BIND_ARRAY, ARRAY_VAR(X))

                    ElseIf CASE_SENSITIVE = False AndAlso UCase(ARRAY_VAR(X)) = UCase(FIND_STRING) Then
                        BIND_ARRAY = VAR_PUSH(Of String)(BIND_ARRAY, ARRAY_VAR(X))
                    End If

                    X += 1
                Loop

                Return BIND_ARRAY

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        Partial Public Class MAPPED_ARRAY
            Implements IComparable

            ''' <summary>
            ''' Holds the upper row index of the table. The constructor overwrites the default of
            ''' 300 with ARRAY_SIZE.
            ''' </summary>
            Public PROPERTY_MAX_SIZE As Integer = 300

            ''' <summary>
            ''' A Nothing argument returns 1, which puts this map after it. An argument that is not
            ''' a MAPPED_ARRAY raises ArgumentException.
            ''' </summary>
            Public Function CompareTo(ByVal GENERICS_MAPPED_ARRAY As Object) As Integer Implements IComparable.CompareTo
                If GENERICS_MAPPED_ARRAY Is Nothing Then Return 1

                Dim R_TEMP As MAPPED_ARRAY = TryCast(GENERICS_MAPPED_ARRAY, MAPPED_ARRAY)
                ' Maps sort by their names.
                If R_TEMP Is Nothing = False Then Return Me.VAR_NAME().CompareTo(R_TEMP.VAR_NAME())
                Throw New ArgumentException("Object is not a MAPPED_ARRAY")
            End Function

            ''' <summary>
            ''' The name check runs before the Try, so a Nothing name is rejected without being
            ''' logged here.
            ''' </summary>
            Public Sub New(ByVal MAPPED_ARRAY_NAME As String,
                           Optional ByVal ARRAY_SIZE As Integer = 300)

                ArgumentValidator.VAR_VALIDATE_NULL(MAPPED_ARRAY_NAME, "MAPPED_ARRAY_NAME")

                Try
                    PROPERTY_MAX_SIZE = ARRAY_SIZE
                    ' Allocates rows 0 to PROPERTY_MAX_SIZE with two columns each, so the default
                    ' size gives 301 rows. Row 0 is the header, holding the ARRAY_TYPE label and
                    ' the name.
                    ReDim BINDED_MAPPED_ARRAY(PROPERTY_MAX_SIZE, 1)
                    BINDED_MAPPED_ARRAY(0, 0) = "ARRAY_TYPE"
                    BINDED_MAPPED_ARRAY(0, 1) = MAPPED_ARRAY_NAME

                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Reads the name from row 0, column 1, where the constructor stored it. CompareTo
            ''' relies on this method.
            ''' </summary>
            Public Function VAR_NAME() As String
                ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")
                Try
                    Return BINDED_MAPPED_ARRAY(0, 1).ToString
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

    End Class


End Class
