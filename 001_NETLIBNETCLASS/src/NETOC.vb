Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class NETOC

#Region "ANIMATION"

    Partial Public Class _ANIMATION

        ''' <summary>
        ''' One tick of a grid column's DefaultCellStyle.ForeColor blink. It uses the same state
        ''' machine as the row tick and ends by restoring BASE_COLOR.
        ''' </summary>
        Private Shared Sub CTL_BLINK_PRCESSING_DGV_COLUMN(ByVal BLINK_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BLINK_MAP_ARRAY, "BLINK_MAP_ARRAY")
            Try
                ' EXTRACT NEEDED PARAMETERS
                Dim DGV_COLUMN_VAR As DataGridViewColumn = BLINK_MAP_ARRAY.VAR_READ("DGV_COLUMN_VAR")
                Dim BASE_COLOR As Color = BLINK_MAP_ARRAY.VAR_READ("BASE_COLOR")
                Dim END_COLOR As Color = BLINK_MAP_ARRAY.VAR_READ("END_COLOR")
                Dim BLINK_SPEED As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("BLINK_SPEED"), "")
                Dim BLINK_COUNT As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("BLINK_COUNT"), "")
                Dim GRADIENT_PERCENTAGE As Integer = BLINK_MAP_ARRAY.VAR_READ("GRADIENT_PERCENTAGE")
                Dim GRADIENT_DIRECTION As String = BLINK_MAP_ARRAY.VAR_READ("GRADIENT_DIRECTION")
                Dim CURRENT_BLINK_COUNT As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("CURRENT_BLINK_COUNT"), "")

                ' ABORT IN CASE THE FORM OWNER OF THE DGV IS IN-PROCESS FOR CLOSURE
                If (DGV_COLUMN_VAR.DataGridView.FindForm.IsDisposed) Then
                    Exit Sub
                End If

                ' DETERMINE IF TO CREEP-UP/DOWN THE GRADIENT PERCENTAGE
                If (GRADIENT_DIRECTION = "ASC") Then
                    GRADIENT_PERCENTAGE += BLINK_SPEED
                ElseIf (GRADIENT_DIRECTION = "DESC") Then
                    GRADIENT_PERCENTAGE -= BLINK_SPEED
                Else
                    Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("GRADIENT_DIRECTION : [" & GRADIENT_DIRECTION & "]", False))
                End If

                ' IF THE CURRENT GRADIENT PERCENTAGE IS ALREADY AT THE 0% WHILE DOING COLOR-DOWN AND THE COUNT IS COMPLETED
                If (CURRENT_BLINK_COUNT >= BLINK_COUNT AndAlso GRADIENT_DIRECTION = "DESC" AndAlso GRADIENT_PERCENTAGE <= 0) Then
                    ' RESTORE THE BASE COLOR AND END THE BLINK
                    DGV_COLUMN_VAR.DefaultCellStyle.ForeColor = BASE_COLOR
                    Exit Sub
                End If

                ' IF THE CURRENT GRADIENT PERCENTAGE IS ALREADY AT THE 100% SINCE WE ARE DOING COLOR UP
                If (GRADIENT_PERCENTAGE >= 255 AndAlso GRADIENT_DIRECTION = "ASC") Then
                    ' CAP THE GRADIENT AND CHANGE THE GRADIENT PROCESS TO DESC
                    GRADIENT_PERCENTAGE = 255
                    GRADIENT_DIRECTION = "DESC"
                End If
                ' IF THE CURRENT GRADIENT PERCENTAGE REACHES 0% WHILE DOING COLOR DOWN
                If (GRADIENT_PERCENTAGE <= 0 AndAlso GRADIENT_DIRECTION = "DESC") Then
                    ' COUNT THE BLINK AND CHANGE THE GRADIENT PROCESS TO ASC
                    GRADIENT_PERCENTAGE = 0
                    CURRENT_BLINK_COUNT += 1
                    GRADIENT_DIRECTION = "ASC"
                End If

                ' UPDATE THE GRADIENT COLOR
                DGV_COLUMN_VAR.DefaultCellStyle.ForeColor = Toolkit._COLOR.VAR_GRADIENT(BASE_COLOR, END_COLOR, VbConversions.NVALB(GRADIENT_PERCENTAGE, ""))

                ' UPDATE THE MAP-ARRAY WITH THE NEW INFORMATIONS
                BLINK_MAP_ARRAY.VAR_SET("GRADIENT_PERCENTAGE", GRADIENT_PERCENTAGE)
                BLINK_MAP_ARRAY.VAR_SET("GRADIENT_DIRECTION", GRADIENT_DIRECTION)
                BLINK_MAP_ARRAY.VAR_SET("CURRENT_BLINK_COUNT", CURRENT_BLINK_COUNT)

                ' PERFORM THE UI THREADING REFOKE TO THE NEW ADDRESS WITH NEW INFOPARAMETER
                NETRC._THREAD.REF_POST_DELAYED(New Action(Of Toolkit._ARRAY.MAPPED_ARRAY)(AddressOf CTL_BLINK_PRCESSING_DGV_COLUMN), BLINK_MAP_ARRAY, 64, Nothing)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Starts a fore-colour blink on one grid row and returns after posting the first tick;
        ''' the colour changes on later ticks.
        ''' </summary>
        Public Shared Sub CTL_BLINK_FORECOLOR(ByVal DGV_ROW_VAR As DataGridViewRow, Optional ByVal BLINK_COLOR As Color = Nothing, Optional ByVal BLINK_SPEED As Byte = 50, Optional ByVal BLINK_COUNT As Byte = 2, Optional ByVal CALLBACK_ADDRESS As Action(Of Toolkit._ARRAY.MAPPED_ARRAY) = Nothing, Optional ByVal FORWARD_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY = Nothing)
            ' APPLY VARIABLE VALIDATION
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DGV_ROW_VAR, "DGV_ROW_VAR")
            Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(BLINK_SPEED, "BLINK_SPEED", 1, 100)
            Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(BLINK_COUNT, "BLINK_COUNT", 1, 100)

            ' REPLACE THE COLOR IN CASE ITS NOT SUPPLIED
            BLINK_COLOR = Toolkit.VariableChecks.VAR_REPLACE_NULL(BLINK_COLOR, Color.White)
            If (BLINK_COLOR = Color.Empty) Then
                BLINK_COLOR = Color.White
            End If

            ' SHOW CONSOLE MESSAGE TO THE USER IN CASE THE FORECOLOR OF THE ROW AND THE SOLICITED BLINK COLOR ARE IDENTICAL
            Toolkit.ArgumentValidator.VAR_SAME_ENTRY(DGV_ROW_VAR.DefaultCellStyle.ForeColor, "DGV_ROW_VAR.DefaultCellStyle.ForeColor", BLINK_COLOR, "BLINK_COLOR")

            ' PROCESS THE CHANGE EFFECT
            Try
                Dim BLINK_MAP_ARRAY As New Toolkit._ARRAY.MAPPED_ARRAY("BLINK SETTINGS", 300)
                BLINK_MAP_ARRAY.VAR_ADD("DGV_ROW_VAR", DGV_ROW_VAR)
                BLINK_MAP_ARRAY.VAR_ADD("BASE_COLOR", Toolkit._COLOR.VAR_CVAL(DGV_ROW_VAR.DefaultCellStyle.ForeColor.ToArgb))
                BLINK_MAP_ARRAY.VAR_ADD("END_COLOR", BLINK_COLOR)
                BLINK_MAP_ARRAY.VAR_ADD("BLINK_SPEED", BLINK_SPEED)
                BLINK_MAP_ARRAY.VAR_ADD("BLINK_COUNT", BLINK_COUNT)
                BLINK_MAP_ARRAY.VAR_ADD("CALLBACK_ADDRESS", CALLBACK_ADDRESS)
                BLINK_MAP_ARRAY.VAR_ADD("FORWARD_MAP_ARRAY", FORWARD_MAP_ARRAY)
                BLINK_MAP_ARRAY.VAR_ADD("GRADIENT_PERCENTAGE", 0)
                BLINK_MAP_ARRAY.VAR_ADD("GRADIENT_DIRECTION", "ASC")
                BLINK_MAP_ARRAY.VAR_ADD("CURRENT_BLINK_COUNT", 0)
                NETRC._THREAD.REF_POST_DELAYED(New Action(Of Toolkit._ARRAY.MAPPED_ARRAY)(AddressOf CTL_BLINK_PRCESSING_DGV_ROW), BLINK_MAP_ARRAY, 64, Nothing)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' One tick of the row fore-colour blink. It uses the same state machine as the control
        ''' back-colour tick and ends by restoring the row's ForeColor and calling CALLBACK_ADDRESS.
        ''' </summary>
        Private Shared Sub CTL_BLINK_PRCESSING_DGV_ROW(ByVal BLINK_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BLINK_MAP_ARRAY, "BLINK_MAP_ARRAY")
            Try
                ' EXTRACT NEEDED PARAMETERS
                Dim DGV_ROW_VAR As DataGridViewRow = BLINK_MAP_ARRAY.VAR_READ("DGV_ROW_VAR")
                Dim BASE_COLOR As Color = BLINK_MAP_ARRAY.VAR_READ("BASE_COLOR")
                Dim END_COLOR As Color = BLINK_MAP_ARRAY.VAR_READ("END_COLOR")
                Dim BLINK_SPEED As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("BLINK_SPEED"), "")
                Dim BLINK_COUNT As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("BLINK_COUNT"), "")
                Dim GRADIENT_PERCENTAGE As Integer = BLINK_MAP_ARRAY.VAR_READ("GRADIENT_PERCENTAGE")
                Dim GRADIENT_DIRECTION As String = BLINK_MAP_ARRAY.VAR_READ("GRADIENT_DIRECTION")
                Dim CURRENT_BLINK_COUNT As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("CURRENT_BLINK_COUNT"), "")

                ' ABORT IN CASE THE FORM OWNER OF THE DGV IS IN-PROCESS FOR CLOSURE
                If (DGV_ROW_VAR.DataGridView.FindForm.IsDisposed) Then
                    Exit Sub
                End If

                ' DETERMINE IF TO CREEP-UP/DOWN THE GRADIENT PERCENTAGE
                If (GRADIENT_DIRECTION = "ASC") Then
                    ' The Integer may leave the 0 to 255 range for one step; the checks below
                    ' clamp it before the Byte conversion.
                    GRADIENT_PERCENTAGE += BLINK_SPEED
                ElseIf (GRADIENT_DIRECTION = "DESC") Then
                    GRADIENT_PERCENTAGE -= BLINK_SPEED
                Else
                    Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("GRADIENT_DIRECTION : [" & GRADIENT_DIRECTION & "]", False))
                End If

                ' IF THE CURRENT GRADIENT PERCENTAGE IS ALREADY AT THE 0% WHILE DOING COLOR-DOWN AND THE COUNT IS COMPLETED
                If (CURRENT_BLINK_COUNT >= BLINK_COUNT AndAlso GRADIENT_DIRECTION = "DESC" AndAlso GRADIENT_PERCENTAGE <= 0) Then
                    ' RESTORE THE BASE COLOR AND END THE BLINK
                    DGV_ROW_VAR.DefaultCellStyle.ForeColor = BASE_COLOR

                    ' GENERATE CALLBACK IF SPECIFIED
                    Dim CALLBACK_ADDRESS As Action(Of Toolkit._ARRAY.MAPPED_ARRAY) = BLINK_MAP_ARRAY.VAR_READ("CALLBACK_ADDRESS")
                    If (Toolkit.VariableChecks.VAR_ISSET(CALLBACK_ADDRESS)) Then
                        CALLBACK_ADDRESS(BLINK_MAP_ARRAY.VAR_READ("FORWARD_MAP_ARRAY"))
                    End If
                    Exit Sub
                End If

                ' IF THE CURRENT GRADIENT PERCENTAGE IS ALREADY AT THE 100% SINCE WE ARE DOING COLOR UP
                If (GRADIENT_PERCENTAGE >= 255 AndAlso GRADIENT_DIRECTION = "ASC") Then
                    ' CAP THE GRADIENT AND CHANGE THE GRADIENT PROCESS TO DESC
                    GRADIENT_PERCENTAGE = 255
                    GRADIENT_DIRECTION = "DESC"
                End If
                ' IF THE CURRENT GRADIENT PERCENTAGE REACHES 0% WHILE DOING COLOR DOWN
                If (GRADIENT_PERCENTAGE <= 0 AndAlso GRADIENT_DIRECTION = "DESC") Then
                    ' COUNT THE BLINK AND CHANGE THE GRADIENT PROCESS TO ASC
                    GRADIENT_PERCENTAGE = 0
                    CURRENT_BLINK_COUNT += 1
                    GRADIENT_DIRECTION = "ASC"
                End If

                ' UPDATE THE GRADIENT COLOR
                DGV_ROW_VAR.DefaultCellStyle.ForeColor = Toolkit._COLOR.VAR_GRADIENT(BASE_COLOR, END_COLOR, VbConversions.NVALB(GRADIENT_PERCENTAGE, ""))

                ' UPDATE THE MAP-ARRAY WITH THE NEW INFORMATIONS
                BLINK_MAP_ARRAY.VAR_SET("GRADIENT_PERCENTAGE", GRADIENT_PERCENTAGE)
                BLINK_MAP_ARRAY.VAR_SET("GRADIENT_DIRECTION", GRADIENT_DIRECTION)
                BLINK_MAP_ARRAY.VAR_SET("CURRENT_BLINK_COUNT", CURRENT_BLINK_COUNT)

                ' PERFORM THE UI THREADING REFOKE TO THE NEW ADDRESS WITH NEW INFOPARAMETER
                NETRC._THREAD.REF_POST_DELAYED(New Action(Of Toolkit._ARRAY.MAPPED_ARRAY)(AddressOf CTL_BLINK_PRCESSING_DGV_ROW), BLINK_MAP_ARRAY, 64, Nothing)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

        ''' <summary>
        ''' Starts a back-colour blink on a control and returns after posting the first tick.
        ''' Gradient 0, direction ASC and count 0 are the start state every tick expects.
        ''' </summary>
        Public Shared Sub CTL_BLINK_BACKCOLOR(ByVal CONTROL_VAR As Control, Optional ByVal BLINK_COLOR As Color = Nothing, Optional ByVal BLINK_SPEED As Byte = 50, Optional ByVal BLINK_COUNT As Byte = 2, Optional ByVal CALLBACK_ADDRESS As Action(Of Toolkit._ARRAY.MAPPED_ARRAY) = Nothing, Optional ByVal FORWARD_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY = Nothing)
            ' APPLY VARIABLE VALIDATION
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL_VAR, "CONTROL_VAR")
            Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(BLINK_SPEED, "BLINK_SPEED", 0, 100)
            ' A BLINK_COUNT of 0 is accepted here and gives a single up-and-down pass.
            Toolkit.ArgumentValidator.VAR_VALIDATE_RANGE(BLINK_COUNT, "BLINK_COUNT", 0, 100)

            ' REPLACE THE COLOR IN CASE ITS NOT SUPPLIED
            BLINK_COLOR = Toolkit.VariableChecks.VAR_REPLACE_NULL(BLINK_COLOR, Color.White)
            ' An omitted BLINK_COLOR arrives as Color.Empty, since Nothing for a structure
            ' means its default value; this maps it to white.
            If (BLINK_COLOR = Color.Empty) Then
                BLINK_COLOR = Color.White
            End If

            ' SHOW CONSOLE MESSAGE TO THE USER IN CASE THE BACKCOLOR OF THE CONTROL AND THE SOLICITED BLINK COLOR ARE IDENTICAL
            Toolkit.ArgumentValidator.VAR_SAME_ENTRY(CONTROL_VAR.BackColor(), "CONTROL_VAR.BackColor", BLINK_COLOR, "BLINK_COLOR")

            ' PROCESS THE BLINK EFFECT
            Try
                Dim BLINK_MAP_ARRAY As New Toolkit._ARRAY.MAPPED_ARRAY("BLINK SETTINGS", 300)
                BLINK_MAP_ARRAY.VAR_ADD("CONTROL_VAR", CONTROL_VAR)
                ' Captured once, before the first tick, so every tick blends from the colour
                ' the control had before the blink. The final restore also returns to that
                ' colour rather than to a tinted one.
                BLINK_MAP_ARRAY.VAR_ADD("BASE_COLOR", Toolkit._COLOR.VAR_CVAL(CONTROL_VAR.BackColor.ToArgb))
                BLINK_MAP_ARRAY.VAR_ADD("END_COLOR", BLINK_COLOR)
                BLINK_MAP_ARRAY.VAR_ADD("BLINK_SPEED", BLINK_SPEED)
                BLINK_MAP_ARRAY.VAR_ADD("BLINK_COUNT", BLINK_COUNT)
                BLINK_MAP_ARRAY.VAR_ADD("CALLBACK_ADDRESS", CALLBACK_ADDRESS)
                BLINK_MAP_ARRAY.VAR_ADD("FORWARD_MAP_ARRAY", FORWARD_MAP_ARRAY)
                BLINK_MAP_ARRAY.VAR_ADD("GRADIENT_PERCENTAGE", 0)
                BLINK_MAP_ARRAY.VAR_ADD("GRADIENT_DIRECTION", "ASC")
                BLINK_MAP_ARRAY.VAR_ADD("CURRENT_BLINK_COUNT", 0)
                NETRC._THREAD.REF_POST_DELAYED(New Action(Of Toolkit._ARRAY.MAPPED_ARRAY)(AddressOf CTL_BLINK_BACKCOLOR_PRCESSING), BLINK_MAP_ARRAY, 64, Nothing)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

        ''' <summary>
        ''' One tick of the control back-colour blink. Each tick reads its state from the map,
        ''' moves the gradient by BLINK_SPEED, paints, writes the state back and posts itself
        ''' again with the same map, so the chain ends only by leaving before the final post.
        ''' Worked example with BLINK_SPEED 50: up 50, 100, 150, 200, 250, then 300 is clamped
        ''' to 255 and turns down. Down 205, 155, 105, 55, 5, then -45 is clamped to 0, counted
        ''' and turned up. That is twelve ticks per pass.
        ''' </summary>
        Private Shared Sub CTL_BLINK_BACKCOLOR_PRCESSING(ByVal BLINK_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(BLINK_MAP_ARRAY, "BLINK_MAP_ARRAY")
            Try
                ' EXTRACT NEEDED PARAMETERS
                Dim CONTROL_VAR As Control = BLINK_MAP_ARRAY.VAR_READ("CONTROL_VAR")
                Dim BASE_COLOR As Color = BLINK_MAP_ARRAY.VAR_READ("BASE_COLOR")
                Dim END_COLOR As Color = BLINK_MAP_ARRAY.VAR_READ("END_COLOR")
                Dim BLINK_SPEED As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("BLINK_SPEED"), "")
                Dim BLINK_COUNT As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("BLINK_COUNT"), "")
                Dim CALLBACK_ADDRESS As Action(Of Toolkit._ARRAY.MAPPED_ARRAY) = Nothing
                Dim FORWARD_MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY = Nothing
                Dim GRADIENT_PERCENTAGE As Integer = BLINK_MAP_ARRAY.VAR_READ("GRADIENT_PERCENTAGE")
                Dim GRADIENT_DIRECTION As String = BLINK_MAP_ARRAY.VAR_READ("GRADIENT_DIRECTION")
                Dim CURRENT_BLINK_COUNT As Byte = VbConversions.NVALB(BLINK_MAP_ARRAY.VAR_READ("CURRENT_BLINK_COUNT"), "")

                ' ABORT IN CASE THE FORM OWNER OF THE CONTROL IS IN-PROCESS FOR CLOSURE
                If (CONTROL_VAR.FindForm.IsDisposed) Then
                    Exit Sub
                End If

                ' DETERMINE IF TO CREEP-UP/DOWN THE GRADIENT PERCENTAGE
                If (GRADIENT_DIRECTION = "ASC") Then
                    ' GRADIENT_PERCENTAGE is an Integer, so for one step it may pass 255 or
                    ' drop below 0. The checks below clamp it before it is narrowed to a Byte
                    ' for VAR_GRADIENT.
                    GRADIENT_PERCENTAGE += BLINK_SPEED
                ElseIf (GRADIENT_DIRECTION = "DESC") Then
                    GRADIENT_PERCENTAGE -= BLINK_SPEED
                Else
                    Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("GRADIENT_DIRECTION : [" & GRADIENT_DIRECTION & "]", False))
                End If

                ' IF THE CURRENT GRADIENT PERCENTAGE IS ALREADY AT THE 0% WHILE DOING COLOR-DOWN AND THE COUNT IS COMPLETED
                If (CURRENT_BLINK_COUNT >= BLINK_COUNT AndAlso GRADIENT_DIRECTION = "DESC" AndAlso GRADIENT_PERCENTAGE <= 0) Then
                    ' RESTORE THE BASE COLOR AND END THE BLINK
                    CONTROL_VAR.BackColor = BASE_COLOR

                    ' GENERATE CALLBACK IF SPECIFIED
                    CALLBACK_ADDRESS = BLINK_MAP_ARRAY.VAR_READ("CALLBACK_ADDRESS")
                    FORWARD_MAP_ARRAY = BLINK_MAP_ARRAY.VAR_READ("FORWARD_MAP_ARRAY")
                    If (Toolkit.VariableChecks.VAR_ISSET(CALLBACK_ADDRESS)) Then
                        CALLBACK_ADDRESS(FORWARD_MAP_ARRAY)
                    End If

                    Exit Sub
                End If

                ' IF THE CURRENT GRADIENT PERCENTAGE IS ALREADY AT THE 100% SINCE WE ARE DOING COLOR UP
                If (GRADIENT_PERCENTAGE >= 255 AndAlso GRADIENT_DIRECTION = "ASC") Then
                    ' CAP THE GRADIENT AND CHANGE THE GRADIENT PROCESS TO DESC
                    GRADIENT_PERCENTAGE = 255
                    GRADIENT_DIRECTION = "DESC"
                End If
                ' IF THE CURRENT GRADIENT PERCENTAGE REACHES 0% WHILE DOING COLOR DOWN (A BLINK_COUNT OF 0 IS NOT COUNTED)
                If (GRADIENT_PERCENTAGE <= 0 AndAlso GRADIENT_DIRECTION = "DESC") Then
                    ' COUNT THE BLINK AND CHANGE THE GRADIENT PROCESS TO ASC
                    GRADIENT_PERCENTAGE = 0
                    If (BLINK_COUNT <> 0) Then
                        CURRENT_BLINK_COUNT += 1
                    End If

                    GRADIENT_DIRECTION = "ASC"
                End If

                ' UPDATE THE GRADIENT COLOR
                CONTROL_VAR.BackColor = Toolkit._COLOR.VAR_GRADIENT(BASE_COLOR, END_COLOR, VbConversions.NVALB(GRADIENT_PERCENTAGE, ""))

                ' UPDATE THE MAP-ARRAY WITH THE NEW INFORMATIONS
                BLINK_MAP_ARRAY.VAR_SET("GRADIENT_PERCENTAGE", GRADIENT_PERCENTAGE)
                BLINK_MAP_ARRAY.VAR_SET("GRADIENT_DIRECTION", GRADIENT_DIRECTION)
                ' These writes are what the next tick reads; without one of them that value
                ' would stay at its previous state on every tick.
                BLINK_MAP_ARRAY.VAR_SET("CURRENT_BLINK_COUNT", CURRENT_BLINK_COUNT)

                ' PERFORM THE UI THREADING REFOKE TO THE NEW ADDRESS WITH NEW INFOPARAMETER
                NETRC._THREAD.REF_POST_DELAYED(New Action(Of Toolkit._ARRAY.MAPPED_ARRAY)(AddressOf CTL_BLINK_BACKCOLOR_PRCESSING), BLINK_MAP_ARRAY, 64, Nothing)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

    End Class

#End Region

#Region "COORDINATE"

    Public Class _COORD

        ''' <summary>
        ''' Sums Left of the control and of each parent up to, but not including, the first
        ''' Form, so the result is measured from the form rather than the screen. Example: a
        ''' TextBox at Left 10 in a Panel at Left 20 in a GroupBox at Left 5 on the form gives
        ''' 35. Only DataGridView, ComboBox and TextBox are handled. Any other type leaves
        ''' CONTROL_REF as Nothing, so the loop throws and the catch returns 0, as it also does
        ''' for Nothing.
        ''' </summary>
        Public Shared Function CTL_GET_ABSOLUTE_POSITION_X(ByVal SET_CONTROL As Control) As Integer
            Try
                Dim ABSOLUTE_POSITION_X As Integer
                Dim CONTROL_REF As Control = Nothing

                ' EXTRACT POSITION OF CURRENT CONTROL
                If (TypeOf (SET_CONTROL) Is DataGridView) Then
                    Dim DGV_VAR = TryCast(SET_CONTROL, DataGridView)
                    ABSOLUTE_POSITION_X = DGV_VAR.Left
                    CONTROL_REF = DGV_VAR
                ElseIf (TypeOf (SET_CONTROL) Is ComboBox) Then
                    Dim CMB_VAR = TryCast(SET_CONTROL, ComboBox)
                    ABSOLUTE_POSITION_X = CMB_VAR.Left
                    CONTROL_REF = CMB_VAR
                ElseIf (TypeOf (SET_CONTROL) Is TextBox) Then
                    Dim TXT_VAR = TryCast(SET_CONTROL, TextBox)
                    ABSOLUTE_POSITION_X = TXT_VAR.Left
                    CONTROL_REF = TXT_VAR
                End If

                ' TRACE CHAIN OF ACTIVE PARENTS
                While (Toolkit.VariableChecks.VAR_ISSET(CONTROL_REF.Parent) AndAlso (TypeOf (CONTROL_REF.Parent) IsNot Form))
                    ABSOLUTE_POSITION_X += CONTROL_REF.Parent.Left()
                    CONTROL_REF = CONTROL_REF.Parent
                End While

                ' RETURN THE RESULTANT COORDINATE
                Return ABSOLUTE_POSITION_X

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH, False)
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Same walk over Top values, returning 0 in the same cases.
        ''' </summary>
        Public Shared Function CTL_GET_ABSOLUTE_POSITION_Y(ByVal SET_CONTROL) As Integer
            Try
                Dim ABSOLUTE_POSITION_Y As Integer
                Dim CONTROL_REF As Control = Nothing

                ' EXTRACT POSITION OF CURRENT CONTROL
                If (TypeOf (SET_CONTROL) Is DataGridView) Then
                    Dim DGV_VAR = TryCast(SET_CONTROL, DataGridView)
                    ABSOLUTE_POSITION_Y = DGV_VAR.Top()
                    CONTROL_REF = DGV_VAR
                ElseIf (TypeOf (SET_CONTROL) Is ComboBox) Then
                    Dim CMB_VAR = TryCast(SET_CONTROL, ComboBox)
                    ABSOLUTE_POSITION_Y = CMB_VAR.Top
                    CONTROL_REF = CMB_VAR
                ElseIf (TypeOf (SET_CONTROL) Is TextBox) Then
                    Dim TXT_VAR = TryCast(SET_CONTROL, TextBox)
                    ABSOLUTE_POSITION_Y = TXT_VAR.Top()
                    CONTROL_REF = TXT_VAR
                End If

                ' TRACE CHAIN OF ACTIVE PARENTS
                While (CONTROL_REF.Parent IsNot Nothing) And (TypeOf (CONTROL_REF.Parent) IsNot Form)
                    ABSOLUTE_POSITION_Y += CONTROL_REF.Parent.Top()
                    CONTROL_REF = CONTROL_REF.Parent
                End While

                ' RETURN THE RESULTANT COORDINATE
                Return ABSOLUTE_POSITION_Y

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.HIGH, False)
                Return 0
            End Try
        End Function

    End Class

#End Region

#Region "LEBEL"

    Public Class LabelHelper

    End Class

#End Region

#Region "PANEL"

    Public Class _PANEL

        ''' <summary>
        ''' Copies the panel's direct children into a new array in Controls order. A panel with
        ''' no children gives an empty array, never Nothing, and later changes to the panel do
        ''' not alter the returned array.
        ''' </summary>
        Public Shared Function CTL_CONTROLS(ByVal PANEL_CONTROL As Panel) As Control()
            ' VERIFY IF NULL
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PANEL_CONTROL, "PANEL_CONTROL")

            Try
                Dim CONTROL_ARRAY() As Control = {}
                Dim CONTROL_ITERATOR As Integer = 0

                If (PANEL_CONTROL.Controls.Count > 0) Then
                    ReDim CONTROL_ARRAY(0 To PANEL_CONTROL.Controls.Count - 1)
                End If

                While (PANEL_CONTROL.Controls.Count > CONTROL_ITERATOR)
                    CONTROL_ARRAY(CONTROL_ITERATOR) = PANEL_CONTROL.Controls(CONTROL_ITERATOR)
                    CONTROL_ITERATOR += 1
                End While

                Return CONTROL_ARRAY
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        Public Shared Function CTL_CONTAINS(ByVal PANEL_CONTROL As Panel, ByVal CONTROL_NAME As String) As Boolean
            ' VERIFY IF NULL
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PANEL_CONTROL, "PANEL_CONTROL")

            Try
                ' Passing True makes Find search nested children too, so a match inside a
                ' child container counts. A null or empty CONTROL_NAME makes Find throw; the
                ' error is logged and rethrown.
                If (Toolkit.VariableChecks.VAR_ISSET(PANEL_CONTROL.Controls.Find(CONTROL_NAME, True).FirstOrDefault)) Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Moves every child of each panel into the other panel.
        ''' </summary>
        Public Shared Sub CTL_SWITCH_CONTENTS(ByVal PANEL_ONE As Panel, ByVal PANEL_TWO As Panel)
            ' VERIFY IF NULL
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PANEL_ONE, "PANEL_ONE")
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PANEL_TWO, "PANEL_TWO")

            Try
                Dim PANEL_CONTROL_VAR_ONE() As Control = {}
                Dim PANEL_CONTROL_VAR_TWO() As Control = {}
                Dim ITERATOR_VAR As Integer = 0

                If (PANEL_ONE.Controls.Count > 0) Then
                    ReDim PANEL_CONTROL_VAR_ONE(0 To PANEL_ONE.Controls.Count)
                End If

                If (PANEL_TWO.Controls.Count > 0) Then
                    ReDim PANEL_CONTROL_VAR_TWO(0 To PANEL_TWO.Controls.Count)
                End If

                ' Both panels are copied into arrays before anything moves, because adding a
                ' control to another panel removes it from its current Controls collection.
                ' Moving straight out of Controls would shift the indexes, and panel one's
                ' children would be sent back again with panel two's.
                While (PANEL_ONE.Controls.Count > ITERATOR_VAR)
                    PANEL_CONTROL_VAR_ONE(ITERATOR_VAR) = PANEL_ONE.Controls(ITERATOR_VAR)
                    ITERATOR_VAR += 1
                End While

                ITERATOR_VAR = 0
                While (PANEL_TWO.Controls.Count > ITERATOR_VAR)
                    PANEL_CONTROL_VAR_TWO(ITERATOR_VAR) = PANEL_TWO.Controls(ITERATOR_VAR)
                    ITERATOR_VAR += 1
                End While

                ITERATOR_VAR = 0
                While PANEL_CONTROL_VAR_ONE.Count > ITERATOR_VAR
                    PANEL_TWO.Controls.Add(PANEL_CONTROL_VAR_ONE(ITERATOR_VAR))
                    ITERATOR_VAR += 1
                End While

                ITERATOR_VAR = 0
                While PANEL_CONTROL_VAR_TWO.Count > ITERATOR_VAR
                    PANEL_ONE.Controls.Add(PANEL_CONTROL_VAR_TWO(ITERATOR_VAR))
                    ITERATOR_VAR += 1
                End While

            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try

        End Sub

#Region "TABLE_LAYOUT"

        ''' <summary>
        ''' COLUMN_INDEX indexes ColumnStyles, which can hold fewer entries than there are
        ''' columns; an index with no style throws and is rethrown after logging. With
        ''' USE_PERCENTILE the width is a percent weight shared with the other Percent columns,
        ''' otherwise it is in pixels. COLUMN_SIZE is narrowed to Single by the Width property.
        ''' </summary>
        Public Shared Sub CTL_CHANGE_COLUMN_SIZE(ByVal TABLE_LAYOUT As TableLayoutPanel, ByVal COLUMN_INDEX As Integer, ByVal COLUMN_SIZE As Double, Optional USE_PERCENTILE As Boolean = False)
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(TABLE_LAYOUT, "TABLE_LAYOUT")

            Try
                If (USE_PERCENTILE) Then
                    TABLE_LAYOUT.ColumnStyles(COLUMN_INDEX).SizeType = SizeType.Percent
                Else
                    TABLE_LAYOUT.ColumnStyles(COLUMN_INDEX).SizeType = SizeType.Absolute
                End If

                TABLE_LAYOUT.ColumnStyles(COLUMN_INDEX).Width = COLUMN_SIZE
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Sub

#End Region

    End Class

#End Region

#Region "_COMMON"

    Partial Public Class _COMMON

        Public Shared Function CTL_IS_NAME_HAS_EXTENSION(ByVal CONTROL_VAR As Control) As Boolean
            ' APPLY VARIABLE VALIDATION
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(CONTROL_VAR, "CONTROL_VAR")

            ' Delegates to the String overload, so the result depends only on the control's
            ' Name.
            Return CTL_IS_NAME_HAS_EXTENSION(CONTROL_VAR.Name)
        End Function

        ''' <summary>
        ''' Short and long prefixes come in pairs, short first, e.g. TXT then TEXT. The array is
        ''' public and shared, so a change here affects every caller.
        ''' </summary>
        Public Shared COMMON_EXTENSION() As String = {"TXT", "TEXT", "LBL", "LABEL", "CMB", "COMBO", "LST", "LIST", "CHK", "CHECK", "OPT", "OPTION", "RAD", "RADIO", "PIC", "PICTURE", "DTP", "DATETIMEPICKER"}

    End Class

#End Region

End Class
