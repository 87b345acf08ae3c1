' Binds WinForms paging controls (first, previous, next and last buttons, a page combo box and a
' label) to a NETRC.SqlHelpers._PAGING handle, and also provides helpers for tab order and for
' hiding and showing tab pages. Each button click asks the handle for a statement, refills the
' grid from it, then moves the combo to the handle's current page. Picking a page in the combo
' asks the handle for that page instead. Handlers are kept per control in BOUND_HANDLERS so that
' binding again swaps them rather than stacking them.
Imports NETLIB.NETCLASS.NETRC
Imports NETLIB.NETCLASS.Toolkit

Partial Public Class NETOC

#Region "SQL"

    Partial Public Class SqlHelper
#Region "PAGING"
        Partial Public Class _PAGING
            ' The handler last attached to each paging control, so that binding again
            ' replaces it instead of adding another one.
            Private Shared ReadOnly BOUND_HANDLERS As New System.Runtime.CompilerServices.ConditionalWeakTable(Of Control, EventHandler)

            ''' <summary>
            ''' Removes and returns the handler stored for the control, or Nothing when none was
            ''' stored, so callers can detach it before storing a new one.
            ''' </summary>
            Private Shared Function CTL_TAKE_HANDLER(ByVal BOUND_CONTROL As Control) As EventHandler
                Dim OLD_HANDLER As EventHandler = Nothing
                If BOUND_HANDLERS.TryGetValue(BOUND_CONTROL, OLD_HANDLER) Then BOUND_HANDLERS.Remove(BOUND_CONTROL)
                Return OLD_HANDLER
            End Function

            ''' <summary>
            ''' Detaches whatever handler this helper stored for the button earlier, then stores and
            ''' attaches the new one, so at most one of these handlers is on the button at a time.
            ''' </summary>
            Private Shared Sub CTL_BIND_CLICK(ByVal BOUND_BUTTON As Button, ByVal CLICK_HANDLER As EventHandler)
                RemoveHandler BOUND_BUTTON.Click, CTL_TAKE_HANDLER(BOUND_BUTTON)
                ' ConditionalWeakTable.Add throws when the key already exists, so this only works
                ' because CTL_TAKE_HANDLER has just removed the button's entry.
                BOUND_HANDLERS.Add(BOUND_BUTTON, CLICK_HANDLER)
                AddHandler BOUND_BUTTON.Click, CLICK_HANDLER
            End Sub

            ''' <summary>
            ''' Every control and the handle must be given; each is checked before any handler is
            ''' touched, so a missing argument leaves earlier bindings as they were.
            ''' OMMIT_FROM_COLUMN_NAME_HEADER is passed unchanged to every grid refill.
            ''' </summary>
            Public Shared Sub CTL_BIND_CONTROLS(ByVal FIRST_BUTTON As Button, ByVal PREV_BUTTON As Button, ByVal NEXT_BUTTON As Button, ByVal LAST_BUTTON As Button, ByVal PAGING_CMB As ComboBox, ByVal PAGING_LBL As Label, ByVal PAGED_DGV As DataGridView, ByVal SQLPAGE_HANDLE As NETRC.SqlHelpers._PAGING, Optional ByVal OMMIT_FROM_COLUMN_NAME_HEADER As String = "")
                If SQLPAGE_HANDLE Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("SQLPAGE_HANDLE", False)))
                If FIRST_BUTTON Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("FIRST_BUTTON", False)))
                If PREV_BUTTON Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("PREV_BUTTON", False)))
                If NEXT_BUTTON Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("NEXT_BUTTON", False)))
                If LAST_BUTTON Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("LAST_BUTTON", False)))
                If PAGING_CMB Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("PAGING_CMB", False)))
                If PAGED_DGV Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("PAGED_DGV", False)))
                If PAGING_LBL Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("PAGING_LBL", False)))
                Try
                    CTL_SET_FIRST_BUTTON(FIRST_BUTTON, PAGING_CMB, PAGED_DGV, SQLPAGE_HANDLE, OMMIT_FROM_COLUMN_NAME_HEADER)
                    CTL_SET_PREV_BUTTON(PREV_BUTTON, PAGING_CMB, PAGED_DGV, SQLPAGE_HANDLE, OMMIT_FROM_COLUMN_NAME_HEADER)
                    CTL_SET_AT_COMBO(PAGING_CMB, PAGED_DGV, SQLPAGE_HANDLE, OMMIT_FROM_COLUMN_NAME_HEADER)
                    CTL_SET_NEXT_BUTTON(NEXT_BUTTON, PAGING_CMB, PAGED_DGV, SQLPAGE_HANDLE, OMMIT_FROM_COLUMN_NAME_HEADER)
                    CTL_SET_LAST_BUTTON(LAST_BUTTON, PAGING_CMB, PAGED_DGV, SQLPAGE_HANDLE, OMMIT_FROM_COLUMN_NAME_HEADER)

                    ' The page count is read once here, so the label does not change if the
                    ' handle's count changes after binding.
                    PAGING_LBL.Text = "of " & SQLPAGE_HANDLE.REF_GET_PAGING & " pages"
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Binds the click that loads the first page; the previous, next and last buttons below
            ''' follow the same steps with a different move call.
            ''' </summary>
            Private Shared Sub CTL_SET_FIRST_BUTTON(ByVal FIRST_BUTTON As Button, ByVal PAGING_CMB As ComboBox, ByVal PAGED_DGV As DataGridView, ByVal SQLPAGE_HANDLE As NETRC.SqlHelpers._PAGING, Optional ByVal OMMIT_FROM_COLUMN_NAME_HEADER As String = "")
                Try
                    CTL_BIND_CLICK(FIRST_BUTTON,
                        Sub(sender As Object, e As EventArgs)
                            ' A Nothing statement leaves the grid and the combo as they were.
                            ' Otherwise the statement is disposed by Using once the grid has been
                            ' filled from it.
                            Using SETUP_STATEMENT = SQLPAGE_HANDLE.REF_MOVE_FIRST
                                If SETUP_STATEMENT IsNot Nothing Then
                                    Call DataGridViewHelpers.CTL_ADD_FROM_QUERY(PAGED_DGV, SETUP_STATEMENT, , , , OMMIT_FROM_COLUMN_NAME_HEADER, False)

                                    ' While the combo is disabled, its SelectedIndexChanged
                                    ' handler exits at once. Moving the combo to the current page
                                    ' therefore does not run a second query for the page just
                                    ' loaded.
                                    PAGING_CMB.Enabled = False
                                    Call ComboBoxHelper.CTL_SET_VALUE(PAGING_CMB, -1, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE)
                                    PAGING_CMB.Enabled = True
                                End If
                            End Using
                        End Sub)
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Same steps as the first-page button, using REF_MOVE_PREV.
            ''' </summary>
            Private Shared Sub CTL_SET_PREV_BUTTON(ByVal PREV_BUTTON As Button, ByVal PAGING_CMB As ComboBox, ByVal PAGED_DGV As DataGridView, ByVal SQLPAGE_HANDLE As NETRC.SqlHelpers._PAGING, Optional ByVal OMMIT_FROM_COLUMN_NAME_HEADER As String = "")
                Try
                    CTL_BIND_CLICK(PREV_BUTTON,
                      Sub(sender As Object, e As EventArgs)
                          Using SETUP_STATEMENT = SQLPAGE_HANDLE.REF_MOVE_PREV
                              If SETUP_STATEMENT IsNot Nothing Then
                                  Call DataGridViewHelpers.CTL_ADD_FROM_QUERY(PAGED_DGV, SETUP_STATEMENT, , , , OMMIT_FROM_COLUMN_NAME_HEADER, False)

                                  PAGING_CMB.Enabled = False
                                  Call ComboBoxHelper.CTL_SET_VALUE(PAGING_CMB, -1, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE)
                                  PAGING_CMB.Enabled = True
                              End If
                          End Using
                      End Sub)
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Rebuilds the combo's list from 1 to the handle's page count and attaches the handler
            ''' that jumps to the chosen page.
            ''' </summary>
            Private Shared Sub CTL_SET_AT_COMBO(ByVal PAGING_CMB As ComboBox, ByVal PAGED_DGV As DataGridView, ByVal SQLPAGE_HANDLE As NETRC.SqlHelpers._PAGING, Optional ByVal OMMIT_FROM_COLUMN_NAME_HEADER As String = "")
                Try
                    ' The old handler is detached before the list is cleared, so clearing the data
                    ' source or items cannot fire a query through it.
                    RemoveHandler PAGING_CMB.SelectedIndexChanged, CTL_TAKE_HANDLER(PAGING_CMB)

                    PAGING_CMB.DataSource = Nothing
                    PAGING_CMB.DataBindings.Clear()
                    PAGING_CMB.Items.Clear()

                    ' Page 1 is always added; the loop then adds 2 through PAGE_COUNT. With a
                    ' count of 3 the list is 1, 2, 3. With a count of 0 or 1 the list holds only
                    ' 1.
                    Dim PAGE_INDEX As Long = 2
                    Dim PAGE_COUNT As Long = SQLPAGE_HANDLE.REF_GET_PAGING

                    ' The first entry is added as the string "1", while later entries are added as
                    ' Long values.
                    Call ComboBoxHelper.CTL_ADD(PAGING_CMB, "1", "1", True, False, False)

                    While PAGE_INDEX <= PAGE_COUNT
                        Call ComboBoxHelper.CTL_ADD(PAGING_CMB, PAGE_INDEX, PAGE_INDEX, True, True, False)
                        PAGE_INDEX += 1
                    End While

                    Dim INDEX_HANDLER As EventHandler =
                           Sub(sender As Object, e As EventArgs)
                               ' The button handlers disable the combo while they move it, which
                               ' makes this handler skip the query.
                               If PAGING_CMB.Enabled = False Then Exit Sub

                               ' When nothing is selected, NVALL supplies "" as the value passed
                               ' to REF_MOVE_AT.
                               Using SETUP_STATEMENT = SQLPAGE_HANDLE.REF_MOVE_AT(VbConversions.NVALL(PAGING_CMB.SelectedValue, ""))
                                   If SETUP_STATEMENT IsNot Nothing Then
                                       Call DataGridViewHelpers.CTL_ADD_FROM_QUERY(PAGED_DGV, SETUP_STATEMENT, , , , OMMIT_FROM_COLUMN_NAME_HEADER, False)
                                   End If
                               End Using
                           End Sub
                    ' The handler is attached only after the list is filled, so filling the list
                    ' runs no query. It is stored so that the next bind can detach it.
                    BOUND_HANDLERS.Add(PAGING_CMB, INDEX_HANDLER)
                    AddHandler PAGING_CMB.SelectedIndexChanged, INDEX_HANDLER
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Same steps as the first-page button, using REF_MOVE_NEXT.
            ''' </summary>
            Private Shared Sub CTL_SET_NEXT_BUTTON(ByVal NEXT_BUTTON As Button, ByVal PAGING_CMB As ComboBox, ByVal PAGED_DGV As DataGridView, ByVal SQLPAGE_HANDLE As NETRC.SqlHelpers._PAGING, Optional ByVal OMMIT_FROM_COLUMN_NAME_HEADER As String = "")
                Try
                    CTL_BIND_CLICK(NEXT_BUTTON,
                     Sub(sender As Object, e As EventArgs)
                         Using SETUP_STATEMENT = SQLPAGE_HANDLE.REF_MOVE_NEXT
                             If SETUP_STATEMENT IsNot Nothing Then
                                 Call DataGridViewHelpers.CTL_ADD_FROM_QUERY(PAGED_DGV, SETUP_STATEMENT, , , , OMMIT_FROM_COLUMN_NAME_HEADER, False)

                                 PAGING_CMB.Enabled = False
                                 Call ComboBoxHelper.CTL_SET_VALUE(PAGING_CMB, -1, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE)
                                 PAGING_CMB.Enabled = True
                             End If
                         End Using
                     End Sub)
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub

            ''' <summary>
            ''' Same steps as the first-page button, using REF_MOVE_LAST.
            ''' </summary>
            Private Shared Sub CTL_SET_LAST_BUTTON(ByVal LAST_BUTTON As Button, ByVal PAGING_CMB As ComboBox, ByVal PAGED_DGV As DataGridView, ByVal SQLPAGE_HANDLE As NETRC.SqlHelpers._PAGING, Optional ByVal OMMIT_FROM_COLUMN_NAME_HEADER As String = "")
                Try
                    CTL_BIND_CLICK(LAST_BUTTON,
                      Sub(sender As Object, e As EventArgs)
                          Using SETUP_STATEMENT = SQLPAGE_HANDLE.REF_MOVE_LAST
                              If SETUP_STATEMENT IsNot Nothing Then
                                  Call DataGridViewHelpers.CTL_ADD_FROM_QUERY(PAGED_DGV, SETUP_STATEMENT, , , , OMMIT_FROM_COLUMN_NAME_HEADER, False)

                                  PAGING_CMB.Enabled = False
                                  Call ComboBoxHelper.CTL_SET_VALUE(PAGING_CMB, -1, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE, SQLPAGE_HANDLE.REF_GET_CURRENT_PAGE)
                                  PAGING_CMB.Enabled = True
                              End If
                          End Using
                      End Sub)
                Catch ex As Exception
                    Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Sub
        End Class
#End Region

    End Class

#End Region

#Region "TAB_INDEX"
    Public Class _TAB_INDEX
        ''' <summary>
        ''' Recursively removes every descendant control from tab navigation and sets its TabIndex
        ''' to 10000. CTL_SET_GROUPED_TAB_INDEX reads 10000 or more as "not yet assigned".
        ''' </summary>
        Public Shared Sub CTL_DISABLE_TAB_INDEX(ByVal SET_FORM As Control)
            For Each CHILD As Control In SET_FORM.Controls
                CHILD.TabStop = False
                CHILD.TabIndex = 10000

                If CHILD.HasChildren = True Then
                    CTL_DISABLE_TAB_INDEX(CHILD)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Gives the control SET_INDEX if it is still unassigned, then climbs through its
        ''' containers up to the form. Each unassigned container gets the same index, and the climb
        ''' stops at the first one that already has an index. Example: two text boxes in one panel
        ''' listed at 0 and 1 make the panel 0, and the second box then leaves it at 0.
        ''' </summary>
        Private Shared Sub CTL_SET_GROUPED_TAB_INDEX(ByVal SRC_CONTROL As Control, ByVal PARENT_FORM As Form, ByVal SET_INDEX As Integer)
            If SRC_CONTROL.TabIndex >= 10000 Then SRC_CONTROL.TabIndex = SET_INDEX
            ' The form itself is never given an index.
            If SRC_CONTROL.Parent IsNot Nothing And SRC_CONTROL.Parent IsNot PARENT_FORM Then
                If SRC_CONTROL.Parent.TabIndex < 10000 Then
                    Exit Sub
                Else
                    CTL_SET_GROUPED_TAB_INDEX(SRC_CONTROL.Parent, PARENT_FORM, SET_INDEX)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Assigns each listed control its array position as tab index and makes it a tab stop.
        ''' Controls whose TabIndex is already below 10000 keep it, so CTL_DISABLE_TAB_INDEX must
        ''' run first for the array order to apply. FORM_CONTROLS_COUNT must not exceed the array
        ''' length.
        ''' </summary>
        Public Shared Sub CTL_REARRANGE_TAB_INDEX(ByVal SRC_FORM_CONTROL As Form, ByVal FORM_CONTROLS() As Control, ByVal FORM_CONTROLS_COUNT As Integer)
            For i As Integer = 0 To FORM_CONTROLS_COUNT - 1
                CTL_SET_GROUPED_TAB_INDEX(FORM_CONTROLS(i), SRC_FORM_CONTROL, i)
                FORM_CONTROLS(i).TabStop = True
            Next
        End Sub

        ''' <summary>
        ''' Moves focus from the given control to the next visible and enabled control in
        ''' FORM_CONTROLS, wrapping to the start of the array. Problems are logged at MODERATE level
        ''' and leave focus unchanged instead of throwing.
        ''' </summary>
        Public Shared Sub CTL_MANUAL_TAB_INDEX(ByVal SRC_CONTROL_OBJ As Object, ByVal SRC_FORM_CONTROL As Form, ByVal FORM_CONTROLS() As Control, ByVal FORM_CONTROLS_COUNT As Integer)
            If SRC_CONTROL_OBJ Is Nothing Or SRC_FORM_CONTROL Is Nothing Or FORM_CONTROLS_COUNT = 0 Then
                Call Logger.VAR_REPORT_ERROR("TabIndex is not properly setup", eLOG_LEVEL.MODERATE, False)
                Exit Sub
            End If

            ' The conversion throws when SRC_CONTROL_OBJ is not a Control.
            Dim SCR_CONTROL As Control = SRC_CONTROL_OBJ
            Dim SRC_CONTROL_INDEX As Integer

            ' Linear search by reference. The index starts at 0 and ends at FORM_CONTROLS_COUNT
            ' when the control is not listed.
            While SRC_CONTROL_INDEX < FORM_CONTROLS_COUNT
                If SCR_CONTROL Is FORM_CONTROLS(SRC_CONTROL_INDEX) Then
                    Exit While
                End If

                SRC_CONTROL_INDEX += 1
            End While

            If SRC_CONTROL_INDEX >= FORM_CONTROLS_COUNT Then
                Call Logger.VAR_REPORT_ERROR("TabIndex: " & SRC_FORM_CONTROL.Name & " failed" & vbNewLine & "Unrecognized control", eLOG_LEVEL.MODERATE, False)
                Exit Sub
            End If

            ' The search starts at the entry after the source control. With a count of 3 and the
            ' source at index 2, it starts at 3, which wraps to 0.
            SRC_CONTROL_INDEX += 1

            If SRC_CONTROL_INDEX >= FORM_CONTROLS_COUNT Then SRC_CONTROL_INDEX = 0
            ' Skips hidden or disabled entries and wraps around the array as it goes.
            While Not FORM_CONTROLS(SRC_CONTROL_INDEX).Visible Or Not FORM_CONTROLS(SRC_CONTROL_INDEX).Enabled
                SRC_CONTROL_INDEX += 1

                If SRC_CONTROL_INDEX >= FORM_CONTROLS_COUNT Then
                    SRC_CONTROL_INDEX = 0
                End If
                ' Coming back around to the source means no other control can take focus, so the
                ' search stops here and does not spin forever.
                If SCR_CONTROL Is FORM_CONTROLS(SRC_CONTROL_INDEX) Then
                    Call Logger.VAR_REPORT_ERROR("TabIndex: " & SRC_FORM_CONTROL.Name & " failed" & vbNewLine & "There's no available controls to focus", eLOG_LEVEL.MODERATE, False)
                    Exit Sub
                End If
            End While

            FORM_CONTROLS(SRC_CONTROL_INDEX).Focus()
        End Sub
    End Class
#End Region

#Region "TAB"
    Public Class _TAB

        ''' <summary>
        ''' Hides a page by removing it from the control, or shows it by inserting it again. By
        ''' default the page's Tag records its position, so a hidden page comes back where it was.
        ''' </summary>
        Public Shared Sub CTL_VISIBLE(ByVal TAB_CONTROL As TabControl, ByVal TAB_PAGE As TabPage, ByVal SET_VISIBLE As Boolean, Optional ByVal STORE_PAGE_INDEX_TO_TAG As Boolean = True, Optional ByVal TAB_INDEX As Integer = Int32.MaxValue)
            If TAB_CONTROL Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("TAB_CONTROL", False)))
            If TAB_PAGE Is Nothing Then Throw _ERROR.VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(_ERROR.VAR_NULL_REFERENCE_EXCEPTION("TAB_PAGE", False)))
            ' Showing requires Tag to hold an Integer, even when STORE_PAGE_INDEX_TO_TAG is False
            ' and TAB_INDEX is given.
            If SET_VISIBLE Then If TypeOf (TAB_PAGE.Tag) IsNot Integer Then Throw _ERROR.VAR_RAISERROR(Of ArgumentException)(New ArgumentException(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("TAB_PAGE.Tag", False)))


            Try
                If SET_VISIBLE Then
                    If STORE_PAGE_INDEX_TO_TAG Then
                        ' The Tag holds the position the page had when it was hidden, so
                        ' showing it puts it back in the same place, or at the end when fewer
                        ' pages remain.
                        TAB_INDEX = TAB_PAGE.Tag
                    End If
                    ' The index is capped at the current page count, so the page goes at the end
                    ' when fewer pages remain. Example: Tag 4 with 2 pages present inserts at 2.
                    ' The default Int32.MaxValue always appends.
                    If TAB_INDEX > TAB_CONTROL.TabCount Then
                        TAB_INDEX = TAB_CONTROL.TabCount
                    End If

                    TAB_CONTROL.TabPages.Insert(TAB_INDEX, TAB_PAGE)
                Else
                    ' The page is looked up by its Name. Hiding a page that is not in the control
                    ' changes nothing, including its Tag.
                    If TAB_CONTROL.TabPages.ContainsKey(TAB_PAGE.Name) = True Then
                        If STORE_PAGE_INDEX_TO_TAG Then
                            ' The index is taken before the removal, while the page still holds
                            ' its position.
                            TAB_PAGE.Tag = TAB_CONTROL.TabPages.IndexOf(TAB_PAGE)
                        End If

                        TAB_CONTROL.TabPages.Remove(TAB_PAGE)
                    End If
                End If
            Catch ex As Exception
                Call Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

    End Class
#End Region

#Region "TEXT_BOX"
    Partial Public Class _TEXT_BOX

    End Class
#End Region
End Class
