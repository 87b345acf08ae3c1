''' <summary>
''' Password or value prompt opened by NETOC._DIALOG.CTL_INPUT_PASSWORD and CTL_INPUT_AUTH.
''' CAPTION_LBL holds the message, INPUT_TEXT the password (labelled INPUT_TITLE). ADD_USERNAME
''' shows USERNAME_TXT above it and ADD_CONFIRM a second box that must repeat INPUT_TEXT. OK_CMD
''' closes with DialogResult.OK, CANCEL_CMD with Cancel.
''' </summary>
Public Class InputPassword_Frm
    Inherits Form

    Friend WithEvents CAPTION_LBL As Label
    Friend WithEvents USERNAME_LBL As Label
    Friend WithEvents USERNAME_TXT As TextBox
    Friend WithEvents INPUT_LBL As Label
    Friend WithEvents INPUT_TEXT As TextBox
    Friend WithEvents CONFIRM_LBL As Label
    Friend WithEvents CONFIRM_TXT As TextBox
    Friend WithEvents OK_CMD As Button
    Friend WithEvents CANCEL_CMD As Button

    Public Property ADD_USERNAME As Boolean = False
    Public Property ADD_CONFIRM As Boolean = False
    Public Property INPUT_TITLE As String = "Password"

    Public Sub New()
        CAPTION_LBL = New Label() With {.Name = "CAPTION_LBL", .AutoSize = False}
        USERNAME_LBL = New Label() With {.Name = "USERNAME_LBL", .Text = "Username"}
        USERNAME_TXT = New TextBox() With {.Name = "USERNAME_TXT"}
        INPUT_LBL = New Label() With {.Name = "INPUT_LBL"}
        INPUT_TEXT = New TextBox() With {.Name = "INPUT_TEXT", .UseSystemPasswordChar = True}
        CONFIRM_LBL = New Label() With {.Name = "CONFIRM_LBL"}
        CONFIRM_TXT = New TextBox() With {.Name = "CONFIRM_TXT", .UseSystemPasswordChar = True}
        OK_CMD = New Button() With {.Name = "OK_CMD", .Text = "OK"}
        CANCEL_CMD = New Button() With {.Name = "CANCEL_CMD", .Text = "Cancel", .DialogResult = DialogResult.Cancel}

        Me.Name = "InputPassword_Frm"
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AcceptButton = OK_CMD
        Me.CancelButton = CANCEL_CMD
        Me.Controls.AddRange(New Control() {CAPTION_LBL, USERNAME_LBL, USERNAME_TXT, INPUT_LBL, INPUT_TEXT, CONFIRM_LBL, CONFIRM_TXT, OK_CMD, CANCEL_CMD})
    End Sub

    ''' <summary>
    ''' Lays the rows out from top to bottom, leaving out the user-name and confirm rows that are
    ''' not asked for, and focuses the first box.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim ROW_TOP As Integer = 12
        CAPTION_LBL.SetBounds(12, ROW_TOP, 300, 36)
        ROW_TOP += 42
        USERNAME_LBL.Visible = ADD_USERNAME
        USERNAME_TXT.Visible = ADD_USERNAME
        If ADD_USERNAME Then
            PLACE_ROW(USERNAME_LBL, USERNAME_TXT, ROW_TOP)
        End If
        INPUT_LBL.Text = INPUT_TITLE
        PLACE_ROW(INPUT_LBL, INPUT_TEXT, ROW_TOP)
        CONFIRM_LBL.Text = "Confirm " & INPUT_TITLE
        CONFIRM_LBL.Visible = ADD_CONFIRM
        CONFIRM_TXT.Visible = ADD_CONFIRM
        If ADD_CONFIRM Then
            PLACE_ROW(CONFIRM_LBL, CONFIRM_TXT, ROW_TOP)
        End If
        OK_CMD.SetBounds(156, ROW_TOP + 6, 75, 26)
        CANCEL_CMD.SetBounds(237, ROW_TOP + 6, 75, 26)
        Me.ClientSize = New Size(324, ROW_TOP + 44)
        MyBase.OnLoad(e)
        Me.ActiveControl = If(ADD_USERNAME, USERNAME_TXT, INPUT_TEXT)
    End Sub

    Private Sub PLACE_ROW(ByVal ROW_LABEL As Label, ByVal ROW_BOX As TextBox, ByRef ROW_TOP As Integer)
        ROW_LABEL.SetBounds(12, ROW_TOP + 3, 110, 20)
        ROW_BOX.SetBounds(124, ROW_TOP, 188, 22)
        ROW_TOP += 30
    End Sub

    Private Sub OK_CMD_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_CMD.Click
        ' A confirm box that does not repeat the entry keeps the dialog open.
        If ADD_CONFIRM AndAlso INPUT_TEXT.Text <> CONFIRM_TXT.Text Then
            MsgBox(INPUT_TITLE & " and its confirmation do not match.", MsgBoxStyle.Exclamation)
            CONFIRM_TXT.Focus()
            Exit Sub
        End If
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
