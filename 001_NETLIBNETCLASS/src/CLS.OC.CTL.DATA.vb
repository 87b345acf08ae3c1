#Region " IMPORTS "

Imports NETLIB.NETCLASS.Toolkit
Imports NETLIB.NETCLASS.Toolkit.ArgumentValidator
Imports NETLIB.NETCLASS.Toolkit.Logger
Imports NETLIB.NETCLASS.Toolkit._ERROR

#End Region

#Region " MEMBERS "

#Region " COMBOBOX "

Partial Public Class NETOC

#Region " COMBOBOX "

    Partial Public Class ComboBoxHelper

        ''' <summary>
        ''' Checks if a combo box container a text value
        ''' </summary>
        ''' <param name="COMBOBOX_CONTROL"></param>
        ''' <param name="ITEM_TEXT"></param>
        ''' <param name="CASE_SENSITIVE">OPTIONAL: Performs a case-sensitive search (DEFAULT=FALSE)</param>
        ''' <remarks></remarks>
        Public Shared Function CTL_CONTAINS_TEXT(ByVal COMBOBOX_CONTROL As ComboBox, ByVal ITEM_TEXT As String, Optional ByVal CASE_SENSITIVE As Boolean = False) As Boolean

            VAR_VALIDATE_NULL(COMBOBOX_CONTROL, NameOf(COMBOBOX_CONTROL))
            VAR_VALIDATE_NULL(ITEM_TEXT, NameOf(ITEM_TEXT))
            Try

                Dim INDEX As Integer = 0
                Dim TEXT As String = ""

                If CASE_SENSITIVE = False Then

                    ' Both sides are upper-cased, so the search ignores case. The match is on
                    ' the whole displayed text, never a part of it.
                    ITEM_TEXT = UCase(ITEM_TEXT)

                End If

                While COMBOBOX_CONTROL.Items.Count > INDEX

                    ' This compares what the list shows, not the key returned by CTL_VALUE.
                    TEXT = CTL_TEXT(COMBOBOX_CONTROL, INDEX)

                    If CASE_SENSITIVE = False Then

                        TEXT = UCase(TEXT)

                    End If

                    If TEXT = ITEM_TEXT Then

                        Return True

                    End If

                    INDEX += 1

                End While

                ' An empty list gives False.
                Return False

            Catch EX As Exception

                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX

            End Try

        End Function

        ''' <summary>
        ''' Gets the KEY part of a KeyValuePair of a given index of a combo box
        ''' </summary>
        ''' <param name="COMBOBOX_CONTROL"></param>
        ''' <param name="ITEM_INDEX"></param>
        Public Shared Function CTL_VALUE(ByVal COMBOBOX_CONTROL As ComboBox, ByVal ITEM_INDEX As Integer) As String

            VAR_VALIDATE_NULL(COMBOBOX_CONTROL, NameOf(COMBOBOX_CONTROL))
            Try

                ' Every item must be a KeyValuePair(Of String, String). Other items make the
                ' cast throw, and so does an index out of range.
                Dim K_V_PAIR As KeyValuePair(Of String, String) = CType(COMBOBOX_CONTROL.Items(ITEM_INDEX), KeyValuePair(Of String, String))
                Return K_V_PAIR.Key

            Catch EX As Exception

                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX

            End Try

        End Function

        ''' <summary>
        ''' Gets the TEXT part of a KeyValuePair of a given index of a combo box
        ''' </summary>
        ''' <param name="COMBOBOX_CONTROL"></param>
        ''' <param name="ITEM_INDEX"></param>
        Public Shared Function CTL_TEXT(ByVal COMBOBOX_CONTROL As ComboBox, ByVal ITEM_INDEX As Integer) As String

            VAR_VALIDATE_NULL(COMBOBOX_CONTROL, NameOf(COMBOBOX_CONTROL))
            Try

                ' GetItemText honours DisplayMember and formatting, so this is the text the
                ' user sees.
                Return COMBOBOX_CONTROL.GetItemText(COMBOBOX_CONTROL.Items(ITEM_INDEX))

            Catch EX As Exception

                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX

            End Try

        End Function

    End Class

#End Region

End Class

#End Region

#Region " DATAGRID: EVENT CONTROLLERS "

Partial Public Class NETOC

    Partial Public Class DataGridViewHelpers

#Region " STATES "

        ''' <summary>
        ''' Enables a given DataGridView control
        ''' </summary>
        ''' <param name="DGV_CONTROL">DataGridView Control to be enabled</param>
        Public Shared Sub CTL_ENABLED(DGV_CONTROL As DataGridView, IS_ENABLED As Boolean)

            VAR_VALIDATE_NULL(DGV_CONTROL, NameOf(DGV_CONTROL))
            Try
                DGV_CONTROL.Enabled = IS_ENABLED
                ' Colours are set outright, so any custom header or cell fore colour is lost
                ' on each call.
                If IS_ENABLED Then
                    DGV_CONTROL.ColumnHeadersDefaultCellStyle.ForeColor = Color.Black
                    DGV_CONTROL.DefaultCellStyle.ForeColor = Color.Black
                Else
                    DGV_CONTROL.ColumnHeadersDefaultCellStyle.ForeColor = Color.Gray
                    DGV_CONTROL.DefaultCellStyle.ForeColor = Color.Gray
                End If
            Catch EX As Exception
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX
            End Try

        End Sub

        ''' <summary>
        ''' Changes the background color of a given grid
        ''' </summary>
        ''' <param name="DGV_CONTROL">DataGridView Control container</param>
        ''' <param name="APPLY_COLOR">Color to be applied</param>
        Public Shared Sub CTL_BACKGROUND_COLOR(DGV_CONTROL As DataGridView, APPLY_COLOR As Color)

            VAR_VALIDATE_NULL(DGV_CONTROL, NameOf(DGV_CONTROL))
            VAR_VALIDATE_NULL(APPLY_COLOR, NameOf(APPLY_COLOR))
            Try

                ' Only the cells' back colour changes. The area outside the cells
                ' (BackgroundColor) stays as it is.
                DGV_CONTROL.DefaultCellStyle.BackColor = APPLY_COLOR

            Catch EX As Exception
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX
            End Try

        End Sub

#End Region

#Region " METHODS "

        ''' <summary>
        ''' Calculates the actual position of a dropdown from a cell of a datagridview
        ''' </summary>
        ''' <param name="PARENT_DATAGRID">The DataGridView that is used to locate the inner-control</param>
        ''' <param name="DROPDOWN_OBJECT">The control to be displayed on the specified cell coordinates</param>
        ''' <param name="AUTO_FOCUS">Optional: Determines if the drop down should set the focus after being executed</param>
        ''' <param name="SHOW_ON_BOTTOM">Optional: Determines if the control should be printed on th bottom of the current cell</param>
        ''' 
        Public Shared Sub CTL_SET_DROPDOWN_LOCATION(PARENT_DATAGRID As DataGridView, DROPDOWN_OBJECT As Control, Optional AUTO_FOCUS As Boolean = True, Optional SHOW_ON_BOTTOM As Boolean = True)

            Try

                ' There is no null check. The grid must have a current cell, and the editor
                ' must sit in a parent container on a form, or this throws and is rethrown.
                Dim COL_INDEX As Integer = PARENT_DATAGRID.CurrentCell.ColumnIndex
                Dim ROW_INDEX As Integer = PARENT_DATAGRID.CurrentCell.RowIndex
                Dim FRM As Form = DROPDOWN_OBJECT.FindForm
                ' Cell rectangles are relative to the grid, and the _COORD offsets below turn
                ' them into form positions. A cell not on screen gives an empty rectangle,
                ' which puts the editor at the grid's own corner.
                Dim COLUMN_POS As Integer = PARENT_DATAGRID.GetCellDisplayRectangle(COL_INDEX, ROW_INDEX, False).Left
                Dim COLUMN_HEIGHT As Integer

                If SHOW_ON_BOTTOM Then
                    COLUMN_HEIGHT = PARENT_DATAGRID.GetCellDisplayRectangle(COL_INDEX, ROW_INDEX, False).Bottom
                Else
                    COLUMN_HEIGHT = PARENT_DATAGRID.GetCellDisplayRectangle(COL_INDEX, ROW_INDEX, False).Top
                End If

                Dim CTL_LOCATION_RECALCULATED As Boolean = False

                ' The editor flips above the cell when the cell bottom plus the editor height
                ' would pass 80 pixels short of the form height. This test uses the cell
                ' bottom in both modes. Example: bottom 500, top 478, editor 150, form 700:
                ' 500 + 150 = 650 > 620. The top then becomes 478 - 150 = 328 with
                ' SHOW_ON_BOTTOM, or 500 - 150 = 350 otherwise.
                If PARENT_DATAGRID.GetCellDisplayRectangle(COL_INDEX, ROW_INDEX, False).Bottom + DROPDOWN_OBJECT.Height > FRM.Height - 80 Then

                    CTL_LOCATION_RECALCULATED = True
                    If SHOW_ON_BOTTOM Then
                        COLUMN_HEIGHT = PARENT_DATAGRID.GetCellDisplayRectangle(COL_INDEX, ROW_INDEX, False).Top - DROPDOWN_OBJECT.Height
                    Else
                        COLUMN_HEIGHT = PARENT_DATAGRID.GetCellDisplayRectangle(COL_INDEX, ROW_INDEX, False).Bottom - DROPDOWN_OBJECT.Height
                    End If

                End If

                Dim COLUMN_WIDTH As Integer = PARENT_DATAGRID.GetCellDisplayRectangle(COL_INDEX, ROW_INDEX, False).Width

                ' Only DataGridView, ComboBox and DateTimePicker editors are moved. Any other
                ' control type is left where it is.
                If TypeOf DROPDOWN_OBJECT Is DataGridView Then '------------------------------------------------------- DATA GRID VIEW

                    With TryCast(DROPDOWN_OBJECT, DataGridView)

                        .Left = COLUMN_POS + _COORD.CTL_GET_ABSOLUTE_POSITION_X(PARENT_DATAGRID)
                        .Top = COLUMN_HEIGHT + _COORD.CTL_GET_ABSOLUTE_POSITION_Y(PARENT_DATAGRID)
                        ' The editor is moved onto the form itself so it can extend past the
                        ' grid's edges. BringToFront after the add keeps it drawn over the
                        ' grid.
                        .Parent.Controls.Remove(DROPDOWN_OBJECT)
                        FRM.Controls.Add(DROPDOWN_OBJECT)
                        .BringToFront()
                        ' The height is 70 percent of the grid height, rounded. For example,
                        ' 301 gives 210.7, which is set as 211.
                        .Height = PARENT_DATAGRID.Height * 0.7
                        .Width = COLUMN_WIDTH
                        .Visible = True

                        ' A grid editor also gets its first visible cell made current, not
                        ' just focus.
                        If AUTO_FOCUS Then CTL_SET_FOCUS(TryCast(DROPDOWN_OBJECT, DataGridView))

                    End With

                ElseIf TypeOf DROPDOWN_OBJECT Is ComboBox Then '------------------------------------------------------- COMBO BOX

                    With TryCast(DROPDOWN_OBJECT, ComboBox)

                        .Left = COLUMN_POS + _COORD.CTL_GET_ABSOLUTE_POSITION_X(PARENT_DATAGRID)
                        .Top = COLUMN_HEIGHT + _COORD.CTL_GET_ABSOLUTE_POSITION_Y(PARENT_DATAGRID)
                        .Parent.Controls.Remove(DROPDOWN_OBJECT)
                        FRM.Controls.Add(DROPDOWN_OBJECT)
                        .BringToFront()
                        .Width = COLUMN_WIDTH
                        .Visible = True

                        If AUTO_FOCUS Then .Focus()

                    End With

                ElseIf TypeOf DROPDOWN_OBJECT Is DateTimePicker Then '----------------------------------------------- DATE TIME PICKER

                    With TryCast(DROPDOWN_OBJECT, DateTimePicker)

                        .Left = COLUMN_POS + _COORD.CTL_GET_ABSOLUTE_POSITION_X(PARENT_DATAGRID)
                        .Top = COLUMN_HEIGHT + _COORD.CTL_GET_ABSOLUTE_POSITION_Y(PARENT_DATAGRID)
                        .Parent.Controls.Remove(DROPDOWN_OBJECT)
                        FRM.Controls.Add(DROPDOWN_OBJECT)
                        .BringToFront()
                        .Height = PARENT_DATAGRID.Height * 0.7
                        .Width = COLUMN_WIDTH
                        .Visible = True

                        If AUTO_FOCUS Then .Focus()


                    End With

                End If

            Catch EX As Exception

                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX

            End Try

        End Sub

        ''' <summary>
        ''' Set the focus to a specific column of a specific row on a given Data Grid View
        ''' </summary>
        ''' <param name="DATA_GRID">The application's DataGridView object</param>
        ''' <param name="COL_INDEX">Column index or name to be focused (Optional, can be as: Integer, String or omit to use Current Cell)</param>
        ''' <param name="ROW_INDEX">Row index to be focused (Optional, must use Integer or omit to use Current Cell)</param>
        ''' <param name="ASSIGN_FOCUS_TO_DGV">Optional: Determines if the Datagrid will be focused (Ask twice if it is already focused)</param>
        ''' <remarks></remarks>
        Public Shared Sub CTL_SET_FOCUS(DATA_GRID As DataGridView,
                                        Optional COL_INDEX As Object = -1,
                                        Optional ROW_INDEX As Integer = -1,
                                        Optional ASSIGN_FOCUS_TO_DGV As Boolean = True)

            VAR_VALIDATE_NULL(DATA_GRID, NameOf(DATA_GRID))

            ' Raises only when the grid is both hidden and disabled. A hidden but enabled
            ' grid, or a visible disabled one, goes on.
            If (DATA_GRID.Visible = False) AndAlso (DATA_GRID.Enabled = False) Then

                Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_UNAVAILABLE(NameOf(DATA_GRID), False)))

            End If

            '-- code controls
            Dim SET_FOCUS_COL As Integer = -1
            Dim SET_FOCUS_ROW As Integer = ROW_INDEX
            Dim FOCUS_COL As Integer
            Dim FOCUS_ROW As Integer

            Try

                '-- just if custom col is an Integer
                If TypeOf COL_INDEX Is Integer Then

                    SET_FOCUS_COL = COL_INDEX

                ElseIf TypeOf COL_INDEX Is String Then

                    '-- check if col index was given by name
                    SET_FOCUS_COL = DATA_GRID.Columns(CType(COL_INDEX, String)).Index

                Else
                    ' Any other type, Long or Short included, counts as omitted.
                    SET_FOCUS_COL = -1
                End If

                '-- if no current cell, or a col or row index is given, refocus
                If DATA_GRID.CurrentCell Is Nothing OrElse SET_FOCUS_COL >= 0 OrElse SET_FOCUS_ROW >= 0 Then

                    ' With only one of column or row given, the other falls back to the first
                    ' visible column or row, not to the current cell's.
                    If SET_FOCUS_COL >= 0 Then

                        FOCUS_COL = SET_FOCUS_COL

                    Else

                        FOCUS_COL = CTL_GET_DEFAULT_COLUMN(DATA_GRID, 0)

                    End If

                    If SET_FOCUS_ROW >= 0 Then

                        ' A hidden target row moves to the next visible row below it. With
                        ' none below, FOCUS_ROW is -1 and nothing is selected. An index past
                        ' the last row throws here and is logged and rethrown.
                        If DATA_GRID.Rows.Item(SET_FOCUS_ROW).Visible = True Then

                            FOCUS_ROW = SET_FOCUS_ROW

                        Else

                            FOCUS_ROW = CTL_GET_DEFAULT_ROW(DATA_GRID, SET_FOCUS_ROW)

                        End If

                    Else

                        FOCUS_ROW = CTL_GET_DEFAULT_ROW(DATA_GRID, 0)

                    End If

                    '-- make grid selectable
                    If FOCUS_COL < 0 Or FOCUS_ROW < 0 Then GoTo CTL_SET_FOCUS_END
                    ' Reached only when both indexes are 0 or more. An empty grid, or one with
                    ' nothing visible, skips selection and focus through the jump above. A
                    ' given column is used without a visibility check, and WinForms refuses to
                    ' make a cell in a hidden column current, so that raises here.
                    DATA_GRID.CurrentCell = DATA_GRID(FOCUS_COL, FOCUS_ROW)

                Else
                    ' Without indexes and with a current cell, the cell stays where it is and
                    ' is only reselected.
                    FOCUS_ROW = DATA_GRID.CurrentCell.RowIndex
                    FOCUS_COL = DATA_GRID.CurrentCell.ColumnIndex
                End If

                '-- Set selection mode
                If DATA_GRID.SelectionMode = DataGridViewSelectionMode.FullRowSelect Then
                    DATA_GRID.Rows.Item(FOCUS_ROW).Selected = True
                ElseIf DATA_GRID.SelectionMode = DataGridViewSelectionMode.FullColumnSelect Then
                    DATA_GRID.Columns.Item(FOCUS_COL).Selected = True
                Else
                    DATA_GRID.CurrentCell.Selected = True
                End If

                '-- Set focus on DataGridView
                If (DATA_GRID.Focused = False) AndAlso ASSIGN_FOCUS_TO_DGV Then DATA_GRID.Focus()

CTL_SET_FOCUS_END:
            Catch EX As Exception

                ' FOCUS_COL is logged as 0 when the failure happens before it is assigned.
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, True)
                VAR_COMMENTS(System.Reflection.MethodBase.GetCurrentMethod().Name, "SRC: " & DATA_GRID.Name)
                VAR_COMMENTS(System.Reflection.MethodBase.GetCurrentMethod().Name, "COL: " & FOCUS_COL)
                VAR_BR()
                Throw EX

            End Try

        End Sub

        ''' <summary>
        ''' Re-Focuses the current cell of a given DataGridView
        ''' </summary>
        ''' <param name="DATA_GRID">DataGridView to be reloaded</param>
        ''' <remarks></remarks>
        Public Shared Sub CTL_SET_REFOCUS(DATA_GRID As DataGridView)

            VAR_VALIDATE_NULL(DATA_GRID, NameOf(DATA_GRID))
            VAR_VALIDATE_NULL(DATA_GRID.CurrentCell, "DATA_GRID.CurrentCell")
            ' Passing both indexes forces the reassignment path. The cell is set again and, if
            ' its row has been hidden since, moves to the next visible row.
            CTL_SET_FOCUS(DATA_GRID, DATA_GRID.CurrentCell.ColumnIndex, DATA_GRID.CurrentCell.RowIndex)

        End Sub

        ''' <summary>
        ''' Gets the first visible column on  DataGridView
        ''' </summary>
        ''' <param name="DATA_GRID">DataGridView to evaluate</param>
        ''' <remarks>Invisible columns returns -1 value</remarks>
        Public Shared Function CTL_GET_DEFAULT_COLUMN(DATA_GRID As DataGridView, Optional ROW_INDEX As Integer = 0) As Integer

            ' Returns -1 for a grid with no columns, no rows, or only hidden columns.
            ' Otherwise returns the lowest visible index in collection order, which need not
            ' be the leftmost column on screen when DisplayIndex differs.
            VAR_VALIDATE_NULL(DATA_GRID, NameOf(DATA_GRID))
            Try

                '-- code controls
                Dim COL_INDEX As Integer = 0

                '-- return empty if grid is empty
                If CTL_IS_EMPTY(DATA_GRID) Then Return -1

                '-- check for not-selectable columns before focusing
                While DATA_GRID.Columns.Count > COL_INDEX AndAlso DATA_GRID.Columns(COL_INDEX).Visible = False

                    COL_INDEX += 1

                End While

                '-- if there is no visible column to focus
                If COL_INDEX = DATA_GRID.Columns.Count Then Return -1

                '-- return the col index of focus
                Return COL_INDEX

            Catch EX As Exception
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX
            End Try

        End Function

        ''' <summary>
        ''' Gets the first visible row on a dataGridView
        ''' </summary>
        ''' <param name="DATA_GRID">DataGridView to evaluate</param>
        ''' <remarks>Invisible rows returns -1 value</remarks>
        Public Shared Function CTL_GET_DEFAULT_ROW(DATA_GRID As DataGridView, Optional ROW_INDEX As Integer = 0) As Integer

            ' Returns -1 for an empty grid, or when no visible row exists from the starting
            ' point on.
            VAR_VALIDATE_NULL(DATA_GRID, NameOf(DATA_GRID))
            Try

                '-- code controls
                Dim RW_INDEX As Integer = 0

                '-- return empty if grid is empty
                If CTL_IS_EMPTY(DATA_GRID) Then Return -1

                '-- find the first visible row index
                If ROW_INDEX <= 0 Then

                    '-- look for the first visible row from the top
                    While DATA_GRID.Rows.Count > RW_INDEX AndAlso DATA_GRID.Rows(RW_INDEX).Visible = False

                        RW_INDEX += 1

                    End While

                Else '-- for row positions greater than 0

                    ' The search only moves forward from ROW_INDEX, so visible rows above it
                    ' are never returned. Example: row 0 visible, rows 1 and 2 hidden,
                    ' ROW_INDEX 1 gives -1.
                    RW_INDEX = ROW_INDEX

                    '-- look for visible rows ahead
                    While DATA_GRID.Rows.Count > RW_INDEX AndAlso DATA_GRID.Rows(RW_INDEX).Visible = False

                        RW_INDEX += 1

                    End While

                    '-- if no row was found at the last level, look ahead once more
                    If RW_INDEX = DATA_GRID.Rows.Count Then

                        While DATA_GRID.Rows.Count > RW_INDEX AndAlso DATA_GRID.Rows(RW_INDEX).Visible = False

                            RW_INDEX += 1

                        End While

                    End If

                End If

                '-- if not row was found return empty
                If RW_INDEX = DATA_GRID.Rows.Count Then Return -1

                Return RW_INDEX

            Catch EX As Exception
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX
            End Try

        End Function

        ''' <summary>
        ''' Evaluates if the grid is empty
        ''' </summary>
        ''' <param name="DATA_GRID">DataGridView to be evaluated</param>
        ''' <remarks></remarks>
        Public Shared Function CTL_IS_EMPTY(DATA_GRID As DataGridView) As Boolean

            ' Rows.Count includes the new-row placeholder when AllowUserToAddRows is on, so
            ' such a grid with no data rows is not empty here. There is no null check, so a
            ' Nothing grid throws.
            If (DATA_GRID.Columns.Count = 00) OrElse (DATA_GRID.Rows.Count = 0) Then

                Return True

            Else

                Return False

            End If

        End Function

        ''' <summary>
        ''' Evaluates if the grid has a visible row that can be selected
        ''' </summary>
        ''' <param name="DATA_GRID">DataGridView to be evaluated</param>
        Public Shared Function CTL_IS_SELECTABLE(DATA_GRID As DataGridView) As Boolean

            '-- return empty if grid is empty
            If (DATA_GRID.Columns.Count = 00) Or (DATA_GRID.Rows.Count = 0) Then Return False

            '-- return empty if there is no row focused
            If CTL_GET_DEFAULT_ROW(DATA_GRID, 0) < 0 Then Return False

            '-- return true
            Return True

        End Function

        ''' <summary>
        ''' Performs a system check of a grid cell's VALUE against its VALUE TYPE
        ''' </summary>
        ''' <param name="DGV_CONTROL">Data Grid container to be evaluated</param>
        Public Shared Function CTL_FIX_FORMAT(DGV_CONTROL As DataGridView) As Boolean

            '-- no objects given
            If DGV_CONTROL Is Nothing Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION(NameOf(DGV_CONTROL), False)))

            '-- no cell selected
            If DGV_CONTROL.CurrentCell Is Nothing Then

                ' A missing current cell is a warning, not an error: the caller gets False and
                ' the grid is untouched. Past this point only Integer, Int64 and Double cells
                ' are left alone, and every other value type is rewritten through VAR_FIX as
                ' text.
                VAR_WARNING("", "DGV_CONTROL has no current cell")
                Return False

            End If

            '-- data types for numerics
            Try

                '-- integers
                If DGV_CONTROL.CurrentCell.ValueType Is GetType(Integer) Then

                    '-- nope, but continue
                    '-- int64
                ElseIf DGV_CONTROL.CurrentCell.ValueType Is GetType(Int64) Then

                    '-- nope, but continue
                    '-- double values
                ElseIf DGV_CONTROL.CurrentCell.ValueType Is GetType(Double) Then

                    '-- nope, but continue
                Else

                    '-- fix format if applicable
                    DGV_CONTROL.CurrentCell.Value = StringHelper.VAR_FIX(DGV_CONTROL.CurrentCell.Value.ToString, Nothing, -1, -1, "0", False)

                End If

                '-- if pass all validations save as proper type
                Return True


            Catch EX As Exception
                ' Failures, such as a Nothing cell value reaching ToString, are logged and
                ' reported as False instead of thrown, unlike the other helpers here. The cell
                ' keeps its old value.
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.MODERATE, False)
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Get a data set based on the current rows and columns 
        ''' </summary>
        ''' <param name="DATA_GRID_VIEW">A valid DataGridView control</param>
        ''' <param name="START_ROW_INDEX">Start row. (OPTIONAL: DEFAULT=0)</param>
        ''' <param name="END_ROW_INDEX">Till which row? (OPTIONAL: DEFAULT=END_OF_GRID)</param>
        ''' <param name="CUSTOM_BOOLEAN_VALUE">An array of two objects to be displayed as boolean control vales for TRUE/FALSE</param>
        Public Shared Function CTL_TO_DATASET(DATA_GRID_VIEW As DataGridView,
                                              Optional START_ROW_INDEX As Integer = 0,
                                              Optional END_ROW_INDEX As Integer = Integer.MaxValue,
                                              Optional CUSTOM_BOOLEAN_VALUE() As String = Nothing) As DataSet

            '-- validate input
            VAR_VALIDATE_NULL(DATA_GRID_VIEW, NameOf(DATA_GRID_VIEW))
            ' END_ROW_INDEX must be at least START_ROW_INDEX. The Integer.MaxValue default
            ' means up to the last row, and any end past RowCount just stops the copy there.
            VAR_VALIDATE_RANGE(END_ROW_INDEX, NameOf(END_ROW_INDEX), START_ROW_INDEX, Integer.MaxValue)
            If Not _ARRAY.VAR_EMPTY(Of String)(CUSTOM_BOOLEAN_VALUE) AndAlso Not CUSTOM_BOOLEAN_VALUE.Length = 2 Then Throw VAR_RAISERROR(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_LENGTH(NameOf(CUSTOM_BOOLEAN_VALUE), 2, 2)))

            Try

                '-- loop controls
                Dim NEW_TABLE As DataSet = New DataSet("NETLIB_DGV")
                NEW_TABLE.Tables.Add("DATA_GRID_VIEW_DATA")

                Dim CELL_COL_INDEX As Integer = 0
                ' RowCount includes the new-row placeholder when the grid allows adding rows,
                ' so that row is copied if it falls in range.
                Dim CELL_ROW_INDEX As Integer = START_ROW_INDEX
                Dim SET_DATA_TABLE_ROW As Integer = 0

                '-- create matching columns
                While DATA_GRID_VIEW.ColumnCount > CELL_COL_INDEX

                    ' Columns.Add with only a name creates String columns, so every exported
                    ' value is stored as text. Hidden columns are exported too. Table column i
                    ' matches grid column i, which the row loop relies on. A name repeated in
                    ' the grid makes this Add throw.
                    NEW_TABLE.Tables(0).Columns.Add(DATA_GRID_VIEW.Columns(CELL_COL_INDEX).Name)
                    CELL_COL_INDEX += 1

                End While

                '-- if pivot set is active, replace values when found
                While DATA_GRID_VIEW.RowCount > CELL_ROW_INDEX AndAlso END_ROW_INDEX >= CELL_ROW_INDEX

                    '-- add a new row
                    NEW_TABLE.Tables(0).Rows.Add()
                    ' Rows are appended, so table row 0 holds grid row START_ROW_INDEX. For
                    ' example, START 3 and END 5 give table rows 0 to 2.
                    SET_DATA_TABLE_ROW = NEW_TABLE.Tables(0).Rows.Count - 1

                    CELL_COL_INDEX = 0

                    While DATA_GRID_VIEW.ColumnCount > CELL_COL_INDEX

                        If DataGridViewHelpers._TYPE.CTL_IS_CHECKBOX(DATA_GRID_VIEW.Columns(CELL_COL_INDEX)) AndAlso Not _ARRAY.VAR_EMPTY(Of String)(CUSTOM_BOOLEAN_VALUE) Then

                            '-- replace value accordingly
                            If DATA_GRID_VIEW.Item(CELL_COL_INDEX, CELL_ROW_INDEX).Value = True Then

                                ' With late binding, a Nothing cell value compares as False,
                                ' so an unset check box gets the second entry.
                                NEW_TABLE.Tables(0).Rows(SET_DATA_TABLE_ROW).Item(CELL_COL_INDEX) = CUSTOM_BOOLEAN_VALUE(0)

                            Else

                                NEW_TABLE.Tables(0).Rows(SET_DATA_TABLE_ROW).Item(CELL_COL_INDEX) = CUSTOM_BOOLEAN_VALUE(1)

                            End If

                        Else

                            NEW_TABLE.Tables(0).Rows(SET_DATA_TABLE_ROW).Item(CELL_COL_INDEX) = If(DATA_GRID_VIEW.Item(CELL_COL_INDEX, CELL_ROW_INDEX).Value, DBNull.Value)

                        End If

                        CELL_COL_INDEX += 1

                    End While

                    CELL_ROW_INDEX += 1

                End While

                '-- return the new data table
                Return NEW_TABLE

            Catch EX As Exception

                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX

            End Try

        End Function

        ''' <summary>
        ''' Get a data set based on a DataGridView's Row
        ''' </summary>
        ''' <param name="DATA_GRID_VIEW_ROW">A valid DataGridView Row control</param>
        ''' <param name="CUSTOM_BOOLEAN_VALUE">An array of two objects to be displayed as boolean control vales for TRUE/FALSE</param>
        Public Shared Function CTL_TO_DATASET(DATA_GRID_VIEW_ROW As DataGridViewRow,
                                              Optional CUSTOM_BOOLEAN_VALUE() As String = Nothing) As DataSet

            ' A row not attached to a grid gives Nothing here and fails the grid null check.
            ' Start and end are the same index, so the table holds exactly one row.
            Return CTL_TO_DATASET(DATA_GRID_VIEW_ROW.DataGridView, DATA_GRID_VIEW_ROW.Index, DATA_GRID_VIEW_ROW.Index, CUSTOM_BOOLEAN_VALUE)

        End Function

#End Region

#Region " TRANSACTIONS "

        ''' <summary>
        ''' Commits a value from a temporary column (ColumnFrom=Value, ColumnTo=Blank) to an actual column (ColumnFrom=Value, ColumnTo=Value)
        ''' </summary>
        ''' <param name="DATA_GRID_VIEW">A valid DataGridView Row control</param>
        ''' <param name="TRANSACTION_COLUMN_EXTENSION">Optional: The extension of the temporary column (Default=TRANSPENDING)</param>
        ''' <param name="IGNORE_BLANKS">Determines if blank values should overwrite the already stored values in the target cell</param>
        ''' <param name="IS_EDITED_COLUMN">Column to be filled with value 1 if the row has been modified</param>
        Public Shared Sub CTL_COMMIT_TRANSATION(DATA_GRID_VIEW As DataGridView,
                                                Optional TRANSACTION_COLUMN_EXTENSION As String = "TRANSPENDING",
                                                Optional IGNORE_BLANKS As Boolean = True,
                                                Optional IS_EDITED_COLUMN As String = Nothing)

            '-- validate input
            VAR_VALIDATE_NULL(DATA_GRID_VIEW, NameOf(DATA_GRID_VIEW))
            ' The extension must not be Nothing. It is matched at either end of each column
            ' name.
            VAR_VALIDATE_NULL(TRANSACTION_COLUMN_EXTENSION, NameOf(TRANSACTION_COLUMN_EXTENSION))

            Try

                '-- code commits only if there a column ended with TRANSACTION_COLUMN_EXTENSION
                Dim COL_INDEX As Integer = 0
                Dim EDITED_ROWS As New HashSet(Of Integer)
                Dim COL_NAME As String = ""
                Dim TARGET_COLUMN_NAME As String = ""
                Dim ROW_INDEX As Integer = 0

                '-- search for columns enabled for extensions
                While DATA_GRID_VIEW.ColumnCount > COL_INDEX

                    '-- get column name
                    COL_NAME = DATA_GRID_VIEW.Columns(COL_INDEX).Name

                    '-- column name is extended on the left
                    If StringHelper.VAR_CONTAINS_LEFT(COL_NAME, TRANSACTION_COLUMN_EXTENSION, False) Then

                        '-- get the priginal column name
                        TARGET_COLUMN_NAME = StringHelper.VAR_DLEFT(COL_NAME, Len(TRANSACTION_COLUMN_EXTENSION))

                        '-- column name is extended on the right
                    ElseIf StringHelper.VAR_CONTAINS_RIGHT(COL_NAME, TRANSACTION_COLUMN_EXTENSION, False) Then

                        ' Either way the target is the column name with the extension
                        ' stripped. The prefix test runs first, so a name carrying the
                        ' extension at both ends is treated as prefixed.
                        TARGET_COLUMN_NAME = StringHelper.VAR_DRIGHT(COL_NAME, Len(TRANSACTION_COLUMN_EXTENSION))

                    Else

                        COL_INDEX += 1
                        Continue While

                    End If

                    '-- check if original column found on the grid
                    If Not DATA_GRID_VIEW.Columns.Contains(TARGET_COLUMN_NAME) Then

                        ' A pending column whose target is not in the grid is passed over
                        ' without error.
                        COL_INDEX += 1
                        Continue While

                    End If

                    '-- move values
                    ROW_INDEX = 0
                    ' Rows run over the full RowCount, the new-row placeholder included.
                    While DATA_GRID_VIEW.RowCount > ROW_INDEX

                        '-- overwrite value if it isn't blank, or if blanks are not ignored
                        If (Not IGNORE_BLANKS) OrElse (Not StringHelper.VAR_IS_BLANK(CType(DATA_GRID_VIEW.Item(COL_NAME, ROW_INDEX).Value, String), True)) Then

                            ' With IGNORE_BLANKS False every row is copied, blank pending
                            ' cells included. Since each copied pending cell is emptied, a
                            ' second commit writes "" over every target value.
                            DATA_GRID_VIEW.Item(TARGET_COLUMN_NAME, ROW_INDEX).Value = DATA_GRID_VIEW.Item(COL_NAME, ROW_INDEX).Value

                            '-- empty the value of the editing column
                            DATA_GRID_VIEW.Item(COL_NAME, ROW_INDEX).Value = ""
                            EDITED_ROWS.Add(ROW_INDEX)

                        End If

                        '-- next row
                        ROW_INDEX += 1

                    End While

                    '-- next column
                    COL_INDEX += 1

                End While

                '-- fill edited column
                If Not StringHelper.VAR_IS_BLANK(IS_EDITED_COLUMN, False) Then

                    '-- validate if column exists on the grid
                    If Not DATA_GRID_VIEW.Columns.Contains(IS_EDITED_COLUMN) Then VAR_VALIDATE_ITEM_NOT_EXISTS(IS_EDITED_COLUMN, NameOf(IS_EDITED_COLUMN), DATA_GRID_VIEW.Name)

                    '-- fill column value
                    For Each EDITED_ROW As Integer In EDITED_ROWS
                        DATA_GRID_VIEW.Item(IS_EDITED_COLUMN, EDITED_ROW).Value = 1
                    Next

                End If

            Catch EX As Exception
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX
            End Try

        End Sub

        ''' <summary>
        ''' Rolls back changes performed from a temporary column (ColumnFrom=Value, ColumnTo=Blank) to  a temporary column (ColumnFrom=Blank, ColumnTo=Blank)
        ''' </summary>
        ''' <param name="DATA_GRID_VIEW">A valid DataGridView Row control</param>
        ''' <param name="TRANSACTION_COLUMN_EXTENSION">Optional: The extension of the temporary column (Default=TRANSPENDING)</param>
        Public Shared Sub CTL_ROLLBACK_TRANSACTION(DATA_GRID_VIEW As DataGridView,
                                                Optional TRANSACTION_COLUMN_EXTENSION As String = "TRANSPENDING")

            '-- validate input
            VAR_VALIDATE_NULL(DATA_GRID_VIEW, NameOf(DATA_GRID_VIEW))
            ' Only pending columns are emptied, and only those whose target exists. Target
            ' columns keep whatever the last commit wrote.
            VAR_VALIDATE_NULL(TRANSACTION_COLUMN_EXTENSION, NameOf(TRANSACTION_COLUMN_EXTENSION))

            Try

                '-- code rolls back only if there a column ended with TRANSACTION_COLUMN_EXTENSION
                Dim COL_INDEX As Integer = 0
                Dim COL_NAME As String = ""
                Dim TARGET_COLUMN_NAME As String = ""
                Dim ROW_INDEX As Integer = 0

                '-- search for columns enabled for extensions
                While DATA_GRID_VIEW.ColumnCount > COL_INDEX

                    '-- get column name
                    COL_NAME = DATA_GRID_VIEW.Columns(COL_INDEX).Name

                    '-- column name is extended on the left
                    If StringHelper.VAR_CONTAINS_LEFT(COL_NAME, TRANSACTION_COLUMN_EXTENSION, False) Then

                        '-- get the priginal column name
                        TARGET_COLUMN_NAME = StringHelper.VAR_DLEFT(COL_NAME, Len(TRANSACTION_COLUMN_EXTENSION))

                        '-- column name is extended on the right
                    ElseIf StringHelper.VAR_CONTAINS_RIGHT(COL_NAME, TRANSACTION_COLUMN_EXTENSION, False) Then

                        TARGET_COLUMN_NAME = StringHelper.VAR_DRIGHT(COL_NAME, Len(TRANSACTION_COLUMN_EXTENSION))

                    Else

                        COL_INDEX += 1
                        Continue While

                    End If

                    '-- check if original column found on the grid
                    If Not DATA_GRID_VIEW.Columns.Contains(TARGET_COLUMN_NAME) Then

                        COL_INDEX += 1
                        Continue While

                    Else

                        '-- clear the values of the editing column
                        DataGridViewHelpers._COLUMNS.CTL_FILL_VALUES(DATA_GRID_VIEW.Columns(COL_NAME), "")

                        ' Pending columns without a matching target keep their values.
                        COL_INDEX += 1
                        Continue While

                    End If

                End While

            Catch EX As Exception
                VAR_REPORT_ERROR(EX, eLOG_LEVEL.LOW, False)
                Throw EX
            End Try

        End Sub

#End Region

    End Class

End Class

#End Region

#End Region
