''' <summary>
''' Drives NETOC helpers for text boxes, colour animations, layout and tab order, control names,
''' fonts and date presets on real forms, one scenario per test. Each test creates its form and
''' controls in a Using block, shows the form, calls the helpers and asserts on the controls' state
''' afterwards. Effects that land only once the message loop runs are awaited through NetocUi.PUMP
''' with a condition. NETSET.BACKGROUND_MODE is shared state, so the one test here that changes it
''' puts the old value back in a Finally block.
''' </summary>
Public Class NetocLayoutTests

    <Fact>
    Public Sub TextBox_TabsNumbersFocusAndFormat()
        ' A's MaxLength of 3 matters for the focus step below, and M is the only multiline box.
        Using F As New Form, A As New TextBox With {.MaxLength = 3}, B As New TextBox, M As New TextBox With {.Multiline = True}
            F.Controls.AddRange({A, B, M})
            F.Show()
            ' every selected line is indented, and the lines stay split as they were
            M.Text = "one" & vbCrLf & "two"
            M.SelectAll()
            ' With both lines selected, Tab indents each line and the call reports True; the new
            ' text is waited for before the lines are checked.
            Assert.True(NETOC._TEXT_BOX.CTL_MULTITAB(M, New KeyEventArgs(Keys.Tab)))
            Assert.True(NetocUi.PUMP(Function() M.Text.StartsWith(vbTab)))
            Assert.Equal({vbTab & "one", vbTab & "two"}, M.Lines)
            ' On the single-line A the call returns False.
            Assert.False(NETOC._TEXT_BOX.CTL_MULTITAB(A, New KeyEventArgs(Keys.Tab)))

            Dim LETTER As New KeyPressEventArgs("x"c), DIGIT As New KeyPressEventArgs("7"c)
            ' A letter is rejected by returning False and setting Handled, so the key is dropped;
            ' a digit returns True and leaves Handled False.
            Assert.False(NETOC._TEXT_BOX.CTL_NUMBER_ONLY(A, LETTER))
            Assert.True(LETTER.Handled)
            Assert.True(NETOC._TEXT_BOX.CTL_NUMBER_ONLY(A, DIGIT))
            Assert.False(DIGIT.Handled)

            ' "abc" fills A up to its MaxLength of 3, and the call then moves focus to B, the next
            ' control.
            A.Text = "abc"
            A.Select()
            NETOC._TEXT_BOX.CTL_AUTO_SELECT_NEXT_CONTROL(A)
            Assert.Same(B, F.ActiveControl)

            B.Text = "  hello  "
            ' Trim leaves "hello", and select-all then selects the whole text.
            NETOC._TEXT_BOX.CTL_TRIM(B)
            NETOC._TEXT_BOX.CTL_SELECT_ALL(B)
            Assert.Equal("hello", B.SelectedText)
            B.Text = "1234.5"
            NETOC._TEXT_BOX.CTL_CFORMAT(B)
            ' The expected text is built with the same VbConversions calls, so the check follows
            ' whatever format CFORMAT produces.
            Assert.Equal(CStr(VbConversions.CFORMAT(VbConversions.NVAL("1234.5"))), B.Text)
            Assert.True(B.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TextBox_ValidateRules()
        Using F As New Form, B As New TextBox, EP As New ErrorProvider
            F.Controls.Add(B)
            B.Text = "ab"
            ' A failing rule with an ErrorProvider sets an error message on the box.
            Assert.False(NETOC._TEXT_BOX.CTL_VALIDATE(B, "Code", EP, False, MIN_LENGTH:=3))
            Assert.NotEqual("", EP.GetError(B))
            B.Text = " 12 "
            ' The value is trimmed in the box even though 12 is above the maximum of 10 and the
            ' check fails.
            Assert.False(NETOC._TEXT_BOX.CTL_VALIDATE(B, "Qty", Nothing, False, MIN_VALUE:=1, MAX_VALUE:=10))
            Assert.Equal("12", B.Text)
            B.Text = ""
            ' An empty box fails with no other rule given.
            Assert.False(NETOC._TEXT_BOX.CTL_VALIDATE(B, "Name", Nothing, False))
            B.Text = "c"
            ' Each rule fails on its own: "c" is not on the whitelist, and "a" is on the list of
            ' values that may not be used.
            Assert.False(NETOC._TEXT_BOX.CTL_VALIDATE(B, "Kind", Nothing, False, LEGIT_VALUE_WHITELIST:={"a", "b"}))
            B.Text = "a"
            Assert.False(NETOC._TEXT_BOX.CTL_VALIDATE(B, "Kind", Nothing, False, ILLEGIT_VALUE_UNIQUELIST:={"a"}))
            ' "a" passes a maximum length of 1 and the whitelist.
            Assert.True(NETOC._TEXT_BOX.CTL_VALIDATE(B, "Kind", Nothing, False, MAX_LENGTH:=1, LEGIT_VALUE_WHITELIST:={"a", "b"}))
        End Using
    End Sub

    <Fact>
    Public Sub Animation_BlinksEndWithBaseColourAndCallback()
        Using F As New Form, P As New Panel With {.BackColor = Color.Navy}, G As New DataGridView With {.AllowUserToAddRows = False}
            F.Controls.AddRange({P, G})
            G.Columns.Add("A", "A")
            G.Rows.Add("x")
            G.Rows(0).DefaultCellStyle.ForeColor = Color.Black
            F.Show()
            Dim DONE As String = ""
            ' The same mapped array is forwarded to both callbacks, which read its ID "7" back.
            Dim FORWARD As New Toolkit._ARRAY.MAPPED_ARRAY("FORWARD", 10)
            FORWARD.VAR_ADD("ID", "7")
            NETOC._ANIMATION.CTL_BLINK_BACKCOLOR(P, Color.Yellow, 100, 1, Sub(MAP) DONE &= "P" & MAP.VAR_READ("ID"), FORWARD)
            NETOC._ANIMATION.CTL_BLINK_FORECOLOR(G.Rows(0), Color.Red, 100, 1, Sub(MAP) DONE &= "R" & MAP.VAR_READ("ID"), FORWARD)
            ' Each callback appends two characters, so a length of 4 means both have run; the wait
            ' is allowed up to 10000.
            Assert.True(NetocUi.PUMP(Function() DONE.Length >= 4, 10000), "callbacks: " & DONE)
            Assert.Contains("P7", DONE)
            Assert.Contains("R7", DONE)
            ' Colours are compared by ARGB because Color equality also compares how the colour was
            ' named.
            Assert.Equal(Color.Navy.ToArgb, P.BackColor.ToArgb)
            Assert.Equal(Color.Black.ToArgb, G.Rows(0).DefaultCellStyle.ForeColor.ToArgb)
            ' a row blink needs at least one blink
            Assert.ThrowsAny(Of Exception)(Sub() NETOC._ANIMATION.CTL_BLINK_FORECOLOR(G.Rows(0), Color.Red, 50, 0))
        End Using
    End Sub

    <Fact>
    Public Sub Layout_CoordinatesPanelsTabsAndNames()
        Using F As New Form, GB As New GroupBox With {.Left = 5, .Top = 7}, PN As New Panel With {.Left = 20, .Top = 11},
              T As New TextBox With {.Left = 10, .Top = 3, .Name = "TXT_CODE"}, NEXT_BOX As New TextBox With {.Name = "NAME_LBL"}
            PN.Controls.Add(T)
            GB.Controls.Add(PN)
            F.Controls.AddRange({GB, NEXT_BOX})
            F.Show()
            ' The absolute position adds Left and Top up through the parents: X = 10 + 20 + 5 = 35
            ' and Y = 3 + 11 + 7 = 21.
            Assert.Equal(35, NETOC._COORD.CTL_GET_ABSOLUTE_POSITION_X(T))
            Assert.Equal(21, NETOC._COORD.CTL_GET_ABSOLUTE_POSITION_Y(T))
            Dim WAS_BACKGROUND = NETSET.BACKGROUND_MODE
            NETSET.BACKGROUND_MODE = True
            Try
                ' A control with no parent gives 0 in background mode.
                Assert.Equal(0, NETOC._COORD.CTL_GET_ABSOLUTE_POSITION_X(New Label))
            Finally
                NETSET.BACKGROUND_MODE = WAS_BACKGROUND
            End Try

            Assert.Equal(New Control() {T}, NETOC._PANEL.CTL_CONTROLS(PN))
            ' Name lookup ignores case, and NAME_LBL sits on the form, not in PN.
            Assert.True(NETOC._PANEL.CTL_CONTAINS(PN, "txt_code"))
            Assert.False(NETOC._PANEL.CTL_CONTAINS(PN, "NAME_LBL"))
            Using P1 As New Panel, P2 As New Panel, L1 As New Label, L2 As New Label, L3 As New Label
                P1.Controls.Add(L1)
                P2.Controls.AddRange({L2, L3})
                ' The contents swap whole: L1 moves to P2, and L2 and L3 move to P1.
                NETOC._PANEL.CTL_SWITCH_CONTENTS(P1, P2)
                Assert.Same(P2, L1.Parent)
                Assert.Equal(2, P1.Controls.Count)
            End Using
            Using TL As New TableLayoutPanel With {.ColumnCount = 2}
                TL.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 10))
                ' The column's absolute width of 10 is replaced by a 40 percent width.
                NETOC._PANEL.CTL_CHANGE_COLUMN_SIZE(TL, 0, 40, True)
                Assert.Equal(SizeType.Percent, TL.ColumnStyles(0).SizeType)
                Assert.Equal(40.0F, TL.ColumnStyles(0).Width)
            End Using

            Using TC As New TabControl, T1 As New TabPage With {.Name = "T1"}, T2 As New TabPage With {.Name = "T2"}
                TC.TabPages.AddRange({T1, T2})
                ' Hiding removes the page from TabPages, and showing puts it back at its old index
                ' 0.
                NETOC._TAB.CTL_VISIBLE(TC, T1, False)
                Assert.Equal(1, TC.TabCount)
                NETOC._TAB.CTL_VISIBLE(TC, T1, True)
                Assert.Same(T1, TC.TabPages(0))
            End Using

            ' Disabling turns TabStop off and pushes containers to TabIndex 10000.
            NETOC._TAB_INDEX.CTL_DISABLE_TAB_INDEX(F)
            Assert.False(T.TabStop)
            Assert.Equal(10000, PN.TabIndex)
            ' Rearranging restores TabStop on the listed controls and gives T and its group box
            ' TabIndex 1.
            NETOC._TAB_INDEX.CTL_REARRANGE_TAB_INDEX(F, {NEXT_BOX, T}, 2)
            Assert.Equal(1, T.TabIndex)
            Assert.Equal(1, GB.TabIndex)
            Assert.True(T.TabStop)
            NETOC._TAB_INDEX.CTL_MANUAL_TAB_INDEX(T, F, {NEXT_BOX, T}, 2)
            ' The focus change shows up only after messages are pumped.
            Assert.True(NetocUi.PUMP(Function() F.ActiveControl Is NEXT_BOX))

            Assert.True(NETOC._COMMON.CTL_IS_NAME_HAS_EXTENSION(T))
            Assert.False(NETOC._COMMON.CTL_IS_NAME_HAS_EXTENSION("CODE"))
            ' The extension is dropped whether it leads, as TXT_ in TXT_CODE, or trails, as _LBL
            ' in NAME_LBL.
            Assert.Equal("CODE", NETOC._COMMON.CTL_REMOVE_NAME_EXTENSION(T))
            Assert.Equal("NAME", NETOC._COMMON.CTL_REMOVE_NAME_EXTENSION("NAME_LBL"))
            ' The search looks only at direct children: T sits in PN, not directly in GB.
            Assert.True(NETOC._COMMON.CTL_CONTAINS(PN, "TXT_CODE"))
            Assert.False(NETOC._COMMON.CTL_CONTAINS(GB, "TXT_CODE"))
            ' A size text of "+2" is added to the base font's 9 points, giving 11, and the style
            ' becomes Bold.
            Dim BIGGER = NETOC._COMMON.CTL_PREPARE_FONT(T, New Font("Arial", 9), Nothing, "+2", FontStyle.Bold)
            Assert.Equal(11.0F, BIGGER.Size)
            Assert.True(BIGGER.Bold)
        End Using
    End Sub

    <Fact>
    Public Sub DateSet_PresetsFillPickers()
        Using F As New Form, CB As New ComboBox, D1 As New DateTimePicker, D2 As New DateTimePicker
            F.Controls.AddRange({CB, D1, D2})
            F.Show()
            ' the list can be built again over its own bound items
            NETOC.DateColumnConverter._DATESET.CTL_CREATE_LIST(CB)
            ' Building the list a second time still gives 11 items, with "3" selected.
            NETOC.DateColumnConverter._DATESET.CTL_CREATE_LIST(CB)
            Assert.Equal(11, CB.Items.Count)
            Assert.Equal("3", CStr(CB.SelectedValue))

            Dim TODAY As Date = Date.Today
            NETOC.DateColumnConverter._DATESET.CTL_DATESET_ASSIGN(D1, D2, Nothing, NETOC.DateColumnConverter._DATESET.FLAG_TODAY)
            ' Today runs from midnight to one tick before the next midnight.
            Assert.Equal(TODAY, D1.Value)
            Assert.Equal(TODAY.AddDays(1).AddTicks(-1), D2.Value)
            NETOC.DateColumnConverter._DATESET.CTL_DATESET_ASSIGN(D1, D2, Nothing, NETOC.DateColumnConverter._DATESET.FLAG_THIS_WEEK)
            ' The week starts on Sunday and contains the present moment.
            Assert.Equal(DayOfWeek.Sunday, D1.Value.DayOfWeek)
            Assert.InRange(Date.Now, D1.Value, D2.Value)
            NETOC.DateColumnConverter._DATESET.CTL_DATESET_ASSIGN(D1, D2, Nothing, NETOC.DateColumnConverter._DATESET.FLAG_THIS_MONTH)
            Assert.Equal(New Date(TODAY.Year, TODAY.Month, 1), D1.Value.Date)

            ' the combo's choice wins over the flag
            CB.SelectedValue = CStr(NETOC.DateColumnConverter._DATESET.FLAG_LAST_YEAR)
            NETOC.DateColumnConverter._DATESET.CTL_DATESET_ASSIGN(D1, D2, CB, NETOC.DateColumnConverter._DATESET.FLAG_TODAY)
            ' Last year runs from 1 January to 31 December of the year before.
            Assert.Equal(New Date(TODAY.Year - 1, 1, 1), D1.Value.Date)
            Assert.Equal(New Date(TODAY.Year - 1, 12, 31), D2.Value.Date)
            ' a disabled combo changes nothing
            CB.SelectedValue = CStr(NETOC.DateColumnConverter._DATESET.FLAG_ANY_DATE)
            CB.Enabled = False
            NETOC.DateColumnConverter._DATESET.CTL_DATESET_ASSIGN(D1, D2, CB)
            Assert.Equal(New Date(TODAY.Year - 1, 1, 1), D1.Value.Date)
            ' With neither a combo nor a flag, the call throws.
            Assert.ThrowsAny(Of Exception)(Sub() NETOC.DateColumnConverter._DATESET.CTL_DATESET_ASSIGN(D1, D2))

            ' A date below the picker's MinDate is set to MinDate instead of throwing, as the
            ' Value setter alone would do.
            NETOC.DateColumnConverter.CTL_SET_VALUE(D1, New Date(1700, 1, 1))
            Assert.Equal(D1.MinDate, D1.Value)
        End Using
    End Sub

End Class
