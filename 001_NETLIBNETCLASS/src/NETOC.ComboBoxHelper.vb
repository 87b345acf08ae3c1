' Helpers for WinForms controls. The _COMMON part detects or strips a COMMON_EXTENSION prefix or
' suffix in control names, builds fonts relative to a parent font and looks up child controls by
' name. ComboBoxHelper selects, searches, clears and fills ComboBox items. Filling runs through
' CTL_ADD, which either adds plain text or builds a string dictionary, keeps it in the shared
' CASHED_DICTIONARY and binds it to the control; CTL_ADD_FROM_QUERY feeds reader rows into CTL_ADD
' and binds once at the end, and CTL_REPOPULATE reloads and then restores the prior selection
' through CTL_SET_VALUE. Errors inside the Try blocks are logged at low level and rethrown, except
' in CTL_TO_ARRAY, which logs and returns Nothing.
Imports System.Windows.Forms

Partial Public Class NETOC
    Partial Public Class _COMMON
#Region "FIELDS"
#End Region
#Region "EXTENSION"
        ''' <summary>
        ''' Reports whether the name carries any COMMON_EXTENSION entry as a prefix followed by an
        ''' underscore or as a suffix after one. For an entry "txt" it tests the left side for
        ''' "txt_" and the right side for "_txt", and returns True on the first hit.
        ''' </summary>
        Public Shared Function CTL_IS_NAME_HAS_EXTENSION(ByVal CTRL_NAME As String) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CTRL_NAME, "CTRL_NAME")
            Dim index As Integer
            Try
                index = 0
                ' Entries are tried in collection order, and for each entry the prefix test runs
                ' before the suffix test. An empty collection skips the loop and yields False.
                Do While (COMMON_EXTENSION.Count() > index)
                    If Toolkit.StringHelper.VAR_CONTAINS_LEFT(CTRL_NAME, COMMON_EXTENSION(index) & "_", False) Then Return True
                    If Toolkit.StringHelper.VAR_CONTAINS_RIGHT(CTRL_NAME, "_" & COMMON_EXTENSION(index), False) Then Return True
                    index += 1
                Loop
                'NOT FOUND
                Return False
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Overload that works on the control's Name, so callers can pass the control itself.
        ''' </summary>
        Public Shared Function CTL_REMOVE_NAME_EXTENSION(ByVal CONTROL_VAR As Control) As String
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL_VAR, "CONTROL_VAR")
            Return CTL_REMOVE_NAME_EXTENSION(CONTROL_VAR.Name)
        End Function
        ''' <summary>
        ''' Uses the same search order as CTL_IS_NAME_HAS_EXTENSION, so only the first matching
        ''' entry is removed. A name with no match comes back unchanged.
        ''' </summary>
        Public Shared Function CTL_REMOVE_NAME_EXTENSION(ByVal CTRL_NAME As String) As String
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CTRL_NAME, "CTRL_NAME")
            Dim index As Integer
            Try
                index = 0
                Do While (COMMON_EXTENSION.Count() > index)
                    ' The length passed to VAR_DLEFT or VAR_DRIGHT includes the underscore, so for
                    ' "txt" it is 4 on either side.
                    If Toolkit.StringHelper.VAR_CONTAINS_LEFT(CTRL_NAME, COMMON_EXTENSION(index) & "_", False) Then Return Toolkit.StringHelper.VAR_DLEFT(CTRL_NAME, Len(COMMON_EXTENSION(index) & "_"))
                    If Toolkit.StringHelper.VAR_CONTAINS_RIGHT(CTRL_NAME, "_" & COMMON_EXTENSION(index), False) Then Return Toolkit.StringHelper.VAR_DRIGHT(CTRL_NAME, Len("_" & COMMON_EXTENSION(index)))
                    index += 1
                Loop
                'NOT FOUND
                Return CTRL_NAME
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
#End Region
#Region "CONTROLS"
        ''' <summary>
        ''' Returns a font derived from CURRENT_FONT, or from the parent's font when CURRENT_FONT is
        ''' not set. FONT_SIZE is text so that it can hold an absolute size or a size relative to
        ''' the current one, prefixed with "+" or "-".
        ''' </summary>
        Public Shared Function CTL_PREPARE_FONT(ByVal CONTROL_VAR As Control, ByVal CURRENT_FONT As Font, Optional ByVal FONT_FAMILY_STRING As String = Nothing, Optional ByVal FONT_SIZE As String = Nothing, Optional ByVal FONT_STYLE As FontStyle = FontStyle.Regular, Optional ByVal FONT_STYLE_COMBINATION As FontStyle = Nothing) As Font
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL_VAR, "CONTROL_VAR")
            Try
                ' With no font given, the parent's font is the base; a control with no parent or a
                ' parent with no font makes the call throw.
                If Not Toolkit.VariableChecks.VAR_ISSET(CURRENT_FONT) Then
                    If Not Toolkit.VariableChecks.VAR_ISSET(CONTROL_VAR.Parent) Then Throw New Exception("Unable to collect the default font settings. [No Parent]")
                    If Not Toolkit.VariableChecks.VAR_ISSET(CONTROL_VAR.Parent.Font) Then Throw New Exception("Unable to collect the default font settings. [No FontData]")
                    CURRENT_FONT = CONTROL_VAR.Parent.Font
                End If
                ' When no family, no size and no style are given, no new Font is created and the
                ' base font object itself is returned.
                If (Toolkit.StringHelper.VAR_IS_BLANK(FONT_FAMILY_STRING, False) AndAlso Toolkit.StringHelper.VAR_IS_BLANK(FONT_SIZE, False) AndAlso Not Toolkit.VariableChecks.VAR_ISSET(FONT_STYLE)) Then
                    'NO NEED TO PREPARE FONT
                Else
                    ' Each value that is not given falls back to the base font's own, so a call
                    ' that sets only the style keeps the family and size.
                    If Toolkit.StringHelper.VAR_IS_BLANK(FONT_FAMILY_STRING, False) Then FONT_FAMILY_STRING = CURRENT_FONT.FontFamily.Name
                    If Toolkit.StringHelper.VAR_IS_BLANK(FONT_SIZE, False) Then FONT_SIZE = CURRENT_FONT.Size
                    ' A leading sign makes the size relative: the sign character is handed off
                    ' through VAR_DLEFT, and the number NVALI returns for the rest is added to or
                    ' subtracted from the current size. For example, a 9-point base and "+2" give
                    ' 11.
                    If Toolkit.StringHelper.VAR_CONTAINS_LEFT(FONT_SIZE, "+", False) Then FONT_SIZE = CSng(CURRENT_FONT.Size) + VbConversions.NVALI(Toolkit.StringHelper.VAR_DLEFT(FONT_SIZE, 1), "")
                    If Toolkit.StringHelper.VAR_CONTAINS_LEFT(FONT_SIZE, "-", False) Then FONT_SIZE = CSng(CURRENT_FONT.Size) - VbConversions.NVALI(Toolkit.StringHelper.VAR_DLEFT(FONT_SIZE, 1), "")
                    If Not Toolkit.VariableChecks.VAR_ISSET(FONT_STYLE) Then FONT_STYLE = CURRENT_FONT.Style
                    ' When FONT_STYLE_COMBINATION is set, it is OR-ed into the style, so Bold
                    ' combined with Italic yields a bold italic font.
                    If Toolkit.VariableChecks.VAR_ISSET(FONT_STYLE_COMBINATION) Then
                        CURRENT_FONT = New Font(FONT_FAMILY_STRING, VbConversions.NVALI(FONT_SIZE, ""), FONT_STYLE Or FONT_STYLE_COMBINATION)
                    Else
                        CURRENT_FONT = New Font(FONT_FAMILY_STRING, VbConversions.NVALI(FONT_SIZE, ""), FONT_STYLE)
                    End If
                End If
                Return CURRENT_FONT
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Checks only the direct children of CONTROL_VAR, by the Name key of the
        ''' ControlCollection; controls nested deeper are not found.
        ''' </summary>
        Public Shared Function CTL_CONTAINS(ByVal CONTROL_VAR As Control, ByVal CONTROL_NAME As String) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL_VAR, "CONTROL_VAR")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL_NAME, "CONTROL_NAME")
            Try
                Return CONTROL_VAR.Controls.ContainsKey(CONTROL_NAME)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
#End Region
    End Class
    Partial Public Class ComboBoxHelper
#Region "AUTOCOMPLETE"
        ''' <summary>
        ''' One dictionary is shared by every ComboBox in the process. CTL_ADD resets or extends it,
        ''' and CTL_ADD_FROM_QUERY binds it after its loop, so only the most recent fill sequence is
        ''' held here.
        ''' </summary>
        Private Shared CASHED_DICTIONARY As Generic.Dictionary(Of String, String)
#End Region
#Region "SELECT"
        ''' <summary>
        ''' Selects the first item only when nothing is selected and the list is not empty; an
        ''' existing selection is left as it is.
        ''' </summary>
        Public Shared Sub CTL_AUTO_SELECT(ByVal COMBO_BOX As ComboBox)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COMBO_BOX, "COMBO_BOX")
            Try
                If COMBO_BOX.SelectedIndex >= 0 Then Exit Sub
                If COMBO_BOX.Items.Count <= 0 Then Exit Sub
                COMBO_BOX.SelectedIndex = 0
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Re-applies the current selection by moving it to -1 and back, so the selection changes
        ''' twice and handlers of the selection change run even though the item stays the same. With
        ''' nothing selected, item 0 is selected instead.
        ''' </summary>
        Public Shared Sub CTL_SELECTED_INDEX_CHANGED(ByVal COMBO_BOX As ComboBox, Optional ByVal TEMPORARY_ENABLE_CONTROL As Boolean = Nothing)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COMBO_BOX, "COMBO_BOX")
            Dim INDEX As Long
            Dim ENABLED_PARAM As Boolean
            Try
                If COMBO_BOX.Items.Count <= 0 Then Exit Sub
                INDEX = COMBO_BOX.SelectedIndex
                ENABLED_PARAM = COMBO_BOX.Enabled
                ' The control stays disabled while the index is cleared, so the intermediate -1
                ' state happens with the control off.
                COMBO_BOX.Enabled = False
                If INDEX > -1 Then
                    COMBO_BOX.SelectedIndex = -1
                Else
                    INDEX = 0
                End If
                ' TEMPORARY_ENABLE_CONTROL True enables the control before the index is set back,
                ' so the final selection change happens while it is enabled. The saved Enabled
                ' state is restored afterwards in every case.
                If Not TEMPORARY_ENABLE_CONTROL = False Then
                    COMBO_BOX.Enabled = True
                Else
                    COMBO_BOX.Enabled = ENABLED_PARAM
                End If
                COMBO_BOX.SelectedIndex = INDEX
                COMBO_BOX.Enabled = ENABLED_PARAM
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
#End Region
#Region "VALUES"
        ''' <summary>
        ''' Builds a table of key and text for each item. The key column holds the item's position
        ''' unless VAR_GET_KEY finds a key for the item.
        ''' </summary>
        Public Shared Function CTL_TO_ARRAY(ByVal COMBO_BOX As ComboBox) As String(,)
            If (COMBO_BOX Is Nothing) Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBO_BOX", False)))
            Try
                ' VB array bounds are upper bounds, so this allocates Items.Count + 1 rows and
                ' three columns; the loop fills only columns 0 and 1 of the first Items.Count
                ' rows.
                Dim STR_ARRAY(COMBO_BOX.Items.Count, 2) As String '//FIRST DIMENTION IS HOW MANY ITEMS HAS THE COMBO BOX, SECOND DIMENTION KEY AND VALUE PAIRS
                Dim STR_KEY As String = ""
                Dim INDEX As Integer = 0
                Do While (INDEX < COMBO_BOX.Items.Count)
                    STR_ARRAY(INDEX, 0) = INDEX 'ALWAYS SET DEFAULT INDEX LINIER INDEX
                    STR_ARRAY(INDEX, 1) = COMBO_BOX.Items(INDEX).ToString 'ALWAYS SET DEFAULT INDEX 1 COMBO ITEM VALUE
                    ' For a keyed item such as a KeyValuePair, whose text is "[k1, A]", the key
                    ' "k1" replaces the index and "k1, " is cut from the text, leaving "[A]". That
                    ' text is then handed to VAR_FIX with the bracket tokens.
                    STR_KEY = Toolkit._DICTIONARY.VAR_GET_KEY(COMBO_BOX.Items(INDEX))
                    If Len(STR_KEY) > 0 Then
                        STR_ARRAY(INDEX, 0) = STR_KEY
                        STR_ARRAY(INDEX, 1) = Replace(STR_ARRAY(INDEX, 1), STR_KEY & ", ", "")
                        STR_KEY = ""
                    End If
                    STR_ARRAY(INDEX, 1) = Toolkit.StringHelper.VAR_FIX(STR_ARRAY(INDEX, 1), {"[]", "[", "]"}, -1, -1, "0", False)
                    If Len(STR_ARRAY(INDEX, 1)) <= 0 Then STR_ARRAY(INDEX, 1) = " " '//REPLACE BLANK SPCE INDEX 1
                    INDEX += 1
                Loop
                Return STR_ARRAY
            Catch ex As Exception
                ' Unlike the other members, a failure here is logged at moderate level and yields
                ' Nothing instead of an exception.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Looks an item up through the control's SelectedValue and returns the index that
        ''' selection produced. The original index is put back when nothing matched or AUTO_SET is
        ''' False, so by default the call only probes.
        ''' </summary>
        Public Shared Function CMB_FIND_VALUE(ByVal COMBO_BOX As ComboBox, ByVal FIND_VALUE As String, Optional ByVal AUTO_SET As Boolean = False) As Integer
            If COMBO_BOX Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBO_BOX", False)))
            If COMBO_BOX.Items.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentNullException)(New ArgumentNullException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("COMBO_BOX.Items", False)))
            Try
                Dim ENABLED_PARAM As Boolean = COMBO_BOX.Enabled
                Dim INDEX_PARAM As Integer = COMBO_BOX.SelectedIndex
                Dim INDEX As Integer = -1
                COMBO_BOX.Enabled = False
                ' The control is disabled while the lookup assignment runs, and its saved Enabled
                ' state is restored afterwards.
                COMBO_BOX.SelectedValue = FIND_VALUE
                INDEX = COMBO_BOX.SelectedIndex
                ' With AUTO_SET True and a match, the found item stays selected; in every other
                ' case the earlier selection, possibly -1, is restored.
                If (COMBO_BOX.SelectedIndex < 0 OrElse AUTO_SET = False) Then
                    COMBO_BOX.SelectedIndex = INDEX_PARAM
                End If
                COMBO_BOX.Enabled = ENABLED_PARAM
                Return INDEX
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Compares each item's ToString with FIND_TEXT, case-sensitively and exactly, and returns
        ''' the first matching index or -1. AUTO_SET True also selects that item.
        ''' </summary>
        Public Shared Function CMB_FIND_TEXT(ByVal COMBO_BOX As ComboBox, ByVal FIND_TEXT As String, Optional ByVal AUTO_SET As Boolean = False) As Integer
            If COMBO_BOX Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBO_BOX", False)))
            If COMBO_BOX.Items.Count <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentNullException)(New ArgumentNullException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("COMBO_BOX.Items", False)))
            Try
                Dim INDEX As Integer = 0
                Do While (INDEX < COMBO_BOX.Items.Count)
                    If COMBO_BOX.Items(INDEX).ToString = FIND_TEXT Then
                        If AUTO_SET Then COMBO_BOX.SelectedIndex = INDEX
                        Return INDEX
                    End If
                    INDEX += 1
                Loop
                Return -1
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
#End Region
#Region "OPERATIONS"
        ''' <summary>
        ''' The DataSource is detached before the items are cleared, so the control can then be used
        ''' either with bound data or with plain items.
        ''' </summary>
        Public Shared Sub CTL_CLEAR(ByVal COMBOBOX_CONTROL As ComboBox)
            If COMBOBOX_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBOBOX_CONTROL", False)))
            Try
                COMBOBOX_CONTROL.DataSource = Nothing
                COMBOBOX_CONTROL.Items.Clear()
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Adds one item either as plain text (the key is then only validated) or as an entry of a
        ''' key-to-text dictionary that is bound to the control. Both key and text must be
        ''' non-blank, and both are passed through VAR_FIX first.
        ''' </summary>
        Public Shared Function CTL_ADD(ByVal COMBOBOX_CONTROL As ComboBox, ByVal ITEM_KEY As String, ByVal ITEM_VAL As String, Optional ByVal ADD_AS_DICTIONARY As Boolean = Nothing, Optional ByVal USE_CASHED_DICTIONARY As Boolean = Nothing, Optional ByVal DO_NOT_BIND As Boolean = Nothing) As Boolean
            If COMBOBOX_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBOBOX_CONTROL", False)))
            If Toolkit.StringHelper.VAR_IS_BLANK(ITEM_KEY, False) Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("ITEM_KEY", False)))
            If Len(ITEM_VAL) <= 0 Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL("ITEM_VAL", False)))
            ITEM_KEY = Toolkit.StringHelper.VAR_FIX(ITEM_KEY, Nothing, -1, -1, "0", False)
            ITEM_VAL = Toolkit.StringHelper.VAR_FIX(ITEM_VAL, Nothing, -1, -1, "0", False)
            If Toolkit.StringHelper.VAR_CONTAINS_RIGHT(ITEM_VAL, "]", False) Then ITEM_VAL &= " " '//REPLACE BLANK SPACE -- EMPTY STRING WILL NOT INCLUDED IN DATA COMBO
            Try
                Dim BCONTROL_ENABLE As Boolean = COMBOBOX_CONTROL.Enabled
                Dim DICTIONARY_VAR As Generic.Dictionary(Of String, String)
                COMBOBOX_CONTROL.Enabled = False
                ' Omitted Boolean options arrive as False, so the default path is the plain text
                ' add.
                If ADD_AS_DICTIONARY = False Then
                    'SIMPLE ADD
                    COMBOBOX_CONTROL.Items.Add(ITEM_VAL)
                Else
                    'DICTIONARY OBJECT
                    DICTIONARY_VAR = Nothing
                    ' Without the cache, CASHED_DICTIONARY is dropped and the dictionary currently
                    ' bound to the control becomes the base. With it, additions continue on the
                    ' dictionary left by the previous call, whichever control that call used.
                    If USE_CASHED_DICTIONARY = False Then
                        CASHED_DICTIONARY = Nothing
                        DICTIONARY_VAR = NETOC._DICTIONARY.VAR_GET_BINDED_DICTIONARY(COMBOBOX_CONTROL)
                    Else
                        DICTIONARY_VAR = CASHED_DICTIONARY
                    End If
                    ' A control with no bound dictionary starts from an empty one.
                    If DICTIONARY_VAR Is Nothing Then DICTIONARY_VAR = New Generic.Dictionary(Of String, String)
                    ' A key that is already present goes to VAR_ALREADY_EXISTS before the add is
                    ' attempted.
                    If DICTIONARY_VAR.ContainsKey(ITEM_KEY) Then Toolkit.ArgumentValidator.VAR_ALREADY_EXISTS(ITEM_KEY, "ITEM_KEY")
                    DICTIONARY_VAR = Toolkit._DICTIONARY.VAR_ADD_ITEM(DICTIONARY_VAR, ITEM_KEY, ITEM_VAL)
                    ' The updated dictionary is cached, so a following call with
                    ' USE_CASHED_DICTIONARY True appends to it.
                    CASHED_DICTIONARY = DICTIONARY_VAR
                    ' DO_NOT_BIND lets batch loaders skip rebinding on every item and bind once
                    ' after the last one.
                    If DO_NOT_BIND = False Then NETOC._DICTIONARY.VAR_BIND_DICTIONARY(COMBOBOX_CONTROL, DICTIONARY_VAR)
                End If
                ' The saved Enabled state is restored only on success; a failure leaves the
                ' control disabled.
                COMBOBOX_CONTROL.Enabled = BCONTROL_ENABLE
                Return True
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Loads one item per reader row and returns the keys in reading order. When the reader has
        ''' no rows, it returns Nothing instead of an empty array, and the control has already been
        ''' cleared if KEEP_CURRENT_RECORD is False.
        ''' </summary>
        Public Overloads Shared Function CTL_ADD_FROM_QUERY(ByVal COMBOBOX_CONTROL As ComboBox, ByVal DATA_TABLE_READER As DataTableReader, ByVal LIST_KEY_FIELD As String, ByVal LIST_VALUE_FIELD As String, Optional ByVal KEEP_CURRENT_RECORD As Boolean = True, Optional ByVal BIND_AS_DICTIONARY As Boolean = False, Optional ByVal APPLY_CFORMAT As Boolean = False) As String()
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COMBOBOX_CONTROL, "COMBOBOX_CONTROL")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_TABLE_READER, "DATA_TABLE_READER")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LIST_VALUE_FIELD, "LIST_VALUE_FIELD")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LIST_KEY_FIELD, "LIST_KEY_FIELD")
            Dim COMBOBOX_ENABLED As Boolean = COMBOBOX_CONTROL.Enabled
            COMBOBOX_CONTROL.Enabled = False
            Try
                ' With KEEP_CURRENT_RECORD True the existing items stay; in dictionary mode the
                ' first row then starts from the bound dictionary, so new keys merge with old ones
                ' and a repeated key reaches VAR_ALREADY_EXISTS.
                If KEEP_CURRENT_RECORD = False Then CTL_CLEAR(COMBOBOX_CONTROL)
                Dim BCONTROL_ADDED As Boolean
                Dim ARRAY_REPORT() As String = {}
                Dim STR_VAL As String = ""
                BCONTROL_ADDED = False
                If DATA_TABLE_READER.HasRows = False Then
                    COMBOBOX_CONTROL.Enabled = COMBOBOX_ENABLED
                    Return Nothing
                End If
                Do While (DATA_TABLE_READER.Read)
                    ' APPLY_CFORMAT converts the value field to a number and formats it as
                    ' currency with two decimals.
                    If APPLY_CFORMAT = False Then
                        STR_VAL = DATA_TABLE_READER.Item(LIST_VALUE_FIELD).ToString
                    Else
                        STR_VAL = Toolkit.NumberHelper.VAR_CURRENCY_FORMAT(Toolkit.NumberHelper.VAR_NUMBER_VALUE(DATA_TABLE_READER.Item(LIST_VALUE_FIELD).ToString, ""), 2, "")
                    End If
                    ' BCONTROL_ADDED is False only for the first row, so that row rebuilds the
                    ' cache from the bound dictionary and later rows extend it. For rows (k1,A)
                    ' and (k2,B) after a clear, the cache becomes {k1:A}, then {k1:A, k2:B}.
                    CTL_ADD(COMBOBOX_CONTROL, DATA_TABLE_READER.Item(LIST_KEY_FIELD).ToString, STR_VAL, BIND_AS_DICTIONARY, BCONTROL_ADDED, True)
                    BCONTROL_ADDED = True
                    ' The key is read from the row again, so the report lists the unfixed key text
                    ' rather than the value CTL_ADD stored.
                    ARRAY_REPORT = Toolkit._ARRAY.VAR_PUSH(ARRAY_REPORT, DATA_TABLE_READER.Item(LIST_KEY_FIELD).ToString)
                Loop
                ' Binding happens once here because every CTL_ADD call above was made with
                ' DO_NOT_BIND True.
                If BIND_AS_DICTIONARY AndAlso ARRAY_REPORT.Count() > 0 Then NETOC._DICTIONARY.VAR_BIND_DICTIONARY(COMBOBOX_CONTROL, CASHED_DICTIONARY)
                DATA_TABLE_READER.Close()
                ' Items exist here only when rows were added or kept, and the first one is then
                ' selected.
                If COMBOBOX_CONTROL.Items.Count > 0 Then COMBOBOX_CONTROL.SelectedIndex = 0 '//REPOPULATE WILL ALWAYS RETURN THE CACHE TO TOP REGARDLESS IF IT KEEPS CURRENT SELECTION
                COMBOBOX_CONTROL.Enabled = COMBOBOX_ENABLED
                ' The selection-changed handlers run through CTL_SELECTED_INDEX_CHANGED only after
                ' the Enabled state has been restored.
                If KEEP_CURRENT_RECORD = False AndAlso COMBOBOX_CONTROL.Items.Count > 0 AndAlso COMBOBOX_CONTROL.SelectedIndex < 0 Then
                    CTL_SELECTED_INDEX_CHANGED(COMBOBOX_CONTROL)
                ElseIf KEEP_CURRENT_RECORD = True Then
                    If COMBOBOX_CONTROL.SelectedIndex >= 0 Then CTL_SELECTED_INDEX_CHANGED(COMBOBOX_CONTROL)
                End If
                Return ARRAY_REPORT
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                COMBOBOX_CONTROL.Enabled = COMBOBOX_ENABLED
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Reads the DataSet through CreateDataReader; the row loop in the reader overload reads
        ''' only the current result set, which is the first table.
        ''' </summary>
        Public Overloads Shared Function CTL_ADD_FROM_QUERY(ByVal COMBOBOX_CONTROL As ComboBox, ByVal DATA_SET As DataSet, ByVal LIST_KEY_FIELD As String, ByVal LIST_VALUE_FIELD As String, Optional ByVal KEEP_CURRENT_RECORD As Boolean = True, Optional ByVal BIND_AS_DICTIONARY As Boolean = False, Optional ByVal APPLY_CFORMAT As Boolean = False) As String()
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COMBOBOX_CONTROL, "COMBOBOX_CONTROL")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, "DATA_SET")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LIST_VALUE_FIELD, "LIST_VALUE_FIELD")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LIST_KEY_FIELD, "LIST_KEY_FIELD")
            Try
                Return CTL_ADD_FROM_QUERY(COMBOBOX_CONTROL, DATA_SET.CreateDataReader, LIST_KEY_FIELD, LIST_VALUE_FIELD, KEEP_CURRENT_RECORD, BIND_AS_DICTIONARY, APPLY_CFORMAT)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Reloads the list from the DataSet after clearing it, then tries to reselect the value
        ''' that was selected before.
        ''' </summary>
        Public Shared Sub CTL_REPOPULATE(ByVal COMBOBOX_CONTROL As ComboBox, ByVal DATA_SET As DataSet, ByVal LIST_KEY_FIELD As String, ByVal LIST_VALUE_FIELD As String, ByVal KEEP_SELECTED_ITEM As Boolean, Optional ByVal BIND_AS_DICTIONARY As Boolean = False, Optional ByVal APPLY_CFORMAT As Boolean = False)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COMBOBOX_CONTROL, "COMBOBOX_CONTROL")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DATA_SET, "DATA_SET")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LIST_VALUE_FIELD, "LIST_VALUE_FIELD")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(LIST_KEY_FIELD, "LIST_KEY_FIELD")
            Try
                Dim STR_CTL_TAG As String = ""
                Dim STR_CTL_DATA As String = ""
                ' The old value and text are captured before the reload, because the clear inside
                ' CTL_ADD_FROM_QUERY discards them.
                If COMBOBOX_CONTROL.SelectedIndex >= 0 Then
                    STR_CTL_TAG = COMBOBOX_CONTROL.SelectedValue
                    STR_CTL_DATA = COMBOBOX_CONTROL.Text
                End If
                ' KEEP_CURRENT_RECORD is passed as False, so the list is always cleared first.
                CTL_ADD_FROM_QUERY(COMBOBOX_CONTROL, DATA_SET.CreateDataReader, LIST_KEY_FIELD, LIST_VALUE_FIELD, False, BIND_AS_DICTIONARY, APPLY_CFORMAT)
                'CHECK PREVIOUS SELECTION
                If Len(STR_CTL_TAG) > 0 AndAlso CTL_CONTAINS_VALUE(COMBOBOX_CONTROL, STR_CTL_TAG) = False AndAlso KEEP_SELECTED_ITEM = True Then CTL_ADD(COMBOBOX_CONTROL, STR_CTL_TAG, STR_CTL_DATA, True)
                ' Index -1 skips the index rule in CTL_SET_VALUE, so the selection is made by the
                ' saved value.
                CTL_SET_VALUE(COMBOBOX_CONTROL, -1, STR_CTL_TAG)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Tries the rules in order: a valid index, then a value, then exact text, then the first
        ''' item. For example, index 5 on a three-item list falls through to the value rule.
        ''' </summary>
        Public Shared Sub CTL_SET_VALUE(ByVal COMBOBOX_CONTROL As ComboBox, Optional ByVal SELECTED_INDEX As Integer = -1, Optional ByVal SELECTED_VALUE As String = Nothing, Optional ByVal SELECTED_TEXT As String = Nothing)
            If COMBOBOX_CONTROL Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION("COMBOBOX_CONTROL", False)))
            Try
                ' Index 0 counts as given, and only -1 or other negative values or out-of-range
                ' indexes fall through.
                If SELECTED_INDEX >= 0 AndAlso COMBOBOX_CONTROL.Items.Count > SELECTED_INDEX Then
                    COMBOBOX_CONTROL.SelectedIndex = SELECTED_INDEX
                    Exit Sub
                End If
                If Toolkit.VariableChecks.VAR_ISSET(SELECTED_VALUE) Then
                    COMBOBOX_CONTROL.SelectedValue = SELECTED_VALUE
                    If COMBOBOX_CONTROL.SelectedIndex >= 0 Then Exit Sub
                    ' When the value is not in the list and text is given, the pair is added as a
                    ' bound dictionary item and then selected by value.
                    If Len(SELECTED_TEXT) > 0 Then
                        CTL_ADD(COMBOBOX_CONTROL, SELECTED_VALUE, SELECTED_TEXT, True)
                        COMBOBOX_CONTROL.SelectedValue = SELECTED_VALUE
                        Exit Sub
                    End If
                End If
                ' An exact-text miss leaves the selection unchanged and exits without falling back
                ' to the first item.
                If Toolkit.VariableChecks.VAR_ISSET(SELECTED_TEXT) Then
                    SELECTED_INDEX = COMBOBOX_CONTROL.FindStringExact(SELECTED_TEXT)
                    If SELECTED_INDEX >= 0 Then COMBOBOX_CONTROL.SelectedIndex = SELECTED_INDEX
                    Exit Sub
                End If
                ' Reached only when neither value nor text applies; an empty list is left with no
                ' selection.
                If (COMBOBOX_CONTROL.Items.Count > 0) Then COMBOBOX_CONTROL.SelectedIndex = 0
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub
#End Region
#Region "MAIN FUNCTION"
        ''' <summary>
        ''' Scans every index and compares the value CTL_VALUE gives for it with ITEM_VALUE,
        ''' returning True on the first match.
        ''' </summary>
        Public Shared Function CTL_CONTAINS_VALUE(ByVal COMBOBOX_CONTROL As ComboBox, ByVal ITEM_VALUE As String, Optional ByVal CASE_SENSITIVE As Boolean = False) As Boolean
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COMBOBOX_CONTROL, "COMBOBOX_CONTROL")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(ITEM_VALUE, "ITEM_VALUE")
            Try
                Dim INDEX As Integer = 0
                Dim ITEM_VALUE_COMPARE_STR As String = ""
                ' Case-insensitive mode upper-cases both sides with UCase once per comparison, so
                ' "abc" matches "ABC".
                If CASE_SENSITIVE = False Then ITEM_VALUE = UCase(ITEM_VALUE)
                Do While (COMBOBOX_CONTROL.Items.Count > INDEX)
                    ITEM_VALUE_COMPARE_STR = CTL_VALUE(COMBOBOX_CONTROL, INDEX)
                    If CASE_SENSITIVE = False Then ITEM_VALUE_COMPARE_STR = UCase(ITEM_VALUE_COMPARE_STR)
                    If ITEM_VALUE_COMPARE_STR = ITEM_VALUE Then Return True
                    INDEX += 1
                Loop
                Return False
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
#End Region
    End Class
End Class
