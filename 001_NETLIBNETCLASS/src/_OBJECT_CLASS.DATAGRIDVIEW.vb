' Manages WinForms DataGridView columns and grid events: it fills combo box columns from key/value
' arrays, SqlDataReader, DataTableReader or DataSet input, reads their items back as a key/text
' array, checks a key (and value) in a column's bound dictionary, and clears them. Both fill paths
' hand each row to CTL_ADD, telling it by a flag whether to start from the column's own dictionary
' or from what the previous add left. GridEvents holds handlers for type-ahead search, checkbox
' commit, typed sorting, end-of-edit row handling, auto drop-down on cell entry and forced end
' edit. The type-ahead buffer lives in three Shared fields, so it is one buffer for the whole
' process, reset whenever a grid with another Name sends a key. On failure, CTL_ADD_WITH_ARRAY
' logs and returns False, CTL_CLEAR and CTL_ON_SORT log and carry on, CTL_KEY_PRESS_SEARCH has no
' handler of its own, and the other methods log and rethrow.
Imports System.DBNull
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices
Imports System.Reflection
Partial Public Class NETOC
Partial Public Class DataGridViewHelpers
    ''' <summary>
    ''' A cell value as text, with a database null read as Nothing, like an empty cell.
    ''' </summary>
    Friend Shared Function CELL_TEXT(ByVal VALUE As Object) As String
        ' CStr would raise InvalidCastException on a DBNull, so it is caught first; an unset cell
        ' (Nothing) also comes back as Nothing from CStr, so callers see both the same way.
        If TypeOf VALUE Is DBNull Then Return Nothing
        ' CStr converts numbers, dates and other convertible values with the current culture; an
        ' object it cannot convert raises InvalidCastException to the caller.
        Return CStr(VALUE)
    End Function
    Partial Public Class ComboBoxColumns
#Region " CTL_COLUMN_COMBOBOX : 1.0.0.0 : 2020-01-07 "

        '''
        ''' ADD DICTIONARY ITEMS TO A DATAGRID COMBOBOX COLUMN ITEM LIST
        '''
        '''     
        ''' ************************************************************************************************
        ''' THIS WILL ADD DATA TO THE EXISTIONG COMBOBOX DICTIONARY
        ''' CALLING SEQUENCE:
        ''' CTL_ADD_WITH_ARRAY(DG_COMBOBOXCOLUMN, ("X","Y"), ("Z", "W"))
        ''' ************************************************************************************************
        '''     
        ''' RETURNS: BOOLEAN
        ''' 
        ''' <VERSION>
        ''' <PROJECT NAME="NETLIB"/>
        ''' <CLASS_NAME>
        ''' NETLIB.NETCLASS.NETOC
        ''' </CLASS_NAME>
        ''' <VERSION_NO>1.00.00000</VERSION_NO>
        ''' <CREATION_DATE>2-MON-2020</CREATION_DATE>
        ''' <REVISION_DATE></REVISION_DATE>
        ''' </VERSION>
        ''' 
        Public Shared Function _
                           CTL_ADD_WITH_ARRAY _
                           (ByVal DG_ComboBoxColumn As DataGridViewComboBoxColumn,
                            ByVal ITEM_KEY() As String,
                            ByVal ITEM_VAL() As String,
                            Optional ByVal ADD_AS_DICTIONARY As Boolean = False
                           ) As Boolean
            ' Every argument check runs before the first item is added, so a rejected call leaves
            ' the column exactly as it was.
            If DG_ComboBoxColumn Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DG_ComboBoxColumn", False)))
            End If

            If ITEM_KEY Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("ITEM_KEY", False)))
            End If
            If ITEM_VAL Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("ITEM_VAL", False)))
            End If
            ' Keys and values are paired by position, so the arrays must be the same length; three
            ' keys with two values is rejected.
            If Not ITEM_KEY.Length = ITEM_VAL.Length Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_COUNT_DOES_NOT_MATCH("ITEM_KEY/ITEM_VAL", False)))
            End If
            ' VAR_IS_UNIQUE is given only the new key array, so this rejects duplicates inside
            ' ITEM_KEY; keys already in the column are left for CTL_ADD to judge.
            If Not Toolkit._ARRAY.VAR_IS_UNIQUE(ITEM_KEY) Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS("ITEM_KEY", "", False)))
            End If
            ' Only the add loop is inside the Try; the argument errors above are thrown to the
            ' caller instead of turning into False.
            Try
                For iLoopIndex As Long = 0 To ITEM_KEY.Length - 1
                    ' The loop stops at the first failed add. Items added before it stay in the
                    ' column and the result is False. The first item starts from this column's
                    ' own dictionary; the later ones add to the cache it leaves.
                    If Not CTL_ADD(DG_ComboBoxColumn, ITEM_KEY(iLoopIndex), ITEM_VAL(iLoopIndex), ADD_AS_DICTIONARY, iLoopIndex > 0, False) _
                    Then Return False
                Next
                ' Two empty arrays pass every check, skip the loop and return True with nothing
                ' added.
                Return True
            Catch ex As Exception
                ' An exception from CTL_ADD is logged at MODERATE level and reported as False, the
                ' same result as a refused add.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return False
            End Try
        End Function
        '''
        ''' GET DICTIONARY OF COMBOBOX
        '''
        '''     
        ''' ************************************************************************************************
        ''' RETURNS A 2D ARRAY THAT REPRESENTS ITEMS IN THE COMBOBOX COLUMN
        ''' NOTICE -> FIRST COLUMN = DICTIONARY KEY
        ''' NOTICE -> SECOND COLUMN = DICTIONARY VALUE
        ''' <EXAMPLE> THIS EXAMPLE SHOWS HOW TO USE THIS FUNCTION
        '''     
        ''' CTL_ADD_WITH_ARRAY(DGV_WORK_HISTORY.Cmb_Item, ("1"), ("TEXT"))
        ''' MSG_BOX(ARRAY_JOIN(CTL_TO_ARRAY(DGV_WORK_HISTORY.Cmb_Item)))
        ''' </EXAMPLE>
        ''' ************************************************************************************************
        '''     
        ''' RETURNS: STRING()
        ''' 
        ''' <VERSION>
        ''' <PROJECT NAME="NETLIB"/>
        ''' <CLASS_NAME>
        ''' NETLIB.NETCLASS.NETOC
        ''' </CLASS_NAME>
        ''' <VERSION_NO>1.00.00000</VERSION_NO>
        ''' <CREATION_DATE>2-MON-2020</CREATION_DATE>
        ''' <REVISION_DATE></REVISION_DATE>
        ''' </VERSION>
        '''
        Public Shared Function _
                           CTL_TO_ARRAY _
                           (ByVal DGV_ComboBoxColumn As DataGridViewComboBoxColumn) _
                         As String(,)

            ' A missing column is thrown before the Try, so it is not logged here.
            If DGV_ComboBoxColumn Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_ComboBoxColumn", False)))
            End If
            Try
                ' The array has one row per item. With no items it has zero rows, not Nothing, and
                ' only the first two columns are filled.
                ' A bound column lists its items through DataSource; its Items stay empty under Mono.
                Dim CMB_ITEMS As IList = If(TypeOf DGV_ComboBoxColumn.DataSource Is IList, DGV_ComboBoxColumn.DataSource, DGV_ComboBoxColumn.Items)
                ' Declared with upper bounds (Count - 1, 2), so each row has three slots, indices
                ' 0 to 2; the third stays Nothing.
                Dim A_Return(CMB_ITEMS.Count - 1, 2) As String
                Dim CMB_KEY As String = ""
                For iLoopIndex As Integer = 0 To CMB_ITEMS.Count - 1
                    ' The item's position, converted to text, is the default key for items
                    ' VAR_GET_KEY finds no key in; a plain string item "Red" at position 2 gives
                    ' the row ("2", "Red").
                    A_Return(iLoopIndex, 0) = iLoopIndex
                    A_Return(iLoopIndex, 1) = CMB_ITEMS(iLoopIndex).ToString()
                    CMB_KEY = Toolkit._DICTIONARY.VAR_GET_KEY(CMB_ITEMS(iLoopIndex))
                    ' Len of Nothing is 0, so a key returned as Nothing or "" keeps the positional
                    ' key and leaves the display text untouched.
                    If Len(CMB_KEY) > 0 Then
                        A_Return(iLoopIndex, 0) = CMB_KEY
                        ' Replace removes only the first occurrence of the key followed by ", ".
                        ' For example, key "7" turns "[7, Red]" into "[Red]".
                        A_Return(iLoopIndex, 1) = Replace(A_Return(iLoopIndex, 1), CMB_KEY & ", ", "", 1, 1)
                    End If

                    ' The text that reaches VAR_FIX is either the raw ToString or that text with
                    ' the key removed, and the bracket strings "[]", "[" and "]" are handed to it
                    ' with it.
                    A_Return(iLoopIndex, 1) = Toolkit.StringHelper.VAR_FIX(A_Return(iLoopIndex, 1), New String() {"[]", "[", "]"}, -1, -1, "0", False)
                    ' A display text left empty becomes a single space, so column 1 of a filled
                    ' row never holds Nothing or "".
                    If Len(A_Return(iLoopIndex, 1)) <= 0 Then
                        A_Return(iLoopIndex, 1) = " "
                    End If
                Next
                Return A_Return
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                ' The error is logged at LOW level and then passed on, so callers must handle it
                ' themselves.
                Throw ex
            End Try
        End Function
#End Region
#Region " CTL_DICTIONARY_EXISTS : 1.0.0.0 : 10-07-2019 "
        ''' <summary>
        ''' Answers whether a key, and optionally a value under it, is present in the dictionary
        ''' bound to the column; Items are not searched. Example: with {"7":"Red"} bound, key "7"
        ''' gives True, key "7" with value "Red" gives True, key "7" with value "Blue" gives False,
        ''' key "8" gives False.
        ''' </summary>
        Public Shared Function _
            CTL_DICTIONARY_EXISTS _
            (ByVal DGV_CMB_COLUMN As DataGridViewComboBoxColumn,
             Optional DICTIONARY_KEY As String = "",
             Optional DICTIONARY_VALUE As String = "") As Boolean
            If DGV_CMB_COLUMN Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CMB_COLUMN", False)))
            End If
            ' Len of Nothing is 0, so an omitted, empty or Nothing key is rejected with
            ' ArgumentException rather than answered False.
            If Len(DICTIONARY_KEY) <= 0 Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("DICTIONARY_KEY", False)))
            End If
            Try
                ' The lookup goes through VAR_GET_BINDED_DICTIONARY, so what is checked is
                ' whatever that call returns for the column.
                Dim BINDED_DICTIONARY As Dictionary(Of String, String) = NETOC._DICTIONARY.VAR_GET_BINDED_DICTIONARY(DGV_CMB_COLUMN)
                ' Returning on a missing key here means the indexer in the value test below is
                ' only reached for a key that is present, so it cannot raise KeyNotFoundException.
                If Len(DICTIONARY_KEY) > 0 AndAlso BINDED_DICTIONARY.ContainsKey(DICTIONARY_KEY) = False Then
                    Return False
                End If

                ' When a value is given, it must be the value stored under the key.
                If Len(DICTIONARY_VALUE) <> 0 AndAlso BINDED_DICTIONARY(DICTIONARY_KEY) <> DICTIONARY_VALUE Then
                    Return False
                End If
                Return True
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
#End Region
#Region " CTL_CLEAR : 1.0.0.0 : 06-20-2019 "

        '''
        ''' 
        ''' CLEARS THE COMBO BOX ITEMS AND ITEM DATA SOURCE
        ''' THIS IS QUITE UNNCESSARY HOWEVER, ITS NICE TO TRY TO PROGRAM WITH THE INTENTION I COULD REUSE THE CODE 
        ''' COLUMN OBJECT OF THE DATA GRID VIEW
        '''   
        ''' Version 1.0.0.0
        ''' <CreationDate>6-20-2019 9:22 AM</CreationDate>
        ''' <LastModificationDate>6-20-2019 9:22 AM</LastModificationDate>  
        ''' <ClassName>NETLIB.NETOC</ClassName>
        '''
        Public Shared Sub _
                          CTL_CLEAR _
                          (ByVal DGV_CMB_COLUMN As DataGridViewComboBoxColumn)

            ' WinForms refuses changes to Items while DataSource is set, so DataSource is cleared
            ' before Items.Clear.
            Try
                DGV_CMB_COLUMN.DataSource = Nothing
                DGV_CMB_COLUMN.Items.Clear()
            Catch ex As Exception
                ' Errors, including a Nothing column, are only logged; the caller gets no signal
                ' that the clear failed.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
            End Try

        End Sub


#End Region
#Region " CTL_ADD_FROM_QUERY : 1.0.0.0 : 1-6-2017 "

        ''' <summary>
        ''' Loads combo items row by row from a query result and returns the keys read, in reader
        ''' order. A reader with no rows gives Nothing, not an empty array, so callers must test for
        ''' Nothing before using the result.
        ''' </summary>
        Public Shared Function _
                           CTL_ADD_FROM_QUERY _
                           (ByVal DGV_CMB_COLUMN As DataGridViewComboBoxColumn,
                            ByVal DATA_SOURCE As Object,
                            ByVal LIST_KEY_FIELD As String,
                            ByVal LIST_VALUE_FIELD As String,
                            Optional ByVal KEEP_CURRENT_RECORD As Boolean = True,
                            Optional ByVal BIND_AS_DICTIONARY As Boolean = False,
                            Optional ByVal APPLY_CFORMAT As Boolean = False
                           ) _
                        As String()
            If DGV_CMB_COLUMN Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DGV_CMB_COLUMN", False)))
            End If

            If DATA_SOURCE Is Nothing Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("DATA_SOURCE", False)))
            End If

            ' A DataSet becomes a DataTableReader here, so the two branches below serve all three
            ' accepted inputs. NextResult is never called, so only the first table's rows are
            ' read.
            If TypeOf DATA_SOURCE Is DataSet Then
                DATA_SOURCE = TryCast(DATA_SOURCE, DataSet).CreateDataReader()
            End If


            ' Any other source, such as a bare DataTable or another IDataReader type, is rejected
            ' with ArgumentException.
            If Not (TypeOf DATA_SOURCE Is SqlDataReader OrElse TypeOf DATA_SOURCE Is System.Data.DataTableReader) Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("DATA_READER", False)))
            End If

            ' Both field names must be non-blank; these checks run before the grid is touched.
            If Toolkit.StringHelper.VAR_IS_BLANK(LIST_VALUE_FIELD, False) Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("LIST_VALUE_FIELD", False)))
            End If
            If Toolkit.StringHelper.VAR_IS_BLANK(LIST_KEY_FIELD, False) Then
                Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("LIST_KEY_FIELD", False)))
            End If

            ' The column must already sit in a grid: its DataGridView is read here, outside the
            ' Try. The grid's Enabled state is saved, the grid is disabled for the load, and the
            ' saved state is restored on the no-rows return, on success and in the Catch.
            Dim IS_ENABLED As Boolean = DGV_CMB_COLUMN.DataGridView.Enabled
            DGV_CMB_COLUMN.DataGridView.Enabled = False
            Try
                ' With KEEP_CURRENT_RECORD False the old items and DataSource are removed first;
                ' with True the new rows are appended to what is there.
                If Not KEEP_CURRENT_RECORD _
                Then CTL_CLEAR(DGV_CMB_COLUMN)
                ' Starts as a zero-length array; VAR_PUSH grows it by one key per row read.
                Dim A_CMB_ITEMS(-1) As String
                Dim USER_DISPLAY_VALUE As String = ""
                ' Stays False only for the first row, then turns True; CTL_ADD gets it as its
                ' fifth argument, the same role iLoopIndex > 0 plays in CTL_ADD_WITH_ARRAY.
                Dim IS_FIRST_ANALYZED As Boolean = False
                If TypeOf DATA_SOURCE Is SqlDataReader Then
                    Using SQL_READER As SqlDataReader = TryCast(DATA_SOURCE, SqlDataReader)
                        With SQL_READER
                            ' By now the column may already have been cleared, so an empty result
                            ' with KEEP_CURRENT_RECORD False leaves an empty column. The Using
                            ' block still disposes the reader on this early Return.
                            If Not .HasRows _
                            Then
                                DGV_CMB_COLUMN.DataGridView.Enabled = IS_ENABLED
                                Return Nothing
                            End If
                            Do While .Read = True
                                ' With APPLY_CFORMAT the value text goes through VAR_NUMBER_VALUE
                                ' and then VAR_CURRENCY_FORMAT with 2 as its precision argument;
                                ' otherwise the text is shown as read.
                                If Not APPLY_CFORMAT Then
                                    USER_DISPLAY_VALUE = (.Item(LIST_VALUE_FIELD).ToString())
                                Else
                                    USER_DISPLAY_VALUE = Toolkit.NumberHelper.VAR_CURRENCY_FORMAT(Toolkit.NumberHelper.VAR_NUMBER_VALUE(.Item(LIST_VALUE_FIELD).ToString(), ""), 2, "")
                                End If

                                ' CTL_ADD's result is not checked here, unlike in
                                ' CTL_ADD_WITH_ARRAY. The last argument is True in this branch and
                                ' False in the DataTableReader branch.
                                CTL_ADD(DGV_CMB_COLUMN, .Item(LIST_KEY_FIELD).ToString(),
                                            USER_DISPLAY_VALUE,
                                            BIND_AS_DICTIONARY,
                                            IS_FIRST_ANALYZED,
                                            True)
                                IS_FIRST_ANALYZED = True
                                ' The key is recorded whether or not CTL_ADD accepted the row, so
                                ' the returned array lists every row read.
                                A_CMB_ITEMS = Toolkit._ARRAY.VAR_PUSH(A_CMB_ITEMS, .Item(LIST_KEY_FIELD).ToString())
                            Loop
                            ' The dictionary binding is done once, after all rows, and only when
                            ' rows were read and BIND_AS_DICTIONARY is set; the DataTableReader
                            ' branch has no such step.
                            If BIND_AS_DICTIONARY AndAlso A_CMB_ITEMS.Count > 0 _
                            Then NETOC._DICTIONARY.VAR_BIND_DICTIONARY(DGV_CMB_COLUMN, CASHED_DICTIONARY)
                            ' Close is explicit, and the Using also disposes the reader when the
                            ' block ends.
                            .Close()
                        End With
                    End Using
                ElseIf TypeOf DATA_SOURCE Is System.Data.DataTableReader Then
                    Using TABLE_READER As System.Data.DataTableReader = TryCast(DATA_SOURCE, System.Data.DataTableReader)
                        With TABLE_READER
                            If Not .HasRows _
                            Then
                                DGV_CMB_COLUMN.DataGridView.Enabled = IS_ENABLED
                                Return Nothing
                            End If
                            ' Same row loop as the SqlDataReader branch, differing only in
                            ' CTL_ADD's last argument and in having no binding step afterward.
                            Do While .Read = True
                                If Not APPLY_CFORMAT Then
                                    USER_DISPLAY_VALUE = (.Item(LIST_VALUE_FIELD).ToString())
                                Else
                                    USER_DISPLAY_VALUE = Toolkit.NumberHelper.VAR_CURRENCY_FORMAT(Toolkit.NumberHelper.VAR_NUMBER_VALUE(.Item(LIST_VALUE_FIELD).ToString(), ""), 2, "")
                                End If

                                CTL_ADD(DGV_CMB_COLUMN, .Item(LIST_KEY_FIELD).ToString(),
                                            USER_DISPLAY_VALUE,
                                            BIND_AS_DICTIONARY,
                                            IS_FIRST_ANALYZED,
                                            False)
                                IS_FIRST_ANALYZED = True
                                A_CMB_ITEMS = Toolkit._ARRAY.VAR_PUSH(A_CMB_ITEMS, .Item(LIST_KEY_FIELD).ToString())
                            Loop
                            .Close()
                        End With
                    End Using
                End If

                ' The saved Enabled state is restored before the keys are returned.
                DGV_CMB_COLUMN.DataGridView.Enabled = IS_ENABLED
                Return A_CMB_ITEMS
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                ' Restored before rethrowing so a failed load does not leave the grid disabled.
                DGV_CMB_COLUMN.DataGridView.Enabled = IS_ENABLED
                Throw ex
            End Try

        End Function

#End Region
    End Class
    ''' <summary>
    ''' Event handlers meant to be called from a form's DataGridView events, passing on sender and
    ''' event arguments or the grid or column involved.
    ''' </summary>
    Public Class GridEvents
        ''' <summary>
        ''' Name of the grid that sent the last search key; a key from a grid with another Name
        ''' clears the buffer and timestamp. Grids that share a Name share the buffer.
        ''' </summary>
        Private Shared CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_DGV As String = ""
        ''' <summary>
        ''' Text typed so far in the current type-ahead run.
        ''' </summary>
        Private Shared CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_CACHE_CHAR As String = ""
        ''' <summary>
        ''' Time of the last search key; Nothing means no key has been counted yet.
        ''' </summary>
        Private Shared CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP As Date = Nothing
#Region " CTL_KEY_PRESS_SEARCH : 1.0.0.2 : 02-8-2020 "
        '''
        '''  IF KEY PRESS ON ANY ROW COLUMN MATCH CACHED CHARACTER 
        '''  - IF CACHED LATER THAN 1 SEC THEN FORMATS "_X" FOR POSITION SEARCH
        '''  - ELSE "X" FOR POSITION SEARCH
        '''  - CACHING ANOTHER CHARACTER IF TIME DELAY LESS THAN A SECOND, 
        '''    THE CACHE STRING APPENDS TO THE FRONT
        '''  - E.G PRESS "AD" WITH TIME DELAY LESS THAN 1SEC, 
        '''    CACHED MODIFIED FROM "_A" TO "_AD"
        '''
        '''  Version 1.0.0.0
        ''' <CreationDate> 3-14-2019 2:04 AM </CreationDate>
        ''' <LastModificationDate> 4-18-2019 4:12 AM </LastModificationDate>  
        ''' <ClassName>NETLIB.NETEM</ClassName>
        '''
        Public Shared Sub _
                          CTL_KEY_PRESS_SEARCH _
                          (ByVal sender As Object,
                           ByVal e As KeyPressEventArgs,
                           ByVal SEARCH_COLUMN As String)
            ' sender is cast implicitly, so a sender that is not a DataGridView raises
            ' InvalidCastException, which reaches the caller since this method has no Try.
            Dim DGV As DataGridView = sender
            Dim COLUMN_NAME As String = SEARCH_COLUMN
            ' The pressed character as a one-character string, the start of the search text.
            Dim KEY_PRESS As String = e.KeyChar
            Dim ROWCOUNT As Integer = DGV.RowCount
            Dim X As Integer = 0
            Dim DELAY As Integer = 0
            If CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_DGV <> DGV.Name _
                Then
                CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_DGV = DGV.Name
                CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_CACHE_CHAR = ""
                CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP = Nothing
            End If


            ' The first key after a reset only sets the timestamp, so the search text is that key
            ' alone.
            If Toolkit.VariableChecks.VAR_ISSET(CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP) = False _
                   Then
                CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP = Now()
            Else
                ' DELAY is in whole seconds: whole days apart times 86400 plus the difference of
                ' seconds of the day, with fractions dropped. Example: 10:00:00.900 then
                ' 10:00:02.100 gives 2; 10:00:00.100 then 10:00:01.900 gives 1.
                DELAY = ((Now().Date - CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP.Date).Days * 24 * 60 * 60) +
                        ((Now().Hour * 60 * 60) + (Now().Minute * 60) + Now().Second) -
                             ((CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP.Hour * 60 * 60) + (CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP.Minute * 60) + CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP.Second)

                ' A key within the window is put after the buffer, so "A" then "D" searches for
                ' "AD"; a later key starts a new search with itself alone.
                If DELAY <= 1 _
                Then KEY_PRESS = (CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_CACHE_CHAR & KEY_PRESS)

                CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_LAST_TIMESTAMP = Now()
            End If

            ' The buffer is stored even when no row matches, so a quick next key still extends it.
            CACHE_CTL_KEY_PRESS_SEARCH_KEYPRESS_CACHE_CHAR = KEY_PRESS
            ' Rows are tried from the top, first with VAR_CONTAINS_LEFT; a match in this pass wins
            ' over any match in the second pass. COLUMN_NAME must name a column of the grid, or
            ' DGV.Item raises an error.
            While (ROWCOUNT > X)
                If Toolkit.StringHelper.VAR_CONTAINS_LEFT(
                            CELL_TEXT(DGV.Item(COLUMN_NAME, X).Value),
                            KEY_PRESS, False) _
                Then
                    ' The first matching row gets the focus and the search ends; with no match in
                    ' either pass the selection stays where it was.
                    CTL_SET_FOCUS(DGV, -1, X, True)
                    Return
                End If
                X += 1
            End While
            X = 0
            ' The second pass looks for "_" followed by the search text, e.g. "_AD", using
            ' VAR_CONTAINS.
            While (ROWCOUNT > X)
                If Toolkit.StringHelper.VAR_CONTAINS(
                            CELL_TEXT(DGV.Item(COLUMN_NAME, X).Value), "_" & KEY_PRESS, False) _
                    Then
                    CTL_SET_FOCUS(DGV, -1, X, True)
                    Return
                End If
                X += 1
            End While
        End Sub

#End Region
#Region " CTL_CELL_CONTENT_CLICKED : 1.0.0.0 : 4-19-2019 "

        ''' <summary>
        ''' PROCESS DATAGRID VIEW CONTENT CLICK
        ''' IMMEDEATELY COMMIT VALUE
        ''' <version>
        ''' <date>4-19-2019 5:49 AM</date>
        ''' <version_no>1.00.00000</version_no>
        ''' <content>
        ''' MACROSCOPIC EDITS
        ''' </content>
        ''' </version>
        ''' </summary>
        ''' <param name="sender">
        ''' THE FORM DATAGRIDVIEW CONTROL
        ''' </param>
        ''' <param name="e">
        ''' VARIABLE HOLDS DATA FOR THE E ARGUMENT OF THE MOUSE UP EVENT
        ''' </param>
        Public Shared Sub CTL_CELL_CONTENT_CLICKED(ByVal sender As Object,
                                                   ByVal e As DataGridViewCellEventArgs)
            ' A checkbox cell keeps its new value in the editing state until the edit is
            ' committed; committing on the content click makes the value and CellValueChanged take
            ' effect at once.
            Try
                ' A sender other than a DataGridView is ignored without error.
                If Not TypeOf sender Is DataGridView _
                Then Return
                Dim DGV As DataGridView = TryCast(sender, DataGridView)
                If TypeOf DGV.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                    DGV.CommitEdit(DataGridViewDataErrorContexts.Commit)
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

#End Region
#Region " CTL_ON_SORT : 1.0.0.0 : 5-19-2019 "
        ''' <summary>
        ''' Compares two cells for SortCompare by the column's ValueType and sets Handled so the
        ''' grid uses SortResult. The column's ValueType must be set, as the logged message below
        ''' says.
        ''' </summary>
        Public Shared Sub CTL_ON_SORT(ByVal DG_SORT As DataGridViewSortCompareEventArgs)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DG_SORT, NameOf(DG_SORT))

            Try
                If (DG_SORT.Column.ValueType Is GetType(String)) Then

                    ' String.CompareTo compares by the current culture.
                    Dim STR_1 As String = DG_SORT.CellValue1.ToString
                    Dim STR_2 = DG_SORT.CellValue2.ToString
                    DG_SORT.SortResult = STR_1.CompareTo(STR_2)
                    DG_SORT.Handled = True

                ElseIf DG_SORT.Column.ValueType Is GetType(Int32) Then

                    ' Both cell texts are converted to Integer, so "10" sorts after "9", where a
                    ' text comparison would put it before.
                    Dim INT_1 As Integer = DG_SORT.CellValue1.ToString
                    Dim INT_2 = CInt(DG_SORT.CellValue2.ToString)
                    DG_SORT.SortResult = INT_1.CompareTo(INT_2)
                    DG_SORT.Handled = True

                ElseIf DG_SORT.Column.ValueType Is GetType(Double) Then

                    ' Same numeric comparison for Double columns; text that does not convert
                    ' raises an error, caught below.
                    Dim DBL_1 As Double = DG_SORT.CellValue1.ToString
                    Dim DBL_2 = CDbl(DG_SORT.CellValue2.ToString)
                    DG_SORT.SortResult = DBL_1.CompareTo(DBL_2)
                    DG_SORT.Handled = True

                ElseIf DG_SORT.Column.ValueType Is GetType(Date) Then
                    ' Dates are parsed from their text with the current culture, so order follows
                    ' the date value, not the text.
                    Dim DTE1 As Date = DG_SORT.CellValue1.ToString
                    Dim DTE2 = CDate(DG_SORT.CellValue2.ToString)
                    DG_SORT.SortResult = DTE1.CompareTo(DTE2)
                    DG_SORT.Handled = True
                Else
                    ' For any other ValueType Handled stays False, so the grid falls back to its
                    ' own comparison after this message is logged.
                    Toolkit.Logger.VAR_ERROR(MethodInfo.GetCurrentMethod.Name,
                                   "UNRECOGNIZED VALUE TYPE, MUST SET `DG_GRID.columns('column').valueType = GetType(DATA_TYPE)` FOR THE TARGET COLUMN")
                End If
            Catch ex As Exception
                ' A conversion error is logged and swallowed; if it happened before Handled was
                ' set, the grid compares that pair itself.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
            End Try
        End Sub
#End Region
#Region " CTL_ON_END_EDIT : 1.0.0.0 : 3-23-2019 "

        '''
        ''' 
        ''' LIFT ERROR ON CURRENT CELL, ADD ROW AND UPDATE IS EDITED
        '''  -ADDS EXTRA ROW IF ITS THE LAST ROW AND CELL VALUE IS NOT EMPTY
        '''  -WITH BANDED GC MODE, MARKS AS NEW GC IF NOT MARKED AS DELETE (VALUE 2)
        '''  Version 1.0.0.0
        ''' <creationDate>3-23-2019 1:51 PM </creationDate>
        ''' <LastModificationDate>3-23-2019 1:51 PM </LastModificationDate>  
        ''' <ClassName>NETLIB.NETDM</ClassName>
        '''
        Public Shared Sub CTL_ON_END_EDIT(ByVal REQUIRED_COLUMN As DataGridViewColumn,
                                                  ByVal ADD_ROW As Boolean,
                                                  ByVal LIFT_ERROR As Boolean,
                                                  ByVal UPDATE_IS_EDITED As Boolean,
                                                  Optional ByVal TRIM_VALUE As Boolean = True,
                                                  Optional ByVal APPLY_CFORMAT As Boolean = False)
            ' Works on the grid's current cell; REQUIRED_COLUMN only supplies the grid and the
            ' column tested before a row is added.
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(REQUIRED_COLUMN, NameOf(REQUIRED_COLUMN))


            Try
                Dim DATAGRID As DataGridView = REQUIRED_COLUMN.DataGridView
                ' Without a current cell there is nothing to trim, format, flag or clear, so the
                ' method returns.
                If Not Toolkit.VariableChecks.VAR_ISSET(DATAGRID.CurrentCell) Then
                    Return
                End If
                Dim X As Integer = 0
                Dim ROWINDEX As Integer = DATAGRID.CurrentCell.RowIndex
                Dim NEXT_ROW_INDEX As Integer = ROWINDEX + 1

                ' Trimming and formatting run only on a value VAR_ISSET accepts; with both options
                ' set, the format step reads the value the VAR_FIX step just wrote.
                If Toolkit.VariableChecks.VAR_ISSET(DATAGRID.CurrentCell.Value) Then
                    If TRIM_VALUE Then
                        DATAGRID.CurrentCell.Value = Toolkit.StringHelper.VAR_FIX(DATAGRID.CurrentCell.Value.ToString, Nothing, -1, -1, "0", False)
                    End If
                    If APPLY_CFORMAT Then
                        ' The text goes through NVAL and then CFORMAT with 2 as its precision
                        ' argument.
                        DATAGRID.CurrentCell.Value = VbConversions.CFORMAT(VbConversions.NVAL(DATAGRID.CurrentCell.Value.ToString, ""), 2, "")
                    End If
                End If

                ' A new row is added only when REQUIRED_COLUMN in the current row is not blank;
                ' CELL_TEXT makes a DBNull count as blank.
                If ADD_ROW AndAlso Not Toolkit.StringHelper.VAR_IS_BLANK(CELL_TEXT(DATAGRID.Item(REQUIRED_COLUMN.Index, ROWINDEX).Value), False) Then
                    ' Any visible row below the current one cancels the add; hidden rows are
                    ' skipped. Example: current index 3 of 6 rows with rows 4 and 5 hidden still
                    ' adds a row.
                    While (DATAGRID.Rows.Count > NEXT_ROW_INDEX)
                        If DATAGRID.Rows.Item(NEXT_ROW_INDEX).Visible _
                        Then
                            ADD_ROW = False
                            Exit While
                        End If

                        NEXT_ROW_INDEX = NEXT_ROW_INDEX + 1
                    End While
                    If ADD_ROW Then
                        With DATAGRID
                            ' Rows.Add raises InvalidOperationException on a data-bound grid; that
                            ' error is logged and rethrown below.
                            .Rows.Add()
                            If .Rows.Count > 1 Then
                                ' Numbering continues only if the previous last row has a positive
                                ' numeric header. Example: after the add there are 5 rows; if the
                                ' row at index 3 has a positive header, the row at index 4 gets
                                ' header "4".
                                If VbConversions.NVALI(.Rows.Item(.Rows.Count - 2).HeaderCell.Value, "") > 0 Then
                                    .Rows.Item(.Rows.Count - 1).HeaderCell.Value = CStr(.Rows.Count - 1)
                                End If
                            End If

                        End With
                    End If
                End If

                If LIFT_ERROR Then
                    DATAGRID.CurrentCell.ErrorText = ""
                End If

                If UPDATE_IS_EDITED Then
                    ' The exact name "IS_EDITED" is tried first; failing that, the first column
                    ' whose name VAR_CONTAINS_RIGHT matches against "IS_EDITED", such as
                    ' "ORDER_IS_EDITED", is used. X ends at -1 when the last column is reached
                    ' without a match.
                    X = _COLUMNS.CTL_GET_COLUMN_INDEX(DATAGRID, "IS_EDITED")
                    If X < 0 _
                    Then
                        X = 0
                        While (DATAGRID.Columns.Count > X)
                            If Toolkit.StringHelper.VAR_CONTAINS_RIGHT(
                                DATAGRID.Columns.Item(X).Name, "IS_EDITED", False) = True _
                               Then
                                Exit While
                            ElseIf DATAGRID.Columns.Count <= X + 1 Then
                                X = -1
                                Exit While
                            Else
                                X += 1
                            End If
                        End While
                    End If
                    If X >= 0 Then
                        ' The found flag column in the current row gets the value 2.
                        DATAGRID.Item(X, ROWINDEX).Value = 2
                    End If
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
#End Region

#Region " CTL_ON_CELL_ENTER : 1.0.0.0 : 6/26/2019 "

        '''
        '''  AUTO DROP DOWN COMBO COLUMN ON CELL ENTER
        '''
        '''  Version 1.0.0.0
        ''' <CreationDate>6/26/2019 8:04 PM</CreationDate>
        ''' <LastModificationDate>6/26/2019 8:04 PM</LastModificationDate>  
        ''' <ClassName>NETLIB.NETOC</ClassName>  
        '''
        Public Shared Sub CTL_ON_CELL_ENTER(ByVal DGV_CONTROL As DataGridView)
            ' Opens the editor of a combo box or date picker cell as soon as it becomes current,
            ' so one click shows the list or calendar.
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, NameOf(DGV_CONTROL))

            Try
                If DGV_CONTROL.CurrentCell Is Nothing _
                Then Return
                Dim CC As Integer = DGV_CONTROL.CurrentCell.ColumnIndex
                Dim CR As Integer = DGV_CONTROL.CurrentCell.RowIndex
                ' EndEdit closes any open editor, BeginEdit(True) opens this cell's with its text
                ' selected, and only then does EditingControl exist for the drop-down to be
                ' opened.
                If DataGridViewHelpers._TYPE.CTL_IS_COMBOBOX(DGV_CONTROL.Columns(CC)) _
                Then
                    DGV_CONTROL.EndEdit()
                    DGV_CONTROL.BeginEdit(True)
                    If Toolkit.VariableChecks.VAR_ISSET(DGV_CONTROL.EditingControl) _
                    Then DirectCast(DGV_CONTROL.EditingControl, DataGridViewComboBoxEditingControl).DroppedDown = True
                End If
                ' A separate check from the combo box one; the editing control is cast to
                ' DateTimePicker and shown.
                If DataGridViewHelpers._TYPE.CTL_IS_DATETIME_PICKER(DGV_CONTROL.Columns(CC)) _
                Then
                    DGV_CONTROL.EndEdit()
                    DGV_CONTROL.BeginEdit(True)
                    If Toolkit.VariableChecks.VAR_ISSET(DGV_CONTROL.EditingControl) _
                    Then DirectCast(DGV_CONTROL.EditingControl, DateTimePicker).Show()
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
#End Region

#Region " CTL_PERFORM_END_EDIT : 1.0.0.0 : 1/18/2017 "
        ''' <summary>
        ''' Moves the focus to the cell, then opens and at once ends an edit, so the grid's
        ''' begin-edit and end-edit handling runs for that cell without user typing.
        ''' </summary>
        Public Shared Sub _
            CTL_PERFORM_END_EDIT _
            (ByVal DGV_CONTROL As DataGridView,
             ByVal COLUMN_INDEX As Integer,
             ByVal ROW_INDEX As Integer)

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, NameOf(DGV_CONTROL))

            Try
                CTL_SET_FOCUS(DGV_CONTROL, _
                              COLUMN_INDEX, _
                              ROW_INDEX, _
                              True)
                DGV_CONTROL.BeginEdit(False)
                DGV_CONTROL.EndEdit()
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Finds the column by name and passes its index to the index overload.
        ''' </summary>
        Public Shared Sub _
            CTL_PERFORM_END_EDIT _
            (ByVal DGV_CONTROL As DataGridView,
             ByVal COLUMN_NAME As String,
             ByVal ROW_INDEX As Integer)

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, NameOf(DGV_CONTROL))

            Try
                ' An unknown column name raises a plain Exception whose message names the column
                ' and the grid, before anything is focused.
                If Not DGV_CONTROL.Columns.Contains(COLUMN_NAME) Then
                    Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND(
                                            "Column `" & COLUMN_NAME & "`", "DATAGRIDVIEW : `" & DGV_CONTROL.Name & "`", False))
                End If
                CTL_PERFORM_END_EDIT(DGV_CONTROL,
                                     DGV_CONTROL.Columns(COLUMN_NAME).Index,
                                     ROW_INDEX)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
#End Region
    End Class
    Partial Public Class _ROWS
#Region " CTL_HAS_VISIBLE_ROW : 1.0.0.0 : 09-01-2020 "
        ''' <summary>
        ''' True at the first visible row; False when CTL_IS_EMPTY reports the grid empty or when
        ''' every row is hidden.
        ''' </summary>
        Public Shared Function CTL_HAS_VISIBLE_ROW(DATAGRIDVIEW_CONTROL As DataGridView) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATAGRIDVIEW_CONTROL, "DATAGRIDVIEW_CONTROL")

            Try
                If DataGridViewHelpers.CTL_IS_EMPTY(DATAGRIDVIEW_CONTROL) Then
                    Return False
                End If


                Dim LoopIndex As Integer = 0
                While (DATAGRIDVIEW_CONTROL.Rows.Count > LoopIndex)
                    If DATAGRIDVIEW_CONTROL.Rows.Item(LoopIndex).Visible Then
                        Return True
                    End If
                    LoopIndex = LoopIndex + 1
                End While
                Return False
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

#End Region
    End Class
End Class

End Class
