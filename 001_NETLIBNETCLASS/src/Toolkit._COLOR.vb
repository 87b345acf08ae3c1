' Converts System.Drawing PixelFormat values to and from text, and builds Color values from
' channel bytes, packed integers, names or six-digit hex. It also blends two colors linearly.
' VAR_TO_STRING writes names with a "PixelFormat." prefix that VAR_TO_PXFORMAT accepts back, so
' each listed format survives a round trip. The VAR_CVAL overloads only forward to the
' VAR_COLOR_VALUE overloads. Every public method checks its arguments first and does its work
' inside Try; on an exception it reports through Logger at a low level and rethrows, so callers
' still see the failure.
Imports System.Drawing.Imaging

Partial Public Class Toolkit

    Partial Public Class _IMAGE

        Partial Public Class _PXFORMAT

            ''' <summary>
            ''' Parses a pixel format given as a decimal string or as a member name, with or without
            ''' the "PixelFormat." prefix. Names are compared case-insensitively, with UCase on both
            ''' sides. Numeric strings must match exactly, so text such as " 0" or "+0" falls
            ''' through to the unsupported-format error. Branches are tested top to bottom and the
            ''' first match returns.
            ''' </summary>
            Public Shared Function VAR_TO_PXFORMAT(ByVal PIXEL_FORMAT As String) As PixelFormat
                ' Validation runs before the Try, so anything it throws skips this method's
                ' logging.
                ArgumentValidator.VAR_VALIDATE_NULL(PIXEL_FORMAT, NameOf(PIXEL_FORMAT))

                Try
                    If PIXEL_FORMAT = "262144" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Alpha") OrElse UCase(PIXEL_FORMAT) = UCase("Alpha") Then
                        Return PixelFormat.Alpha
                    ElseIf PIXEL_FORMAT = "2097152" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Canonical") OrElse UCase(PIXEL_FORMAT) = UCase("Canonical") Then
                        Return PixelFormat.Canonical
                    ElseIf PIXEL_FORMAT = "0" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.DontCare") OrElse UCase(PIXEL_FORMAT) = UCase("DontCare") OrElse UCase(PIXEL_FORMAT) = UCase("Don'tCare") Then
                        Return PixelFormat.Undefined
                    ElseIf PIXEL_FORMAT = "1048576" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Extended") OrElse UCase(PIXEL_FORMAT) = UCase("Extended") Then
                        Return PixelFormat.Extended
                    ElseIf PIXEL_FORMAT = "397319" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format16bppArgb1555") OrElse UCase(PIXEL_FORMAT) = UCase("Format16bppArgb1555") OrElse UCase(PIXEL_FORMAT) = UCase("16bppArgb1555") Then
                        Return PixelFormat.Format16bppArgb1555
                    ElseIf PIXEL_FORMAT = "1052676" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format16bppGrayScale") OrElse UCase(PIXEL_FORMAT) = UCase("Format16bppGrayScale") OrElse UCase(PIXEL_FORMAT) = UCase("16bppGrayScale") Then
                        Return PixelFormat.Format16bppGrayScale
                    ElseIf PIXEL_FORMAT = "135173" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format16bppRgb555") OrElse UCase(PIXEL_FORMAT) = UCase("Format16bppRgb555") OrElse UCase(PIXEL_FORMAT) = UCase("16bppRgb555") Then
                        Return PixelFormat.Format16bppRgb555
                    ElseIf PIXEL_FORMAT = "135174" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format16bppRgb565") OrElse UCase(PIXEL_FORMAT) = UCase("Format16bppRgb565") OrElse UCase(PIXEL_FORMAT) = UCase("16bppRgb565") Then
                        Return PixelFormat.Format16bppRgb565
                    ElseIf PIXEL_FORMAT = "196865" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format1bppIndexed") OrElse UCase(PIXEL_FORMAT) = UCase("Format1bppIndexed") OrElse UCase(PIXEL_FORMAT) = UCase("1bppIndexed") Then
                        Return PixelFormat.Format1bppIndexed
                    ElseIf PIXEL_FORMAT = "137224" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format24bppRgb") OrElse UCase(PIXEL_FORMAT) = UCase("Format24bppRgb") OrElse UCase(PIXEL_FORMAT) = UCase("24bppRgb") Then
                        Return PixelFormat.Format24bppRgb
                    ElseIf PIXEL_FORMAT = "2498570" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format32bppArgb") OrElse UCase(PIXEL_FORMAT) = UCase("Format32bppArgb") OrElse UCase(PIXEL_FORMAT) = UCase("32bppArgb") Then
                        Return PixelFormat.Format32bppArgb
                    ElseIf PIXEL_FORMAT = "925707" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format32bppPArgb") OrElse UCase(PIXEL_FORMAT) = UCase("Format32bppPArgb") OrElse UCase(PIXEL_FORMAT) = UCase("32bppPArgb") Then
                        Return PixelFormat.Format32bppPArgb
                    ElseIf PIXEL_FORMAT = "139273" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format32bppRgb") OrElse UCase(PIXEL_FORMAT) = UCase("Format32bppRgb") OrElse UCase(PIXEL_FORMAT) = UCase("32bppRgb") Then
                        Return PixelFormat.Format32bppRgb
                    ElseIf PIXEL_FORMAT = "1060876" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format48bppRgb") OrElse UCase(PIXEL_FORMAT) = UCase("Format48bppRgb") OrElse UCase(PIXEL_FORMAT) = UCase("48bppRgb") Then
                        Return PixelFormat.Format48bppRgb
                    ElseIf PIXEL_FORMAT = "197634" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format4bppIndexed") OrElse UCase(PIXEL_FORMAT) = UCase("Format4bppIndexed") OrElse UCase(PIXEL_FORMAT) = UCase("4bppIndexed") Then
                        Return PixelFormat.Format4bppIndexed
                    ElseIf PIXEL_FORMAT = "3424269" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format64bppArgb") OrElse UCase(PIXEL_FORMAT) = UCase("Format64bppArgb") OrElse UCase(PIXEL_FORMAT) = UCase("64bppArgb") Then
                        Return PixelFormat.Format64bppArgb
                    ElseIf PIXEL_FORMAT = "1851406" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format64bppPArgb") OrElse UCase(PIXEL_FORMAT) = UCase("Format64bppPArgb") OrElse UCase(PIXEL_FORMAT) = UCase("64bppPArgb") Then
                        Return PixelFormat.Format64bppPArgb
                    ElseIf PIXEL_FORMAT = "198659" OrElse UCase(PIXEL_FORMAT) = UCase("PixelFormat.Format8bppIndexed") OrElse UCase(PIXEL_FORMAT) = UCase("Format8bppIndexed") OrElse UCase(PIXEL_FORMAT) = UCase("8bppIndexed") Then
                        Return PixelFormat.Format8bppIndexed
                    Else
                        ' Any text that matches no branch ends here. The message puts the raw
                        ' input in brackets, and the Catch below logs and rethrows it like any
                        ' other failure.
                        Throw New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("PixelFormat : [" & PIXEL_FORMAT & "]", False))
                    End If

                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    Throw ex
                End Try
            End Function

            Public Shared Function VAR_TO_STRING(ByVal IMAGE_DATA As Image) As String
                ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_DATA, NameOf(IMAGE_DATA))

                Try
                    ' Delegates to the PixelFormat overload below, so an image whose format is not
                    ' in that list also makes this call throw. The error is then logged once by
                    ' each of the two methods on its way out.
                    Return VAR_TO_STRING(IMAGE_DATA.PixelFormat)

                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    Throw ex
                End Try
            End Function

            ''' <summary>
            ''' Maps each listed PixelFormat to its name with the "PixelFormat." prefix. Any value
            ''' not in the chain is reported in the error by its integer value, through CInt.
            ''' </summary>
            Public Shared Function VAR_TO_STRING(ByVal PIXEL_FORMAT As PixelFormat) As String
                ArgumentValidator.VAR_VALIDATE_NULL(PIXEL_FORMAT, NameOf(PIXEL_FORMAT))

                Try
                    If PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Alpha Then
                        Return "PixelFormat.Alpha"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Canonical Then
                        Return "PixelFormat.Canonical"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.DontCare Then
                        Return "PixelFormat.DontCare"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Extended Then
                        Return "PixelFormat.Extended"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format16bppArgb1555 Then
                        Return "PixelFormat.Format16bppArgb1555"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format16bppGrayScale Then
                        Return "PixelFormat.Format16bppGrayScale"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format16bppRgb555 Then
                        Return "PixelFormat.Format16bppRgb555"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format16bppRgb565 Then
                        Return "PixelFormat.Format16bppRgb565"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format1bppIndexed Then
                        Return "PixelFormat.Format1bppIndexed"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format24bppRgb Then
                        Return "PixelFormat.Format24bppRgb"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format32bppArgb Then
                        Return "PixelFormat.Format32bppArgb"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format32bppPArgb Then
                        Return "PixelFormat.Format32bppPArgb"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format32bppRgb Then
                        Return "PixelFormat.Format32bppRgb"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format48bppRgb Then
                        Return "PixelFormat.Format48bppRgb"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format4bppIndexed Then
                        Return "PixelFormat.Format4bppIndexed"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format64bppArgb Then
                        Return "PixelFormat.Format64bppArgb"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format64bppPArgb Then
                        Return "PixelFormat.Format64bppPArgb"
                    ElseIf PIXEL_FORMAT = Drawing.Imaging.PixelFormat.Format8bppIndexed Then
                        Return "PixelFormat.Format8bppIndexed"
                    Else
                        Throw New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("PixelFormat : [" & CInt(PIXEL_FORMAT) & "]", False))
                    End If

                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    Throw ex
                End Try
            End Function

        End Class

    End Class

    Partial Public Class _COLOR

        ''' <summary>
        ''' Blends each channel from BEGIN_COLOR toward END_COLOR. GRADIENT_PERCENTAGE is a step out
        ''' of 255, matching both the range check and the divisor below: 0 gives the start color and
        ''' 255 gives the end color's RGB.
        ''' </summary>
        Public Shared Function VAR_GRADIENT(ByVal BEGIN_COLOR As Color, ByVal END_COLOR As Color, ByVal GRADIENT_PERCENTAGE As Integer) As Color
            ArgumentValidator.VAR_VALIDATE_NULL(BEGIN_COLOR, NameOf(BEGIN_COLOR))
            ArgumentValidator.VAR_VALIDATE_NULL(END_COLOR, NameOf(END_COLOR))
            ArgumentValidator.VAR_VALIDATE_RANGE(GRADIENT_PERCENTAGE, NameOf(GRADIENT_PERCENTAGE), 0, 255)

            Try
                Dim RED As Integer = 0
                Dim GREEN As Integer = 0
                Dim BLUE As Integer = 0

                Dim RES_COLOR As Color = Color.Empty

                If GRADIENT_PERCENTAGE > 0 Then
                    ' Each channel is begin + (end - begin) * (GRADIENT_PERCENTAGE / 255). The "/"
                    ' is floating-point division, so the fraction keeps its precision before NVALI
                    ' receives the product. With begin red 200, end red 100 and a step of 51, the
                    ' change is (100 - 200) * 0.2 = -20, giving 180. With 0, 255 and 128 it is 255
                    ' * 128 / 255 = 128.
                    RED = VbConversions.NVALI(BEGIN_COLOR.R, "") + VbConversions.NVALI((VbConversions.NVALI(END_COLOR.R, "") - VbConversions.NVALI(BEGIN_COLOR.R, "")) * (GRADIENT_PERCENTAGE / 255), "")
                    GREEN = VbConversions.NVALI(BEGIN_COLOR.G, "") + VbConversions.NVALI((VbConversions.NVALI(END_COLOR.G, "") - VbConversions.NVALI(BEGIN_COLOR.G, "")) * (GRADIENT_PERCENTAGE / 255), "")
                    BLUE = VbConversions.NVALI(BEGIN_COLOR.B, "") + VbConversions.NVALI((VbConversions.NVALI(END_COLOR.B, "") - VbConversions.NVALI(BEGIN_COLOR.B, "")) * (GRADIENT_PERCENTAGE / 255), "")

                    ' Color.FromArgb with three components always sets alpha to 255. Any
                    ' transparency in either input is therefore dropped whenever the step is above
                    ' zero.
                    RES_COLOR = Color.FromArgb(VbConversions.NVALB(RED, ""), VbConversions.NVALB(GREEN, ""), VbConversions.NVALB(BLUE, ""))
                Else
                    ' A step of zero returns BEGIN_COLOR exactly as given, so its alpha, which the
                    ' blended path discards, is kept here.
                    RES_COLOR = BEGIN_COLOR
                End If

                Return RES_COLOR

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Short alias: each VAR_CVAL overload forwards unchanged to the VAR_COLOR_VALUE overload
        ''' with the same parameter type.
        ''' </summary>
        Public Shared Function VAR_CVAL(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte) As Color
            Return VAR_COLOR_VALUE(R, G, B)
        End Function
        Public Shared Function VAR_CVAL(ByVal ALPHA_RGB_VALUE As Integer) As Color
            Return VAR_COLOR_VALUE(ALPHA_RGB_VALUE)
        End Function
        Public Shared Function VAR_CVAL(ByVal COLOR_HEX_STRING As String) As Color
            Return VAR_COLOR_VALUE(COLOR_HEX_STRING)
        End Function

        Public Shared Function VAR_COLOR_VALUE(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte) As Color
            Try
                ' Byte arguments cannot leave the 0 to 255 range, so FromArgb has nothing to
                ' reject here. The result is opaque, with alpha 255.
                Return Color.FromArgb(CInt(R), CInt(G), CInt(B))
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_COLOR_VALUE(ByVal ALPHA_RGB_VALUE As Integer) As Color
            Try
                ' The integer is read as packed 0xAARRGGBB, with the top byte as alpha. A value
                ' such as &HFF0000 has a zero top byte, so it yields red with alpha 0, which is
                ' fully transparent.
                Return Color.FromArgb(ALPHA_RGB_VALUE)
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Accepts "RRGGBB", "#RRGGBB" or a color name, and returns an opaque color for hex input.
        ''' For example "ff8000" becomes "#ff8000", which decodes to red 255, green 128, blue 0.
        ''' </summary>
        Public Shared Function VAR_COLOR_VALUE(ByVal COLOR_HEX_STRING As String) As Color

            Try
                ' Only a hex string of exactly 6 characters, or 7 with a leading "#", is
                ' parsed as hex, in either case. Anything else, including three-digit forms
                ' like "#FFF", is looked up as a color name.
                If Not (StringHelper.VAR_IS_HEX(UCase(Right(COLOR_HEX_STRING, 6))) = True AndAlso
                   ((StringHelper.VAR_CONTAINS_LEFT(COLOR_HEX_STRING, "#", False) = False AndAlso Len(COLOR_HEX_STRING) = 6) OrElse
                    (StringHelper.VAR_CONTAINS_LEFT(COLOR_HEX_STRING, "#", False) = True AndAlso Len(COLOR_HEX_STRING) = 7))) Then
                    ' Color.FromName does not throw for an unknown name. It returns a color with
                    ' IsKnownColor false and all four components zero, so a misspelled name yields
                    ' transparent black instead of an error.
                    Return Color.FromName(COLOR_HEX_STRING)
                End If

                ' The check above lets six digits through without "#", so the prefix is added here
                ' to give FromHtml the "#RRGGBB" form it reads as hex.
                If Not Left(COLOR_HEX_STRING, 1) = "#" Then _
                   COLOR_HEX_STRING = "#" & COLOR_HEX_STRING

                ' A length other than 7 at this point means the input is neither six digits nor
                ' "#" plus six, so it is rejected before FromHtml can read it some other way.
                If Not Len(COLOR_HEX_STRING) = 7 Then _
                   Throw New Exception(_ERROR.VAR_ARGUMENT_EXCEPTION_INVALID_FORMAT("COLOR_HEX_STRING [" & COLOR_HEX_STRING & "]", "#000000 - #6-Digit HEX", False))

                ' FromHtml reads the three two-digit pairs in order as red, green and blue. Hex
                ' letters in either case are decoded.
                Return ColorTranslator.FromHtml(COLOR_HEX_STRING)

            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                Throw ex
            End Try
        End Function
    End Class

End Class
