' Stores string keys with object values in a two-column Object array, where column 0 of a row
' holds the key and column 1 holds its value. Writers look a key up without regard to case through
' VAR_INDEX, and a key that is not found takes the first free row returned by VAR_FREE_INDEX.
' Removal empties both cells, which makes the row free again. Readers go through VAR_READ, by key
' or by row, and the typed VAR_READ_AS_* wrappers convert its result. VAR_KEYS lists the occupied
' rows and feeds counting, equality and VAR_TO_STRING, whose URL-encoded key=value text
' VAR_TO_MAP_ARRAY parses back into a new instance.
Imports System.Security.Cryptography

Partial Public Class Toolkit
    Partial Public Class _ARRAY
        Partial Public Class MAPPED_ARRAY
            Implements IComparable

            ''' <summary>
            ''' Row r pairs a key at (r,0) with its value at (r,1). A row whose key cell is unset or
            ''' blank counts as free. VAR_IS_VALID accepts the array only with exactly two columns.
            ''' No method here resizes or reassigns it, so its row count caps how many keys can be
            ''' held at once.
            ''' </summary>
            Private BINDED_MAPPED_ARRAY As [Object](,)

            ''' <summary>
            ''' Compare this mapped array with given mapped array
            ''' </summary>
            Public Function VAR_EQUALS(ByVal MAPPED_ARRAY_VARIABLE As Toolkit._ARRAY.MAPPED_ARRAY) As Boolean
                'MAPPED ARRAY VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")
                ' Both arguments are checked before the Try block, so a failure here is not logged
                ' by the Catch below.
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(MAPPED_ARRAY_VARIABLE, "MAPPED_ARRAY_VARIABLE")

                'METHOD VARIABLES
                Dim OTHER_KEYS As String()
                Dim KEY_INDEX As Integer
                Dim THIS_KEYS As String()

                ' Readiness is decided first. Two unready instances count as equal, while one
                ' ready and one unready count as unequal, so keys and names are read only when
                ' both are ready.
                Try
                    'BOTH NOT READY
                    If Not Me.VAR_IS_READY() AndAlso Not MAPPED_ARRAY_VARIABLE.VAR_IS_READY() Then Return True

                    'ONLY ONE READY
                    If Not Me.VAR_IS_READY() OrElse Not MAPPED_ARRAY_VARIABLE.VAR_IS_READY() Then Return False

                    'SORTED KEYS
                    THIS_KEYS = Me.VAR_KEYS()
                    OTHER_KEYS = MAPPED_ARRAY_VARIABLE.VAR_KEYS()
                    ' KEY_INDEX walks both sorted lists in step. The name and key-count checks
                    ' below rule out a mismatch before any value is read.
                    KEY_INDEX = 0
                    ' Sorting makes the result independent of row positions. Keys B in row 0 and A
                    ' in row 3 on one side, and A in row 0 and B in row 1 on the other, both
                    ' become A, B. The sorted String arrays are separate from the backing Object
                    ' array, so the stored rows are not reordered.
                    Array.Sort(Of String)(THIS_KEYS, StringComparer.InvariantCulture)
                    Array.Sort(Of String)(OTHER_KEYS, StringComparer.InvariantCulture)

                    'COMPARE NAME
                    If Not Me.VAR_NAME().Equals(MAPPED_ARRAY_VARIABLE.VAR_NAME()) Then Return False

                    'COMPARE KEY COUNT
                    If Not THIS_KEYS.Count = OTHER_KEYS.Count Then Return False

                    'COMPARE EACH KEY AND VALUE
                    While THIS_KEYS.Count > KEY_INDEX
                        ' The counts are equal and both lists are sorted the same way, so any
                        ' difference between the key sets shows up as a mismatch at some position.
                        ' Each value is then fetched through its own instance's key lookup, from
                        ' whichever row holds that key.
                        If Not THIS_KEYS(KEY_INDEX) = OTHER_KEYS(KEY_INDEX) Then Return False
                        ' Values are compared with Object.Equals, so a key created without a
                        ' value, which holds Nothing, equals only another such key.
                        If Not Object.Equals(Me.VAR_READ(THIS_KEYS(KEY_INDEX)), MAPPED_ARRAY_VARIABLE.VAR_READ(OTHER_KEYS(KEY_INDEX))) Then Return False
                        KEY_INDEX = KEY_INDEX + 1
                    End While

                    'ON ALL SUCCESS
                    Return True

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Create key without value
            ''' </summary>
            Public Sub VAR_CREATE_KEY(ByVal PARAMETER_KEY As [String])
                'MAPPED ARRAY VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")

                'METHOD VARIABLES
                Dim KEY_INDEX As Integer

                ' The reserved-word check upper-cases the key, so ARRAY_TYPE is refused in any
                ' casing. VAR_TO_MAP_ARRAY reads that word from a query string to name the array
                ' rather than storing it as an item.
                Try
                    'VALIDATION
                    If UCase(PARAMETER_KEY) = "ARRAY_TYPE" Then Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_RESERVED_KEYWORD("PARAMETER_KEY", "ARRAY_TYPE", False))

                    'SET VALUE AT [KEY_INDEX][1] OR VALUE ADDED AT [FREE_INDEX]
                    KEY_INDEX = Me.VAR_INDEX(PARAMETER_KEY)
                    ' VAR_INDEX gives -1 for an absent key. For a key that is present, the Else
                    ' branch resets its value to Nothing, so creating an existing key wipes its
                    ' value but keeps its row and its stored spelling.
                    If KEY_INDEX < 0 Then
                        'KEY NOT FOUND, ADD KEY AT KEY_INDEX
                        KEY_INDEX = Me.VAR_FREE_INDEX()
                        ' VAR_FREE_INDEX returns -1 once every row holds a non-blank key. That
                        ' case, or a free row at or beyond PROPERTY_MAX_SIZE, is reported as out
                        ' of memory and nothing is written.
                        If KEY_INDEX >= PROPERTY_MAX_SIZE OrElse KEY_INDEX < 0 Then Throw New Exception(Toolkit._ERROR.VAR_EXCEPTION_OUT_OF_MEMORY("MAPPED_ARRAY", False))
                        ' The key keeps the caller's casing. Lookups ignore case, so a later Id or
                        ' ID reaches this same row.
                        BINDED_MAPPED_ARRAY(KEY_INDEX, 0) = PARAMETER_KEY
                        BINDED_MAPPED_ARRAY(KEY_INDEX, 1) = Nothing
                    Else
                        'KEY ALREADY EXISTS
                        BINDED_MAPPED_ARRAY(KEY_INDEX, 1) = Nothing
                    End If

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Add new key value pair.
            ''' If key not found at key_index first free_index will set with value.
            ''' If key found at key_index will set with given value.
            ''' </summary>
            Public Sub VAR_ADD(ByVal PARAMETER_KEY As [String], ByVal PARAMETER_VALUE As [Object])
                'MAPPED ARRAY VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")

                'METHOD VARIABLES
                Dim KEY_INDEX As Integer

                ' Same reserved-word rule and free-row search as VAR_CREATE_KEY, except that the
                ' given value is written in both branches, which makes this an insert-or-update.
                Try
                    'VALIDATION
                    If UCase(PARAMETER_KEY) = "ARRAY_TYPE" Then Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_RESERVED_KEYWORD("PARAMETER_KEY", "ARRAY_TYPE", False))

                    'SET VALUE AT [KEY_INDEX][1] OR VALUE ADDED AT [FREE_INDEX]
                    KEY_INDEX = Me.VAR_INDEX(PARAMETER_KEY)
                    ' For example, with Id already in row 2, VAR_ADD(ID, 5) finds row 2 through
                    ' the case-insensitive lookup and replaces only its value, so the stored key
                    ' stays Id.
                    If KEY_INDEX < 0 Then
                        'KEY NOT FOUND, ADD KEY AT KEY_INDEX
                        KEY_INDEX = Me.VAR_FREE_INDEX()
                        If KEY_INDEX >= PROPERTY_MAX_SIZE OrElse KEY_INDEX < 0 Then Throw New Exception(Toolkit._ERROR.VAR_EXCEPTION_OUT_OF_MEMORY("MAPPED_ARRAY", False))
                        BINDED_MAPPED_ARRAY(KEY_INDEX, 0) = PARAMETER_KEY
                        ' A new key takes the lowest free row, which may be a row emptied by
                        ' VAR_REMOVE, so row order is not insertion order.
                        BINDED_MAPPED_ARRAY(KEY_INDEX, 1) = PARAMETER_VALUE
                    Else
                        'KEY ALREADY EXISTS
                        BINDED_MAPPED_ARRAY(KEY_INDEX, 1) = PARAMETER_VALUE
                    End If

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Set value at perticular key_index
            ''' </summary>
            Public Sub VAR_SET(ByVal PARAMETER_KEY As Integer, ByVal PARAMETER_VALUE As [Object])
                'MAPPED ARRAY VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")

                ' This overload addresses a row by position and writes only the value cell. It
                ' never checks whether the row holds a key, so a value written to a free row is
                ' not listed by VAR_KEYS and no key lookup reaches it.
                Try
                    'VALIDATION
                    If UCase(PARAMETER_KEY) = "ARRAY_TYPE" Then Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_RESERVED_KEYWORD("PARAMETER_KEY", "ARRAY_TYPE", False))

                    'CHECK INDEX
                    If PARAMETER_KEY < 0 OrElse PARAMETER_KEY >= BINDED_MAPPED_ARRAY.GetLength(0) Then
                        ' Valid positions run from 0 to the row count minus one. Any other
                        ' position raises item-not-found rather than an array bounds error.
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY_INDEX", "PARAMETER_KEY[" & PARAMETER_KEY & "][0]", False))
                    End If

                    'REPLACE
                    BINDED_MAPPED_ARRAY(PARAMETER_KEY, 1) = PARAMETER_VALUE

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Set value in mapped array with given key
            ''' </summary>
            Public Sub VAR_SET(ByVal PARAMETER_KEY As [String], ByVal PARAMETER_VALUE As [Object])
                'MAPPED ARRAY VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PARAMETER_KEY, "PARAMETER_KEY")

                'METHOD VARIABLES
                Dim KEY_INDEX As Integer

                ' Unlike VAR_ADD, this overload only updates existing keys and never claims a new
                ' row.
                Try
                    'VALIDATION
                    If UCase(PARAMETER_KEY) = "ARRAY_TYPE" Then Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_RESERVED_KEYWORD("PARAMETER_KEY", "ARRAY_TYPE", False))

                    'SET VALUE AT [KEY_INDEX][1]
                    KEY_INDEX = Me.VAR_INDEX(PARAMETER_KEY)
                    ' A missing key is passed to ArgumentValidator.VAR_UNSUPPORTED_TYPE, and no
                    ' cell is written.
                    If KEY_INDEX < 0 Then
                        'KEY NOT FOUND
                        Toolkit.ArgumentValidator.VAR_UNSUPPORTED_TYPE(PARAMETER_KEY, "PARAMETER_KEY")
                    Else
                        'REPLACE
                        BINDED_MAPPED_ARRAY(KEY_INDEX, 1) = PARAMETER_VALUE
                    End If

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Read value from perticular key_index
            ''' </summary>
            Public Function VAR_READ(ByVal PARAMETER_KEY_INDEX As Integer) As [Object]
                'MAPPED ARRAY VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")

                ' Reads the value cell of any row in range, whether or not that row holds a key. A
                ' row cleared by VAR_REMOVE yields Nothing.
                Try
                    'CHECK INDEX
                    If PARAMETER_KEY_INDEX < 0 OrElse PARAMETER_KEY_INDEX >= BINDED_MAPPED_ARRAY.GetLength(0) Then
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("PARAMETER_KEY_INDEX", "PARAMETER_KEY[" & PARAMETER_KEY_INDEX & "][0]", False))
                    End If

                    'RETURN
                    Return BINDED_MAPPED_ARRAY(PARAMETER_KEY_INDEX, 1)

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Read value from mapped array from given key
            ''' </summary>
            Public Function VAR_READ(ByVal PARAMETER_KEY As [String]) As [Object]
                'MAPPED ARRAY VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_MAPPED_ARRAY, "BINDED_MAPPED_ARRAY")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PARAMETER_KEY, "PARAMETER_KEY")

                'METHOD VARIABLES
                Dim KEY_INDEX As Integer

                Try
                    'RETRIEVE VALUE FROM [KEY_INDEX][1]
                    KEY_INDEX = Me.VAR_INDEX(PARAMETER_KEY)
                    ' An absent key raises item-not-found instead of returning Nothing, so callers
                    ' unsure of a key should ask VAR_CONTAINS_KEY first. A stored Nothing, such as
                    ' one left by VAR_CREATE_KEY, is returned as it is.
                    If KEY_INDEX < 0 OrElse KEY_INDEX >= BINDED_MAPPED_ARRAY.GetLength(0) Then
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND(PARAMETER_KEY, "PARAMETER_KEY[" + PARAMETER_KEY + "][0]", False))
                    End If

                    'RETURN VALUE
                    Return BINDED_MAPPED_ARRAY(KEY_INDEX, 1)

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            Public Function VAR_READ_AS_STRING(ByVal PARAMETER_KEY As [String]) As String
                ' Relies on Visual Basic's implicit conversion from Object to String of whatever
                ' VAR_READ returns, so a Nothing value comes back as Nothing.
                Return VAR_READ(PARAMETER_KEY)
            End Function
            Public Function VAR_READ_AS_STRING(ByVal PARAMETER_KEY_INDEX As Integer) As String
                Return VAR_READ(PARAMETER_KEY_INDEX)
            End Function
            Public Function VAR_READ_AS_BOOLEAN(ByVal PARAMETER_KEY As [String]) As Boolean
                ' The typed readers share VAR_READ's lookup and its errors, so an absent key or an
                ' out-of-range row throws before VbConversions sees any value.
                Return VbConversions.NVALBOOL(VAR_READ(PARAMETER_KEY))
            End Function
            Public Function VAR_READ_AS_BOOLEAN(ByVal PARAMETER_KEY_INDEX As Integer) As Boolean
                Return VbConversions.NVALBOOL(VAR_READ(PARAMETER_KEY_INDEX))
            End Function
            Public Function VAR_READ_AS_BYTE(ByVal PARAMETER_KEY As [String]) As Byte
                Return VbConversions.NVALB(VAR_READ(PARAMETER_KEY), "")
            End Function
            Public Function VAR_READ_AS_BYTE(ByVal PARAMETER_KEY_INDEX As Integer) As Byte
                Return VbConversions.NVALB(VAR_READ(PARAMETER_KEY_INDEX), "")
            End Function
            Public Function VAR_READ_AS_INTEGER(ByVal PARAMETER_KEY As [String]) As Integer
                Return VbConversions.NVALI(VAR_READ(PARAMETER_KEY), "")
            End Function
            Public Function VAR_READ_AS_INTEGER(ByVal PARAMETER_KEY_INDEX As Integer) As Integer
                Return VbConversions.NVALI(VAR_READ(PARAMETER_KEY_INDEX), "")
            End Function
            Public Function VAR_READ_AS_LONG(ByVal PARAMETER_KEY As [String]) As Long
                Return VbConversions.NVALL(VAR_READ(PARAMETER_KEY), "")
            End Function
            Public Function VAR_READ_AS_LONG(ByVal PARAMETER_KEY_INDEX As Integer) As Long
                Return VbConversions.NVALL(VAR_READ(PARAMETER_KEY_INDEX), "")
            End Function
            Public Function VAR_READ_AS_DOUBLE(ByVal PARAMETER_KEY As [String]) As Double
                Return VbConversions.NVAL(VAR_READ(PARAMETER_KEY), "")
            End Function
            Public Function VAR_READ_AS_DOUBLE(ByVal PARAMETER_KEY_INDEX As Integer) As Double
                Return VbConversions.NVAL(VAR_READ(PARAMETER_KEY_INDEX), "")
            End Function

#Region "REMOVE"
            ''' <summary>
            ''' Free key from mapped array from given key
            ''' </summary>
            Public Sub VAR_REMOVE(ByVal PARAMETER_KEY As [String])
                'METHOD VARIABLES
                Dim KEY_INDEX As Integer

                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then
                    ' The array's shape is checked before the key and outside the Try block, so
                    ' these two failures are thrown without the Catch's logging.
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))
                End If

                'VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PARAMETER_KEY, "PARAMETER_KEY")

                Try
                    'SET NULL IN [KEY_INDEX][0] AND [KEY_INDEX][1]
                    KEY_INDEX = Me.VAR_INDEX(PARAMETER_KEY)
                    ' An absent key raises item-not-found here, whereas VAR_CONTAINS_KEY would
                    ' just answer False. Once the key is resolved to its row, the row overload
                    ' does the clearing, so both removal paths empty cells in one place.
                    If KEY_INDEX < 0 OrElse KEY_INDEX >= BINDED_MAPPED_ARRAY.GetLength(0) Then
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND(PARAMETER_KEY, "PARAMETER_KEY[X][0]", False))
                    End If

                    'UNBIND KEY AND VALUE FROM MAPPED ARRAY
                    Me.VAR_REMOVE(KEY_INDEX)

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
            ''' <summary>
            ''' Free key from mapped array at given index
            ''' </summary>
            ''' <param name="MAP_INDEX">1 to the last row</param>
            ''' <returns>Back reference from param</returns>
            Public Function VAR_REMOVE(ByVal MAP_INDEX As [Int64]) As [Object](,)
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))
                End If

                'VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(MAP_INDEX, "MAP_INDEX", 1, BINDED_MAPPED_ARRAY.GetLength(0) - 1)

                ' MAP_INDEX has already passed the range check above, so row 0 cannot
                ' be cleared through this overload.
                Try
                    'FREE KEY FROM GIVEN INDEX
                    BINDED_MAPPED_ARRAY(MAP_INDEX, 0) = Nothing
                    ' Clearing the key cell is what frees the row. VAR_FREE_INDEX will then hand
                    ' it to the next new key, and VAR_KEYS, VAR_COUNT and key lookups stop seeing
                    ' it.
                    BINDED_MAPPED_ARRAY(MAP_INDEX, 1) = Nothing
                    ' The returned value is the backing array itself, so a caller writing into it
                    ' changes this instance directly.
                    Return BINDED_MAPPED_ARRAY
                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
#End Region

            ''' <summary>
            ''' Free index
            ''' </summary>
            ''' <returns>
            ''' Key Index zero or greater on free index found.
            ''' Key Index -1 on free index not available.
            ''' </returns>
            Private Function VAR_FREE_INDEX() As Integer
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))
                End If

                Try
                    'FIND INDEX HAVING ITEM NOT SET
                    For MapIndex As Integer = 0 To Me.BINDED_MAPPED_ARRAY.GetLength(0) - 1
                        ' Scans from row 0 and stops at the first row whose key cell is unset or
                        ' blank, so key cells a, Nothing, b give 1. The loop falls through to -1
                        ' only when every row holds a non-blank key.
                        If Toolkit.VariableChecks.VAR_ISSET(BINDED_MAPPED_ARRAY(MapIndex, 0)) AndAlso Not Toolkit.StringHelper.VAR_IS_BLANK(BINDED_MAPPED_ARRAY(MapIndex, 0).ToString(), False) Then
                            'DO NOTHING
                        Else
                            Return MapIndex
                        End If
                    Next MapIndex

                    'RETURN FALSE ON ALL INDEX BUSY
                    Return -1
                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Answers through VAR_INDEX, so the test ignores case: with Name stored, NAME reports
            ''' True.
            ''' </summary>
            Public Function VAR_CONTAINS_KEY(ByVal PARAMETER_KEY As [String]) As Boolean
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))
                End If

                Try
                    If Me.VAR_INDEX(PARAMETER_KEY) < 0 Then Return False
                    Return True
                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' A linear scan from row 0 that returns the first match, so its cost grows with the
            ''' row count rather than with the number of keys.
            ''' </summary>
            Public Function VAR_INDEX(ByVal PARAMETER_KEY As [String]) As Integer
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))
                End If

                Try
                    For MapIndex As Integer = 0 To Me.BINDED_MAPPED_ARRAY.GetLength(0) - 1
                        ' Only String key cells take part, and a Nothing key cell fails the TypeOf
                        ' test. Both sides are upper-cased with the current culture before Equals,
                        ' so Name and NAME match.
                        If Toolkit.VariableChecks.VAR_ISSET(BINDED_MAPPED_ARRAY(MapIndex, 0)) AndAlso TypeOf BINDED_MAPPED_ARRAY(MapIndex, 0) Is [String] AndAlso BINDED_MAPPED_ARRAY(MapIndex, 0).ToString().ToUpper().Equals(PARAMETER_KEY.ToUpper()) Then
                            Return MapIndex
                        End If
                    Next MapIndex
                    ' No row matched, and every caller treats a negative result as not found.
                    Return -1

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Accepts rows from 0 to the last row, a wider range than VAR_REMOVE(Int64), which
            ''' starts at 1.
            ''' </summary>
            Public Function VAR_KEY(ByVal KEY_INDEX As Integer) As String
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))

                'VALIDATION
                Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(KEY_INDEX, "KEY_INDEX", 0, BINDED_MAPPED_ARRAY.GetLength(0) - 1)

                'FUNCTION
                Try
                    ' Returns the key with its stored casing. For a free row whose key cell is
                    ' Nothing, ToString throws, and the error is logged and rethrown.
                    Return BINDED_MAPPED_ARRAY(KEY_INDEX, 0).ToString()

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Counts occupied rows by building the full key list, so the result is the number of
            ''' stored keys, not the row count. Each call scans the whole array.
            ''' </summary>
            Public Function VAR_COUNT() As Integer
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))

                'FUNCTION
                Try
                    Return Me.VAR_KEYS().Length
                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            Public Function VAR_KEYS() As String()
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))

                'FUNCTION
                Try
                    'FUNCTION VARIABLES
                    Dim MapIndex As Integer = 0
                    ' Starts empty, so an array with no keys yields an empty array rather than
                    ' Nothing.
                    Dim KeyArray As String() = New String() {}

                    'GET MAPPED KEYS
                    While MapIndex < Me.BINDED_MAPPED_ARRAY.GetLength(0)
                        ' Blank key cells are skipped with the same test VAR_FREE_INDEX uses for
                        ' free rows, so the keys come out in row order and free rows are left out.
                        If Toolkit.VariableChecks.VAR_ISSET(BINDED_MAPPED_ARRAY(MapIndex, 0)) AndAlso Not Toolkit.StringHelper.VAR_IS_BLANK(BINDED_MAPPED_ARRAY(MapIndex, 0).ToString(), False) Then
                            ' VAR_PUSH's result replaces KeyArray on each hit.
                            KeyArray = Toolkit._ARRAY.VAR_PUSH(Of [String])(KeyArray, BINDED_MAPPED_ARRAY(MapIndex, 0).ToString())
                        End If
                        MapIndex = MapIndex + 1
                    End While

                    'RETURN
                    Return KeyArray

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Validate MAPPED_ARRAY
            ''' </summary>
            Public Function VAR_IS_VALID() As Boolean
                ' Returns False rather than throwing for a missing array or a width other than
                ' two. The other methods turn False into an invalid-format exception.
                Try
                    'IF POINTER NOT SET
                    If Not Toolkit.VariableChecks.VAR_ISSET(BINDED_MAPPED_ARRAY) Then Return False

                    'IF ROW DIMENTION NOT 2
                    If Not BINDED_MAPPED_ARRAY.GetLength(1) = 2 Then Return False

                    'ON ALL SUCCESS
                    Return True

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

#Region "SERIALIZATION FUNCTIONS"
            ''' <summary>
            ''' Joins URL-encoded key=value pairs with SEPARATOR, in row order. The array name is
            ''' not written, so VAR_TO_MAP_ARRAY needs it passed back as MAPPED_ARRAY_NAME. That
            ''' parser splits only on &amp;, so text built with another separator does not read
            ''' back.
            ''' </summary>
            Public Function VAR_TO_STRING(Optional ByVal SEPARATOR As String = "&") As String
                'POINTER VALIDATION
                If Not Me.VAR_IS_VALID() Then
                    Throw Toolkit._ERROR.VAR_RAISERROR(Of Exception)(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("MAPPED_ARRAY", "2D array mapped with KEY and VALUE", False)))
                End If

                Try
                    'METHOD VARIABES
                    Dim MAP_STRING As String = "" + ""
                    Dim KEY As String = "" + ""
                    Dim VALUE As String = "" + ""
                    Dim KEY_SET As String()
                    Dim KEY_INDEX As [Int64] = 0

                    'CONVERT TO FORMAT KEY=VALUE[SEPARATOR]KEY=VALUE
                    KEY_SET = Me.VAR_KEYS()
                    ' The separator is written before every pair except the first, because
                    ' MAP_STRING is still empty when the first pair is reached.
                    While KEY_SET.Count > KEY_INDEX
                        'ADD SEPARATOR
                        If Len(MAP_STRING) > 0 Then MAP_STRING = MAP_STRING + SEPARATOR

                        'URL ENCODE KEY
                        KEY = KEY_SET(KEY_INDEX)
                        KEY = NETRC.UrlEncoding.REF_ENCODE(KEY, 2000)

                        'URL ENCODE VALUE
                        If Toolkit.VariableChecks.VAR_ISSET(VAR_READ(KEY_SET(KEY_INDEX))) Then
                            ' Values are written as their ToString text, so a round trip through
                            ' VAR_TO_MAP_ARRAY gives back String values only. For example, an
                            ' Integer 5 returns as the text 5.
                            VALUE = NETRC.UrlEncoding.REF_ENCODE(VAR_READ(KEY_SET(KEY_INDEX)).ToString(), 2000)
                        Else
                            ' A Nothing value, such as one left by VAR_CREATE_KEY, becomes an
                            ' empty value, which gives a pair like key= with nothing after it.
                            VALUE = ""
                        End If

                        'MAP_STRING
                        MAP_STRING = MAP_STRING + KEY + "=" + VALUE
                        KEY_INDEX = KEY_INDEX + 1
                    End While

                    'RETURN
                    Return MAP_STRING

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Parses an &amp;-joined list of key=value pairs into a new instance, decoding both
            ''' sides of each pair. The name comes from MAPPED_ARRAY_NAME when that is not blank,
            ''' otherwise from a leading ARRAY_TYPE pair.
            ''' </summary>
            Public Shared Function VAR_TO_MAP_ARRAY(ByVal QUERY_STRING As [String], Optional ByVal MAPPED_ARRAY_NAME As [String] = Nothing) As MAPPED_ARRAY
                Try
                    'VARIABLES
                    Dim KEY_VALUE_SET As [String]() = Nothing
                    Dim KEY_VALUE As String() = Nothing
                    Dim MappedArray As Toolkit._ARRAY.MAPPED_ARRAY = Nothing
                    Dim PARAMETER_INDEX = 0

                    'SPLIT QUERY STRING INTO PARAMETERS
                    KEY_VALUE_SET = Split(QUERY_STRING, "&")

                    'GOT THROUGH EACH PARAMETER OF QUERY STRING AND MAP INTO MAPPED ARRAY
                    While KEY_VALUE_SET.Count > PARAMETER_INDEX
                        'SEGREGATE PARAMETER KEY AND VALUE
                        KEY_VALUE = Split(KEY_VALUE_SET(PARAMETER_INDEX), "=")

                        'PARAMETER KEY AND VALUE VALID?
                        If (KEY_VALUE.Count <> 2) Then
                            ' Each pair must split into exactly two parts, so a pair with no = or
                            ' with a raw = inside its value rejects the whole string. Encoded =
                            ' signs pass, because decoding happens after the split. An empty
                            ' QUERY_STRING splits into one empty pair and also fails here.
                            Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("QUERY_STRING", "Proper query string format (HTTP-GET)", False))
                        End If

                        'URL DECODE KEY
                        KEY_VALUE(0) = NETRC.UrlEncoding.REF_DECODE(KEY_VALUE(0))

                        'URL DECODE VALUE
                        If Toolkit.StringHelper.VAR_IS_BLANK(KEY_VALUE(1), False) Then
                            ' A blank value is stored as an empty string without being decoded.
                            KEY_VALUE(1) = ""
                        Else
                            KEY_VALUE(1) = NETRC.UrlEncoding.REF_DECODE(KEY_VALUE(1))
                        End If

                        '*****************************************
                        'INITIALIZE MAPPED ARRAY AT FIRST PARAMETER
                        If PARAMETER_INDEX = 0 Then
                            'INITIALIZE CASE 1 : CREATE NEW USING MAPPED_ARRAY_NAME
                            If Not Toolkit.StringHelper.VAR_IS_BLANK(MAPPED_ARRAY_NAME, False) Then
                                ' When a name is given, the first pair is kept as an ordinary
                                ' item. An ARRAY_TYPE pair in that position goes on to VAR_ADD,
                                ' which rejects it as reserved.
                                MappedArray = New Toolkit._ARRAY.MAPPED_ARRAY(MAPPED_ARRAY_NAME, 300)
                            Else
                                'INITIALIZE CASE 2 : USE FROM QUERY
                                'CHECK IF QUERY CONTAINS ARRAY_TYPE
                                If KEY_VALUE(0).Equals("ARRAY_TYPE") Then
                                    'INITIALIZE CASE 1 : CREATE NEW USING ARRAY_TYPE
                                    If Not Toolkit.StringHelper.VAR_IS_BLANK(KEY_VALUE(1), False) Then
                                        ' ARRAY_TYPE is matched case-sensitively and only as the
                                        ' first pair. Without a name, array_type=x falls to the
                                        ' missing-name error, and an ARRAY_TYPE pair later on
                                        ' reaches VAR_ADD and is rejected. Its value builds the
                                        ' array and is not stored, so ARRAY_TYPE=Cart&a=1 holds
                                        ' only the key a.
                                        MappedArray = New Toolkit._ARRAY.MAPPED_ARRAY(KEY_VALUE(1), 300)
                                        'ARRAY_TYPE IS NOT ADDED AS ITEM
                                        GoTo NEXT_PARAMETER
                                    Else
                                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("ARRAY_TYPE (from Query)", False))
                                    End If
                                Else
                                    'MAPPED_ARRAY_NAME or ARRAY_TYPE=<TEXT> required param
                                    Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("MAPPED_ARRAY_NAME", False))
                                End If
                            End If
                        End If
                        '*****************************************

                        'ADD PARAMETER IN MAPPED ARRAY
                        If Toolkit.StringHelper.VAR_IS_BLANK(KEY_VALUE(0), False) Then
                            ' A key that decodes to blank, as in =5, is rejected. MappedArray is
                            ' set only while the first pair is handled, and every later pair
                            ' relies on that.
                            Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("QUERY_ITEM(0)", False))
                        End If
                        ' Duplicate keys collapse through VAR_ADD's case-insensitive
                        ' insert-or-update: a=1&A=2 leaves one row keyed a that holds 2.
                        MappedArray.VAR_ADD(KEY_VALUE(0), KEY_VALUE(1))

' The ARRAY_TYPE branch jumps here, so that pair skips the add but still advances the index.
NEXT_PARAMETER:
                        'INCREASE PARAMETER INDEX
                        PARAMETER_INDEX = PARAMETER_INDEX + 1
                    End While

                    'RETURN VALUE
                    Return MappedArray

                Catch ex As Exception
                    'EXCEPTION : VALIDATION / FUNCTION EXECUTION
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    ' A failure raised inside VAR_ADD is logged there and again by this Catch
                    ' before it is rethrown.
                    Throw ex
                End Try
            End Function
#End Region


        End Class
    End Class
End Class
