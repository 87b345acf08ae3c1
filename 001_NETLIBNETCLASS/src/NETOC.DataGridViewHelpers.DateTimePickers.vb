Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class NETOC

    Partial Public Class DataGridViewHelpers

#Region "METHODS: PRIMARY LOGICS FOR OPERATION ON DGV"

        '
        ' DGV TO FILE_NAME.CSV
        ' 09/12/2013 : UPDATE CODE
        '
        ' CONVERT DGV COLUMNS AND ROWS TO CSV BASED STRING
        Public Shared Function CTL_TO_CSV(ByVal DGV_CONTROL As DataGridView, Optional ByVal IGNORE_HIDDEN_FIELDS As Boolean = True, _
                                          Optional ByVal PERFORM_SAVE As Boolean = False) As String

            ' The null check runs outside the Try, so a Nothing grid is not logged by the
            ' handler below.
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")

            Try
                ' REF: CSV EXPORTER
                ' DEFINE CODE AND FORMATS TO ACCEPT COLUMN AND ROW
                ' BR: NEW LINE ON EVERY END OF A ROW (NOT INLINE)
                ' "COL", "VALUE", NEW LINE
                ' READ ALL FIELDS COLUMN, INSERT ROW IN WRITE SEQUENCE
                Dim INT_COL As Integer = 0
                Dim INT_ROW As Integer = 0
                Dim STR_CSV As String = ""

                Do While (DGV_CONTROL.ColumnCount > INT_COL)
                    ' With IGNORE_HIDDEN_FIELDS on, hidden columns are skipped in both the
                    ' header and every row, so the header and the cells stay aligned.
                    If IGNORE_HIDDEN_FIELDS = True AndAlso DGV_CONTROL.Columns(INT_COL).Visible = False Then
                        INT_COL += 1
                    ElseIf Toolkit.StringHelper.VAR_IS_BLANK(STR_CSV, True) Then
                        ' STR_CSV starts empty, so this branch picks the first header written,
                        ' which takes no leading comma.
                        STR_CSV = """" & DGV_CONTROL.Columns(INT_COL).HeaderText & """"
                        INT_COL += 1
                    Else
                        STR_CSV = STR_CSV & "," & """" & DGV_CONTROL.Columns(INT_COL).HeaderText & """"
                        INT_COL += 1
                    End If
                Loop '---END COL HEADER


                ' This newline ends the header line. The body loop depends on it, because it
                ' is what lets the first cell of the first row skip its comma.
                STR_CSV = STR_CSV & vbNewLine

                Do While (DGV_CONTROL.RowCount > INT_ROW)

                    ' Hidden rows are skipped entirely and add no line to the output.
                    If IGNORE_HIDDEN_FIELDS = True AndAlso DGV_CONTROL.Rows(INT_ROW).Visible = False Then
                        INT_ROW += 1
                    Else
                        ' CHECK COL FOR EVERY WRITE
                        INT_COL = 0

                        Do While (DGV_CONTROL.ColumnCount > INT_COL)

                            If IGNORE_HIDDEN_FIELDS = True AndAlso DGV_CONTROL.Columns(INT_COL).Visible = False Then
                                INT_COL += 1
                            ElseIf Toolkit.StringHelper.VAR_CONTAINS_RIGHT(STR_CSV, vbNewLine, False) Then
                                ' Each value is read with Convert.ToString, so a cell whose Value
                                ' is Nothing gives an empty field. Quotes inside a value are doubled.
                                STR_CSV = STR_CSV & """" & System.Convert.ToString(DGV_CONTROL(INT_COL, INT_ROW).Value).Replace("""", """""") & """"
                                INT_COL += 1
                            Else
                                STR_CSV = STR_CSV & "," & """" & System.Convert.ToString(DGV_CONTROL(INT_COL, INT_ROW).Value).Replace("""", """""") & """"
                                INT_COL += 1
                            End If

                        Loop '---END LOOP: COL
                        STR_CSV = STR_CSV & vbNewLine
                        INT_ROW += 1
                    End If

                Loop '---END LOOP: ROW


                If PERFORM_SAVE = True Then

                    ' A blank file name from the dialog ends the save with a message. The CSV
                    ' string is still returned either way.
                    Dim REF_STR_FILENAME As String = _DIALOG.CTL_FILE_SAVE("untitled.csv", "CSV File(*.csv)", "*.csv")

                    If Toolkit.StringHelper.VAR_IS_BLANK(REF_STR_FILENAME, False) = False Then

                        ' The file is created only when it does not already exist, and it is
                        ' then written in both cases.
                        Select Case NETRC.FileStorage._FILE.REF_IS_EXISTS(REF_STR_FILENAME)

                            Case False
                                NETRC.FileStorage._FILE.REF_CREATE_TEXTFILE(REF_STR_FILENAME)

                        End Select '---END CASE

                        ' The CSV text built above is what gets written to the chosen file.
                        NETRC.FileStorage._FILE.REF_TEXTFILE_WRITE(REF_STR_FILENAME, STR_CSV, False)

                        MsgBox("Record Saved", MsgBoxStyle.Information)

                    Else
                        MsgBox("Request Aborted", MsgBoxStyle.Information)
                    End If
                End If

                ' The CSV text is returned whether or not it was saved.
                Return STR_CSV

            Catch ex As Exception
                ' Errors are logged and then passed on to the caller.
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex

            End Try

        End Function '---END FUNCT: CONVERT DGV TO CSV

        '
        ' SET EXTENDER FOR DGV DATA CONVERSION | REF: CODE PROJECT
        '

        Public Class DataGridViewDateTimePickerColumn
            Inherits DataGridViewColumn

            Public Sub New()
                ' Every cell this column creates is a CalendarCell, so each cell edits through
                ' the picker.
                MyBase.New(New CalendarCell())
            End Sub

            Public Overrides Property CellTemplate() As DataGridViewCell
                Get
                    Return MyBase.CellTemplate
                End Get

                Set(ByVal value As DataGridViewCell)

                    ' Nothing is let through. Any other template must pass this type check, or
                    ' an InvalidCastException is thrown.
                    If value IsNot Nothing AndAlso Not value.[GetType]().IsAssignableFrom(GetType(CalendarCell)) Then
                        Throw New InvalidCastException("Must be a CalendarCell")
                    End If

                    MyBase.CellTemplate = value
                End Set

            End Property

        End Class '---END CLASS: CREATE CTL

        Private Class CalendarCell
            Inherits DataGridViewTextBoxCell

            Public Sub New()
                MyBase.New()
            End Sub

            Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer, ByVal initialFormattedValue As Object, ByVal dataGridViewCellStyle As DataGridViewCellStyle)
                MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
                ' This cast holds because EditType returns CalendarEditingControl, so the grid
                ' hosts that type as its editing control.
                Dim ctl As CalendarEditingControl = CType(DataGridView.EditingControl, CalendarEditingControl)
                ' A Nothing or DBNull cell opens the picker at DefaultNewRowValue, which is
                ' the time at the moment editing starts.
                If Me.Value Is Nothing OrElse IsDBNull(Me.Value) Then
                    ctl.Value = CDate(DefaultNewRowValue)
                Else
                    ctl.Value = CDate(Me.Value)
                End If
            End Sub

            Public Overrides ReadOnly Property EditType() As Type
                Get
                    Return GetType(CalendarEditingControl)
                End Get
            End Property

            ''' <summary>
            ''' Values in this cell are treated as DateTime.
            ''' </summary>
            Public Overrides ReadOnly Property ValueType() As Type
                Get
                    Return GetType(DateTime)
                End Get
            End Property

            Public Overrides ReadOnly Property DefaultNewRowValue() As Object
                Get
                    ' This is read on every access, so each new row or empty cell gets the
                    ' current time rather than one fixed value.
                    Return DateTime.Now
                End Get
            End Property

        End Class '---END CLASS: CALENDAR CELL

        Private Class CalendarEditingControl
            Inherits DateTimePicker
            Implements IDataGridViewEditingControl
            '---VAR: STORE DGV CONTROL, VALUE CHANGED?, ROW #
            Dim dataGridViewControl As DataGridView
            Dim valueIsChanged As Boolean = False
            Dim rowIndexNum As Integer

            Public Sub New()
                Me.Format = DateTimePickerFormat.[Custom]
                ' The same pattern is used by both formatted-value members below.
                Me.CustomFormat = "yyyy/MM/dd h:mm:ss tt"
            End Sub

            Public Property EditingControlFormattedValue() As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
                Get
                    ' The formatted value always uses this fixed pattern, even when
                    ' ApplyCellStyleToEditingControl has replaced CustomFormat. In an English
                    ' culture, 5 March 2014 14:07:09 gives "2014/03/05 2:07:09 PM".
                    Return Me.Value.ToString("yyyy/MM/dd h:mm:ss tt")
                End Get
                Set(ByVal value As Object)

                    Try
                        ' Text that will not parse, including Nothing, falls back to the
                        ' current time instead of raising an error.
                        Me.Value = DateTime.Parse(CStr(value))

                    Catch
                        Me.Value = DateTime.Now
                    End Try

                End Set

            End Property

            Public Function GetEditingControlFormattedValue(ByVal context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
                Return Me.Value.ToString("yyyy/MM/dd h:mm:ss tt")
            End Function

            Public Sub ApplyCellStyleToEditingControl(ByVal dataGridViewCellStyle As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
                Me.Font = dataGridViewCellStyle.Font
                Me.CalendarForeColor = dataGridViewCellStyle.ForeColor
                Me.CalendarMonthBackground = dataGridViewCellStyle.BackColor
                ' This overrides the pattern set in the constructor with the cell style's
                ' Format whenever the grid applies a style.
                Me.CustomFormat = dataGridViewCellStyle.Format
            End Sub

            Public Property EditingControlRowIndex() As Integer _
            Implements IDataGridViewEditingControl.EditingControlRowIndex
                Get
                    Return rowIndexNum
                End Get
                Set(ByVal value As Integer)
                    rowIndexNum = value
                End Set

            End Property

            Public Function EditingControlWantsInputKey(ByVal key As Keys, ByVal dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey

                ' Let the DateTimePicker handle the keys listed.
                Select Case key And Keys.KeyCode
                    ' The picker keeps the navigation keys so they change date parts instead
                    ' of moving the grid's current cell.
                    Case Keys.Left, Keys.Up, Keys.Down, Keys.Right, Keys.Home, Keys.[End], Keys.PageDown, Keys.PageUp

                        Return True

                    Case Else

                        ' For any other key, the picker takes it only when the grid does not
                        ' want it.
                        Return Not dataGridViewWantsInputKey

                End Select
            End Function


            Public Sub PrepareEditingControlForEdit(ByVal selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
                ' No preparation needs to be done.
            End Sub

            Public ReadOnly Property RepositionEditingControlOnValueChange() As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
                Get
                    ' The editing control keeps its position and size when its value changes.
                    Return False
                End Get
            End Property

            Public Property EditingControlDataGridView() As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
                Get
                    Return dataGridViewControl
                End Get
                Set(ByVal value As DataGridView)
                    dataGridViewControl = value
                End Set

            End Property

            Public Property EditingControlValueChanged() As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
                Get
                    Return valueIsChanged
                End Get
                Set(ByVal value As Boolean)
                    valueIsChanged = value
                End Set

            End Property

            Public ReadOnly Property EditingPanelCursor() As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
                Get

                    ' The editing panel shows the picker's own cursor.
                    Return MyBase.Cursor

                End Get

            End Property

            Protected Overrides Sub OnValueChanged(ByVal eventargs As EventArgs)
                ' Notify the DataGridView that the contents of the cell has changed.
                valueIsChanged = True
                ' The changed flag is set first so the grid sees the cell as dirty and commits
                ' the new value when it leaves the cell. This line relies on the grid having
                ' set EditingControlDataGridView before any value change.
                Me.EditingControlDataGridView.NotifyCurrentCellDirty(True)
                MyBase.OnValueChanged(eventargs)

            End Sub

        End Class '---END SUB-CLASS: INHERIT IDATAGRIDVIEW..CONTROL

        '
        ' 2012 DEC 20 | SUP-CLASS | UPDATED & EDITED
        ' SUP-CLASS FOR ALL CONTROL AND SETTINGS FOR DGV.DATAGRID_DTP
        ' | CLONE INHERITS ALL COLUMN PROPERTIES EXCEPT: CELLTEMPLATE
        ' USE: CTL_CONVERT_COLUMN(DGV_COLUMN AS DGV_COLUMN) TO RE-INIT COLUMN SETTINGS 
        Public Class DateTimePickers

            ''' <summary>
            ''' This replaces a text box column in its grid with a date-time picker column at
            ''' the same index and returns the new column. The column must belong to a grid,
            ''' because its DataGridView is used for the insert and remove.
            ''' </summary>
            Public Shared Function CTL_CONVERT_COLUMN(ByVal DGV_COLUMN As DataGridViewColumn) As DataGridViewDateTimePickerColumn

                ' The null check runs outside the Try, so a Nothing argument is not logged by
                ' the handler below.
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_COLUMN, "DGV_COLUMN")

                Try

                    ' Only text box columns can be converted. Any other column type throws
                    ' before the grid is touched.
                    If DataGridViewHelpers._TYPE.CTL_IS_TEXTBOX(DGV_COLUMN) = False Then Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(DGV_COLUMN.GetType.Name, False) & vbNewLine _
                                                                                              & "Only DataGridViewTextBoxColumn is accepted for convertion to DateTimePicker.")
                    Dim bak_name As String
                    Dim dgv_dtp As New DataGridViewDateTimePickerColumn

                    '---BAK: NAME 
                    ' RE-INITIALIZING COL SETTINGS 
                    bak_name = DGV_COLUMN.Name

                    dgv_dtp.HeaderText = DGV_COLUMN.HeaderText
                    dgv_dtp.DataPropertyName = DGV_COLUMN.DataPropertyName
                    dgv_dtp.ReadOnly = DGV_COLUMN.ReadOnly
                    dgv_dtp.Visible = DGV_COLUMN.Visible
                    dgv_dtp.DefaultCellStyle = DGV_COLUMN.DefaultCellStyle
                    ' Mono reports the base DataGridViewHeaderCell here and refuses it back, so only another type is copied.
                    If DGV_COLUMN.DefaultHeaderCellType IsNot GetType(DataGridViewHeaderCell) Then dgv_dtp.DefaultHeaderCellType = DGV_COLUMN.DefaultHeaderCellType
                    dgv_dtp.ToolTipText = DGV_COLUMN.ToolTipText
                    dgv_dtp.MinimumWidth = DGV_COLUMN.MinimumWidth
                    dgv_dtp.Width = DGV_COLUMN.Width
                    dgv_dtp.FillWeight = DGV_COLUMN.FillWeight
                    dgv_dtp.AutoSizeMode = DGV_COLUMN.AutoSizeMode

                    ' ADD DTP IN DGV 
                    DGV_COLUMN.DataGridView.Columns.Insert(DGV_COLUMN.Index, dgv_dtp)
                    DGV_COLUMN.DataGridView.Columns.Remove(DGV_COLUMN)

                    ' RE-INSERT NAME SETTING
                    dgv_dtp.Name = bak_name

                    Return dgv_dtp

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex

                End Try

            End Function '---END FUNCT: DTP INIT.

        End Class '---END CLASS: DTP

#End Region

    End Class '---END CLASS: _DGV


    Partial Public Class DataGridViewHelpers


        '
        ' CLASS: DGV ROW & COL OPERATIONS
        '
        ' UPDATE 05/12/2014

        Partial Public Class _CELLS


#Region "PROPERTIES | GET / SET CURRENT CELL VALUE"


            ' TEST BY: FIRSTNAME & BLANK FIELD, THEN CONVERT [REFERRER] AND [NOMINATOR] | SUCCESS, NO ERROR.
            Public Shared Function CTL_VALUE(ByVal DGV_CONTROL As DataGridView, ByVal COLUMN_INDEX As Integer, _
                                             ByVal ROW_INDEX As Integer, _
                                             Optional ByVal VALUE_TO_SET As Object = Nothing, _
                                             Optional ByVal ABORT_ON_INVALID_COLUMN As Boolean = False) As String

                '' VERIFY OBJ DGV
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")

                Try

                    ' VERIFY IF ABORT FEATURE IS ON: FALSE BY DEFAULT
                    If ABORT_ON_INVALID_COLUMN = True AndAlso DGV_CONTROL.ColumnCount <= COLUMN_INDEX Then Return Nothing

                    ' OPERATE ON NON-BLANK GRID VALUE
                    If Toolkit.VariableChecks.VAR_ISSET(VALUE_TO_SET) Then DGV_CONTROL(COLUMN_INDEX, ROW_INDEX).Value = VALUE_TO_SET

                    ' The cell value goes through VB's Object-to-String conversion. A Nothing
                    ' cell returns Nothing, and a value with no String conversion throws.
                    Return CType(DGV_CONTROL(COLUMN_INDEX, ROW_INDEX).Value, String)

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex

                End Try

            End Function '---END FUNCT: SET DGV CELL | OVER BY INDEX

            ' TEST BY: FIRSTNAME & BLANK FIELD, THEN CONVERT [REFERRER] AND [NOMINATOR] | SUCCESS, NO ERROR.
            Public Shared Function CTL_VALUE(ByVal DGV_CONTROL As DataGridView, ByVal COLUMN_INDEX As String, _
                                             ByVal ROW_INDEX As Integer, _
                                             Optional ByVal VALUE_TO_SET As Object = Nothing, _
                                             Optional ByVal ABORT_ON_INVALID_COLUMN As Boolean = False) As String

                '' VERIFY OBJ DGV AND COL/ROW INDEX
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CONTROL, "DGV_CONTROL")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COLUMN_INDEX, "COLUMN_INDEX")

                Try

                    ' VERIFY COLUMN_NAME : ABORT IF OPTION IS ON
                    If ABORT_ON_INVALID_COLUMN = True AndAlso DGV_CONTROL.Columns.Contains(COLUMN_INDEX) = False Then Return Nothing

                    ' 1> USE DISPLAY BY INDEX #
                    Return CTL_VALUE(DGV_CONTROL, DGV_CONTROL.Columns(COLUMN_INDEX).Index, ROW_INDEX, VALUE_TO_SET, ABORT_ON_INVALID_COLUMN)

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex

                End Try

            End Function '---END FUNCT: SET DGV CELLS | OVER BY NAME

#End Region


#Region "PROPERTIES - GET / SET DATA FORMATTING OF DGV.CURRENT_CELL"

            ' CHANGE BACKGROUND COLOR OF CELL_CONTROL | CURRENT CELL
            Public Shared Sub CTL_BACKGROUND_COLOR(ByVal DGV_CELL As DataGridViewCell, ByVal APPLY_COLOR As Color)

                ' CHECK CONTROL
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_CELL, "DGV_CELL")

                Try

                    ' REF: FILL DGV.CURRENT_CELL AND REFRESH
                    DGV_CELL.Style.BackColor = APPLY_COLOR
                    ' Refresh redraws the whole grid, not just this cell. The cell must belong
                    ' to a grid, or DataGridView is Nothing.
                    DGV_CELL.DataGridView.Refresh()

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex

                End Try

            End Sub '---END SUB

#End Region


#Region "CELL-MOVEMENT: STANDARD METHODS FOR DGV-CELL INDEX/MOVEMENT | VIRTUAL CELL MOVEMENT IN DGV"
   

#Region "CELL MOVEMENT RANGE: COLUMN | NEXT / PREV"


            Public Shared Function CTL_IS_MOVABLE(ByVal DATA_GRID As DataGridView, _
                                                  Optional ByVal IGNORE_NULL_CELL As Boolean = False) As Boolean

                ' RETURN FALSE ON OBJ INVAILD/EMPTY
                If DATA_GRID Is Nothing Then Return False

                ' CHECK CURRENT_CELL
                If (DATA_GRID.CurrentCell Is Nothing) And IGNORE_NULL_CELL = False Then Return False ' RETURN IMMEDIATELY AS CURRENT_CELL CANNOT BE VERIFIED FOR BLANK ROWS VIRTUALLY.
                ' With IGNORE_NULL_CELL on and no current cell, this returns True before any
                ' selection or commit check runs.
                If (DATA_GRID.CurrentCell Is Nothing) And IGNORE_NULL_CELL = True Then Return True

                ' CHECK FOR FULL SELECTS AND NON-FOCUS CURRENT_CELL
                Dim INT_COL As Integer = DATA_GRID.CurrentCell.ColumnIndex
                Dim INT_ROW As Integer = DATA_GRID.CurrentCell.RowIndex

                ' CHECK 1 SELECTED_CELL EXCEPT CURRENT_CELL: BLOCK
                If DATA_GRID.SelectedCells.Count > 1 Then Return False ' RETURN IMMEDIATELY AS CURRENT_CELL CANNOT BE VERIFIED FOR ACTIVE FOCUS VIRTUALLY.
                ' A single selected cell must be the current cell. No selection at all passes
                ' this check.
                If DATA_GRID.SelectedCells.Count > 0 Then

                    Dim INT_SEL_COL, INT_SEL_ROW As Integer

                    ' REF INDEX OF MAIN SELECT CELL
                    INT_SEL_COL = DATA_GRID.SelectedCells(0).ColumnIndex
                    INT_SEL_ROW = DATA_GRID.SelectedCells(0).RowIndex

                    ' INDEX MUST MATCH, ELSE RETURN FALSE
                    If INT_COL <> INT_SEL_COL Then Return False
                    If INT_ROW <> INT_SEL_ROW Then Return False

                End If

                '' FULL VERIFICATION | POST-EDIT VERIFY
                DATA_GRID.EndEdit(CType(-1, DataGridViewDataErrorContexts))
                DATA_GRID.CommitEdit(CType(-1, DataGridViewDataErrorContexts))
                Application.DoEvents()

                ' CHECK DGV
                If (DATA_GRID.CurrentCell Is Nothing) And IGNORE_NULL_CELL = False Then Return False
                If INT_COL <> DATA_GRID.CurrentCell.ColumnIndex Then Return False
                If INT_ROW <> DATA_GRID.CurrentCell.RowIndex Then Return False

                ' VERIFY AS COMPLETE
                Return True

            End Function '---END: FUNCT, CONFIRM CELL POS/INDEX IN DGV

            Public Shared Sub CTL_MOVE_NEXT_COLUMN(ByVal DATA_GRID As DataGridView, _
                                                   Optional ByVal MOVE_INDEX As Integer = 1)

                Try

                    ' SET NEW INDEX: BY MOVE INCREMENT VALUE 
                    Dim NEW_INDEX As Integer

                    ' IGNORE IF BLANK CURRENT_CELL
                    If (DATA_GRID.CurrentCell Is Nothing) Then Exit Sub

                    ' VERIFY IF MOVABLE
                    If CTL_IS_MOVABLE(DATA_GRID, False) = False Then Exit Sub

                    ' GET NEW_INDEX
                    NEW_INDEX = CTL_MOVE_COLUMN_GET_INDEX(DATA_GRID, True, MOVE_INDEX)

                    ' -1 means no visible column lies in that direction, so the current cell
                    ' is left as it is.
                    If NEW_INDEX >= 0 Then
                        Toolkit.Logger.VAR_COMMENTS(System.Reflection.MethodBase.GetCurrentMethod.Name, "SET INDEX OF: " & DATA_GRID.Name & " | COLS: " & NEW_INDEX & " | ROWS: " & DATA_GRID.CurrentCell.RowIndex)

                        ' RESET FIELD CONTROL AS DGV CONTROL RECREATES A NEW CELL PER CALL.
                        DATA_GRID.CurrentCell = DATA_GRID(NEW_INDEX, DATA_GRID.CurrentCell.RowIndex)
                    End If


                Catch ex As Exception
                    ' A failed move is logged and not passed to the caller.
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH, False)

                End Try

            End Sub '-END SUB: NEXT COLUMN

            Public Shared Sub CTL_MOVE_PREV_COLUMN(ByVal DATA_GRID As DataGridView, _
                                                   Optional ByVal MOVE_INDEX As Integer = 1)

                Try

                    ' SET NEW INDEX: BY MOVE INCREMENT VALUE 
                    Dim NEW_INDEX As Integer

                    ' IGNORE IF BLANK CURRENT_CELL
                    If (DATA_GRID.CurrentCell Is Nothing) Then Exit Sub

                    ' VERIFY IF MOVABLE
                    If CTL_IS_MOVABLE(DATA_GRID, False) = False Then Exit Sub

                    ' GET CELL | NEW COL INDEX
                    NEW_INDEX = CTL_MOVE_COLUMN_GET_INDEX(DATA_GRID, False, MOVE_INDEX)

                    ' -1 means no visible column lies before the current one, so the current
                    ' cell is left as it is.
                    If NEW_INDEX >= 0 Then
                        Toolkit.Logger.VAR_COMMENTS(System.Reflection.MethodBase.GetCurrentMethod.Name, "SET INDEX OF: " & DATA_GRID.Name & " | COLS: " & NEW_INDEX & " | ROWS: " & DATA_GRID.CurrentCell.RowIndex)

                        ' RESET FIELD CONTROL AS DGV CONTROL RECREATES A NEW CELL PER CALL.
                        DATA_GRID.CurrentCell = DATA_GRID(NEW_INDEX, DATA_GRID.CurrentCell.RowIndex)

                    End If

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH, False)

                End Try

            End Sub '-END SUB: PREV COLUMN


            ' GET INDEX FOR NEXT OR PREVIOUS AVAILABLE COL
            Public Shared Function CTL_MOVE_COLUMN_GET_INDEX(ByVal DATA_GRID As DataGridView, ByVal DIRECTION_NEXT As Boolean, _
                                                              Optional ByVal MOVE_INDEX As Integer = 1) As Integer

                ' GET MOVE
                Dim NEW_INDEX As Integer

                If DATA_GRID Is Nothing Then Throw Toolkit._ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(Toolkit._ERROR.VAR_NULL_REFERENCE_EXCEPTION(NameOf(DATA_GRID), False)))
                ' An empty grid throws here, before CurrentCell is read.
                If CTL_IS_EMPTY(DATA_GRID) Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("DATA_GRID.Rows / DATA_GRID.Columns", False)))

                Try

                    ' SET CURRENT_CELL TO DEFAULT INDEX AS DIRECT VAR.CURRENT_CELL
                    If DATA_GRID.CurrentCell Is Nothing Then DATA_GRID.CurrentCell = DATA_GRID(CTL_GET_DEFAULT_COLUMN(DATA_GRID, 0), CTL_GET_DEFAULT_ROW(DATA_GRID, 0))

                    ' GET NEW RECORD FROM INDEX & DIRECTION FLAG: AUTO-EXIT LOOP AS HIDDEN COL FOUND: HIDDEN MUST BE AVAILABLE TO MAKE LOOP WORK!
                    ' INIT: SET INDEX POS TO MOVE
                    NEW_INDEX = DATA_GRID.CurrentCell.ColumnIndex

                    ' BEGIN SHIFT AS TRIGGER CODE: INDEX +- 1 
                    If DIRECTION_NEXT = True Then NEW_INDEX += 1 Else NEW_INDEX -= 1

                    ' BEGIN LOOP: MOVE REC POS FOREACH MOVES
                    Do While (MOVE_INDEX >= 1) And (NEW_INDEX >= 0) And (NEW_INDEX < DATA_GRID.Columns.Count)

                        ' LOCATE VISIBLE COL: DO-NOTHING IF VISIBLE
                        If DIRECTION_NEXT = True Then

                            ' The inner loops step past hidden columns. They return -1 as soon
                            ' as they run off either end, so a hidden column at the edge
                            ' counts as no move.
                            Do While (DATA_GRID.Columns(NEW_INDEX).Visible = False)
                                NEW_INDEX += 1
                                If DATA_GRID.Columns.Count <= NEW_INDEX Then Return -1
                            Loop
                        Else

                            Do While DATA_GRID.Columns(NEW_INDEX).Visible = False
                                NEW_INDEX -= 1
                                If NEW_INDEX < 0 Then Return -1
                            Loop

                        End If

                        ' DECREMENT: INDEX POS VIA MOVE NUM
                        MOVE_INDEX -= 1
                        If MOVE_INDEX >= 1 Then NEW_INDEX += If(DIRECTION_NEXT, 1, -1)

                    Loop

                    '' CHECK RESULTS: RETURN -1 TO INDICATE LAST INDEX POS | INDEX BASED ON MOVE & DIRECTION → RETURN -1 POS IF MAX
                    If (NEW_INDEX = DATA_GRID.Columns.Count) Or NEW_INDEX < 0 Then NEW_INDEX = -1

                    Return NEW_INDEX

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex

                End Try

            End Function

#End Region


#Region "CELL MOVEMENT RANGE: ROW | NEXT / PREV"

            Public Shared Sub CTL_MOVE_NEXT_ROW(ByVal DATA_GRID As DataGridView, _
                                                Optional ByVal MOVE_INDEX As Integer = 1)

                Try

                    ' SET NEW INDEX: BY MOVE INCREMENT VALUE 
                    Dim NEW_INDEX As Integer

                    ' IGNORE IF BLANK CURRENT_CELL
                    If (DATA_GRID.CurrentCell Is Nothing) Then Exit Sub

                    ' VERIFY IF MOVABLE
                    If CTL_IS_MOVABLE(DATA_GRID, False) = False Then Exit Sub

                    ' COMMIT CHANGES BEFORE MOVING
                    DATA_GRID.EndEdit(CType(-1, DataGridViewDataErrorContexts))
                    DATA_GRID.CommitEdit(CType(-1, DataGridViewDataErrorContexts))

                    ' GET CELL | NEW ROW INDEX
                    NEW_INDEX = CTL_MOVE_ROW_GET_INDEX(DATA_GRID, True, MOVE_INDEX)

                    ' -1 means no visible row lies below, so the current cell is left as it
                    ' is.
                    If NEW_INDEX >= 0 Then

                        ' RESET FIELD CONTROL AS DGV CONTROL RECREATES A NEW CELL PER CALL.
                        DATA_GRID.CurrentCell = DATA_GRID(DATA_GRID.CurrentCell.ColumnIndex, NEW_INDEX)

                    End If

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH, False)

                End Try

            End Sub '-END SUB: NEXT ROW

            Public Shared Sub CTL_MOVE_PREV_ROW(ByVal DATA_GRID As DataGridView, _
                                                Optional ByVal MOVE_INDEX As Integer = 1)

                Try

                    ' SET NEW INDEX: BY MOVE INCREMENT VALUE 
                    Dim NEW_INDEX As Integer

                    ' IGNORE IF BLANK CURRENT_CELL
                    If (DATA_GRID.CurrentCell Is Nothing) Then Exit Sub

                    ' VERIFY IF MOVABLE
                    If CTL_IS_MOVABLE(DATA_GRID, False) = False Then Exit Sub

                    ' COMMIT CHANGES BEFORE MOVING
                    DATA_GRID.EndEdit(CType(-1, DataGridViewDataErrorContexts))
                    DATA_GRID.CommitEdit(CType(-1, DataGridViewDataErrorContexts))

                    ' GET: NEW ROW INDEX
                    NEW_INDEX = CTL_MOVE_ROW_GET_INDEX(DATA_GRID, False, MOVE_INDEX)

                    ' -1 means no visible row lies above, so the current cell is left as it
                    ' is.
                    If NEW_INDEX >= 0 Then

                        ' RESET FIELD CONTROL AS DGV CONTROL RECREATES A NEW CELL PER CALL.
                        DATA_GRID.CurrentCell = DATA_GRID(DATA_GRID.CurrentCell.ColumnIndex, NEW_INDEX)

                    End If

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH, False)

                End Try

            End Sub '-END SUB: PREV ROW

            ' GET INDEX FOR NEXT OR PREVIOUS AVAILABLE ROW
            Public Shared Function CTL_MOVE_ROW_GET_INDEX(ByVal DATA_GRID As DataGridView, ByVal DIRECTION_NEXT As Boolean, _
                                                           Optional ByVal MOVE_INDEX As Integer = 1) As Integer

                ' GET MOVE
                Dim NEW_INDEX As Integer

                ' The same empty-grid rule as the column version applies here.
                If CTL_IS_EMPTY(DATA_GRID) Then Throw Toolkit._ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNAVAILABLE("DATA_GRID.Rows / DATA_GRID.Columns", False)))

                Try

                    ' SET CURRENT_CELL TO DEFAULT INDEX AS DIRECT VAR.CURRENT_CELL
                    If DATA_GRID.CurrentCell Is Nothing Then DATA_GRID.CurrentCell = DATA_GRID(CTL_GET_DEFAULT_COLUMN(DATA_GRID, 0), CTL_GET_DEFAULT_ROW(DATA_GRID, 0))

                    ' GET NEW RECORD FROM INDEX & DIRECTION FLAG: AUTO-EXIT LOOP AS HIDDEN ROW FOUND: HIDDEN MUST BE AVAILABLE TO MAKE LOOP WORK!
                    ' INIT: SET INDEX POS TO MOVE
                    NEW_INDEX = DATA_GRID.CurrentCell.RowIndex

                    ' BEGIN SHIFT AS TRIGGER CODE: INDEX +- 1 
                    If DIRECTION_NEXT = True Then NEW_INDEX += 1 Else NEW_INDEX -= 1

                    ' BEGIN LOOP: MOVE REC POS FOREACH MOVES
                    Do While (MOVE_INDEX >= 1) And (NEW_INDEX >= 0) And (NEW_INDEX < DATA_GRID.Rows.Count)

                        ' LOCATE VISIBLE ROW: DO-NOTHING IF VISIBLE
                        If DIRECTION_NEXT = True Then
                            ' This is the same visible-item walk as in the column version,
                            ' applied to rows.
                            Do While (DATA_GRID.Rows(NEW_INDEX).Visible = False)
                                NEW_INDEX += 1
                                If DATA_GRID.Rows.Count <= NEW_INDEX Then Return -1
                            Loop
                        Else
                            Do While DATA_GRID.Rows(NEW_INDEX).Visible = False
                                NEW_INDEX -= 1
                                If NEW_INDEX < 0 Then Return -1
                            Loop
                        End If

                        ' DECREMENT: INDEX POS VIA MOVE NUM
                        MOVE_INDEX -= 1
                        If MOVE_INDEX >= 1 Then NEW_INDEX += If(DIRECTION_NEXT, 1, -1)

                    Loop

                    '' CHECK RESULTS: RETURN -1 TO INDICATE LAST INDEX POS
                    ' INDEX BASED ON MOVE & DIRECTION → RETURN -1 POS IF MAX
                    If NEW_INDEX = DATA_GRID.Rows.Count Then NEW_INDEX = -1

                    Return NEW_INDEX

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex

                End Try

            End Function

#End Region


#Region "CELL MOVEMENT: STATE | FORWARD BLOCKED OR END-BLOCK"

            ' IS BOUND BLOCKING BLOCKED
            Public Shared Function CTL_IS_LAST_ROW(ByVal DATA_GRID As DataGridView, _
                                                   Optional ByVal IGNORE_NULL_ROW As Boolean = True) As Boolean

                ' ETL CHECK IF LAST ROW
                Dim NEW_INDEX As Integer

                ' CURRENT ROW VALIDATION
                If DATA_GRID.CurrentCell Is Nothing Then Return False

                ' A result of -1 means no visible row lies below. An empty grid makes
                ' CTL_MOVE_ROW_GET_INDEX throw, and that exception reaches the caller.
                NEW_INDEX = CTL_MOVE_ROW_GET_INDEX(DATA_GRID, True)

                ' RETURNED VALUE OF -1, IS EOR
                If NEW_INDEX < 0 Then Return True Else Return False

            End Function

            ' IS BOUND BLOCKING BLOCKED
            Public Shared Function CTL_IS_FIRST_ROW(ByVal DATA_GRID As DataGridView, _
                                                    Optional ByVal IGNORE_NULL_ROW As Boolean = True) As Boolean

                ' ETL CHECK IF FIRST ROW

                ' CURRENT ROW VALIDATION
                If DATA_GRID.CurrentCell Is Nothing Then Return False

                ' This returns True when no visible row lies above the current one. As with
                ' the last-row check, it may first set a default current cell through
                ' CTL_MOVE_ROW_GET_INDEX.
                If CTL_MOVE_ROW_GET_INDEX(DATA_GRID, False) < 0 Then Return True Else Return False

            End Function

#End Region

#End Region


        End Class '---END CLASS: _CELLS

    End Class '---END CLASS: DGV

End Class
