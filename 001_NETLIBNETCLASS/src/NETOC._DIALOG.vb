' Wraps WinForms dialogs used across the program: credential and password prompts, folder, open
' and save file pickers, and a modal-style loading spinner. The prompts loop, reopening a fresh
' form, until the user cancels or enters acceptable input. The open-file picker normalises loosely
' written extension lists into a dialog filter string. The spinner keeps one shared
' ProgressCircle_Frm in a static cache; CTL_LOADING_SPINNER must be called with True and later
' with False for the same form, and a second True call while one is shown is refused.
Partial Public Class NETOC
    Partial Public Class _DIALOG
        ''' <summary>
        ''' The description and extension list can be joined as description &amp; "|" &amp;
        ''' extensions. Passing FLT_IMAGES_EXT to CTL_FILE_OPEN takes the ";" split path, where
        ''' every item already starts with "*".
        ''' </summary>
        Public Const FLT_IMAGES_DESC As String = "Image files (*.jpg, *.jpeg, *.jpe, *.jfif, *.gif, *.ico, *.bmp, *.png)"
        Public Const FLT_IMAGES_EXT As String = "*.jpg; *.jpeg; *.jpe; *.jfif; *.gif; *.ico; *.bmp; *.png"

        ' form
        Private Shared CACHE_LOADING_SPINNER_FRM As ProgressCircle_Frm = Nothing

        ' input
        Public Shared Function CTL_INPUT_AUTH(ByVal MESSAGE_TEXT As String, Optional ByVal TITLE_TEXT As String = "Login", Optional ByVal ALLOW_NULL As Boolean = True, Optional ByVal CONFIRM_PASSWORD As Boolean = False) As Toolkit._ARRAY.MAPPED_ARRAY
            ' Each retry builds a new form inside Using, so text typed in a rejected attempt is
            ' not kept. Cancelling returns Nothing, not an empty map.
            Try
                Do
                    Using INPUT_PASSWORD_FRM As New InputPassword_Frm
                        INPUT_PASSWORD_FRM.ADD_USERNAME = True
                        INPUT_PASSWORD_FRM.ADD_CONFIRM = CONFIRM_PASSWORD
                        INPUT_PASSWORD_FRM.CAPTION_LBL.Text = MESSAGE_TEXT
                        INPUT_PASSWORD_FRM.Text = TITLE_TEXT
                        INPUT_PASSWORD_FRM.INPUT_TEXT.Text = ""
                        INPUT_PASSWORD_FRM.INPUT_TITLE = "Password"

                        ' password is not entered
                        If INPUT_PASSWORD_FRM.ShowDialog <> DialogResult.OK Then Return Nothing

                        ' view if password is accepted
                        If ALLOW_NULL = False AndAlso Toolkit.StringHelper.VAR_IS_BLANK(INPUT_PASSWORD_FRM.INPUT_TEXT.Text, False) Then
                            MsgBox("Input cannot be null", MsgBoxStyle.Exclamation)
                        Else
                            Dim INPUT_HASH As New Toolkit._ARRAY.MAPPED_ARRAY("AUTH_RESULT", 300)

                            ' Callers read the result by the keys USERNAME and PASSWORD.
                            INPUT_HASH.VAR_ADD("USERNAME", INPUT_PASSWORD_FRM.USERNAME_TXT.Text)
                            INPUT_HASH.VAR_ADD("PASSWORD", INPUT_PASSWORD_FRM.INPUT_TEXT.Text)
                            Return INPUT_HASH
                        End If
                    End Using
                Loop
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Cancelling returns "", so when ALLOW_NULL is True a caller cannot tell a cancel from an
        ''' accepted empty input.
        ''' </summary>
        Public Shared Function CTL_INPUT_PASSWORD(ByVal MESSAGE_TEXT As String, Optional ByVal INPUT_NAME As String = "Password", Optional ByVal TITLE_TEXT As String = "Input Password", Optional ByVal DEFAULT_INPUT As String = "", Optional ByVal ALLOW_NULL As Boolean = True, Optional ByVal CONFIRM_PASSWORD As Boolean = False) As String
            Try
                Do
                    Using INPUT_PASSWORD_FRM As New InputPassword_Frm
                        INPUT_PASSWORD_FRM.ADD_USERNAME = False
                        INPUT_PASSWORD_FRM.ADD_CONFIRM = CONFIRM_PASSWORD
                        INPUT_PASSWORD_FRM.CAPTION_LBL.Text = MESSAGE_TEXT
                        INPUT_PASSWORD_FRM.Text = TITLE_TEXT
                        ' Every retry re-seeds the box with DEFAULT_INPUT, because the form is
                        ' recreated on each pass.
                        INPUT_PASSWORD_FRM.INPUT_TEXT.Text = DEFAULT_INPUT
                        INPUT_PASSWORD_FRM.INPUT_TITLE = INPUT_NAME

                        If INPUT_PASSWORD_FRM.ShowDialog <> DialogResult.OK Then
                            Return ""
                        Else
                            ' view if password is accepted
                            If ALLOW_NULL = False AndAlso Toolkit.StringHelper.VAR_IS_BLANK(INPUT_PASSWORD_FRM.INPUT_TEXT.Text, False) Then
                                MsgBox("Input cannot be null", MsgBoxStyle.Exclamation)
                            Else
                                Return INPUT_PASSWORD_FRM.INPUT_TEXT.Text
                            End If
                        End If
                    End Using
                Loop
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ' open
        Public Shared Function CTL_FOLDER_OPEN(Optional ByVal DEFULT_PATH As String = "", Optional ByVal DIALOG_DESCRIPTION As String = "") As String
            Try
                Using FOLDER_DLG As New FolderBrowserDialog
                    ' A default path that does not exist is ignored, and the dialog opens at its
                    ' own starting folder.
                    If NETRC.FileStorage._DIRECTORY.REF_IS_EXISTS(DEFULT_PATH) = True Then FOLDER_DLG.SelectedPath = DEFULT_PATH
                    If Toolkit.StringHelper.VAR_IS_BLANK(DIALOG_DESCRIPTION, False) = False Then FOLDER_DLG.Description = DIALOG_DESCRIPTION

                    If FOLDER_DLG.ShowDialog = System.Windows.Forms.DialogResult.OK Then Return FOLDER_DLG.SelectedPath
                    Return ""
                End Using
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        Public Shared Function CTL_FILE_OPEN(Optional ByVal FILTER_DESCRIPTION As String = "Any File(*.*)", Optional ByVal FILTER_EXTENSION As String = "*.*") As String
            Try
                Using FILE_OPEN_DLG As New OpenFileDialog
                    ' enforce standard filter extension system
                    If Toolkit.StringHelper.VAR_CONTAINS_LEFT(FILTER_EXTENSION, "*", False) = False AndAlso Toolkit.StringHelper.VAR_CONTAINS_LEFT(FILTER_EXTENSION, ".", False) = True Then FILTER_EXTENSION = "*" & FILTER_EXTENSION

                    ' create easy to use filter
                    If Toolkit.StringHelper.VAR_CONTAINS(FILTER_DESCRIPTION, "|", False) = False AndAlso Toolkit.StringHelper.VAR_CONTAINS(FILTER_EXTENSION, "|", False) = False AndAlso Toolkit.StringHelper.VAR_CONTAINS(FILTER_EXTENSION, ";", False) = False AndAlso Toolkit.StringHelper.VAR_IS_BLANK(FILTER_DESCRIPTION, False) = False Then
                        ' Example: ".txt" with the default description has already become "*.txt"
                        ' above, giving the filter "Any File(*.*)|*.txt".
                        FILE_OPEN_DLG.Filter = "" & FILTER_DESCRIPTION & "|" & FILTER_EXTENSION
                    ElseIf Toolkit.StringHelper.VAR_IS_BLANK(FILTER_EXTENSION, False) = False Then
                        Dim SPLIT_FILTERS() As String = Nothing
                        Dim SPLIT_COUNTER As Integer = 0

                        ' add extension list
                        If Toolkit.StringHelper.VAR_CONTAINS(FILTER_EXTENSION, ";", False) = True Then
                            ' Each piece is trimmed, so ".jpg; .png" becomes ".jpg" and ".png".
                            ' They are rejoined as "*.jpg;*.png".
                            SPLIT_FILTERS = Array.ConvertAll(FILTER_EXTENSION.Split(";"c), Function(SPLIT_ITEM As String) SPLIT_ITEM.Trim())
                            FILTER_EXTENSION = ""

                            ' start looping soluction
                            While SPLIT_FILTERS.Count > SPLIT_COUNTER
                                ' add asterisk
                                If Toolkit.StringHelper.VAR_CONTAINS_LEFT(SPLIT_FILTERS(SPLIT_COUNTER), "*", False) = False Then
                                    SPLIT_FILTERS(SPLIT_COUNTER) = "*" & SPLIT_FILTERS(SPLIT_COUNTER)
                                End If

                                ' add splitter is not the last file
                                If SPLIT_FILTERS.Count > SPLIT_COUNTER + 1 Then
                                    FILTER_EXTENSION &= SPLIT_FILTERS(SPLIT_COUNTER) & ";"
                                Else
                                    FILTER_EXTENSION &= SPLIT_FILTERS(SPLIT_COUNTER)
                                End If

                                ' move up
                                SPLIT_COUNTER += 1
                            End While
                        End If

                        ' add desc
                        If Toolkit.StringHelper.VAR_CONTAINS(FILTER_EXTENSION, "|", False) = False Then
                            ' An extension string that already holds "|" is taken as a complete
                            ' filter and used unchanged.
                            FILTER_EXTENSION = FILTER_DESCRIPTION & "|" & FILTER_EXTENSION
                        End If

                        FILE_OPEN_DLG.Filter = FILTER_EXTENSION
                    End If

                    ' The dialog result is not checked. The returned FileName stays empty when the
                    ' user cancels, because no initial name is set.
                    FILE_OPEN_DLG.ShowDialog()

                    Return FILE_OPEN_DLG.FileName
                End Using
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        Public Shared Function CTL_FILE_SAVE(Optional ByVal DEFAULT_FILE_NAME As String = "untitled", Optional ByVal FILTER_DESCRIPTION As String = "Any File(*.*)", Optional ByVal FILTER_EXTENTION As String = "*.*") As String
            Try
                Using FILE_SAVE_DLG As New SaveFileDialog
                    Dim DLG_RESULT As DialogResult

                    FILE_SAVE_DLG.FileName = DEFAULT_FILE_NAME
                    ' The description is wrapped in parentheses. For example, "Text" with "*.txt"
                    ' becomes "(Text)|*.txt", and the extension is used exactly as passed.
                    FILE_SAVE_DLG.Filter = "(" & FILTER_DESCRIPTION & ")|" & FILTER_EXTENTION

                    DLG_RESULT = FILE_SAVE_DLG.ShowDialog()

                    If DLG_RESULT = System.Windows.Forms.DialogResult.OK Then Return FILE_SAVE_DLG.FileName
                    Return ""
                End Using
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ' form
        Public Shared Sub CTL_LOADING_SPINNER(ByVal BINDED_FORM As Form, ByVal IS_ENABLED As Boolean)
            ' view
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BINDED_FORM, "BINDED_FORM")

            ' process
            Try
                ' Enabling disables the bound form and creates the shared spinner. A second enable
                ' while the cache is set only shows a message and leaves the form state alone.
                If IS_ENABLED = True Then
                    ' if running, reject
                    If Toolkit.VariableChecks.VAR_ISSET(CACHE_LOADING_SPINNER_FRM) = True Then
                        MsgBox("Similar requests is already running. Request rejected.", MsgBoxStyle.Exclamation, Application.ProductName)
                    Else
                        BINDED_FORM.Enabled = False

                        CACHE_LOADING_SPINNER_FRM = New ProgressCircle_Frm
                        CACHE_LOADING_SPINNER_FRM.PARENT_FORM = BINDED_FORM

                        ' process delayed
                        NETRC._THREAD.REF_POST_DELAYED(New Action(
                                                       Sub()
                                                           ' Showing the spinner is deferred through
                                                           ' REF_POST_DELAYED. If disabling runs first and
                                                           ' clears the cache, the deferred action finds
                                                           ' Nothing and does nothing.
                                                           If CACHE_LOADING_SPINNER_FRM Is Nothing Then Return
                                                           CACHE_LOADING_SPINNER_FRM.Visible = True
                                                           BINDED_FORM.Update()
                                                           Application.DoEvents()
                                                       End Sub), 50, BINDED_FORM)
                    End If
                Else
                    ' view
                    Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CACHE_LOADING_SPINNER_FRM, "CACHE_LOADING_SPINNER_FRM")

                    ' The spinner is hidden and the form re-enabled before the spinner is closed
                    ' and disposed. The cache is then reset to Nothing so a later enable call is
                    ' accepted again.
                    CACHE_LOADING_SPINNER_FRM.Visible = False

                    BINDED_FORM.Enabled = True
                    Application.DoEvents()

                    CACHE_LOADING_SPINNER_FRM.Close()
                    CACHE_LOADING_SPINNER_FRM.Dispose()
                    CACHE_LOADING_SPINNER_FRM = Nothing

                    ' Focus returns to the bound form once the spinner is gone.
                    BINDED_FORM.Focus()
                End If
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub


    End Class

End Class
