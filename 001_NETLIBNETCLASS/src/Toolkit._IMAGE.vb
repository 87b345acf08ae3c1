' CONVERTS BASE64 TEXT OR RAW BYTES INTO GDI+ BITMAPS, TESTS WHETHER BYTES OR A FILE DECODE AS AN
' IMAGE, AND CROPS, RESIZES AND SAVES BITMAPS. THE BASE64 CONVERTER DECODES TO BYTES, OPTIONALLY
' ROUND-TRIPPING THEM THROUGH A TEMPORARY FILE, AND HANDS THEM TO THE BYTE CONVERTER, WHICH FIRST
' CHECKS THEM WITH THE BYTE IMAGE TEST. CROP CALLS THE OPTION-BASED RESIZE WHEN A CENTERED
' MAX-SIZE CROP NEEDS SCALING. THE OPTION-BASED RESIZE WORKS OUT A TARGET SIZE AND PASSES IT TO
' THE THREE-ARGUMENT RESIZE, WHICH DOES THE DRAWING. THE SAVE OVERLOADS SPLIT A FULL PATH OR COPY
' AN IMAGE INTO A BITMAP BEFORE DELEGATING TO A FIVE-ARGUMENT SAVE. THE IMAGE TESTS TURN ANY
' FAILURE INTO FALSE, WHILE EACH OTHER METHOD LOGS A FAILURE THROUGH VAR_REPORT_ERROR BEFORE
' RETHROWING IT.
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports NETLIB.NETCLASS.Toolkit._ERROR
Imports NETLIB.NETCLASS.Toolkit.Logger
Imports NETLIB.NETCLASS.Toolkit.ArgumentValidator
Imports NETLIB.NETCLASS.Toolkit.StringHelper
Imports NETLIB.NETCLASS.Toolkit.VariableChecks
Imports NETLIB.NETCLASS.Toolkit._ARRAY

Partial Public Class Toolkit

    ' ################################################################################
    ' # CLASS: _IMAGE
    ' ################################################################################
    Partial Public Class _IMAGE
        ''' <summary>
        ''' RE-DECODES THE BYTES AND DRAWS THEM INTO A NEW BITMAP THAT OWNS ITS PIXELS, SO THE
        ''' STREAM AND THE DECODED IMAGE CAN BOTH BE DISPOSED BEFORE RETURNING; GDI+ NEEDS THE
        ''' STREAM BEHIND A FROMSTREAM IMAGE TO STAY OPEN FOR THAT IMAGE'S LIFE. THE CALLER OWNS AND
        ''' MUST DISPOSE THE RESULT.
        ''' </summary>
        Public Shared Function VAR_TO_BITMAP(ByVal BYTE_ARRAY As Byte(), Optional ByVal PIXEL_FORMAT As PixelFormat = PixelFormat.Undefined) As Bitmap
            ' THE TEST ITSELF DECODES THE BYTES, SO VALID DATA IS DECODED TWICE. IT RUNS BEFORE
            ' THE TRY, SO AN EMPTY OR UNDECODABLE ARRAY DOES NOT PASS THROUGH THE CATCH BELOW.
            If (Not VAR_IS_IMAGE(BYTE_ARRAY)) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("BYTE_ARRAY() cannot be converted as image"))
            Try
                ' SET RETURN VALUE.
                VAR_TO_BITMAP = Nothing

                ' INSTANCE VARIABLES.
                Dim oMemory As New MemoryStream(BYTE_ARRAY)
                Dim oImage As System.Drawing.Image
                Dim oGraphics As Graphics

                Using (oMemory)
                    oImage = System.Drawing.Image.FromStream(oMemory)
                    Using (oImage)

                        ' CREATE NEW BITMAP.
                        If (VAR_ISSET(PIXEL_FORMAT) AndAlso PIXEL_FORMAT > PixelFormat.Undefined AndAlso Not _PXFORMAT.VAR_IS_INDEXED(PIXEL_FORMAT)) Then
                            ' REACHED ONLY FOR A SET, NON-INDEXED FORMAT ABOVE UNDEFINED; INDEXED
                            ' FORMATS ARE REFUSED BECAUSE GRAPHICS.FROMIMAGE BELOW CANNOT DRAW ON
                            ' THEM.
                            VAR_TO_BITMAP = New Bitmap(oImage.Width, oImage.Height, PIXEL_FORMAT)
                        Else
                            ' THE DEFAULT CONSTRUCTOR GIVES A 32BPP ARGB BITMAP, THE RESULT FOR AN
                            ' UNSET, UNDEFINED OR INDEXED FORMAT.
                            VAR_TO_BITMAP = New Bitmap(oImage.Width, oImage.Height)
                        End If

                        ' CONVERT IMAGE TO BITMAP.
                        oGraphics = Graphics.FromImage(VAR_TO_BITMAP)
                        Using (oGraphics)
                            ' DRAWING WITH AN EXPLICIT WIDTH AND HEIGHT KEEPS THE COPY PIXEL FOR
                            ' PIXEL; DRAWIMAGE WITH ONLY A POSITION WOULD SCALE BY THE SOURCE
                            ' RESOLUTION.
                            oGraphics.DrawImage(oImage, 0, 0, oImage.Width, oImage.Height)
                        End Using
                    End Using
                End Using
            Catch e As Exception
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                Throw e
            End Try
        End Function
        ''' <summary>
        ''' DECODES BASE64 TEXT AND PASSES THE BYTES TO THE BYTE OVERLOAD WITH
        ''' PIXELFORMAT.UNDEFINED, SO A SUCCESSFUL RESULT IS A DEFAULT 32BPP ARGB BITMAP. WITH
        ''' USE_FILE_STREAM THE DECODED BYTES ARE WRITTEN TO A TEMPORARY FILE, READ BACK, AND THE
        ''' FILE IS DELETED BEFORE CONVERTING. TEXT THAT IS NOT VALID BASE64 MAKES
        ''' CONVERT.FROMBASE64STRING THROW.
        ''' </summary>
        Public Shared Function VAR_TO_BITMAP(ByVal BASE64_STRING As String, Optional ByVal USE_FILE_STREAM As Boolean = False) As Bitmap
            ' VALIDATE ARGUMENTS.
            VAR_VALIDATE_NULL(BASE64_STRING, "BASE64_STRING")

            ' EXECUTE.
            Dim sPath As String = ""
            ' SPATH AND SNAME ARE DECLARED OUTSIDE THE TRY SO THE CATCH CAN FIND AND DELETE A
            ' TEMPORARY FILE LEFT BY A FAILED READ OR CONVERSION; ON THE DIRECT PATH BOTH STAY
            ' BLANK, WHICH SKIPS THAT CLEANUP.
            Dim sName As String = ""
            Dim bByte() As Byte
            Try
                ' SET TO NOTHING.
                bByte = Nothing

                ' CONVERT OPTIMAL
                If (Not USE_FILE_STREAM) Then
                    ' CONVERT DIRECTLY.
                    bByte = Convert.FromBase64String(BASE64_STRING)
                Else
                    ' INITIALIZE.
                    sPath = Path.GetTempPath()
                    ' THE NAME JOINS A FIXED PREFIX, A RANDOM PART AND THE TIME OF DAY DOWN TO
                    ' MILLIONTHS OF A SECOND, LOWERING THE CHANCE THAT TWO CALLS PICK THE SAME
                    ' FILE. A SEPARATOR IS APPENDED TO THE TEMP PATH WHEN IT LACKS ONE, SO PATH
                    ' AND NAME CAN BE JOINED BY PLAIN CONCATENATION.
                    sName = "NRCToBmp_" & VAR_RANDOM(3, True, True, True, False) & Format(Now(), "HHmmssffffff")

                    ' VALIDATE.
                    If (Not Right(sPath, 1) = "\" AndAlso Not Right(sPath, 1) = "/") Then sPath &= "\"

                    ' WRITE BYTES.
                    NETRC.FileStorage._FILE.REF_WRITE_BYTES_ALL(Convert.FromBase64String(BASE64_STRING), sPath, sName)

                    ' CONVERT
                    bByte = VAR_TO_BYTE_ARRAY(VAR_LOAD_FILE(sPath & sName))

                    ' DELETE FILE.
                    NETRC.FileStorage._FILE.REF_DELETE(sPath & sName)
                End If

                ' CONVERT.
                VAR_TO_BITMAP = VAR_TO_BITMAP(bByte, PixelFormat.Undefined)
            Catch e As Exception
                ' LOG ERROR.
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)

                ' DELETE FILE IF THERE ARE ANY.
                Try
                    ' CLEANUP RUNS ONLY WHEN BOTH NAME PARTS WERE SET (THE FILE PATH) AND THE FILE
                    ' EXISTS. A FAILURE HERE IS LOGGED BUT NOT RETHROWN, SO THE ORIGINAL ERROR IS
                    ' THE ONE THAT LEAVES THE METHOD.
                    If (Not VAR_IS_BLANK(sPath, False) AndAlso
                        Not VAR_IS_BLANK(sName, False) AndAlso
                            NETRC.FileStorage._FILE.REF_IS_EXISTS(sPath & sName)) Then
                        NETRC.FileStorage._FILE.REF_DELETE(sPath & sName)
                    End If
                Catch ex As Exception
                    VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                End Try

                ' RE-THROW ERROR.
                Throw e
            End Try
        End Function
        ''' <summary>
        ''' RETURNS TRUE WHEN GDI+ CAN DECODE THE BYTES AS AN IMAGE; AN EMPTY ARRAY OR ANY EXCEPTION
        ''' WHILE DECODING GIVES FALSE. THE IMAGE AND THE STREAM ARE DISPOSED AT ONCE, SO THE CHECK
        ''' COSTS ONE DECODE BUT HOLDS NOTHING AFTERWARDS.
        ''' </summary>
        Public Shared Function VAR_IS_IMAGE(ByVal BYTE_ARRAY As Byte()) As Boolean
            Try
                ' CHECK IF EMPTY.
                If (VAR_EMPTY(BYTE_ARRAY)) Then Return False

                ' INSTANCE VARIABLES.
                Dim oMemory As New MemoryStream(BYTE_ARRAY)
                Dim oImage As System.Drawing.Image

                ' CREATE ==> DELETE ==> EXIT.
                Using (oMemory)
                    oImage = System.Drawing.Image.FromStream(oMemory)
                    Using (oImage)
                    End Using
                End Using

                ' RETURN TRUE.
                Return True
            Catch ' ignored
                Return False
            End Try
        End Function
        ''' <summary>
        ''' SAME TEST FOR A FILE: A MISSING FILE, A DENIED PATH OR DATA GDI+ CANNOT READ ALL GIVE
        ''' FALSE. THE USING BLOCK DISPOSES THE IMAGE AT ONCE, RELEASING THE LOCK THAT FROMFILE
        ''' HOLDS ON THE FILE.
        ''' </summary>
        Public Shared Function VAR_IS_IMAGE(ByVal FILE_PATH As String) As Boolean
            Try
                Using (Image.FromFile(FILE_PATH))
                End Using

                ' RETURN TRUE.
                Return True
            Catch ' ignored.
                Return False
            End Try
        End Function
        ''' <summary>
        ''' COPIES A RECTANGLE OF THE SOURCE INTO A NEW DEFAULT-FORMAT BITMAP. PASS A WIDTH AND/OR A
        ''' HEIGHT WITH OPTIONAL OFFSETS, OR IMAGE_MAX_SIZE ALONE; CROP_CENTER CANNOT BE COMBINED
        ''' WITH POSITIVE OFFSETS. THE SOURCE IS NEVER DISPOSED, AND THE CALLER OWNS THE RESULT.
        ''' </summary>
        Public Shared Function VAR_CROP(ByVal SOURCE_BITMAP As Bitmap, Optional ByVal IMAGE_WIDTH As Integer = -1, Optional ByVal IMAGE_HEIGHT As Integer = -1, Optional ByVal IMAGE_MAX_SIZE As Integer = -1, Optional ByVal CROP_LEFT As Integer = 0, Optional ByVal CROP_TOP As Integer = 0, Optional ByVal CROP_CENTER As Boolean = False)
            ' VALIDATE ARGUMENTS.
            If (SOURCE_BITMAP Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SOURCE_BITMAP", False)))
            ' HERE A GIVEN WIDTH OR HEIGHT IS CHECKED AGAINST THE SOURCE ON ITS OWN; THE OFFSET IS
            ' ADDED IN A LATER CHECK, AFTER CENTERING MAY HAVE CHANGED IT.
            If (IMAGE_WIDTH > 0 AndAlso IMAGE_WIDTH > SOURCE_BITMAP.Width) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE("IMAGE_WIDTH: " & IMAGE_WIDTH, 1, SOURCE_BITMAP.Width, False)))
            If (IMAGE_HEIGHT > 0 AndAlso IMAGE_HEIGHT > SOURCE_BITMAP.Height) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_RANGE("IMAGE_HEIGHT: " & IMAGE_HEIGHT, 1, SOURCE_BITMAP.Height, False)))
            If (IMAGE_WIDTH <= 0 AndAlso IMAGE_HEIGHT <= 0 AndAlso IMAGE_MAX_SIZE <= 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("IMAGE_WIDTH / IMAGE_HEIGHT / IMAGE_MAX_SIZE", False)))
            If ((IMAGE_WIDTH > 0 OrElse IMAGE_HEIGHT > 0) AndAlso IMAGE_MAX_SIZE > 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("Cannot process fixed width/height with max size arguments."))
            If (CROP_LEFT < 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_VALUE("CROP_LEFT: " & CROP_LEFT, Nothing, False)))
            If (CROP_TOP < 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_INVALID_VALUE("CROP_TOP: " & CROP_TOP, Nothing, False)))
            If (CROP_CENTER AndAlso (CROP_LEFT > 0 OrElse CROP_TOP > 0)) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("Cannot process CROP CENTER with fixed CROP position"))
            ' HOLDS THE CALLER'S BITMAP SO THE FINALLY BLOCK CAN TELL WHETHER SOURCE_BITMAP WAS
            ' REPLACED BY A SCALED COPY.
            Dim oSourceBitmap As Bitmap = SOURCE_BITMAP
            Try
                ' MAX-SIZE MODE CAPS EACH SIDE AT IMAGE_MAX_SIZE. WITH CROP_CENTER, WHEN THE
                ' SHORTER SIDE EXCEEDS THE CAP, THE SOURCE IS FIRST SCALED SO THAT SIDE EQUALS THE
                ' CAP, AND THE LONGER SIDE IS THEN CROPPED EVENLY. EXAMPLE: 800X1200 WITH MAX 400
                ' SCALES TO 400X600, THE HEIGHT IS CAPPED AT 400, AND CROP_TOP BECOMES (600-400)/2
                ' = 100. WITHOUT CROP_CENTER NOTHING IS SCALED, AND THE 400X400 AREA AT THE
                ' OFFSETS IS TAKEN.
                If (IMAGE_MAX_SIZE > 0) Then
                    IMAGE_WIDTH = SOURCE_BITMAP.Width
                    IMAGE_HEIGHT = SOURCE_BITMAP.Height
                    If (SOURCE_BITMAP.Width > IMAGE_MAX_SIZE) Then
                        IMAGE_WIDTH = IMAGE_MAX_SIZE
                        If (CROP_CENTER AndAlso SOURCE_BITMAP.Height > SOURCE_BITMAP.Width) Then
                            ' PORTRAIT: SCALES TO WIDTH IMAGE_MAX_SIZE, KEEPING THE RATIO; THE
                            ' FINALLY BLOCK DISPOSES THIS NEW BITMAP.
                            SOURCE_BITMAP = VAR_RESIZE(SOURCE_BITMAP, IMAGE_WIDTH, -1, -1, -1, True)
                        ElseIf (CROP_CENTER AndAlso SOURCE_BITMAP.Width = SOURCE_BITMAP.Height) Then
                            ' SQUARE: RESIZING WITH THE CAP AS MAX SIZE GIVES A CAP-BY-CAP BITMAP,
                            ' SO THE HEIGHT TEST BELOW NO LONGER FIRES.
                            SOURCE_BITMAP = VAR_RESIZE(SOURCE_BITMAP, -1, -1, -1, IMAGE_WIDTH, True)
                        End If
                    End If

                    ' MEASURES THE POSSIBLY SCALED BITMAP, SO A PORTRAIT SOURCE SCALED ABOVE IS
                    ' JUDGED BY ITS NEW HEIGHT.
                    If (SOURCE_BITMAP.Height > IMAGE_MAX_SIZE) Then
                        IMAGE_HEIGHT = IMAGE_MAX_SIZE
                        If (CROP_CENTER AndAlso SOURCE_BITMAP.Width > SOURCE_BITMAP.Height) Then
                            ' LANDSCAPE: SCALES TO HEIGHT IMAGE_MAX_SIZE; IMAGE_WIDTH, ALREADY
                            ' CAPPED ABOVE, THEN CROPS THE WIDER SIDE.
                            SOURCE_BITMAP = VAR_RESIZE(SOURCE_BITMAP, -1, IMAGE_HEIGHT, -1, -1, True)
                        ElseIf (CROP_CENTER AndAlso SOURCE_BITMAP.Width = SOURCE_BITMAP.Height) Then
                            SOURCE_BITMAP = VAR_RESIZE(SOURCE_BITMAP, -1, -1, -1, IMAGE_WIDTH, True)
                        End If
                    End If
                End If

                ' A SIDE THAT WAS NOT GIVEN TAKES THE REST OF THE SOURCE FROM ITS OFFSET.
                If (IMAGE_WIDTH <= 0) Then IMAGE_WIDTH = SOURCE_BITMAP.Width - CROP_LEFT
                ' FOR EXAMPLE, A 480-HIGH SOURCE WITH CROP_TOP 80 AND NO HEIGHT GIVES IMAGE_HEIGHT
                ' 400, THE ROWS FROM 80 TO THE BOTTOM.
                If (IMAGE_HEIGHT <= 0) Then IMAGE_HEIGHT = SOURCE_BITMAP.Height - CROP_TOP

                ' COMPUTE POSITION.
                If (CROP_CENTER) Then
                    ' CENTERING SPLITS THE LEFTOVER EVENLY, AND THE HALF IS PASSED THROUGH
                    ' NUMBERHELPER.VAR_STRIP_DECIMAL BEFORE IT BECOMES A PIXEL OFFSET. A SIDE THAT
                    ' SPANS THE WHOLE SOURCE KEEPS OFFSET 0.
                    If (IMAGE_WIDTH < SOURCE_BITMAP.Width) Then CROP_LEFT = NumberHelper.VAR_STRIP_DECIMAL((SOURCE_BITMAP.Width - IMAGE_WIDTH) / 2)
                    If (IMAGE_HEIGHT < SOURCE_BITMAP.Height) Then CROP_TOP = NumberHelper.VAR_STRIP_DECIMAL((SOURCE_BITMAP.Height - IMAGE_HEIGHT) / 2)
                End If
                ' FINAL BOUNDS CHECK, MADE ONCE THE OFFSETS ARE KNOWN; BECAUSE IT SITS INSIDE THE
                ' TRY, THESE ERRORS ARE ALSO LOGGED BY THE CATCH.
                If ((CROP_LEFT + IMAGE_WIDTH) > SOURCE_BITMAP.Width) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("CROP_LEFT: " & CROP_LEFT & " exceeded the total image width", False))
                If ((CROP_TOP + IMAGE_HEIGHT) > SOURCE_BITMAP.Height) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("CROP_TOP: " & CROP_TOP & " exceeded the total image top", False))

                ' INSTANCE VARIABLES.
                Dim oReturnBitmap As New Bitmap(IMAGE_WIDTH, IMAGE_HEIGHT)

                ' CREATE PIXEL FORMAT.
                Dim oGraphics As Graphics = Graphics.FromImage(oReturnBitmap)
                Using (oGraphics)
                    ' THE WHOLE SOURCE IS DRAWN AT ITS OWN PIXEL SIZE, SHIFTED LEFT AND UP BY THE
                    ' OFFSETS, SO THE PIXEL AT (CROP_LEFT, CROP_TOP) LANDS AT THE ORIGIN AND
                    ' EVERYTHING OUTSIDE THE TARGET IS CLIPPED.
                    oGraphics.DrawImage(SOURCE_BITMAP, (CROP_LEFT * -1), (CROP_TOP * -1), SOURCE_BITMAP.Width, SOURCE_BITMAP.Height)
                End Using

                ' RETURN BITMAP.
                Return oReturnBitmap
            Catch e As Exception
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                Throw e
            Finally
                ' RELEASE THE INTERMEDIATE BITMAP SCALED FOR A CENTER CROP.
                If (SOURCE_BITMAP IsNot oSourceBitmap) Then SOURCE_BITMAP.Dispose()
            End Try
        End Function
        ''' <summary>
        ''' WORKS OUT A TARGET SIZE FROM ONE MODE AND PASSES IT TO THE THREE-ARGUMENT OVERLOAD.
        ''' ACCEPTED MODES ARE WIDTH ONLY OR HEIGHT ONLY WITH KEEP_RATIO, WIDTH AND HEIGHT WITHOUT
        ''' IT, OR A PERCENTAGE OR A MAX SIZE. FOR 100 PERCENT, OR A MAX SIZE THE IMAGE ALREADY
        ''' FITS, THE SOURCE INSTANCE ITSELF IS RETURNED, SO DISPOSING THAT RESULT DISPOSES THE
        ''' INPUT.
        ''' </summary>
        Public Shared Function VAR_RESIZE(ByVal SOURCE_BITMAP As Bitmap, Optional ByVal IMAGE_WIDTH As Integer = -1, Optional ByVal IMAGE_HEIGHT As Integer = -1, Optional ByVal IMAGE_PERCENTAGE As Integer = -1, Optional ByVal IMAGE_MAX_SIZE As Integer = -1, Optional ByVal KEEP_RATIO As Boolean = True) As Bitmap
            ' VALIDATE ARGUMENTS.
            If (SOURCE_BITMAP Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SOURCE_BITMAP", False)))
            If (IMAGE_WIDTH <= 0 AndAlso IMAGE_HEIGHT <= 0 AndAlso IMAGE_PERCENTAGE <= 0 AndAlso IMAGE_MAX_SIZE <= 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("IMAGE_WIDTH / IMAGE_HEIGHT / IMAGE_PERCENTAGE / IMAGE_MAX_SIZE", False)))
            If ((IMAGE_WIDTH > 0 OrElse IMAGE_HEIGHT > 0) AndAlso IMAGE_PERCENTAGE > 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("Cannot process fixed width/height with percentage arguments."))
            If ((IMAGE_WIDTH > 0 OrElse IMAGE_HEIGHT > 0) AndAlso IMAGE_MAX_SIZE > 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("Cannot process fixed width/height with max size arguments."))
            If (IMAGE_PERCENTAGE > 0 AndAlso IMAGE_MAX_SIZE > 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("Cannot process percentage size with max size arguments."))
            ' WITHOUT KEEP_RATIO BOTH SIDES ARE REQUIRED, SO THESE CHECKS ALSO REJECT A PERCENTAGE
            ' OR MAX-SIZE CALL THAT TURNS KEEP_RATIO OFF.
            If (IMAGE_WIDTH <= 0 AndAlso Not KEEP_RATIO) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("IMAGE_WIDTH", False)))
            If (IMAGE_HEIGHT <= 0 AndAlso Not KEEP_RATIO) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("IMAGE_HEIGHT", False)))
            If (IMAGE_WIDTH > 0 AndAlso IMAGE_HEIGHT > 0 AndAlso KEEP_RATIO) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException("KEEP_RATIO won't work when both fixed width and height are given."))
            Try
                ' COMPUTE WIDTH HEIGHT FOR MAX SIZE.
                If (IMAGE_MAX_SIZE > 0) Then

                    ' CHECK IF IMAGE IS LESS THAN THE GIVEN MAX SIZE ARGUMENTS.
                    If (SOURCE_BITMAP.Width <= IMAGE_MAX_SIZE AndAlso SOURCE_BITMAP.Height <= IMAGE_MAX_SIZE) Then Return SOURCE_BITMAP

                    ' COMPUTE MAXIMUM SIZE BASED ON THE LARGER SIDE.
                    If (SOURCE_BITMAP.Width > SOURCE_BITMAP.Height) Then
                        ' LANDSCAPE: THE WIDTH TAKES THE CAP, AND THE RATIO STEPS BELOW DERIVE THE
                        ' HEIGHT; FOR EXAMPLE, 1600X900 WITH MAX 800 GIVES 800X450.
                        IMAGE_WIDTH = IMAGE_MAX_SIZE
                        KEEP_RATIO = True
                    ElseIf (SOURCE_BITMAP.Width < SOURCE_BITMAP.Height) Then
                        ' PORTRAIT: THE HEIGHT TAKES THE CAP, AND THE WIDTH IS DERIVED BELOW.
                        IMAGE_HEIGHT = IMAGE_MAX_SIZE
                        KEEP_RATIO = True
                    Else
                        ' SQUARE: BOTH SIDES TAKE THE CAP. THE RATIO STEPS THEN RECOMPUTE THE
                        ' HEIGHT FROM THE WIDTH, WHICH GIVES THE CAP AGAIN.
                        IMAGE_WIDTH = IMAGE_MAX_SIZE
                        IMAGE_HEIGHT = IMAGE_MAX_SIZE
                        KEEP_RATIO = True
                    End If
                End If

                ' COMPUTE WIDTH HEIGHT FOR PERCENTAGE.
                If (IMAGE_PERCENTAGE > 0) Then
                    ' CHECK IF IMAGE IS 100 PERCENT OR _IMAGE AS IS.
                    If (IMAGE_PERCENTAGE = 100) Then Return SOURCE_BITMAP

                    ' CALCULATE SIZE.
                    IMAGE_WIDTH = SOURCE_BITMAP.Width * (IMAGE_PERCENTAGE / 100)
                    ' THE PERCENTAGE DIVISION YIELDS A DOUBLE, AND STORING THE PRODUCT IN AN
                    ' INTEGER ROUNDS TO THE NEAREST WHOLE NUMBER, TIES TO EVEN. FOR EXAMPLE,
                    ' 640X480 AT 50 GIVES 320X240, AND VALUES ABOVE 100 ENLARGE.
                    IMAGE_HEIGHT = SOURCE_BITMAP.Height * (IMAGE_PERCENTAGE / 100)
                Else
                    ' CREATE IMAGE PROPERTIES.
                    If (KEEP_RATIO) Then
                        ' EACH BRANCH SCALES THE MISSING SIDE BY THE SAME FRACTION AS THE GIVEN
                        ' SIDE, WRITTEN AS A SHRINK OR A GROWTH OF THE ORIGINAL, AND THE DOUBLE IS
                        ' ROUNDED WHEN STORED. EXAMPLE: 1600X900 TO WIDTH 800 GIVES 900 -
                        ' 900*((1600-800)/1600) = 450. A GIVEN WIDTH IS TESTED FIRST, SO IT WINS
                        ' WHEN BOTH SIDES ARE SET.
                        If (IMAGE_WIDTH > 0 AndAlso SOURCE_BITMAP.Width > IMAGE_WIDTH) Then
                            IMAGE_HEIGHT = SOURCE_BITMAP.Height - (SOURCE_BITMAP.Height * ((SOURCE_BITMAP.Width - IMAGE_WIDTH) / SOURCE_BITMAP.Width))
                        ElseIf (IMAGE_WIDTH > 0 AndAlso SOURCE_BITMAP.Width < IMAGE_WIDTH) Then
                            ' GROWTH: 800X450 TO WIDTH 1600 GIVES 450 + 450*((1600-800)/800) =
                            ' 900.
                            IMAGE_HEIGHT = SOURCE_BITMAP.Height + (SOURCE_BITMAP.Height * ((IMAGE_WIDTH - SOURCE_BITMAP.Width) / SOURCE_BITMAP.Width))
                        ElseIf (IMAGE_HEIGHT > 0 AndAlso SOURCE_BITMAP.Height > IMAGE_HEIGHT) Then
                            IMAGE_WIDTH = SOURCE_BITMAP.Width - (SOURCE_BITMAP.Width * ((SOURCE_BITMAP.Height - IMAGE_HEIGHT) / SOURCE_BITMAP.Height))
                        ElseIf (IMAGE_HEIGHT > 0 AndAlso SOURCE_BITMAP.Height < IMAGE_HEIGHT) Then
                            IMAGE_WIDTH = SOURCE_BITMAP.Width + (SOURCE_BITMAP.Width * ((IMAGE_HEIGHT - SOURCE_BITMAP.Height) / SOURCE_BITMAP.Height))
                        ElseIf (IMAGE_WIDTH > 0 OrElse IMAGE_HEIGHT > 0) Then
                            ' THE GIVEN SIDE EQUALS THE SOURCE'S, SO THE RATIO NEEDS NO CHANGE AND
                            ' THE ORIGINAL SIZE IS KEPT.
                            IMAGE_WIDTH = SOURCE_BITMAP.Width
                            IMAGE_HEIGHT = SOURCE_BITMAP.Height
                        Else
                            ' ONLY REACHED WHEN NO REQUESTED SIDE WAS GIVEN.
                            Throw New Exception("Failed to compute image size into the correct ratio.")
                        End If
                    Else
                        IMAGE_WIDTH = SOURCE_BITMAP.Width
                        IMAGE_HEIGHT = SOURCE_BITMAP.Height
                    End If
                End If

                ' VALIDATE IMAGE WIDTH AND HEIGHT.
                If (IMAGE_WIDTH <= 0 OrElse IMAGE_HEIGHT <= 0) Then Throw New Exception("Failed to compute image size into the correct size. W:" & IMAGE_WIDTH & " H:" & IMAGE_HEIGHT)
                ' ALL THREE ARGUMENTS ARE INTEGERS, SO VB PICKS THE THREE-ARGUMENT OVERLOAD, WHICH
                ' LEAVES NO OPTIONAL PARAMETER OMITTED, INSTEAD OF THIS ONE; THAT OVERLOAD DOES
                ' THE DRAWING AND RETURNS A NEW BITMAP.
                Return VAR_RESIZE(SOURCE_BITMAP, IMAGE_WIDTH, IMAGE_HEIGHT)
            Catch e As Exception
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                Throw e
            End Try
        End Function
        ''' <summary>
        ''' STRETCHES THE WHOLE SOURCE INTO A NEW BITMAP OF EXACTLY THE GIVEN SIZE, WITH NO RATIO
        ''' HANDLING. THE SOURCE IS NOT CHANGED OR DISPOSED, AND THE CALLER OWNS THE RESULT.
        ''' </summary>
        Public Shared Function VAR_RESIZE(ByVal SOURCE_BITMAP As Bitmap, ByVal IMAGE_WIDTH As Integer, ByVal IMAGE_HEIGHT As Integer) As Bitmap
            ' VALIDATE ARGUMENTS.
            If (SOURCE_BITMAP Is Nothing) Then Throw VAR_RAISERROR(Of NullReferenceException)(New NullReferenceException(VAR_NULL_REFERENCE_EXCEPTION("SOURCE_BITMAP", False)))
            If (IMAGE_WIDTH <= 0 OrElse IMAGE_HEIGHT <= 0) Then Throw VAR_RAISERROR(Of ArgumentException)(New ArgumentException(VAR_ARGUMENT_EXCEPTION_NULL("IMAGE_WIDTH / IMAGE_HEIGHT", False)))
            Try
                ' INSTANCE VARIABLES.
                Dim oSize As Object = New System.Drawing.Rectangle(0, 0, IMAGE_WIDTH, IMAGE_HEIGHT)
                ' THE SOURCE PIXEL FORMAT IS KEPT, EXCEPT AN INDEXED ONE, WHICH FALLS BACK TO THE
                ' DEFAULT 32BPP ARGB BITMAP BECAUSE GRAPHICS.FROMIMAGE CANNOT DRAW ON IT.
                Dim oReturnBitmap As Object = If(_PXFORMAT.VAR_IS_INDEXED(SOURCE_BITMAP.PixelFormat), New Bitmap(IMAGE_WIDTH, IMAGE_HEIGHT), New Bitmap(IMAGE_WIDTH, IMAGE_HEIGHT, SOURCE_BITMAP.PixelFormat))
                ' THE SOURCE DPI IS COPIED, SO THE RESULT KEEPS THE SAME DOTS PER INCH AS THE
                ' ORIGINAL. MONO GIVES A BITMAP MADE IN CODE NO DPI, WHICH SETRESOLUTION REFUSES.
                If SOURCE_BITMAP.HorizontalResolution > 0 Then oReturnBitmap.SetResolution(SOURCE_BITMAP.HorizontalResolution, SOURCE_BITMAP.VerticalResolution)

                ' CREATE PIXEL FORMAT.
                Dim oGraphics As Graphics = Graphics.FromImage(oReturnBitmap)
                Using (oGraphics)
                    ' SOURCECOPY WRITES SOURCE PIXELS, ALPHA INCLUDED, STRAIGHT OVER THE
                    ' DESTINATION INSTEAD OF BLENDING THEM; THE SETTINGS THAT FOLLOW SELECT GDI+'S
                    ' HIGHEST-QUALITY BICUBIC SAMPLING.
                    oGraphics.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    oGraphics.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
                    oGraphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                    oGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                    oGraphics.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
                    Using wrapMode As New ImageAttributes
                        ' TILEFLIPXY MAKES SAMPLING PAST THE SOURCE EDGE READ MIRRORED PIXELS,
                        ' WHICH KEEPS A FAINT DARK OR TRANSPARENT FRINGE FROM BLEEDING INTO THE
                        ' EDGES OF THE RESULT.
                        wrapMode.SetWrapMode(Drawing2D.WrapMode.TileFlipXY)
                        ' THE FULL SOURCE RECTANGLE, IN PIXELS, IS MAPPED ONTO THE TARGET
                        ' RECTANGLE, SO EACH SIDE IS SCALED BY ITS OWN TARGET-TO-SOURCE FACTOR.
                        oGraphics.DrawImage(SOURCE_BITMAP, oSize, 0, 0, SOURCE_BITMAP.Width, SOURCE_BITMAP.Height, GraphicsUnit.Pixel, wrapMode)
                    End Using
                End Using

                ' RETURN BITMAP.
                Return oReturnBitmap
            Catch e As Exception
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                Throw e
            End Try
        End Function
        ''' <summary>
        ''' SPLITS A FULL PATH INTO FILE NAME AND DIRECTORY THROUGH THE FILESTORAGE HELPERS AND
        ''' PASSES THEM ON WITH THE CALLER'S BITMAP ITSELF, NOT A COPY. A QUALITY OUTSIDE 1 TO 100
        ''' IS REJECTED BEFORE ANY WORK, AND A NOTHING FORMAT IS PASSED ON UNCHANGED.
        ''' </summary>
        Public Shared Sub VAR_SAVE(ByVal IMAGE_TO_SAVE As Bitmap, ByVal FILE_PATH As String, Optional ByVal IMAGE_FORMAT As ImageFormat = Nothing, Optional ByVal IMAGE_QUALITY As Integer = 100)
            ' VALIDATE ARGUMENTS.
            VAR_VALIDATE_NULL(IMAGE_TO_SAVE, "IMAGE_TO_SAVE")
            VAR_VALIDATE_NULL(FILE_PATH, "FILE_PATH")
            VAR_VALIDATE_RANGE(IMAGE_QUALITY, "IMAGE_QUALITY", 1, 100)

            ' EXECUTE.
            Try
                VAR_SAVE(IMAGE_TO_SAVE, NETRC.FileStorage._FILE.REF_FILENAME(FILE_PATH, False), NETRC.FileStorage._DIRECTORY.REF_PATH(FILE_PATH), IMAGE_FORMAT, IMAGE_QUALITY)
            Catch e As Exception
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                Throw e
            End Try
        End Sub
        ''' <summary>
        ''' VB CHOOSES AN OVERLOAD BY THE ARGUMENT'S DECLARED TYPE, SO THIS ONE RUNS FOR NON-BITMAP
        ''' IMAGES OR A BITMAP TYPED AS IMAGE. IT SAVES A BITMAP COPY THAT IS DISPOSED WHEN SAVING
        ''' ENDS, AND THE CALLER'S IMAGE IS LEFT OPEN.
        ''' </summary>
        Public Shared Sub VAR_SAVE(ByVal IMAGE_TO_SAVE As Image, ByVal FILE_PATH As String, Optional ByVal IMAGE_FORMAT As ImageFormat = Nothing, Optional ByVal IMAGE_QUALITY As Integer = 100)
            ' VALIDATE ARGUMENTS.
            VAR_VALIDATE_NULL(IMAGE_TO_SAVE, "IMAGE_TO_SAVE")
            VAR_VALIDATE_NULL(FILE_PATH, "FILE_PATH")
            VAR_VALIDATE_RANGE(IMAGE_QUALITY, "IMAGE_QUALITY", 1, 100)

            ' EXECUTE.
            Try
                Using oBitmap As New Bitmap(IMAGE_TO_SAVE)
                    VAR_SAVE(oBitmap, NETRC.FileStorage._FILE.REF_FILENAME(FILE_PATH, False), NETRC.FileStorage._DIRECTORY.REF_PATH(FILE_PATH), IMAGE_FORMAT, IMAGE_QUALITY)
                End Using
            Catch e As Exception
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                Throw e
            End Try
        End Sub
        ''' <summary>
        ''' TAKES NAME AND DIRECTORY SEPARATELY, COPIES THE IMAGE INTO A NEW BITMAP AND SAVES
        ''' THROUGH THE FIVE-ARGUMENT CALL WITH THAT BITMAP; THE USING BLOCK DISPOSES THE COPY EVEN
        ''' WHEN SAVING FAILS.
        ''' </summary>
        Public Shared Sub VAR_SAVE(ByVal IMAGE_TO_SAVE As Image, ByVal FILE_NAME As String, ByVal FILE_PATH As String, Optional ByVal IMAGE_FORMAT As ImageFormat = Nothing, Optional ByVal IMAGE_QUALITY As Integer = 100)
            ' VALIDATE ARGUMENTS.
            VAR_VALIDATE_NULL(IMAGE_TO_SAVE, "IMAGE_TO_SAVE")
            VAR_VALIDATE_NULL(FILE_NAME, "FILE_NAME")
            VAR_VALIDATE_NULL(FILE_PATH, "FILE_PATH")
            VAR_VALIDATE_RANGE(IMAGE_QUALITY, "IMAGE_QUALITY", 1, 100)

            ' EXECUTE.
            Try
                Using oBitmap As New Bitmap(IMAGE_TO_SAVE)
                    VAR_SAVE(oBitmap, FILE_NAME, FILE_PATH, IMAGE_FORMAT, IMAGE_QUALITY)
                End Using
            Catch e As Exception
                VAR_REPORT_ERROR(e, eLOG_LEVEL.LOW, False)
                Throw e
            End Try
        End Sub
    End Class

End Class
