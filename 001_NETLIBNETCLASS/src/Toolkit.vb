' Shared helpers that grow, shrink, search, compare and reshape one-dimensional arrays, and read a
' column out of two-dimensional ones, grouped in a class nested in the partial Toolkit class. The
' methods that change length (VAR_PUSH, VAR_POP, VAR_UNSHIFT, VAR_SHIFT, VAR_REMOVE_AT, VAR_MERGE)
' work on a new array, so callers must keep the returned value. VAR_SHUFFLE, VAR_FILL and
' VAR_STRING_CLEAN instead write into the array they are given. Several methods build on others:
' VAR_UNSHIFT and VAR_2D_TO_1D on VAR_PUSH, VAR_SHIFT on VAR_POP, VAR_REMOVE_VALUES on
' VAR_REMOVE_AT, and the range searches on VAR_EMPTY. Failures go to Logger.VAR_REPORT_ERROR,
' after which each method either rethrows or returns a fallback such as the input array, False, -1
' or Nothing. Option Strict Off allows the implicit conversions used below, such as Int64 values
' as array indexes and Clone's Object result assigned to a String array.
Option Strict Off
Option Explicit On

Partial Public Class Toolkit

    Partial Public Class _ARRAY
        ''************************************************************************************************************************
        ''Description       :   ARRAY only supports SET SIZE and hence UBOUND cannot be modified. 
        ''                      Use this methods to dynamically push values into Array. Here '+' operator will increase a dimension 
        ''                      in array
        ''                      
        ''Date              :   06/JAN/2016
        ''Modified          :   06/JAN/2016
        ''Modified Topic    :   CREATED VAR_PUSH()
        ''Called Members    :   Logger.VAR_REPORT_ERROR, 
        ''Usage             :   _ARRAY.VAR_PUSH(VAR_ARRAY, ADD_VALUE)
        ''                      Example:
        ''                          Dim VAR_ARRAY() As String
        ''                          Toolkit._ARRAY.VAR_PUSH(VAR_ARRAY, "ADD ME")
        ''************************************************************************************************************************
        Public Overloads Shared Function VAR_PUSH(Of T)(ByVal VAR_ARRAY() As T, ADD_VALUE As T) As T()            'Manages Dynamic Array of Objects
            Try
                ' A Nothing array is replaced with an empty one, so pushing into it yields a
                ' one-element array instead of failing on GetLength.
                If VAR_ARRAY Is Nothing Then VAR_ARRAY = New T() {}                                              'Acknowledge OBJ of DataType T
                '-------------------------------------------------------------------------------------------------------------------------------
                ReDim Preserve VAR_ARRAY(VAR_ARRAY.GetLength(0))                                                'Augend .. Array Extension
                ' After the resize the new slot is the last index, Length - 1.
                VAR_ARRAY((VAR_ARRAY.GetLength(0) - 1)) = ADD_VALUE                                             'Add Value

                Return VAR_ARRAY                                                                                'Return Extended Array
            Catch ex As Exception
                ' A failure is logged without rethrowing, and the array is returned as it stands.
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return VAR_ARRAY
            End Try
        End Function
        ''************************************************************************************************************************
        ''Description       :   Pop item from array
        ''Date              :   06/JAN/2016
        ''Modified          :   06/JAN/2016
        ''Modified Topic    :   CREATED VAR_POP()
        ''Called Members    :   Logger.VAR_REPORT_ERROR, 
        ''Usage             :   _ARRAY.VAR_POP(VAR_ARRAY[, items])
        ''                      Example:
        ''                          Dim VAR_ARRAY() As String = {"item01","item01","item02","item03"}
        ''                          Toolkit._ARRAY.VAR_POP(VAR_ARRAY, 1)  
        ''************************************************************************************************************************
        Public Overloads Shared Function VAR_POP(Of T)(ByVal VAR_ARRAY() As T, Optional ByVal ITEMS_TO_POP As Int32 = 1) As T()
            ' The count is checked against the range 1 to Int32.MaxValue before the Try, so a
            ' failure there is not logged by this method.
            ArgumentValidator.VAR_VALIDATE_RANGE(ITEMS_TO_POP, "ITEMS_TO_POP", 1, Int32.MaxValue)

            Try
                If VAR_ARRAY Is Nothing Then VAR_ARRAY = New T() {}

                ' The array is trimmed only when more elements remain than are popped. Popping as
                ' many elements as the length, or more, leaves an empty array.
                If VAR_ARRAY.GetLength(0) > ITEMS_TO_POP Then
                    ' Adding 1 turns the count into the offset for ReDim's upper bound: with 4
                    ' elements and one to pop, the new upper bound is 4 - 2 = 2, which leaves 3
                    ' elements with the first three values kept.
                    ITEMS_TO_POP += 1
                    ReDim Preserve VAR_ARRAY(VAR_ARRAY.GetLength(0) - ITEMS_TO_POP)
                Else
                    ' An upper bound of -1 gives a zero-length array, not Nothing.
                    ReDim VAR_ARRAY(-1)
                End If

                Return VAR_ARRAY
            Catch ex As Exception
                ' Unlike VAR_PUSH, a failure here is logged and then rethrown.
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Throw ex
            End Try

        End Function

        ''************************************************************************************************************************
        ''Description       :   UNSHIFTS item into array
        ''Date              :   06/JAN/2016
        ''Modified          :   06/JAN/2016
        ''Modified Topic    :   CREATED VAR_UNSHIFT()
        ''Called Members    :   Logger.VAR_REPORT_ERROR, 
        ''Usage             :   _ARRAY.VAR_UNSHIFT(VAR_ARRAY, ADD_VALUE)
        ''                      Example:
        ''                          Dim VAR_ARRAY() As String = {"item01","item01","item02","item03"}
        ''                          Toolkit._ARRAY.VAR_UNSHIFT(VAR_ARRAY, "item00")  
        ''************************************************************************************************************************
        Public Overloads Shared Function VAR_UNSHIFT(Of T)(ByVal VAR_ARRAY() As T, ByVal ADD_VALUE As T) As T()
            Try
                ' Nothing becomes an empty array, so unshifting into it gives a one-element array.
                If VAR_ARRAY Is Nothing Then VAR_ARRAY = New T() {}

                ' Pushing first grows the array by one slot; the loop then moves every element one
                ' place to the right.
                VAR_ARRAY = VAR_PUSH(VAR_ARRAY, ADD_VALUE)

                ' Walking backwards from the end moves each element right before its old slot is
                ' overwritten. {"a","b"} with "x" becomes {"a","b","x"}, then {"a","b","b"}, then
                ' {"a","a","b"}, and finally {"x","a","b"}.
                For VAR_INDEX As Int32 = VAR_ARRAY.Length - 1 To 0 Step -1
                    If VAR_INDEX >= 1 Then
                        VAR_ARRAY(VAR_INDEX) = VAR_ARRAY(VAR_INDEX - 1)
                    Else
                        ' Index 0 receives the new value only once every other element has moved
                        ' up.
                        VAR_ARRAY(0) = ADD_VALUE
                    End If
                Next

                Return VAR_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return VAR_ARRAY
            End Try
        End Function
        ''' <summary>
        ''' Removes ITEMS_TO_SHIFT elements from the front by copying the rest leftwards and then
        ''' trimming the tail through VAR_POP. The passed array's slots are overwritten along the
        ''' way. For example, {1,2,3,4} shifted by 2 becomes {3,4,3,4} after the copy and {3,4}
        ''' after the pop.
        ''' </summary>
        Public Overloads Shared Function VAR_SHIFT(Of T)(ByVal VAR_ARRAY() As T, Optional ITEMS_TO_SHIFT As Int32 = 1) As T()
            ' VAR_POP applies the same range check again when it is called below.
            ArgumentValidator.VAR_VALIDATE_RANGE(ITEMS_TO_SHIFT, "ITEMS_TO_SHIFT", 1, Int32.MaxValue)

            Try
                If VAR_ARRAY Is Nothing Then VAR_ARRAY = New T() {}

                ' When the count is at least the length, this loop does not run and VAR_POP
                ' returns an empty array.
                For VAR_INDEX As Int32 = ITEMS_TO_SHIFT To VAR_ARRAY.Length - 1
                    VAR_ARRAY(VAR_INDEX - ITEMS_TO_SHIFT) = VAR_ARRAY(VAR_INDEX)
                Next

                Return VAR_POP(VAR_ARRAY, ITEMS_TO_SHIFT)
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Distinct compares with T's default equality comparer, not CompareTo. A Nothing array
        ''' raises inside the Try, is logged and is rethrown.
        ''' </summary>
        Public Overloads Shared Function VAR_DISTINCT(Of T As IComparable)(ByVal VAR_ARRAY() As T) As T()
            Try
                Return VAR_ARRAY.Distinct.ToArray
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Builds a new array one element shorter and copies every element except the one at
        ''' ARRAY_INDEX. Elements before it keep their index and elements after it move down one, so
        ''' removing index 1 from {a,b,c} gives {a,c}.
        ''' </summary>
        Public Overloads Shared Function VAR_REMOVE_AT(Of T)(ByVal VAR_ARRAY() As T, ARRAY_INDEX As Int64) As T()
            Try
                ' An upper bound of Length - 2 means Length - 1 elements.
                Dim VAR_NEW_ARRAY(VAR_ARRAY.Length - 1 - 1) As T

                For VAR_INDEX As Int32 = 0 To VAR_ARRAY.Length - 1
                    If ARRAY_INDEX < VAR_INDEX Then
                        VAR_NEW_ARRAY(VAR_INDEX - 1) = VAR_ARRAY(VAR_INDEX)
                    ElseIf ARRAY_INDEX > VAR_INDEX Then
                        VAR_NEW_ARRAY(VAR_INDEX) = VAR_ARRAY(VAR_INDEX)
                    Else
                        'Do Nothing
                    End If
                Next

                Return VAR_NEW_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                ' If ARRAY_INDEX lies outside 0 to Length - 1, one of the copies lands outside the
                ' new array, and this Catch returns the original array unchanged.
                Return VAR_ARRAY
            End Try
        End Function


        ''' <summary>
        ''' Removes every element equal to VALUE_TO_REMOVE by calling VAR_REMOVE_AT for each match,
        ''' which builds a new array for each removal.
        ''' </summary>
        Public Overloads Shared Function VAR_REMOVE_VALUES(Of T As IComparable)(ByVal VAR_ARRAY() As T, ByVal VALUE_TO_REMOVE As T, Optional ByVal STRING_CASE_SENSITIVE As Boolean = False) As T()
            Try
                ' Nothing or an empty array is returned as it is.
                If VAR_ARRAY Is Nothing OrElse VAR_ARRAY.Count <= 0 Then
                    Return VAR_ARRAY
                End If

                Dim VAR_INDEX As Int64 = 0

                ' CompareTo is used for non-string values, and for strings when case matters. Only
                ' string values can take the case-insensitive branch.
                If STRING_CASE_SENSITIVE OrElse Not TypeOf VALUE_TO_REMOVE Is String Then
                    'CASE SENSITIVE
                    Do While VAR_INDEX < VAR_ARRAY.Length
                        If VAR_ARRAY(VAR_INDEX).CompareTo(VALUE_TO_REMOVE) = 0 Then
                            ' The index does not advance after a removal, because the next element
                            ' has moved into the current slot. This is how adjacent matches such
                            ' as {"x","x"} are both removed.
                            VAR_ARRAY = VAR_REMOVE_AT(VAR_ARRAY, VAR_INDEX)
                        Else
                            VAR_INDEX += 1
                        End If
                    Loop
                ElseIf TypeOf VALUE_TO_REMOVE Is String Then
                    'INCLUDE NON-CASE SENSITIVITY
                    Do While VAR_INDEX < VAR_ARRAY.Length
                        ' Both sides are upper-cased before comparing, so removing "b" from
                        ' {"a","B","b"} leaves {"a"}.
                        If UCase(TryCast(VAR_ARRAY(VAR_INDEX), String)) = UCase(TryCast(VALUE_TO_REMOVE, String)) Then 'NOT CASE SENSITIVE
                            VAR_ARRAY = VAR_REMOVE_AT(VAR_ARRAY, VAR_INDEX)
                        Else
                            VAR_INDEX += 1
                        End If
                    Loop
                End If

                Return VAR_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return VAR_ARRAY
            End Try
        End Function
        ''************************************************************************************************************************
        ''Description       :   COMPARE ELEMENTS OF TWO ARRAY
        ''Date              :   09/JUL/2017
        ''Modified          :   09/JUL/2017
        ''Modified Topic    :   CREATED VAR_COMPARE()
        ''Called Members    :   Logger.VAR_REPORT_ERROR, 
        ''Usage             :   _ARRAY.VAR_COMPARE(VAR_FIRST_ARRAY, VAR_SECOND_ARRAY)
        ''                      Example:
        ''                          Dim VAR_FIRST_ARRAY() As Int32 = {1,2,3,4,5}
        ''                          Dim VAR_SECOND_ARRAY() As Int32 = {1,2,3,4,5}
        ''                          Toolkit._ARRAY.VAR_COMPARE(VAR_FIRST_ARRAY, VAR_SECOND_ARRAY) Returns True
        ''************************************************************************************************************************
        Public Overloads Shared Function VAR_COMPARE(Of T As IComparable)(ByVal VAR_FIRST_ARRAY() As T, ByVal VAR_SECOND_ARRAY() As T) As Boolean
            Try
                ' Arrays of different lengths are unequal without any element check. Otherwise
                ' elements are compared pairwise in order, and the first nonzero CompareTo gives
                ' False. A Nothing array, or a Nothing element in the first array, raises inside
                ' the Try and also yields False.
                If VAR_FIRST_ARRAY.Length <> VAR_SECOND_ARRAY.Length Then Return False

                For VAR_INDEX As Int32 = 0 To VAR_FIRST_ARRAY.Length - 1
                    If VAR_FIRST_ARRAY(VAR_INDEX).CompareTo(VAR_SECOND_ARRAY(VAR_INDEX)) <> 0 Then Return False
                Next

                Return True
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Shuffles in place. For each index in turn, it swaps that element with one at an index
        ''' drawn by NumberHelper.VAR_RANDOM with bounds 0 and the last index, then returns the same
        ''' array object.
        ''' </summary>
        Public Overloads Shared Function VAR_SHUFFLE(Of T)(ByVal VAR_ARRAY() As T) As T()
            Try
                Dim VAR_INDEX As Int64 = 0
                Dim VAR_TEMP_VAR As T
                Dim VAR_RANDOM_INDEX As Int64 = 0

                Do While VAR_INDEX < VAR_ARRAY.Length
                    VAR_RANDOM_INDEX = NumberHelper.VAR_RANDOM(0, VAR_ARRAY.Length - 1, 3)

                    ' A three-step swap through VAR_TEMP_VAR. When the drawn index equals the
                    ' current one, the element stays where it is.
                    VAR_TEMP_VAR = VAR_ARRAY(VAR_INDEX)
                    VAR_ARRAY(VAR_INDEX) = VAR_ARRAY(VAR_RANDOM_INDEX)
                    VAR_ARRAY(VAR_RANDOM_INDEX) = VAR_TEMP_VAR

                    VAR_INDEX += 1
                Loop

                Return VAR_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Return VAR_ARRAY
            End Try
        End Function


        ''' <summary>
        ''' Replaces every entry whose Len is 0 with "", which turns Nothing entries into empty
        ''' strings. The array is changed in place and is also returned.
        ''' </summary>
        Public Overloads Shared Function VAR_STRING_CLEAN(ByVal STRING_ARRAY() As String) As String()      '------ MS WORD IMPORTS DUMMY CHARACTERS IN ARRAY
            Try
                Dim VAR_INDEX As Int64 = 0

                Do While VAR_INDEX < STRING_ARRAY.Length
                    If Len(STRING_ARRAY(VAR_INDEX)) = 0 Then
                        STRING_ARRAY(VAR_INDEX) = ""
                    End If
                    VAR_INDEX += 1
                Loop

                Return STRING_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return STRING_ARRAY
            End Try
        End Function


        ''' <summary>
        ''' Returns a new array holding COPY_ARRAY(FROM_INDEX) through COPY_ARRAY(TO_INDEX), both
        ''' ends inclusive.
        ''' </summary>
        Public Overloads Shared Function VAR_COPY(Of T)(ByVal COPY_ARRAY() As T, ByVal FROM_INDEX As Int64, ByVal TO_INDEX As Int64) As T()
            Dim VAR_ARRAY As T() = Nothing

            ' These checks run before the Try, so bad arguments are raised through
            ' _ERROR.VAR_RAISERROR without the diagnostic logging below.
            If COPY_ARRAY Is Nothing Then
                Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("COPY_ARRAY", False)))
            ElseIf COPY_ARRAY.Count <= 0 Then
                Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_NULL("COPY_ARRAY", False)))
            ElseIf FROM_INDEX < 0 OrElse (COPY_ARRAY.Count <= FROM_INDEX) Then
                Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE("FROM_INDEX : " & FROM_INDEX, 0, COPY_ARRAY.Count - 1, False)))
            ElseIf (TO_INDEX < 0 OrElse TO_INDEX < FROM_INDEX) OrElse (COPY_ARRAY.Count <= TO_INDEX) Then
                Throw _ERROR.VAR_RAISERROR(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE("TO_INDEX : " & TO_INDEX, FROM_INDEX, COPY_ARRAY.Count - 1, False)))
            End If

            Try
                ' VAR_ARRAY starts as Nothing, so this ReDim simply allocates TO_INDEX -
                ' FROM_INDEX + 1 slots. Copying indexes 1 to 3 of a 5-element array makes 3 slots.
                ReDim Preserve VAR_ARRAY(TO_INDEX - FROM_INDEX) 'PRESERVE BASE_ARRAY SIZE

                ' The element count equals the slot count, so the new array is filled exactly.
                Array.Copy(COPY_ARRAY, FROM_INDEX, VAR_ARRAY, 0L, TO_INDEX - FROM_INDEX + 1)

                Return VAR_ARRAY
            Catch ex As Exception
                ' On failure the sizes and indexes are written to the log for diagnosis, and
                ' Nothing is returned instead of rethrowing.
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH, True)
                If VAR_ARRAY Is Nothing Then
                    Logger.VAR_COMMENTS("BASE_ARRAY SIZE:", "Nothing")
                Else
                    Logger.VAR_COMMENTS("BASE_ARRAY SIZE:", VAR_ARRAY.Length)
                End If

                Logger.VAR_COMMENTS("COPY_ARRAY SIZE:", COPY_ARRAY.Length)
                Logger.VAR_COMMENTS("FROM_INDEX:", FROM_INDEX)
                Logger.VAR_COMMENTS("TO_INDEX:", TO_INDEX)
                Logger.VAR_COMMENTS("REQUIRED SIZE:", TO_INDEX - FROM_INDEX + 1)
                Logger.VAR_BR()

                Return Nothing
            End Try
        End Function


        ''' <summary>
        ''' Reports whether VAR_FIND_VALUE occurs between START_INDEX and END_INDEX inclusive.
        ''' Nothing arguments go to ArgumentValidator before anything else.
        ''' </summary>
        Public Overloads Shared Function VAR_CONTAINS(Of T As IComparable)(ByVal VAR_ARRAY() As T, ByVal VAR_FIND_VALUE As T, Optional ByVal START_INDEX As Int32 = 0, Optional ByVal END_INDEX As Int32 = Int32.MaxValue) As Boolean
            ArgumentValidator.VAR_VALIDATE_NULL(VAR_ARRAY, "VAR_ARRAY")
            ArgumentValidator.VAR_VALIDATE_NULL(VAR_FIND_VALUE, "VAR_FIND_VALUE")

            ' An array that VAR_EMPTY treats as empty returns False before the indexes are
            ' checked. This includes an array whose elements all fail VariableChecks.VAR_ISSET.
            If VAR_EMPTY(VAR_ARRAY) Then Return False
            ' The default END_INDEX of Int32.MaxValue is pulled down to the last index here, so
            ' omitting it searches to the end.
            If END_INDEX > VAR_ARRAY.Length Then END_INDEX = VAR_ARRAY.Length - 1 'MAXIMUM LIMIT

            ArgumentValidator.VAR_VALIDATE_RANGE(START_INDEX, "START_INDEX", 0, VAR_ARRAY.Length - 1)
            ArgumentValidator.VAR_VALIDATE_RANGE(END_INDEX, "END_INDEX", START_INDEX, VAR_ARRAY.Length - 1)

            Try
                ' The whole-array case uses LINQ Contains with the default equality comparer. A
                ' partial range walks the slice calling Equals on each element, so neither path
                ' uses CompareTo.
                If START_INDEX = 0 AndAlso END_INDEX = VAR_ARRAY.Length - 1 Then
                    Return VAR_ARRAY.Contains(VAR_FIND_VALUE)
                Else
                    Dim VAR_INDEX As Int32 = START_INDEX
                    Dim VAR_NEXT As Int32 = 0
                    Do While END_INDEX >= VAR_INDEX
                        If VAR_ARRAY(VAR_INDEX).Equals(VAR_FIND_VALUE) Then Return True
                        VAR_INDEX += 1
                    Loop

                    Return False
                End If
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, True)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Returns True as soon as any element in the range is absent from VAR_FIND_ARRAY, and
        ''' False when every element in the range is found there. With {1,2,3} and a find array of
        ''' {1,3}, the element 2 makes it True.
        ''' </summary>
        Public Overloads Shared Function VAR_CONTAINS_EXCEPT(Of T As IComparable)(ByVal VAR_ARRAY() As T, ByVal VAR_FIND_ARRAY() As T, Optional ByVal START_INDEX As Int32 = 0, Optional ByVal END_INDEX As Int32 = Int32.MaxValue) As Boolean
            ArgumentValidator.VAR_VALIDATE_NULL(VAR_ARRAY, "VAR_ARRAY")
            ArgumentValidator.VAR_VALIDATE_NULL(VAR_FIND_ARRAY, "VAR_FIND_ARRAY")

            ' If either array is empty by VAR_EMPTY's rules, the result is False.
            If (VAR_EMPTY(VAR_ARRAY) OrElse VAR_EMPTY(VAR_FIND_ARRAY)) Then Return False
            If END_INDEX > VAR_ARRAY.Length Then END_INDEX = VAR_ARRAY.Length - 1 'MAXIMUM LIMIT

            ArgumentValidator.VAR_VALIDATE_RANGE(START_INDEX, "START_INDEX", 0, VAR_ARRAY.Length - 1)
            ArgumentValidator.VAR_VALIDATE_RANGE(END_INDEX, "END_INDEX", START_INDEX, VAR_ARRAY.Length - 1)

            Try
                Dim VAR_INDEX As Int32 = START_INDEX
                Dim VAR_NEXT As Int32 = 0
                Do While END_INDEX >= VAR_INDEX
                    ' Each lookup scans VAR_FIND_ARRAY with LINQ Contains, so the cost grows with
                    ' both lengths.
                    If Not VAR_FIND_ARRAY.Contains(VAR_ARRAY(VAR_INDEX)) Then Return True
                    VAR_INDEX += 1
                Loop

                Return False
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        Public Overloads Shared Function VAR_IS_UNIQUE(Of T As IComparable)(ByVal VAR_ARRAY() As T) As Boolean
            If VAR_ARRAY Is Nothing Then
                Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("VAR_ARRAY", False)))
            End If

            Try
                ' The array is unique when Distinct leaves as many elements as there were, meaning
                ' no two are equal by default equality. An empty array counts as unique.
                If VAR_ARRAY.Distinct().Count = VAR_ARRAY.Length Then
                    Return True 'UNIQUE
                Else
                    Return False
                End If
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        Public Overloads Shared Function VAR_MERGE(Of T)(ByVal VAR_BASE_ARRAY() As T, ByVal VAR_ADD_ARRAY() As T) As T()
            ' If either array is unset or empty by VariableChecks, the other one is returned as it
            ' is, without copying. Otherwise VAR_ADD_ARRAY is appended after VAR_BASE_ARRAY in a
            ' new array.
            If Not VariableChecks.VAR_ISSET(VAR_BASE_ARRAY) Then Return VAR_ADD_ARRAY
            If Not VariableChecks.VAR_ISSET(VAR_ADD_ARRAY) Then Return VAR_BASE_ARRAY
            If VariableChecks.VAR_EMPTY(VAR_BASE_ARRAY) Then Return VAR_ADD_ARRAY
            If VariableChecks.VAR_EMPTY(VAR_ADD_ARRAY) Then Return VAR_BASE_ARRAY

            Try
                ' The upper bound is the total length minus 1, so arrays of 2 and 3 elements give
                ' a 5-slot array.
                Dim VAR_FINAL_ARRAY(VAR_BASE_ARRAY.Length + VAR_ADD_ARRAY.Length - 1) As T

                Array.Copy(VAR_BASE_ARRAY, VAR_FINAL_ARRAY, VAR_BASE_ARRAY.Length)
                ' The added array goes in at offset VAR_BASE_ARRAY.Length, straight after the base
                ' elements.
                Array.Copy(VAR_ADD_ARRAY, 0, VAR_FINAL_ARRAY, VAR_BASE_ARRAY.Length, VAR_ADD_ARRAY.Length)

                Return VAR_FINAL_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Extracts column Y_INDEX as one element per first-dimension index. A 3 by 2 array with
        ''' Y_INDEX 1 gives {a(0,1), a(1,1), a(2,1)}.
        ''' </summary>
        Public Overloads Shared Function VAR_2D_TO_1D(Of T)(ByVal VAR_ARRAY(,) As T, ByVal Y_INDEX As Int64) As T() 'CONVERT 2D TO 1D ARRAY
            Dim VAR_1D_ARRAY() As T

            If VAR_ARRAY Is Nothing Then
                Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("VAR_ARRAY", False)))
            End If

            Try
                ' Starting from a zero-length array means a first dimension of length 0 returns an
                ' empty array rather than Nothing.
                ReDim VAR_1D_ARRAY(-1)

                For VAR_INDEX As Int64 = 0 To VAR_ARRAY.GetLength(0) - 1
                    ' Each VAR_PUSH allocates an array one element longer, so its result must be
                    ' reassigned. An out-of-range Y_INDEX raises while reading the cell and is
                    ' rethrown by this method.
                    VAR_1D_ARRAY = VAR_PUSH(VAR_1D_ARRAY, VAR_ARRAY(VAR_INDEX, Y_INDEX))
                Next

                Return VAR_1D_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Overwrites every slot of the given array with FILL_VALUE and returns the same array. For
        ''' a reference type, every slot then holds the same object.
        ''' </summary>
        Public Overloads Shared Function VAR_FILL(Of T)(ByVal VAR_ARRAY() As T, ByVal FILL_VALUE As T) As T()
            Try
                For VAR_INDEX As Int32 = 0 To VAR_ARRAY.Length - 1
                    VAR_ARRAY(VAR_INDEX) = FILL_VALUE
                Next

                Return VAR_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function


        ''' <summary>
        ''' Runs StringHelper.VAR_FIX on each entry of a copy, so the input array's own slots are
        ''' not reassigned.
        ''' </summary>
        Public Overloads Shared Function VAR_FIX(ByVal ARRAY_VAR() As String) As String()
            Try
                ' Input that is empty by VAR_EMPTY's rules is returned as it was. This includes an
                ' array made only of unset strings.
                If VAR_EMPTY(ARRAY_VAR) Then Return ARRAY_VAR

                Dim VAR_INDEX As Int32 = 0
                ' Clone returns Object, and the assignment to String() relies on Option Strict
                ' Off.
                Dim RETURN_ARRAY() As String = ARRAY_VAR.Clone()

                Do While RETURN_ARRAY.Length > VAR_INDEX
                    RETURN_ARRAY(VAR_INDEX) = StringHelper.VAR_FIX(RETURN_ARRAY(VAR_INDEX), Nothing, -1, -1, "0", False)
                    VAR_INDEX += 1
                Loop

                Return RETURN_ARRAY
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Returns the index of the first element equal to SEARCH_VALUE, or -1 when none matches.
        ''' Matching follows the same case rules as VAR_REMOVE_VALUES.
        ''' </summary>
        Public Overloads Shared Function VAR_INDEX_OF(Of T As IComparable)(ByVal VAR_ARRAY() As T, ByVal SEARCH_VALUE As T, Optional ByVal STRING_CASE_SENSITIVE As Boolean = False) As Int64
            If VAR_ARRAY Is Nothing Then
                Throw _ERROR.VAR_RAISERROR(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("VAR_ARRAY", False)))
            End If

            Try
                Dim VAR_INDEX As Int64 = 0

                If STRING_CASE_SENSITIVE OrElse Not TypeOf SEARCH_VALUE Is String Then
                    Do While VAR_INDEX < VAR_ARRAY.Length
                        If VAR_ARRAY(VAR_INDEX).CompareTo(SEARCH_VALUE) = 0 Then Return VAR_INDEX
                        VAR_INDEX += 1
                    Loop
                Else
                    Do While VAR_INDEX < VAR_ARRAY.Length
                        ' Comparing upper-cased copies lets "abc" match an element "ABC" and
                        ' return that element's index.
                        If UCase(TryCast(VAR_ARRAY(VAR_INDEX), String)) = UCase(TryCast(SEARCH_VALUE, String)) Then
                            Return VAR_INDEX
                        Else
                            VAR_INDEX += 1
                        End If
                    Loop
                End If

                Return -1
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                ' An error during the scan is logged and reported as -1, the same result as not
                ' found.
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Counts an array as empty when it is Nothing, has no elements, or has no element that
        ''' VariableChecks.VAR_ISSET accepts. The first element that passes ends the scan with
        ''' False.
        ''' </summary>
        Public Overloads Shared Function VAR_EMPTY(Of T)(ByVal ARRAY_VAR() As T) As Boolean
            Try
                If ARRAY_VAR Is Nothing OrElse ARRAY_VAR.Length <= 0 Then Return True
                If ARRAY_VAR.Length <= 0 Then Return True

                Dim VAR_INDEX As Int32 = 0

                Do While ARRAY_VAR.Length > VAR_INDEX
                    If VariableChecks.VAR_ISSET(ARRAY_VAR(VAR_INDEX)) Then Return False
                    VAR_INDEX += 1
                Loop

                Return True
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' The two-dimensional version applies the same rule to every cell, scanning along the
        ''' second dimension for each first-dimension index. It also treats either dimension of
        ''' length 0 as empty.
        ''' </summary>
        Public Overloads Shared Function VAR_EMPTY(Of T)(ByVal ARRAY_VAR(,) As T) As Boolean
            Try
                If ARRAY_VAR Is Nothing OrElse ARRAY_VAR.Length <= 0 Then Return True
                If ARRAY_VAR.GetLength(0) <= 0 OrElse ARRAY_VAR.GetLength(1) <= 0 Then Return True

                Dim VAR_X_INDEX As Int32 = 0
                Dim VAR_Y_INDEX As Int32 = 0

                Do While ARRAY_VAR.GetLength(0) > VAR_X_INDEX
                    VAR_Y_INDEX = 0
                    Do While ARRAY_VAR.GetLength(1) > VAR_Y_INDEX
                        If VariableChecks.VAR_ISSET(ARRAY_VAR(VAR_X_INDEX, VAR_Y_INDEX)) Then Return False
                        VAR_Y_INDEX += 1
                    Loop
                    VAR_X_INDEX += 1
                Loop

                Return True
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class

End Class
