Imports System.Data
Imports System.Data.SqlClient
Imports C = NETLIB.NETCLASS.NETOC.ComboBoxHelper

' Combo and list boxes, form <-> data, and the SQL paging bar, on shown forms under Xvfb.
Public Class NetocListTests
    Implements IDisposable
    ''' <summary>
    ''' Each test builds its own instance, so every test gets a new form, which Dispose releases.
    ''' Tests look up the grid named DGV on this form.
    ''' </summary>
    Private ReadOnly f As Form
    Public Sub New()
        f = ShowGrid().FindForm()
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        f.Dispose()
    End Sub
    ''' <summary>
    ''' Creates a T with the given name and adds it to the form. The names matter because the form
    ''' helpers tested below pair controls with query columns by name, such as NAME with NAME_TXT
    ''' and CAT_ID with CAT_ID_CMB.
    ''' </summary>
    Private Function Add(Of T As {Control, New})(name As String) As T
        Dim c As New T With {.Name = name}
        f.Controls.Add(c) : Return c
    End Function

    <Fact> Public Sub ComboAndListBoxesBindDictionaries()
        Dim cmb = Add(Of ComboBox)("CMB"), lst = Add(Of ListBox)("LST")
        Dim ds = Table("K,V", {"1", "One"}, {"2", "Two"}, {"3", "Three"})
        ' The loader returns the keys it added, in row order, and leaves the first key selected,
        ' as the next assertion checks.
        Assert.Equal({"1", "2", "3"}, C.CTL_ADD_FROM_QUERY(cmb, ds, "K", "V", False, True))
        Assert.Equal("1", cmb.SelectedValue)
        ' Selection is made by the key "3", and the displayed text follows as "Three".
        C.CTL_SET_VALUE(cmb, -1, "3")
        Assert.Equal({"3", "Three"}, {CStr(cmb.SelectedValue), cmb.Text})
        Assert.Equal({"2", "Two"}, {C.CTL_VALUE(cmb, 1), C.CTL_TEXT(cmb, 1)})
        ' Text lookup ignores case, so "two" matches "Two", but it needs the whole text, so "tw"
        ' fails. The non-short-circuit And runs all three calls.
        Assert.True(C.CTL_CONTAINS_VALUE(cmb, "2") And C.CTL_CONTAINS_TEXT(cmb, "two") And Not C.CTL_CONTAINS_TEXT(cmb, "tw"))
        ' Finding a key returns its index, 1 here, and the selection stays on "3".
        Assert.Equal(1, C.CMB_FIND_VALUE(cmb, "2"))
        Assert.Equal("3", cmb.SelectedValue)
        ' The array has one row per item: column 0 holds the key and column 1 the text.
        Dim a = C.CTL_TO_ARRAY(cmb)
        Assert.Equal({"2", "Two"}, {a(1, 0), a(1, 1)})
        ' A reload that lacks the selected key keeps it as an item and keeps it selected.
        C.CTL_REPOPULATE(cmb, Table("K,V", {"1", "One"}, {"2", "Two"}), "K", "V", True, True)
        ' The count of 3 is the reloaded keys 1 and 2 plus the kept key 3.
        Assert.Equal({"3", "Three", "3"}, {CStr(cmb.SelectedValue), cmb.Text, CStr(cmb.Items.Count)})
        ' With nothing selected no blank key is re-added.
        Dim c2 = Add(Of ComboBox)("C2")
        C.CTL_REPOPULATE(c2, Table("K,V", {"5", "Five"}), "K", "V", True, True)
        Assert.Equal("5", c2.SelectedValue)
        ' The bound dictionary maps each key to its text, so the row 5/Five reads back as d("5") =
        ' "Five".
        Dim d = NETOC._DICTIONARY.VAR_GET_BINDED_DICTIONARY(c2)
        Assert.Equal("Five", d("5"))
        NETOC._DICTIONARY.VAR_BIND_DICTIONARY(lst, New Dictionary(Of String, String) From {{"a", "Ay"}, {"b", "Bee"}})
        NETOC.ListBoxHelper.CTL_SET_VALUE(lst, -1, "b")
        Assert.Equal("b", lst.SelectedValue)
        NETOC.ListBoxHelper.CTL_ADD(lst, "c", "Cee", True)
        ' CTL_TO_ARRAY is called once per index, and only the keys in column 0 are compared,
        ' showing "c" appended after "a" and "b".
        Assert.Equal({"a", "b", "c"}, Enumerable.Range(0, 3).Select(Function(i) NETOC.ListBoxHelper.CTL_TO_ARRAY(lst)(i, 0)).ToArray())
        Dim plain = Add(Of ComboBox)("C3"), fired = 0
        plain.Items.AddRange({"x", "y"})
        C.CTL_AUTO_SELECT(plain)
        ' The handler is attached after CTL_AUTO_SELECT, so both counted events come from the
        ' CTL_SELECTED_INDEX_CHANGED call, which leaves the index at 0.
        AddHandler plain.SelectedIndexChanged, Sub() fired += 1
        C.CTL_SELECTED_INDEX_CHANGED(plain)
        Assert.Equal({2, 0}, {fired, plain.SelectedIndex})
        C.CTL_CLEAR(cmb)
        Assert.Equal(0, cmb.Items.Count)
    End Sub

    <Fact> Public Sub FormFillsFromQueryExportsAndClears()
        Dim nm = Add(Of TextBox)("NAME_TXT"), note = Add(Of TextBox)("NOTE"), chk = Add(Of CheckBox)("ACTIVE")
        Dim cmb = Add(Of ComboBox)("CAT_ID_CMB"), born = Add(Of DateTimePicker)("BORN")
        ' NAME fills NAME_TXT, CAT_ID and CAT_DESCRIPTION give the combo its key and text, and the
        ' DBNull in NOTE turns into an empty box.
        Dim ds = Table("NAME,NOTE,ACTIVE,CAT_ID,CAT_DESCRIPTION,BORN", {"Ann", DBNull.Value, "Y", "7", "Seven", "2001-02-03"})
        ' The pair {"Y", "N"} gives the stored true and false values for check boxes, so ACTIVE =
        ' "Y" checks the box.
        Assert.True(NETOC._FORM.CTL_ADD_FROM_QUERY(f, ds, {"Y", "N"}))
        Assert.Equal({"Ann", "", "True", "7", "Seven"}, {nm.Text, note.Text, CStr(chk.Checked), CStr(cmb.SelectedValue), cmb.Text})
        Assert.Equal(New Date(2001, 2, 3), born.Value.Date)
        ' Export writes each control under its own name into a FORM_DATA table and turns the
        ' checked box back into "Y".
        Dim row = NETOC._FORM.CTL_TO_DATASET(f, {"Y", "N"}).Tables("FORM_DATA").Rows(0)
        Assert.Equal({"Ann", "Y", "7"}, {CStr(row("NAME_TXT")), CStr(row("ACTIVE")), CStr(row("CAT_ID_CMB"))})
        NETOC._FORM.CTL_CLEAR_INPUTS(f, {note})
        ' After clearing, text boxes are blank, check boxes unchecked and combos at index 0.
        Assert.Equal({"", "False", "0"}, {nm.Text, CStr(chk.Checked), CStr(cmb.SelectedIndex)})
        Dim g = CType(f.Controls("DGV"), DataGridView)
        g.Columns.Add("NAME", "NAME") : g.Rows.Add("Bob")
        ' A grid row can fill the form as well, and its NAME cell goes to NAME_TXT.
        Assert.True(NETOC._FORM.CTL_ADD_FROM_QUERY(f, g.Rows(0)))
        Assert.Equal("Bob", nm.Text)
    End Sub

    ' The next two run through stubs/SqlServer (bash stubs/start.sh); setup goes straight to its MariaDB.
    Private Shared Sub MariaDb(sql As String)
        ' Opens a direct MySQL connection from the MYSQL_CONNECTION setting and runs each
        ' ;-separated piece in turn. The split is plain, so a statement must not contain a
        ' semicolon of its own.
        Using cn As New MySql.Data.MySqlClient.MySqlConnection(Configuration.ConfigurationManager.ConnectionStrings("MYSQL_CONNECTION").ConnectionString)
            cn.Open()
            For Each q In sql.Split(";"c)
                Call New MySql.Data.MySqlClient.MySqlCommand(q, cn).ExecuteNonQuery()
            Next
        End Using
    End Sub

    <Fact> Public Sub PopulateSqlCommandFromFormControls()
        Dim qty = Add(Of TextBox)("QTY_TXT") : qty.Text = "4"
        ' The procedure is recreated on each run so that its parameters are known: QTY INT and
        ' NOTE VARCHAR(20).
        MariaDb("DROP PROCEDURE IF EXISTS GRIDS_TEST_PROC;CREATE PROCEDURE GRIDS_TEST_PROC(IN QTY INT, IN NOTE VARCHAR(20)) SELECT QTY, NOTE")
        Using cmd As New SqlCommand("GRIDS_TEST_PROC")
            NETOC._FORM.CTL_POPULATE_SQL_COMMAND(f, cmd, "GRIDS_TEST_PROC", True)
            ' Names are compared without the @ prefix and in upper case, in the procedure's order.
            Assert.Equal({"QTY", "NOTE"}, cmd.Parameters.Cast(Of SqlParameter).Select(Function(p) p.ParameterName.TrimStart("@"c).ToUpper()).ToArray())
            ' The value 4 comes from the text box named QTY_TXT.
            Assert.Equal(4, CInt(cmd.Parameters(0).Value))
            ' The size of 20 comes from VARCHAR(20).
            Assert.Equal(20, cmd.Parameters(1).Size)
        End Using
    End Sub

    <Fact> Public Sub PagingBarPagesAQuery()
        Dim g = CType(f.Controls("DGV"), DataGridView), pnl = Add(Of Panel)("PNL")
        g.Columns.Add("ID", "ID")
        ' REPLACE keeps exactly the rows 1 to 5 across repeated runs without key clashes.
        MariaDb("CREATE TABLE IF NOT EXISTS GRIDS_PAGE (ID INT PRIMARY KEY);REPLACE INTO GRIDS_PAGE VALUES (1),(2),(3),(4),(5)")
        ' A page size of 2 over 5 rows gives 3 pages: 2, 2 and 1 rows.
        Dim pg As New NETRC.SqlHelpers._PAGING(New SqlCommand("SELECT ID FROM GRIDS_PAGE"), "ID", 2)
        NETOC.SqlHelper._PAGING.CTL_ATTACH_TO_PANEL(pnl, g, pg)
        ' The bar is the panel's first child, and its buttons, label and page combo are found by
        ' type and text.
        Dim bar = pnl.Controls(0).Controls
        Dim btn = Function(t As String) bar.OfType(Of Button)().First(Function(b) b.Text = t)
        Assert.Equal("of 3 pages", bar.OfType(Of Label)().First().Text)
        ' >> jumps to the last page, which holds only row 5.
        btn(">>").PerformClick()
        Assert.Equal({"5"}, Col(g, "ID"))
        ' < steps back one page to rows 3 and 4, and the page combo then shows 2.
        btn("<").PerformClick()
        Assert.Equal({"3", "4"}, Col(g, "ID"))
        Assert.Equal("2", CStr(bar.OfType(Of ComboBox)().First().SelectedValue))
    End Sub
End Class
