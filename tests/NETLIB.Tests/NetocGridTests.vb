Imports System.Data
Imports System.Globalization
Imports DGH = NETLIB.NETCLASS.NETOC.DataGridViewHelpers

' Grid jobs of NETOC.DataGridViewHelpers, each on a grid shown on a form under Xvfb.
Friend Module NetocKit
    ''' <summary>
    ''' Builds a shown form with one grid filling it. A leading "?" makes a check-box column and "#"
    ''' a combo-box column, and the marker is stripped, so "?ACTIVE" gives the check-box column
    ''' ACTIVE.
    ''' </summary>
    Friend Function ShowGrid(ParamArray names() As String) As DataGridView
        NETSET.BACKGROUND_MODE = True
        ' Fixes the culture so that the number and date texts in the asserts, such as "1,234.50"
        ' and "March 05 2020", come out the same on every machine.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Dim f As New Form With {.Width = 640, .Height = 420}
        ' The placeholder row is off, so row counts and column arrays hold only the added rows.
        ' Tests that want the placeholder turn it back on.
        Dim g As New DataGridView With {.Name = "DGV", .Dock = DockStyle.Fill, .AllowUserToAddRows = False}
        f.Controls.Add(g)
        For Each n In names
            Dim c As DataGridViewColumn
            If n.StartsWith("?") Then
                c = New DataGridViewCheckBoxColumn : n = n.Substring(1)
            ElseIf n.StartsWith("#") Then
                c = New DataGridViewComboBoxColumn : n = n.Substring(1)
            Else
                c = New DataGridViewTextBoxColumn
            End If
            c.Name = n : c.HeaderText = n : g.Columns.Add(c)
        Next
        ' Shows the form and pumps messages so that the grid exists on screen before tests move
        ' its current cell or focus.
        f.Show() : Application.DoEvents()
        Return g
    End Function
    ' Rows of string values, one String() per row.
    Friend Sub AddRows(g As DataGridView, ParamArray rows()() As Object)
        ' Each array becomes one row through Rows.Add, its items filling columns from left to
        ' right.
        For Each r In rows : g.Rows.Add(r) : Next
    End Sub
    ''' <summary>
    ''' Builds a DataSet with one table "T". Its string columns are named by the comma-separated
    ''' fields, and each row array fills them in order.
    ''' </summary>
    Friend Function Table(fields As String, ParamArray rows()() As Object) As DataSet
        Dim ds As New DataSet, t = ds.Tables.Add("T")
        For Each f In fields.Split(","c) : t.Columns.Add(f) : Next
        For Each r In rows : t.Rows.Add(r) : Next
        Return ds
    End Function
    Friend Function Col(g As DataGridView, name As String) As String()
        ' Returns one column's cell values as text, top to bottom. Hidden rows are included, and
        ' so is the placeholder row, whose value is Nothing.
        Return (From r As DataGridViewRow In g.Rows Select CStr(r.Cells(name).Value)).ToArray()
    End Function
End Module

''' <summary>
''' Each test keeps its grid in g, so that Dispose, which xUnit calls after the test, closes the
''' form the grid was built on.
''' </summary>
Public Class NetocGridTests
    Implements IDisposable
    Private g As DataGridView
    Public Sub Dispose() Implements IDisposable.Dispose
        ' FindForm reaches the form ShowGrid created, and disposing it disposes the grid with it.
        If g IsNot Nothing Then g.FindForm().Dispose()
    End Sub

    <Fact> Public Sub FillFromQueryMapsComboCurrencyDateAndCheckColumns()
        ' The query has no ROW_COUNT or ROW_UNIQUE_ID. The asserts expect the helper to number the
        ' rows from 1 and give each row a distinct positive ID.
        g = ShowGrid("ROW_COUNT", "NAME", "#CAT_ID", "PRICE", "SOLD", "?ACTIVE", "ROW_UNIQUE_ID")
        ' PRICE is typed Double. The asserts expect it in currency form, with the negative -2
        ' shown as "(2.00)".
        g.Columns("PRICE").ValueType = GetType(Double)
        ' CAT_DESCRIPTION has no grid column. It is expected to become the combo's display text
        ' for each CAT_ID, e.g. "8" maps to "Eight". The second and the empty SOLD values are
        ' expected to show blank.
        Dim ds = Table("NAME,CAT_ID,CAT_DESCRIPTION,PRICE,SOLD,ACTIVE",
                       {"Ann", "7", "Seven", "1234.5", "2020-03-05 14:07:00", "1"},
                       {"Bob", "8", "Eight", "-2", "1000-01-01 01:00:00", "True"},
                       {"Cy", "7", "Seven", "0", "", ""})
        Dim seen As New List(Of Integer)
        ' The callback is expected to get the 1-based number of each row as it is added.
        Assert.True(DGH.CTL_ADD_FROM_QUERY(g, ds.CreateDataReader(), APPLY_CFORMAT:=True, CALLBACK_METHOD:=Sub(i) seen.Add(i)))
        Assert.Equal({"1", "2", "3"}, Col(g, "ROW_COUNT"))
        Assert.Equal({"1,234.50", "(2.00)", "0.00"}, Col(g, "PRICE"))
        Assert.Equal({"March 05 2020 02:07 PM", "", ""}, Col(g, "SOLD"))
        ' Both "1" and "True" are expected to become "true", and the empty value "false".
        Assert.Equal({"true", "true", "false"}, Col(g, "ACTIVE"))
        Assert.Equal({"7", "8", "7"}, Col(g, "CAT_ID"))
        Assert.Equal("Eight", NETOC._DICTIONARY.VAR_GET_BINDED_DICTIONARY(g.Columns("CAT_ID"))("8"))
        Assert.Equal({1, 2, 3}, seen.ToArray())
        Assert.Equal(3, Col(g, "ROW_UNIQUE_ID").Distinct().Count(Function(v) CLng(v) > 0))
        ' Appending continues the row numbers, above the placeholder of a grid that lets the user
        ' add rows; a row update writes one record into an existing row.
        g.AllowUserToAddRows = True
        ' Appending from a DataSet continues the numbering. The new row lands at index 3, above
        ' the placeholder, and is numbered 4.
        DGH.CTL_ADD_FROM_QUERY(g, Table("NAME", {"Dee"}))
        Assert.Equal("4", g("ROW_COUNT", 3).Value)
        ' Writes Eve over row 1 instead of appending. The final Nothing in the expected names is
        ' the placeholder.
        DGH.CTL_ADD_FROM_QUERY(g, Table("NAME", {"Eve"}).CreateDataReader(), UPDATE_SELECTED_ROW_INDEX:=1)
        Assert.Equal({"Ann", "Eve", "Cy", "Dee", Nothing}, Col(g, "NAME"))
    End Sub

    <Fact> Public Sub FillKeepsCursorRowAndEmptyReaderClears()
        g = ShowGrid("NAME", "CODE")
        Dim ds = Table("NAME,CODE", {"a", "1"}, {"b", "2"}, {"c", "3"})
        DGH.CTL_ADD_FROM_QUERY(g, ds)
        g.CurrentCell = g(1, 2)
        ' Rebuilds the rows from the reader. KEEP_CURSOR keeps the current cell on row 2.
        DGH.CTL_ADD_FROM_QUERY(g, ds.CreateDataReader(), KEEP_CURRENT_RECORD:=False, KEEP_CURSOR:=True)
        Assert.Equal(3, g.RowCount)
        Assert.Equal(2, g.CurrentCell.RowIndex)
        ' A table with no rows clears the grid, still returns True and leaves the grid enabled.
        Assert.True(DGH.CTL_ADD_FROM_QUERY(g, Table("NAME"), KEEP_CURRENT_RECORD:=False))
        Assert.Equal(0, g.RowCount)
        Assert.True(g.Enabled)
    End Sub

    <Fact> Public Sub ExportToCsvAndDataSets()
        g = ShowGrid("A", "HID", "?CHK")
        g.Columns("HID").Visible = False
        AddRows(g, {"x", "h", True}, {"y", "h", False})
        ' Only visible columns are written, so HID is left out. Each value is quoted and each line
        ' ends with vbNewLine, the header line included.
        Assert.Equal("""A"",""CHK""" & vbNewLine & """x"",""True""" & vbNewLine & """y"",""False""" & vbNewLine, DGH.CTL_TO_CSV(g))
        ' The array maps check boxes: its first item stands for checked, its second for unchecked,
        ' so row 1's box gives "N". The DataSet, unlike the CSV, keeps the hidden HID value "h".
        Dim t = DGH.CTL_TO_DATASET(g, 0, Integer.MaxValue, {"Y", "N"}).Tables("DATA_GRID_VIEW_DATA")
        Assert.Equal(2, t.Rows.Count)
        Assert.Equal({"x", "h", "N"}, t.Rows(0).ItemArray.Take(2).Concat({t.Rows(1)("CHK")}).Select(Function(o) CStr(o)).ToArray())
        Assert.Equal("y", DGH.CTL_TO_DATASET(g.Rows(1)).Tables(0).Rows(0)("A"))
        ' A map array with a single item is refused.
        Assert.Throws(Of ArgumentException)(Sub() DGH.CTL_TO_DATASET(g, 0, 1, {"Y"}))
        ' The new-row placeholder gives empty fields, and quotes in a value are doubled.
        g.AllowUserToAddRows = True : g("A", 1).Value = "say ""hi"""
        ' A quote inside a value is doubled, so say "hi" is written as "say ""hi""". The
        ' placeholder row gives two empty quoted fields.
        Assert.EndsWith("""say """"hi"""""",""False""" & vbNewLine & """"",""""" & vbNewLine, DGH.CTL_TO_CSV(g))
        ' The row overload names its table DGVROW_DATA and maps row 0's checked box to "Y".
        Dim r = DGH._ROWS.CTL_TO_DATASET(g.Rows(0), Nothing, {"Y", "N"}).Tables("DGVROW_DATA")
        Assert.Equal({"x", "h", "Y"}, r.Rows(0).ItemArray.Select(Function(o) CStr(o)).ToArray())
        ' The column extension is stripped from the exported names.
        g.FindForm().Dispose() : g = ShowGrid("txtCODE", "txtPRICE") : AddRows(g, {"A1", "2"})
        ' With "txt" given, columns txtCODE and txtPRICE are exported as CODE and PRICE.
        Assert.Equal({"CODE", "PRICE"}, (From c As DataColumn In DGH._ROWS.CTL_TO_DATASET(g.Rows(0), "txt").Tables(0).Columns Select c.ColumnName).ToArray())
    End Sub

    <Fact> Public Sub FocusAndNavigationSkipHiddenCellsAndMoveByCount()
        g = ShowGrid("A", "B", "C", "D")
        g.Columns("B").Visible = False
        AddRows(g, {"1", "", "", ""}, {"2", "", "", ""}, {"3", "", "", ""}, {"4", "", "", ""})
        g.Rows(2).Visible = False
        ' Column B and row 2 are hidden. Focusing column C at row 1 therefore puts the current
        ' cell at column index 2, row 1.
        DGH.CTL_SET_FOCUS(g, "C", 1)
        Assert.Equal({2, 1}, {g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex})
        DGH.CTL_SET_FOCUS(g, 0, 0)
        ' Two steps from (0, 0) skip hidden column B and hidden row 2, so both reach index 3:
        ' columns go A, C, D and rows go 0, 1, 3.
        Assert.Equal(3, DGH._CELLS.CTL_MOVE_COLUMN_GET_INDEX(g, True, 2))
        Assert.Equal(3, DGH._CELLS.CTL_MOVE_ROW_GET_INDEX(g, True, 2))
        Assert.True(DGH._CELLS.CTL_IS_FIRST_ROW(g) AndAlso DGH._CELLS.CTL_IS_FIRST_COLUMN(g))
        ' From column 0, the next visible column is 2, since B is skipped.
        DGH._CELLS.CTL_MOVE_NEXT_COLUMN(g)
        Assert.Equal(2, g.CurrentCell.ColumnIndex)
        ' Two row steps from row 0 go to 1 and then to 3, skipping hidden row 2, which makes 3 the
        ' last row.
        DGH._CELLS.CTL_MOVE_NEXT_ROW(g) : DGH._CELLS.CTL_MOVE_NEXT_ROW(g)
        Assert.Equal(3, g.CurrentCell.RowIndex)
        Assert.True(DGH._CELLS.CTL_IS_LAST_ROW(g))
        ' One row back gives row 1. One column back from C skips B and lands on column 0.
        DGH._CELLS.CTL_MOVE_PREV_ROW(g) : DGH._CELLS.CTL_MOVE_PREV_COLUMN(g)
        Assert.Equal({0, 1}, {g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex})
        Assert.Equal(3, DGH.CTL_GET_DEFAULT_ROW(g, 2))
        DGH.CTL_SET_REFOCUS(g)
        Assert.True(DGH.CTL_IS_SELECTABLE(g) AndAlso Not DGH.CTL_IS_EMPTY(g))
    End Sub

    <Fact> Public Sub ColumnsSearchSumAndFill()
        g = ShowGrid("NAME", "QTY", "FLAG")
        AddRows(g, {"a", "5", ""}, {"B", "10", ""}, {"b", "15", ""}, {"a", "20", ""})
        ' Row 3 is hidden, which affects the default sum and the row numbers printed below.
        g.Rows(3).Visible = False
        Dim qty = g.Columns("QTY"), nm = g.Columns("NAME")
        ' Only visible rows are summed by default: 5 + 10 + 15 = 30. Passing False includes hidden
        ' row 3 too: 30 + 20 = 50.
        Assert.Equal(30.0, DGH._COLUMNS.CTL_SUM(qty))
        Assert.Equal(50.0, DGH._COLUMNS.CTL_SUM(qty, False))
        ' Matching ignores case: "b" first finds "B" at row 1, and "B" finds rows 1 and 2.
        Assert.Equal(1, DGH._COLUMNS.CTL_GET_INDEX(nm, "b"))
        Assert.Equal({1, 2}, DGH._COLUMNS.CTL_GET_INDEXES(nm, "B"))
        Assert.Equal(-1, DGH._COLUMNS.CTL_FIND_VALUE(nm, "a", 0))
        ' Searching for "b" from row 1 is expected to return row 2 and make it the current row.
        Assert.Equal(2, DGH._COLUMNS.CTL_SELECTED_TEXT(nm, "b", 1))
        Assert.Equal(2, g.CurrentCell.RowIndex)
        Assert.True(DGH._COLUMNS.CTL_ITEM_EXISTS(nm, "A", 0))
        Assert.Equal({"5", "10", "15", "20"}, DGH._COLUMNS.CTL_TO_ARRAY(qty))
        Assert.Equal(1, DGH._COLUMNS.CTL_GET_COLUMN_INDEX(g, "QTY"))
        ' Each entry may be an index or a column name. In this three-column grid "2" and NAME
        ' exist, but "3" does not.
        Assert.True(DGH._COLUMNS.CTL_INDEXES_IS_EXISTS(g, {"2", "NAME"}))
        Assert.False(DGH._COLUMNS.CTL_INDEXES_IS_EXISTS(g, {"3"}))
        ' Hidden row 3 repeats the last visible row's number, which gives 1, 2, 3, 3.
        DGH._COLUMNS.CTL_ROWCOUNT_PRINT(g.Columns("FLAG"))
        Assert.Equal({"1", "2", "3", "3"}, Col(g, "FLAG"))
        DGH._COLUMNS.CTL_FILL_VALUES(qty, "0") : DGH._COLUMNS.CTL_CLEAR(g.Columns("FLAG"))
        Assert.Equal({"0", ""}, {Col(g, "QTY")(3), Col(g, "FLAG")(0)})
        ' Rows whose name appears elsewhere are removed until one copy of each is left.
        DGH._COLUMNS.CTL_REMOVE_DUPLICATES({nm})
        ' Case is ignored and later copies survive. Rows 0 ("a") and 1 ("B") go, leaving "b" and
        ' the hidden "a".
        Assert.Equal({"b", "a"}, Col(g, "NAME"))
    End Sub

    <Fact> Public Sub ColumnLookAndTypes()
        g = ShowGrid("T", "?C", "#M")
        g.Columns("T").ReadOnly = True
        DGH._COLUMNS.CTL_SET_ALIGNMENT(g, {"T", "M"}, DataGridViewContentAlignment.MiddleRight)
        ' The listed column M gets the third color, while T and C get the first two in turn.
        DGH._COLUMNS.CTL_COLOR_CODING(g, Color.Gray, Color.White, Color.Yellow, {g.Columns("M")})
        Assert.Equal({Color.Gray, Color.White, Color.Yellow}, (From c As DataGridViewColumn In g.Columns Select c.DefaultCellStyle.BackColor).ToArray())
        ' Listing T makes it the exception. C and M become read-only, and T's own read-only
        ' setting is cleared.
        DGH._COLUMNS.CTL_READONLY_AT(g, True, {g.Columns("T")})
        Assert.Equal({False, True, True}, (From c As DataGridViewColumn In g.Columns Select c.ReadOnly).ToArray())
        Assert.Equal(DataGridViewContentAlignment.MiddleRight, g.Columns("M").DefaultCellStyle.Alignment)
        Assert.True(DGH._TYPE.CTL_IS_TEXTBOX(g.Columns(0)) And DGH._TYPE.CTL_IS_CHECKBOX(g.Columns(1)) And DGH._TYPE.CTL_IS_COMBOBOX(g.Columns(2)))
        Assert.False(DGH._TYPE.CTL_IS_IMAGE(g.Columns(0)) Or DGH._TYPE.CTL_IS_DATETIME_PICKER(g.Columns(0)) Or DGH._TYPE.CTL_IS_TEXTBOX(g.Columns(1)))
    End Sub

    <Fact> Public Sub RowsWhereConditionsAndExceptedRows()
        g = ShowGrid("QTY", "NOTE")
        AddRows(g, {"5", "a"}, {"10", ""}, {"15", "c"})
        Dim q = g.Columns("QTY")
        ' Without DO_OTHERWISE_ON_FALSE rows that fail are left as they are.
        DGH._ROWS.CTL_VISIBILITY_WHERE(g, True, False, q, "10")
        Assert.True(g.Rows(0).Visible And g.Rows(2).Visible)
        ' With DO_OTHERWISE_ON_FALSE set, the failing rows are hidden, leaving only the row with
        ' QTY 10.
        DGH._ROWS.CTL_VISIBILITY_WHERE(g, True, True, q, "10")
        Assert.Equal({False, True, False}, (From r As DataGridViewRow In g.Rows Select r.Visible).ToArray())
        ' Passing False is expected to count only the one visible row.
        Assert.Equal(1, DGH._ROWS.CTL_COUNT(g, False))
        DGH._ROWS.CTL_ROWCOUNT_PRINT(g, False)
        ' Hidden rows still get a header number, so row 2 shows 3.
        Assert.Equal(3, CInt(g.Rows(2).HeaderCell.Value))
        DGH._ROWS.CTL_VISIBILITY_WHERE(g, True, False) : Assert.True(DGH._ROWS.CTL_HAS_VISIBLE_ROW(g))
        ' Row 0 is excepted, so only row 1 is locked; row 2 keeps its own lock.
        g.Rows(2).ReadOnly = True
        DGH._ROWS.CTL_READONLY_WHERE(g, False, {q}, Nothing, {"12"}, Nothing, {0})
        Assert.Equal({False, True, True}, (From r As DataGridViewRow In g.Rows Select r.ReadOnly).ToArray())
        DGH._ROWS.CTL_COLOR_CODING(g, Color.Gray, Color.White)
        Assert.Equal(Color.White, g.Rows(0).DefaultCellStyle.BackColor)
        ' Row 1 has an empty NOTE but QTY 10. Hiding QTY makes the row count as blank, since only
        ' visible cells are checked.
        Assert.False(DGH._ROWS.CTL_IS_BLANK(g.Rows(1)))
        q.Visible = False : Assert.True(DGH._ROWS.CTL_IS_BLANK(g.Rows(1))) : q.Visible = True
        ' A picture is an entry.
        g.Columns.Add(New DataGridViewImageColumn With {.Name = "PIC"}) : g.Rows(1).Cells("PIC").Value = New Bitmap(1, 1)
        q.Visible = False : Assert.False(DGH._ROWS.CTL_IS_BLANK(g.Rows(1))) : q.Visible = True
        g.Columns.Remove("PIC")
        ' Exchanges the two rows' values, so QTY reads 15, 10, 5.
        DGH._ROWS.CTL_SWAP(g.Rows(0), g.Rows(2))
        Assert.Equal({"15", "10", "5"}, Col(g, "QTY"))
        ' Removes the rows whose QTY is above 7, except row 0 (15 after the swap). Only 10 goes.
        DGH._ROWS.CTL_REMOVE_WHERE(g, q, IS_GREATER_THAN:="7", EXCEPTED_ROW_INDEX:={0})
        Assert.Equal({"15", "5"}, Col(g, "QTY"))
        DGH._ROWS.CTL_REMOVE_AT(g, {0, 1})
        Assert.Equal(0, g.RowCount)
        ' Excepted rows keep their number while earlier rows are removed.
        AddRows(g, {"4"}, {"8"}, {"15"}, {"16"}, {"23"})
        ' Of 4, 8, 15, 16 and 23, the values above 5 are removed except the one at row 2 (15),
        ' which leaves 4 and 15.
        DGH._ROWS.CTL_REMOVE_WHERE(g, q, IS_GREATER_THAN:="5", EXCEPTED_ROW_INDEX:={2})
        Assert.Equal({"4", "15"}, Col(g, "QTY"))
        AddRows(g, {"8"}, {"16"})
        ' The array overload gets 4, 15, 8 and 16 with limit "5". The 15 and the 16 go, while
        ' excepted row 2 (8) stays.
        DGH._ROWS.CTL_REMOVE_WHERE(g, {q}, Nothing, Nothing, {"5"}, {2})
        Assert.Equal({"4", "8"}, Col(g, "QTY"))
    End Sub

    ''' <summary>
    ''' Calls CTL_VALIDATE on one cell with the arguments the tests share. Only minL, maxV, wl and
    ''' uq vary.
    ''' </summary>
    Private Shared Function v(c As DataGridViewCell, Optional minL As Long = -1, Optional maxV As Double = Double.MaxValue, Optional wl() As String = Nothing, Optional uq As Boolean = False) As Boolean
        Return DGH._CELLS.CTL_VALIDATE(c, "X", True, False, minL, -1, Double.MinValue, maxV, wl, uq)
    End Function

    <Fact> Public Sub CellsValueValidateAndFormat()
        g = ShowGrid("CODE", "QTY")
        AddRows(g, {"AB", "5"}, {"AB", "1234.5"})
        Assert.Equal("5", DGH._CELLS.CTL_VALUE(g, "QTY", 0))
        Assert.Equal("7", DGH._CELLS.CTL_VALUE(g, 1, 0, "7"))
        Assert.Null(DGH._CELLS.CTL_VALUE(g, "NONE", 0, ABORT_ON_INVALID_COLUMN:=True))
        ' A minimum length of 2 fails for "5" and leaves an error text on the cell.
        Assert.False(v(g("QTY", 0), minL:=2))
        Assert.NotEqual("", g("QTY", 0).ErrorText)
        Assert.False(v(g("QTY", 0), maxV:=6))
        Assert.False(v(g("QTY", 0), wl:={"5"}))
        ' uq fails for "AB" in row 1, because row 0 holds the same code.
        Assert.False(v(g("CODE", 1), uq:=True))
        Assert.True(v(g("QTY", 0), maxV:=7, wl:={"7"}))
        ' Formats 1234.5 in place as "1,234.50", using the culture ShowGrid set.
        DGH._CELLS.CTL_CFORMAT(g("QTY", 1))
        Assert.Equal("1,234.50", g("QTY", 1).Value)
    End Sub

    <Fact> Public Sub PendingEditsCommitAndRollBack()
        g = ShowGrid("QTY", "QTY_PENDING", "IS_EDITED")
        AddRows(g, {"1", "5", "0"}, {"2", "", "0"})
        ' Row 0's pending 5 replaces its QTY and its IS_EDITED becomes 1. Row 1 has no pending
        ' value, so it keeps 2 and stays at 0. Both pending cells end up empty.
        DGH.CTL_COMMIT_TRANSATION(g, "_PENDING", True, "IS_EDITED")
        Assert.Equal({"5", "2"}, Col(g, "QTY"))
        Assert.Equal({"", ""}, Col(g, "QTY_PENDING"))
        Assert.Equal({1, 0}, (From r As DataGridViewRow In g.Rows Select CInt(r.Cells("IS_EDITED").Value)).ToArray())
        g("QTY_PENDING", 1).Value = "9"
        ' Rollback drops the pending 9 and leaves QTY as it was committed.
        DGH.CTL_ROLLBACK_TRANSACTION(g, "_PENDING")
        Assert.Equal({"5", "2", "", ""}, Col(g, "QTY").Concat(Col(g, "QTY_PENDING")).ToArray())
    End Sub

    <Fact> Public Sub GridEventsSearchSortEndEdit()
        g = ShowGrid("NAME", "N", "IS_EDITED")
        g.Columns("N").ValueType = GetType(Int32)
        AddRows(g, {"Alpha", "10", ""}, {"x_Bravo", "9", ""}, {"beta", "100", ""})
        ' Typing "b" is expected to select row 2, "beta". Typing "r" next selects row 1,
        ' "x_Bravo".
        DGH.GridEvents.CTL_KEY_PRESS_SEARCH(g, New KeyPressEventArgs("b"c), "NAME")
        Assert.Equal(2, g.CurrentCell.RowIndex)
        DGH.GridEvents.CTL_KEY_PRESS_SEARCH(g, New KeyPressEventArgs("r"c), "NAME")
        Assert.Equal(1, g.CurrentCell.RowIndex)
        ' CTL_ON_SORT handles SortCompare so that N sorts as numbers: 9, 10, 100 rather than the
        ' text order 10, 100, 9.
        AddHandler g.SortCompare, Sub(s, e) DGH.GridEvents.CTL_ON_SORT(e)
        g.Sort(g.Columns("N"), System.ComponentModel.ListSortDirection.Ascending)
        Assert.Equal({"9", "10", "100"}, Col(g, "N"))
        ' Ends editing and is expected to leave the current cell on column N (index 1), row 2.
        DGH.GridEvents.CTL_PERFORM_END_EDIT(g, "N", 2)
        Assert.Equal({1, 2}, {g.CurrentCell.ColumnIndex, g.CurrentCell.RowIndex})
        g.CurrentCell.Value = " 12 " : g.CurrentCell.ErrorText = "bad"
        ' Expected to trim and format " 12 " as "12.00", clear the cell's error text and set
        ' IS_EDITED to 2. The row count of 4 afterwards shows that a row was appended.
        DGH.GridEvents.CTL_ON_END_EDIT(g.Columns("NAME"), True, True, True, True, True)
        Assert.Equal({"12.00", "", "2"}, {CStr(g("N", 2).Value), g("N", 2).ErrorText, CStr(g("IS_EDITED", 2).Value)})
        Assert.Equal(4, g.RowCount)
    End Sub

    <Fact> Public Sub ComboColumnsDictionaryAndCells()
        g = ShowGrid("#M", "#UNIT")
        Dim m = CType(g.Columns("M"), DataGridViewComboBoxColumn)
        Assert.True(DGH.ComboBoxColumns.CTL_ADD_WITH_ARRAY(m, {"1", "2"}, {"One", "Two"}, True))
        ' A second column starts from its own items, not the first column's.
        DGH.ComboBoxColumns.CTL_ADD_WITH_ARRAY(g.Columns("UNIT"), {"KG", "G"}, {"KG", "G"}, True)
        Assert.Equal({"KG", "G"}, NETOC._DICTIONARY.VAR_GET_BINDED_DICTIONARY(g.Columns("UNIT")).Keys)
        Assert.True(DGH.ComboBoxColumns.CTL_DICTIONARY_EXISTS(m, "2") And DGH.ComboBoxColumns.CTL_DICTIONARY_EXISTS(m, "1", "One") And Not DGH.ComboBoxColumns.CTL_DICTIONARY_EXISTS(m, "1", "Two"))
        Assert.False(DGH.ComboBoxColumns.CTL_DICTIONARY_EXISTS(m, "3"))
        ' Returns the keys it added. Afterwards CTL_TO_ARRAY holds only 3 and 4, with the earlier
        ' 1 and 2 gone.
        Assert.Equal({"3", "4"}, DGH.ComboBoxColumns.CTL_ADD_FROM_QUERY(m, Table("K,V", {"3", "Three"}, {"4", "Four"}), "K", "V", False, True))
        Dim a = DGH.ComboBoxColumns.CTL_TO_ARRAY(m)
        Assert.Equal({"3", "Three", "4", "Four"}, {a(0, 0), a(0, 1), a(1, 0), a(1, 1)})
        g.Rows.Add() : Dim cell = CType(g("M", 0), DataGridViewComboBoxCell)
        cell.Value = "4"
        ' Value "4" is item index 1 of the two items. Setting index 0 makes the cell's value "3".
        Assert.Equal(1, DGH.ComboBoxColumns.CTL_GET_SELECTED_INDEX(cell))
        Assert.True(DGH.ComboBoxColumns.CTL_SET_SELECTED_INDEX(cell, 0))
        Assert.Equal("3", cell.Value)
        DGH.ComboBoxColumns.CTL_CLEAR(m)
        Assert.Equal(0, m.Items.Count)
    End Sub

    <Fact> Public Sub DatePickerColumnConvertsAndHoldsDates()
        g = ShowGrid("NAME", "WHEN")
        ' Converts the column in place. It keeps its name WHEN and index 1, and then tests as a
        ' date-time picker.
        Dim dtp = DGH.DateTimePickers.CTL_CONVERT_COLUMN(g.Columns("WHEN"))
        Assert.Equal({"WHEN", "1"}, {dtp.Name, CStr(dtp.Index)})
        Assert.True(DGH._TYPE.CTL_IS_DATETIME_PICKER(g.Columns("WHEN")))
        ' Converting a column that is already a picker throws a plain Exception.
        Assert.Throws(Of Exception)(Sub() DGH.DateTimePickers.CTL_CONVERT_COLUMN(dtp))
        ' Under Mono the grid does not host the picker editor (InitializeEditingControl's cast fails), so only the cells are checked.
        g.Rows.Add("a", New Date(2021, 6, 7))
        Assert.Equal({GetType(DateTime), GetType(DateTime)}, {g("WHEN", 0).ValueType, g("WHEN", 0).Value.GetType()})
    End Sub

    <Fact> Public Sub VerticalHeaderGridFillsExportsAndClears()
        g = ShowGrid("LABEL", "SPARE", "AMOUNT") : g.AllowUserToAddRows = True
        ' LABEL is the caption column and AMOUNT the value column, formatted as CURRENCY, which is
        ' why empty values read "0.00".
        Dim vh As New DGH._VHEADER(g, g.Columns("LABEL"), {g.Columns("AMOUNT")}, {"CURRENCY"})
        ' The header row has no source field. After clearing it shows "" in AMOUNT.
        vh.CTL_ADD_FIELD("Totals", Nothing, IS_HEADER:=True)
        vh.CTL_ADD_FIELD("Price", {"PRICE"}) : vh.CTL_ADD_FIELD("Tax", {"TAX"})
        Assert.Equal("0.00", vh.CTL_VALUE("TAX"))
        ' Fills fields by name. PRICE takes the table's value, OTHER matches no field and is
        ' ignored, and TAX keeps 0.00.
        vh.CTL_ADD_FROM_QUERY(Table("PRICE,OTHER", {"1234.5", "x"}))
        Assert.Equal("1,234.50", vh.CTL_VALUE("PRICE"))
        ' Passing a value sets TAX and returns the new text, "7".
        Assert.Equal("7", vh.CTL_VALUE("TAX", "7"))
        Dim t = vh.CTL_TO_DATASET().Tables("VHEAD_GRID_DATA")
        ' The export holds raw values, 1234.5 rather than the formatted text.
        Assert.Equal({"1234.5", "7"}, {CStr(t.Rows(0)("PRICE")), CStr(t.Rows(0)("TAX"))})
        Assert.Equal("7", CStr(vh.CTL_TO_MAPPED_ARRAY().VAR_READ("TAX")))
        NETOC._FORM.CTL_CLEAR_INPUTS(g.FindForm())
        ' Clearing the form's inputs resets the value cells to "0.00" and the header to "". The
        ' placeholder stays Nothing.
        Assert.Equal({"", "0.00", "0.00", Nothing}, Col(g, "AMOUNT"))
        vh.CTL_DISPOSE()
        ' Disposing clears g.Tag, and any later call on vh throws ObjectDisposedException.
        Assert.Null(g.Tag)
        Assert.ThrowsAny(Of ObjectDisposedException)(Sub() vh.CTL_VALUE("TAX"))
    End Sub
End Class
