' Shared helpers that act on a WinForms TextBox from its key events and validation: one turns a
' Tab over a multiline selection into per-line indentation, one drops non-digit key presses, one
' moves focus when MaxLength is reached, and others rewrite the text through VbConversions or
' Toolkit.StringHelper.VAR_FIX. CTL_VALIDATE runs ordered length, blank, range and list checks and
' stops at the first failure, which focuses the box and fills an optional ErrorProvider. Most
' helpers check their argument with VAR_VALIDATE_NULL, log any exception through Toolkit.Logger
' and rethrow it, while CTL_VALIDATE logs and returns False instead. No state is kept between
' calls.
Partial Public Class NETOC
  Partial Public Class _TEXT_BOX
    ''' <summary>
    ''' Returns True only when Tab is pressed over a non-blank selection in a multiline box; a
    ''' single-line box is reported as an error and the function exits with the default False.
    ''' </summary>
    Public Shared Function CTL_MULTITAB(TEXTBOX_CONTROL As TextBox, e As KeyEventArgs) As Boolean
      Dim CONTROL As TextBox = TEXTBOX_CONTROL
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL, "TEXTBOX_CONTROL")

      If Not CONTROL.Multiline Then Call Toolkit.Logger.VAR_REPORT_ERROR(New Exception("Cannot apply MULTITAB for single line textbox.")) : Exit Function

      Try
        If e.KeyCode = Keys.Tab AndAlso Not Toolkit.StringHelper.VAR_IS_BLANK(CONTROL.SelectedText, False) Then
          Dim ORIGINAL_TEXT As String = CONTROL.SelectedText
          ' Each selected line becomes one array element; for a selection "a" & vbNewLine & "b"
          ' the loop below builds vbTab & "a" & vbNewLine & vbTab & "b".
          Dim SPLIT() As String = ORIGINAL_TEXT.Split({vbNewLine}, StringSplitOptions.None)

          Dim FIX_SELECTION_START As Integer = CONTROL.SelectionStart
          Dim FIX_NEW_TEXT As String = ""

          ' Text before and after the selection is kept unchanged; with Text of length 10,
          ' SelectionStart 2 and SelectionLength 3, the prefix takes 2 characters and the suffix
          ' takes 10 - (2 + 3) = 5.
          Dim FIX_PRE_TEXT As String = Toolkit.StringHelper.VAR_LEFT(CONTROL.Text, CONTROL.SelectionStart)
          Dim FIX_POST_TEXT As String = Toolkit.StringHelper.VAR_RIGHT(CONTROL.Text, CONTROL.TextLength - (CONTROL.SelectionStart + CONTROL.SelectionLength))

          Dim COUNTER As Integer = 0
          If Toolkit._ARRAY.VAR_EMPTY(SPLIT) Then SPLIT = {CONTROL.SelectedText}
          Do While SPLIT.Count > COUNTER
            SPLIT(COUNTER) = Toolkit.StringHelper.VAR_REPLACE(SPLIT(COUNTER), vbNewLine, "") 'Remove all New Line Character
            ' The first line gets only a leading tab, and later lines are joined with a newline
            ' before their tab, so no newline is added at the start or end.
            If Toolkit.StringHelper.VAR_IS_BLANK(FIX_NEW_TEXT) Then
              FIX_NEW_TEXT &= vbTab & SPLIT(COUNTER)
            Else
              FIX_NEW_TEXT &= vbNewLine & vbTab & SPLIT(COUNTER)
            End If
            COUNTER += 1
          Loop

          ' The text rewrite, focus and caret placement are passed as a lambda to REF_POST_DELAYED
          ' along with 16 and the owning form rather than applied directly; the lambda puts the
          ' caret back at the old selection start with nothing selected and scrolls to it.
          Call NETRC._THREAD.REF_POST_DELAYED(
          Sub()
            CONTROL.Text = FIX_PRE_TEXT & FIX_NEW_TEXT & FIX_POST_TEXT
            CONTROL.Focus()
            CONTROL.SelectionStart = FIX_SELECTION_START
            CONTROL.SelectionLength = 0
            CONTROL.ScrollToCaret()
          End Sub, 16, CONTROL.FindForm)

          Return True
        Else
          Return False
        End If
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Function
    ''' <summary>
    ''' Meant for KeyPress: digits 0 to 9 and Chr(8), the backspace code, pass through and return
    ''' True; any other character is marked Handled so the TextBox ignores it, and False is
    ''' returned.
    ''' </summary>
    Public Shared Function CTL_NUMBER_ONLY(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) As Boolean
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(e, "e")
      Try
        ' The empty Then branch is the accept path; only the Else branch acts.
        If e.KeyChar = "0" OrElse
           e.KeyChar = "1" OrElse
           e.KeyChar = "2" OrElse
           e.KeyChar = "3" OrElse
           e.KeyChar = "4" OrElse
           e.KeyChar = "5" OrElse
           e.KeyChar = "6" OrElse
           e.KeyChar = "7" OrElse
           e.KeyChar = "8" OrElse
           e.KeyChar = "9" OrElse
           e.KeyChar = Chr(8) Then
        Else
          e.Handled = True
          Return False
        End If
        Return True
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Function
    ''' <summary>
    ''' Once the text length reaches MaxLength the form moves focus forward in tab order, counting
    ''' only tab stops, descending into nested containers and wrapping past the last control.
    ''' </summary>
    Public Shared Sub CTL_AUTO_SELECT_NEXT_CONTROL(TEXTBOX_CONTROL As TextBox)
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        If Len(TEXTBOX_CONTROL.Text) >= TEXTBOX_CONTROL.MaxLength Then
          TEXTBOX_CONTROL.FindForm.SelectNextControl(TEXTBOX_CONTROL, True, True, True, True)
        End If
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Sub
    ''' <summary>
    ''' Sets the selection to cover the whole text; unlike the other helpers it does no null check
    ''' and has no logging wrapper.
    ''' </summary>
    Public Shared Sub CTL_SELECT_ALL(TEXTBOX_CONTROL As TextBox)
      With TEXTBOX_CONTROL
        .SelectionStart = 0
        .SelectionLength = Len(.Text)
        .SelectAll()
      End With
    End Sub
    Public Shared Sub CTL_TRIM(TEXTBOX_CONTROL As TextBox)
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        ' The Text is replaced with whatever VAR_FIX returns for it.
        TEXTBOX_CONTROL.Text = Toolkit.StringHelper.VAR_FIX(TEXTBOX_CONTROL.Text)
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Sub

    Public Shared Sub CTL_NVAL(TEXTBOX_CONTROL As TextBox)
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        ' The box is disabled while its Text is replaced by the VbConversions.NVAL result and is
        ' enabled again afterwards; CTL_CFORMAT, CTL_NVALI, CTL_NVALL and CTL_NVALB follow the
        ' same pattern with their own conversion.
        TEXTBOX_CONTROL.Enabled = False
        TEXTBOX_CONTROL.Text = VbConversions.NVAL(TEXTBOX_CONTROL.Text)
        TEXTBOX_CONTROL.Enabled = True
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Sub
    Public Shared Sub CTL_CFORMAT(TEXTBOX_CONTROL As TextBox)
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        TEXTBOX_CONTROL.Enabled = False
        ' The text is first passed through NVAL, and that result is then formatted by CFORMAT.
        TEXTBOX_CONTROL.Text = VbConversions.CFORMAT(VbConversions.NVAL(TEXTBOX_CONTROL.Text))
        TEXTBOX_CONTROL.Enabled = True
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Sub
    Public Shared Sub CTL_NVALI(TEXTBOX_CONTROL As TextBox)
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        TEXTBOX_CONTROL.Enabled = False
        TEXTBOX_CONTROL.Text = VbConversions.NVALI(TEXTBOX_CONTROL.Text)
        TEXTBOX_CONTROL.Enabled = True
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Sub
    Public Shared Sub CTL_NVALL(TEXTBOX_CONTROL As TextBox)
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        TEXTBOX_CONTROL.Enabled = False
        TEXTBOX_CONTROL.Text = VbConversions.NVALL(TEXTBOX_CONTROL.Text)
        TEXTBOX_CONTROL.Enabled = True
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Sub
    Public Shared Sub CTL_NVALB(TEXTBOX_CONTROL As TextBox)
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        TEXTBOX_CONTROL.Enabled = False
        TEXTBOX_CONTROL.Text = VbConversions.NVALB(TEXTBOX_CONTROL.Text)
        TEXTBOX_CONTROL.Enabled = True
      Catch ex As Exception
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex)
        Throw ex
      End Try
    End Sub


    ''' <summary>
    ''' Checks run in a fixed order and the first failure decides the message: minimum length,
    ''' maximum length, blank text, minimum value, maximum value, whitelist, then uniquelist. A
    ''' length of -1 and the Double.MinValue and Double.MaxValue defaults switch a check off.
    ''' Returns True only when every active check passes.
    ''' </summary>
    Public Shared Function CTL_VALIDATE(TEXTBOX_CONTROL As TextBox,
                                    REFERENCE_NAME As String,
                                    Optional ERROR_PROVIDER As ErrorProvider = Nothing,
                                    Optional SHOW_ALERT As Boolean = True,
                                    Optional MIN_LENGTH As Integer = -1,
                                    Optional MAX_LENGTH As Integer = -1,
                                    Optional MIN_VALUE As Double = Double.MinValue,
                                    Optional MAX_VALUE As Double = Double.MaxValue,
                                    Optional LEGIT_VALUE_WHITELIST() As String = Nothing,
                                    Optional ILLEGIT_VALUE_UNIQUELIST() As String = Nothing,
                                    Optional USE_IS_BLANK_VALIDATION As Boolean = True,
                                    Optional AUTO_TRIM As Boolean = True,
                                    Optional AUTO_FOCUS_ON_ERROR As Boolean = True) As Boolean
      ' This call sits outside the Try, so anything it raises reaches the caller instead of being
      ' turned into False.
      Call Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TEXTBOX_CONTROL, "TEXTBOX_CONTROL")
      Try
        Dim NEW_ERROR As String = ""
        ' With AUTO_TRIM the box's own Text is rewritten before checking, so the user sees the
        ' VAR_FIX result even if validation fails.
        If AUTO_TRIM Then TEXTBOX_CONTROL.Text = Toolkit.StringHelper.VAR_FIX(TEXTBOX_CONTROL.Text)
        If MIN_LENGTH >= 0 AndAlso Len(TEXTBOX_CONTROL.Text) < MIN_LENGTH Then
          ' When only a minimum is set, the message reports 32000 as the upper bound; for
          ' MIN_LENGTH 3 and text "ab", length 2 is below 3 and the error names the range 3 to
          ' 32000.
          If MAX_LENGTH < 0 Then MAX_LENGTH = 32000
          NEW_ERROR = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_LENGTH(REFERENCE_NAME, MIN_LENGTH, MAX_LENGTH, SHOW_ALERT)
        ElseIf MAX_LENGTH >= 0 AndAlso Len(TEXTBOX_CONTROL.Text) > MAX_LENGTH Then
          ' Likewise, a maximum-only check reports 0 as the lower bound.
          If MIN_LENGTH < 0 Then MIN_LENGTH = 0
          NEW_ERROR = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_LENGTH(REFERENCE_NAME, MIN_LENGTH, MAX_LENGTH, SHOW_ALERT)
        ElseIf USE_IS_BLANK_VALIDATION AndAlso MIN_LENGTH <> 0 AndAlso Toolkit.StringHelper.VAR_IS_BLANK(TEXTBOX_CONTROL.Text) Then
          NEW_ERROR = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_NULL(REFERENCE_NAME, SHOW_ALERT)
        Else
          ' With MIN_VALUE 5 and MAX_VALUE left at its default, only this lower check runs, though
          ' the error still passes both bounds to the message builder.
          If MIN_VALUE <> Double.MinValue Then
            If Toolkit.NumberHelper.VAR_NUMBER_VALUE(TEXTBOX_CONTROL.Text) < MIN_VALUE Then
              NEW_ERROR = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(REFERENCE_NAME, MIN_VALUE, MAX_VALUE, SHOW_ALERT)
              GoTo ENDPROC_AND_FOCUS
            End If
          End If
          If MAX_VALUE <> Double.MaxValue Then
            If Toolkit.NumberHelper.VAR_NUMBER_VALUE(TEXTBOX_CONTROL.Text) > MAX_VALUE Then
              NEW_ERROR = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_RANGE(REFERENCE_NAME, MIN_VALUE, MAX_VALUE, SHOW_ALERT)
              GoTo ENDPROC_AND_FOCUS
            End If
          End If
          If LEGIT_VALUE_WHITELIST IsNot Nothing AndAlso LEGIT_VALUE_WHITELIST.Length > 0 Then
            ' The whitelist needs an exact match of the text, so blank text fails it too unless
            ' the list holds a matching entry.
            If Not LEGIT_VALUE_WHITELIST.Contains(TEXTBOX_CONTROL.Text) Then
              NEW_ERROR = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(TEXTBOX_CONTROL.Text, SHOW_ALERT)
              GoTo ENDPROC_AND_FOCUS
            End If
          End If
          If ILLEGIT_VALUE_UNIQUELIST IsNot Nothing AndAlso ILLEGIT_VALUE_UNIQUELIST.Length > 0 Then
            ' Blank text is never treated as a duplicate of a uniquelist entry.
            If Not Toolkit.StringHelper.VAR_IS_BLANK(TEXTBOX_CONTROL.Text) AndAlso ILLEGIT_VALUE_UNIQUELIST.Contains(TEXTBOX_CONTROL.Text) Then
              NEW_ERROR = Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ALREADY_EXISTS(TEXTBOX_CONTROL.Text, "", SHOW_ALERT)
              GoTo ENDPROC_AND_FOCUS
            End If
          End If
          Return True
        End If
' Every failed check reaches here, either by falling out of the ElseIf chain or through a GoTo,
' and the ErrorProvider receives that check's message.
ENDPROC_AND_FOCUS:
        If AUTO_FOCUS_ON_ERROR Then Call TEXTBOX_CONTROL.Focus()
        If ERROR_PROVIDER IsNot Nothing Then Call ERROR_PROVIDER.SetError(TEXTBOX_CONTROL, NEW_ERROR)
        Return False
      Catch ex As Exception
        ' Unlike the other helpers, an exception here is logged at eLOG_LEVEL.HIGH and reported as
        ' a failed validation rather than rethrown.
        Call Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH)
        Return False
      End Try
    End Function
  End Class
End Class
