' Saves bitmaps to disk, turns images, bitmaps and image bytes into Base64 text, and holds small
' image helpers: an extension check, brightness/contrast/gamma adjustment, icon loading,
' format-name mapping and pixel-format redraws. The Image overload of VAR_TO_BASE64 copies into a
' Bitmap and calls the Bitmap overload. The byte-array overload either encodes the raw bytes or
' decodes them to a bitmap and calls that same overload. With USE_FILE_STREAM set, the Bitmap
' overload writes a temporary file through VAR_SAVE, reads it back and deletes it. Most methods
' log caught exceptions at LOW level and rethrow them.
Imports System.Drawing.Imaging
Partial Public Class Toolkit

    Partial Public Class _IMAGE

#Region "NAT"
        ''' <summary>
        ''' Quality must be 1 to 100 and is used only when the format is JPEG. FILE_NAME is written
        ''' as given, with no extension added. For example, FILE_PATH "C:/out" and FILE_NAME "a.jpg"
        ''' become "C:\out\a.jpg" on Windows.
        ''' </summary>
        Public Shared Sub VAR_SAVE(ByVal IMAGE_TO_SAVE As Bitmap, ByVal FILE_NAME As String, ByVal FILE_PATH As String, Optional ByVal IMAGE_FORMAT As ImageFormat = Nothing, Optional ByVal IMAGE_QUALITY As Int32 = 100)
            ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_TO_SAVE, "IMAGE_TO_SAVE")
            ArgumentValidator.VAR_VALIDATE_NULL(FILE_NAME, "FILE_NAME")
            ArgumentValidator.VAR_VALIDATE_NULL(FILE_PATH, "FILE_PATH")
            ArgumentValidator.VAR_VALIDATE_RANGE(IMAGE_QUALITY, "IMAGE_QUALITY", 1, 100)
            ' The length check runs on the raw concatenation, before a separator may be appended
            ' below.
            If Len(FILE_PATH & FILE_NAME) > 250 Then Throw _ERROR.VAR_RAISERROR(New Exception("Path is too long. (Max 255 characters long)"))
            Try
                ' When IMAGE_FORMAT is not set, JPEG is used.
                If VariableChecks.VAR_ISSET(IMAGE_FORMAT) = False Then IMAGE_FORMAT = ImageFormat.Jpeg
                ' Separators are normalised to the system's ("\" on Windows), and a trailing one
                ' is guaranteed, so FILE_PATH and FILE_NAME can simply be concatenated.
                FILE_PATH = Replace(FILE_PATH, IO.Path.AltDirectorySeparatorChar, IO.Path.DirectorySeparatorChar)
                If Right(FILE_PATH, 1) <> IO.Path.DirectorySeparatorChar Then FILE_PATH = FILE_PATH & IO.Path.DirectorySeparatorChar
                ' ImageFormat.Equals compares the format Guid, so any JPEG ImageFormat instance
                ' takes this branch.
                If IMAGE_FORMAT.Equals(ImageFormat.Jpeg) Then
                    ' The quality setting needs the codec-and-parameters overload of Save, so the
                    ' installed JPEG encoder is looked up first.
                    Dim JPEG_ENCODER As ImageCodecInfo = GetEncoder(ImageFormat.Jpeg)
                    Dim JPEG_ENC_INSTANCE As System.Drawing.Imaging.Encoder = System.Drawing.Imaging.Encoder.Quality
                    Dim JPEG_ENC_PARAMETERS As EncoderParameters = New EncoderParameters(1)
                    ' The quality is passed as a Long, so a quality of 75 becomes
                    ' EncoderParameter(Quality, 75L).
                    Dim JPEG_ENC_PARAMETER As EncoderParameter = New EncoderParameter(JPEG_ENC_INSTANCE, Convert.ToInt64(IMAGE_QUALITY))
                    JPEG_ENC_PARAMETERS.Param(0) = JPEG_ENC_PARAMETER
                    IMAGE_TO_SAVE.Save(FILE_PATH & FILE_NAME, JPEG_ENCODER, JPEG_ENC_PARAMETERS)
                Else
                    IMAGE_TO_SAVE.Save(FILE_PATH & FILE_NAME, IMAGE_FORMAT)
                End If
            Catch ex As Exception
                ' Logs the exception, the path actually used (already normalised) and the image
                ' size, then rethrows to the caller.
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Logger.VAR_INFO("", "Save Path [" & FILE_PATH & FILE_NAME & "]")
                Logger.VAR_INFO("", "Image Width [" & IMAGE_TO_SAVE.Width & "]")
                Logger.VAR_INFO("", "Image Height [" & IMAGE_TO_SAVE.Height & "]")
                Logger.VAR_BR()
                Throw ex
            End Try
        End Sub
        ''' <summary>
        ''' Scans the installed encoders for one whose FormatID equals the format's Guid, returning
        ''' Nothing when none matches.
        ''' </summary>
        Private Shared Function GetEncoder(ByVal IMG_FORMAT As ImageFormat) As ImageCodecInfo
            Dim CODECS As ImageCodecInfo() = ImageCodecInfo.GetImageEncoders()
            Dim CODEC As ImageCodecInfo
            For Each CODEC In CODECS
                If CODEC.FormatID = IMG_FORMAT.Guid Then Return CODEC
            Next CODEC
            Return Nothing
        End Function
        ''' <summary>
        ''' Copies the image into a new Bitmap so the Bitmap overload can encode it; the Using block
        ''' disposes the copy once the string is built, and IMAGE_DATA itself is untouched.
        ''' </summary>
        Public Shared Function VAR_TO_BASE64(ByVal IMAGE_DATA As Image, Optional ByVal USE_FILE_STREAM As Boolean = False, Optional ByVal IMAGE_FORMAT As ImageFormat = Nothing, Optional ByVal IMAGE_QUALITY As Int32 = 100) As String
            ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_DATA, "IMAGE_DATA")
            Try
                Dim B64 As String = Nothing
                Using TBITMAP As Bitmap = New Bitmap(IMAGE_DATA)
                    B64 = Toolkit._IMAGE.VAR_TO_BASE64(TBITMAP, USE_FILE_STREAM, IMAGE_FORMAT, IMAGE_QUALITY)
                End Using
                Return B64
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        Public Shared Function VAR_TO_BASE64(ByVal SOURCE_BYTE_ARRAY() As Byte, Optional ByVal USE_FILE_STREAM As Boolean = False, Optional ByVal IMAGE_FORMAT As ImageFormat = Nothing, Optional ByVal IMAGE_QUALITY As Int32 = 100) As String
            ' The bytes must be non-empty and must pass the byte-array VAR_IS_IMAGE check, else an
            ' unsupported-type error is raised before the Try.
            ArgumentValidator.VAR_VALIDATE_EMPTY(SOURCE_BYTE_ARRAY, "SOURCE_BYTE_ARRAY")
            If Not _IMAGE.VAR_IS_IMAGE(SOURCE_BYTE_ARRAY) Then Throw Toolkit._ERROR.VAR_RAISERROR(New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("SOURCE_BYTE_ARRAY (Byte[])", False)))
            Try
                ' With the file stream, the bytes are decoded and re-encoded in IMAGE_FORMAT (JPEG
                ' by default) at IMAGE_QUALITY, so the output can differ from the input. Without
                ' it, the input bytes are encoded exactly as given, and the format and quality are
                ' ignored.
                If USE_FILE_STREAM = True Then
                    Return VAR_TO_BASE64(_IMAGE.VAR_TO_BITMAP(SOURCE_BYTE_ARRAY, PixelFormat.Undefined), USE_FILE_STREAM, IMAGE_FORMAT, IMAGE_QUALITY)
                Else
                    Return Convert.ToBase64String(SOURCE_BYTE_ARRAY)
                End If
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Without the file stream, the result is the Base64 of VAR_TO_BYTE_ARRAY's output, and
        ''' IMAGE_FORMAT and IMAGE_QUALITY are unused. With it, the bitmap is saved to the temp
        ''' folder, read back and deleted.
        ''' </summary>
        Public Shared Function VAR_TO_BASE64(ByVal SOURCE_BITMAP As Bitmap, Optional ByVal USE_FILE_STREAM As Boolean = False, Optional ByVal IMAGE_FORMAT As ImageFormat = Nothing, Optional ByVal IMAGE_QUALITY As Int32 = 100) As String
            ArgumentValidator.VAR_VALIDATE_NULL(SOURCE_BITMAP, "SOURCE_BITMAP")
            Dim RETURN_STRING As String = "", FILE_NAME As String = ""
            Try
                If USE_FILE_STREAM = False Then Return Convert.ToBase64String(Toolkit._IMAGE.VAR_TO_BYTE_ARRAY(SOURCE_BITMAP))
                RETURN_STRING = System.IO.Path.GetTempPath()
                ' The temp name is "NRCImgB64_", three random characters and the time as
                ' HHmmssffffff. At 14:03:07.123456 it ends in "140307123456". It has no extension,
                ' and VAR_SAVE writes it as is.
                FILE_NAME = "NRCImgB64_" & StringHelper.VAR_RANDOM(3, True, True, True, False) & Format(Now, "HHmmssffffff")
                Dim IMG_NAME As String = ""
                ' Only the Else branch acts: a separator is appended when the temp path lacks one,
                ' so RETURN_STRING & FILE_NAME forms the full path.
                If Right(RETURN_STRING, 1) = "\" OrElse Right(RETURN_STRING, 1) = "/" Then
                Else
                    RETURN_STRING = RETURN_STRING & "\"
                End If
                If VariableChecks.VAR_ISSET(IMAGE_FORMAT) = False Then IMAGE_FORMAT = ImageFormat.Jpeg
                Toolkit._IMAGE.VAR_SAVE(SOURCE_BITMAP, FILE_NAME, RETURN_STRING, IMAGE_FORMAT, IMAGE_QUALITY)
                ' The Base64 comes from the saved file, so it reflects the chosen encoder and
                ' quality. IMG_NAME holds that Base64 text.
                IMG_NAME = Convert.ToBase64String(NETRC.FileStorage._FILE.REF_TO_BYTE_ARRAY(RETURN_STRING & FILE_NAME))
                ' The temp file is removed before returning, using the folder-and-name overload of
                ' REF_DELETE.
                NETRC.FileStorage._FILE.REF_DELETE(RETURN_STRING, FILE_NAME)
                Return IMG_NAME
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                ' Cleanup runs only when both path parts were set and the file exists. If the
                ' failure came before FILE_NAME was built, nothing is deleted. Cleanup errors are
                ' caught here, so the original exception is the one rethrown.
                Try
                    If StringHelper.VAR_IS_BLANK(RETURN_STRING, False) = False _
                    AndAlso StringHelper.VAR_IS_BLANK(FILE_NAME, False) = False _
                    AndAlso NETRC.FileStorage._FILE.REF_IS_EXISTS(RETURN_STRING & FILE_NAME) = True Then
                        NETRC.FileStorage._FILE.REF_DELETE(RETURN_STRING & FILE_NAME)
                    End If
                Catch ex1 As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                End Try
                Throw ex
            End Try
        End Function
#End Region

        Public Class _EXTENSION

            ''' <summary>
            ''' Accepts a bare extension ("png"), a dotted one (".png") or a name with a dot further
            ''' in, which REF_EXTENSION reduces. The match ignores case, so "png" becomes ".PNG" and
            ''' returns True. Blank input returns False, and only JPG, JPEG, PNG, GIF, BMP, TIFF and
            ''' TIF are accepted.
            ''' </summary>
            Public Shared Function VAR_IS_IMAGE(ByVal FILE_EXTENSION As String) As Boolean
                Try
                    If Toolkit.StringHelper.VAR_IS_BLANK(FILE_EXTENSION, False) Then Return False
                    If Toolkit.StringHelper.VAR_CONTAINS(FILE_EXTENSION, ".", False) = False Then FILE_EXTENSION = "." & FILE_EXTENSION
                    If Toolkit.StringHelper.VAR_CONTAINS_LEFT(FILE_EXTENSION, ".", False) = False Then FILE_EXTENSION = NETRC.FileStorage._FILE.REF_EXTENSION(FILE_EXTENSION)
                    FILE_EXTENSION = UCase(FILE_EXTENSION)
                    If FILE_EXTENSION = ".JPG" OrElse FILE_EXTENSION = ".JPEG" _
                    OrElse FILE_EXTENSION = ".PNG" _
                    OrElse FILE_EXTENSION = ".GIF" _
                    OrElse FILE_EXTENSION = ".BMP" _
                    OrElse FILE_EXTENSION = ".TIFF" OrElse FILE_EXTENSION = ".TIF" Then Return True
                    Return False
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

        Public Class _GRAPHICS

            ''' <summary>
            ''' With the defaults (1, 1, 1) the matrix is the identity and gamma is 1, so the result
            ''' is an unchanged copy. The returned bitmap is new, 32bppArgb, and owned by the
            ''' caller.
            ''' </summary>
            Public Shared Function VAR_EDIT_ATTRIBUTES(ByVal IMAGE_DATA As Image, Optional ByVal APPLY_BRIGHTNESS As Single = 1, Optional ByVal APPLY_CONTRAST As Single = 1, Optional ByVal APPLY_GAMMA As Single = 1) As Bitmap
                ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_DATA, "IMAGE_DATA")
                Try
                    Dim TBITMAP As Bitmap = New Bitmap(IMAGE_DATA.Width, IMAGE_DATA.Height)
                    ' Brightness is stored as an offset from 1, so 1.2 adds 0.2 to each colour
                    ' channel.
                    Dim TBRIGHTNESS As Single = APPLY_BRIGHTNESS - 1
                    ' Rows 1 to 3 scale R, G and B by the contrast, row 4 keeps alpha, and row 5
                    ' adds the brightness offset. With contrast 1.5 and brightness 1.2, a red of
                    ' 0.4 becomes 0.4*1.5+0.2 = 0.8.
                    Dim TARRAY As Single()() = {
                        New Single() {APPLY_CONTRAST, 0, 0, 0, 0},
                    New Single() {0, APPLY_CONTRAST, 0, 0, 0},
                    New Single() {0, 0, APPLY_CONTRAST, 0, 0},
                    New Single() {0, 0, 0, 1, 0},
                    New Single() {TBRIGHTNESS, TBRIGHTNESS, TBRIGHTNESS, 0, 1}
                }

                    Dim TATTRIBUTES As ImageAttributes = New ImageAttributes()
                    TATTRIBUTES.ClearColorMatrix()
                    ' ColorAdjustType.Bitmap makes the matrix and the gamma below apply when a
                    ' bitmap is drawn with these attributes.
                    TATTRIBUTES.SetColorMatrix(New ColorMatrix(TARRAY), ColorMatrixFlag.[Default], ColorAdjustType.Bitmap)
                    TATTRIBUTES.SetGamma(APPLY_GAMMA, ColorAdjustType.Bitmap)

                    Dim g As Graphics = Graphics.FromImage(TBITMAP)
                    ' The whole source is drawn into a destination of the same size, so pixels are
                    ' only recoloured, not scaled.
                    g.DrawImage(IMAGE_DATA, New Rectangle(0, 0, TBITMAP.Width, TBITMAP.Height), 0, 0, IMAGE_DATA.Width, IMAGE_DATA.Height, GraphicsUnit.Pixel, TATTRIBUTES)
                    Return TBITMAP
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

        Public Class _ICON

            ''' <summary>
            ''' EXE and MSI files give the icon associated with the file. ICO files are loaded as a
            ''' bitmap, turned into an HICON and wrapped by Icon.FromHandle. Any other extension
            ''' throws, and the Catch logs and rethrows it.
            ''' </summary>
            Public Shared Function VAR_LOAD_FILE(ByVal ICON_PATH As String) As Icon
                ArgumentValidator.VAR_VALIDATE_FILE_NOT_EXISTS(ICON_PATH, "ICON_PATH")
                Try
                    Dim FILE_EXT As String = UCase(NETRC.FileStorage._FILE.REF_EXTENSION(ICON_PATH))
                    Dim RET_ICON As Icon = Nothing
                    If FILE_EXT = ".EXE" Or FILE_EXT = ".MSI" Then
                        RET_ICON = System.Drawing.Icon.ExtractAssociatedIcon(ICON_PATH)
                    ElseIf FILE_EXT = ".ICO" Then
                        ' Image.FromFile keeps the file open until the image is disposed. The
                        ' Finally releases it once the HICON, a separate handle, has been taken.
                        Dim IMG_BITMAP As Bitmap = Image.FromFile(ICON_PATH)
                        Try
                            Dim IMG_ICON As IntPtr = IMG_BITMAP.GetHicon
                            RET_ICON = System.Drawing.Icon.FromHandle(IMG_ICON)
                            IMG_ICON = Nothing
                        Finally
                            If IMG_BITMAP IsNot Nothing Then IMG_BITMAP.Dispose()
                        End Try
                    Else
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("File Extension : [" & FILE_EXT & "]", False))
                    End If
                    Return RET_ICON
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Returns the bitmap made by Icon.ToBitmap, which the caller owns. A Nothing icon
            ''' fails inside the Try and is logged and rethrown.
            ''' </summary>
            Public Shared Function VAR_TO_BITMAP(ByVal ICON_DATA As Icon) As Bitmap
                Try
                    Dim ICON_BMP As Bitmap = ICON_DATA.ToBitmap()
                    Using ICON_GRAPHICS As Graphics = Graphics.FromImage(ICON_BMP)
                        ICON_GRAPHICS.DrawImage(ICON_BMP, 0, 0, ICON_DATA.Width, ICON_DATA.Height)
                    End Using
                    Return ICON_BMP
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

        Public Class _FORMAT

            ''' <summary>
            ''' Matching ignores case and accepts "ImageFormat.X", the bare name or a dotted
            ''' extension. For example, "jpg" becomes "JPG" and returns ImageFormat.Jpeg. ICO and
            ''' JPG are extra aliases, but TIF is not, and unmatched text throws.
            ''' </summary>
            Public Shared Function VAR_TO_IMAGE_FORMAT(ByVal IMAGE_FORMAT As String) As ImageFormat
                Try
                    IMAGE_FORMAT = UCase(IMAGE_FORMAT)
                    If IMAGE_FORMAT = UCase("ImageFormat.Bmp") OrElse IMAGE_FORMAT = "BMP" OrElse IMAGE_FORMAT = ".BMP" Then Return ImageFormat.Bmp
                    If IMAGE_FORMAT = UCase("ImageFormat.Emf") OrElse IMAGE_FORMAT = "EMF" OrElse IMAGE_FORMAT = ".EMF" Then Return ImageFormat.Emf
                    If IMAGE_FORMAT = UCase("ImageFormat.Exif") OrElse IMAGE_FORMAT = "EXIF" OrElse IMAGE_FORMAT = ".EXIF" Then Return ImageFormat.Exif
                    If IMAGE_FORMAT = UCase("ImageFormat.Gif") OrElse IMAGE_FORMAT = "GIF" OrElse IMAGE_FORMAT = ".GIF" Then Return ImageFormat.Gif
                    If IMAGE_FORMAT = UCase("ImageFormat.Icon") OrElse IMAGE_FORMAT = "ICON" OrElse IMAGE_FORMAT = "ICO" OrElse IMAGE_FORMAT = ".ICO" Then Return ImageFormat.Icon
                    If IMAGE_FORMAT = UCase("ImageFormat.Jpeg") OrElse IMAGE_FORMAT = "JPEG" OrElse IMAGE_FORMAT = ".JPEG" OrElse IMAGE_FORMAT = "JPG" OrElse IMAGE_FORMAT = ".JPG" Then Return ImageFormat.Jpeg
                    If IMAGE_FORMAT = UCase("ImageFormat.MemoryBmp") OrElse IMAGE_FORMAT = UCase("MemoryBmp") OrElse IMAGE_FORMAT = UCase(".MemoryBmp") Then Return ImageFormat.MemoryBmp
                    If IMAGE_FORMAT = UCase("ImageFormat.Png") OrElse IMAGE_FORMAT = "PNG" OrElse IMAGE_FORMAT = ".PNG" Then Return ImageFormat.Png
                    If IMAGE_FORMAT = UCase("ImageFormat.Tiff") OrElse IMAGE_FORMAT = "TIFF" OrElse IMAGE_FORMAT = ".TIFF" Then Return ImageFormat.Tiff
                    If IMAGE_FORMAT = UCase("ImageFormat.Wmf") OrElse IMAGE_FORMAT = "WMF" OrElse IMAGE_FORMAT = ".WMF" Then Return ImageFormat.Wmf
                    Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("IMAGE_FORMAT : [" & IMAGE_FORMAT & "]", False))
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Uses RawFormat, the format the image was decoded from; a bitmap built in memory maps
            ''' to "MemoryBmp". A Nothing image fails on RawFormat before the other overload's
            ''' validation runs.
            ''' </summary>
            Public Shared Function VAR_TO_STRING(ByVal IMAGE_DATA As Image) As String
                Return VAR_TO_STRING(IMAGE_DATA.RawFormat)
            End Function
            ''' <summary>
            ''' Each of the ten names returned here is accepted back by VAR_TO_IMAGE_FORMAT, so the
            ''' two methods round-trip. All names are upper case except "MemoryBmp".
            ''' </summary>
            Public Shared Function VAR_TO_STRING(ByVal IMAGE_FORMAT As ImageFormat) As String
                ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_FORMAT, "IMAGE_FORMAT")
                Try
                    If IMAGE_FORMAT.Equals(ImageFormat.Bmp) Then Return "BMP"
                    If IMAGE_FORMAT.Equals(ImageFormat.Emf) Then Return "EMF"
                    If IMAGE_FORMAT.Equals(ImageFormat.Exif) Then Return "EXIF"
                    If IMAGE_FORMAT.Equals(ImageFormat.Gif) Then Return "GIF"
                    If IMAGE_FORMAT.Equals(ImageFormat.Icon) Then Return "ICON"
                    If IMAGE_FORMAT.Equals(ImageFormat.Jpeg) Then Return "JPEG"
                    If IMAGE_FORMAT.Equals(ImageFormat.MemoryBmp) Then Return "MemoryBmp"
                    If IMAGE_FORMAT.Equals(ImageFormat.Png) Then Return "PNG"
                    If IMAGE_FORMAT.Equals(ImageFormat.Tiff) Then Return "TIFF"
                    If IMAGE_FORMAT.Equals(ImageFormat.Wmf) Then Return "WMF"
                    Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("IMAGE_FORMAT : [" & IMAGE_FORMAT.ToString & "]", False))
                Catch ex As Exception
                    Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

        Partial Public Class _PXFORMAT

            ''' <summary>
            ''' Compares for equality with exactly four values, the Indexed flag and the 1, 4 and 8
            ''' bpp indexed formats, rather than testing a flag bit. Graphics.FromImage, used by
            ''' VAR_SET_FORMAT, throws for indexed formats, so this tells whether that redraw can
            ''' work for a target format.
            ''' </summary>
            Public Shared Function VAR_IS_INDEXED(ByVal PIXEL_FORMAT As System.Drawing.Imaging.PixelFormat) As Boolean
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(PIXEL_FORMAT, "PIXEL_FORMAT")
                Try
                    If PIXEL_FORMAT = System.Drawing.Imaging.PixelFormat.Indexed _
                     OrElse PIXEL_FORMAT = System.Drawing.Imaging.PixelFormat.Format1bppIndexed _
                     OrElse PIXEL_FORMAT = System.Drawing.Imaging.PixelFormat.Format4bppIndexed _
                     OrElse PIXEL_FORMAT = System.Drawing.Imaging.PixelFormat.Format8bppIndexed Then Return True
                    Return False
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Redraws the image into a new bitmap of the same size in PIXEL_FORMAT, converting its
            ''' pixels. The source is left unchanged, and the caller owns the result.
            ''' </summary>
            Public Shared Function VAR_SET_FORMAT(ByVal IMAGE_DATA As Image, ByVal PIXEL_FORMAT As System.Drawing.Imaging.PixelFormat) As Bitmap
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_DATA, "IMAGE_DATA")
                Dim IMGBMP As Bitmap = Nothing
                Try
                    IMGBMP = New Bitmap(IMAGE_DATA.Width, IMAGE_DATA.Height, PIXEL_FORMAT)
                    Using g As Graphics = Graphics.FromImage(IMGBMP)
                        g.DrawImage(IMAGE_DATA, New Rectangle(0, 0, IMGBMP.Width, IMGBMP.Height))
                    End Using
                    Return IMGBMP
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function

        End Class

    End Class

End Class
