' Two groups of shared helpers live here: one works on arrays of MAPPED_ARRAY records, the other
' on System.Drawing images. The record helpers read one key from every record through VAR_READ,
' then either sort the records by that key's values, turn two keys into rows of a DataSet, or
' convert one key's values into a typed array in record order. The image helpers load a file into
' an in-memory bitmap by round-tripping it through a byte array, encode an image in its own raw
' format, test for an indexed pixel format and compute downscaled dimensions. Every method wraps
' its body in a Try that reports any exception to Toolkit.Logger at LOW level and rethrows it. The
' ArgumentValidator null and empty checks sit before that Try.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Partial Public Class Toolkit
    Partial Public Class _ARRAY
        Partial Public Class MAPPED_ARRAY_LIST
            ''' <summary>
            ''' Sorts by taking each record's value for KEY_NAME and sorting those values on their
            ''' own. It then walks the records and puts each one into the result at the index where
            ''' its value landed in the sorted list. Each matched slot is overwritten so it cannot
            ''' be matched twice. The input array is never reordered, and a new array is returned
            ''' except when the input is empty.
            ''' </summary>
            Public Shared Function VAR_SORT(ByVal MAP_ARRAY_DATA() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal KEY_NAME As String, Optional ByVal ORDER_BY_ASC As Boolean = True) As Toolkit._ARRAY.MAPPED_ARRAY()
                Dim i As Integer
                Dim idx As Integer
                Dim MAP_ARRAY_RESULT() As Toolkit._ARRAY.MAPPED_ARRAY
                Dim NUM_ARRAY_EXISTING() As Double
                Dim STR_ARRAY_EXISTING() As String

                'VAR_VALIDATE - KEY PARTS
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(KEY_NAME, "KEY_NAME")

                Try
                    'INIT
                    ReDim STR_ARRAY_EXISTING(-1)
                    ReDim NUM_ARRAY_EXISTING(-1)

                    idx = 0
                    i = 0

                    'VAR_VALIDATE - EMPTY ARRAY
                    If Toolkit._ARRAY.VAR_EMPTY(MAP_ARRAY_DATA) = True Then
                        ' An empty input comes back as the same array reference, not as a new
                        ' result.
                        Return MAP_ARRAY_DATA
                    End If

                    'RESIZE
                    ReDim MAP_ARRAY_RESULT(MAP_ARRAY_DATA.Count - 1)

                    'VAR_VALIDATE - KEY EXISTS
                    If MAP_ARRAY_DATA(0).VAR_CONTAINS_KEY(KEY_NAME) = False Then
                        ' Only element 0 is checked for the key. Later records are read with
                        ' VAR_READ without this check.
                        Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(KEY_NAME, "KEY_NAME", "MAP_ARRAY_DATA")
                    End If

                    'FETCH VALUES
                    If Toolkit.StringHelper.VAR_IS_BLANK(MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME), False) = False AndAlso TypeOf (MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME)) IsNot String Then

                    Else

                        Do Until (MAP_ARRAY_DATA.Count <= i) = True
                            ' Convert.ToString turns Nothing into an empty string and numbers into
                            ' text, so this path compares text: "10" sorts before "9".
                            STR_ARRAY_EXISTING = Toolkit._ARRAY.VAR_PUSH(Of String)(STR_ARRAY_EXISTING, Convert.ToString(MAP_ARRAY_DATA(i).VAR_READ(KEY_NAME)))
                            i += 1
                        Loop

                    End If

                    'FETCH NUMERIC VALUES
                    If i <= 0 OrElse (TypeOf (MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME)) Is Integer = True OrElse _
                                      TypeOf (MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME)) Is Long = True OrElse _
                                      TypeOf (MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME)) Is Double = True) Then

                        Do Until (MAP_ARRAY_DATA.Count <= i) = True
                            NUM_ARRAY_EXISTING = Toolkit._ARRAY.VAR_PUSH(Of Double)(NUM_ARRAY_EXISTING, VbConversions.NVAL(MAP_ARRAY_DATA(i).VAR_READ(KEY_NAME), ""))
                            i += 1
                        Loop
                    End If

                    'SORT
                    If STR_ARRAY_EXISTING.Count > 0 Then
                        If ORDER_BY_ASC = True Then
                            ' Array.Sort on a String array uses the default comparer, which
                            ' compares by the current culture rather than ordinally.
                            Array.Sort(STR_ARRAY_EXISTING)
                        Else
                            ' Descending order is an ascending sort followed by a reverse, so
                            ' equal values still sit next to each other.
                            Array.Sort(STR_ARRAY_EXISTING)
                            Array.Reverse(STR_ARRAY_EXISTING)
                        End If
                    Else
                        If NUM_ARRAY_EXISTING.Count > 0 Then
                            If ORDER_BY_ASC = True Then
                                Array.Sort(NUM_ARRAY_EXISTING)
                            Else
                                Array.Sort(NUM_ARRAY_EXISTING)
                                Array.Reverse(NUM_ARRAY_EXISTING)
                            End If
                        Else
                            'CAN NOT FIND VALUE
                            Throw New Exception("Unsupported type")
                        End If
                    End If

                    'SORT DATA
                    ' VAR_SHIFT moves items inside the array it is given, so the loops shift a copy.
                    MAP_ARRAY_DATA = MAP_ARRAY_DATA.Clone()
                    If STR_ARRAY_EXISTING.Count > 0 Then
                        ' Example: values "b","a","b" sort to "a","b","b". The first record ("b")
                        ' finds index 1, and slot 1 is then overwritten. "a" finds 0. The last "b"
                        ' no longer matches slot 1, so it takes slot 2. The result is a, b, b.
                        Do Until MAP_ARRAY_DATA.Count() <= 0

                            idx = Toolkit._ARRAY.VAR_INDEX_OF(STR_ARRAY_EXISTING, Convert.ToString(MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME)), False)

                            ' A negative index means no unclaimed sorted slot still holds this
                            ' value, and the sort stops with an exception instead of leaving a
                            ' result slot empty.
                            If idx < 0 Then Throw New Exception("Sort Failed. Unable to retrieve Value [" & Convert.ToString(MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME)) & "]")

                            MAP_ARRAY_RESULT(idx) = MAP_ARRAY_DATA(0)

                            ' The loop always reads element 0 and ends only when the shift shrinks
                            ' the array to nothing. MAP_ARRAY_DATA holds the copy made above, so
                            ' the shift never changes the caller's list.
                            MAP_ARRAY_DATA = Toolkit._ARRAY.VAR_SHIFT(Of MAPPED_ARRAY)(MAP_ARRAY_DATA, 1)

                            ' Overwriting the claimed slot with a marker string makes a later
                            ' record with the same value resolve to a different slot.
                            STR_ARRAY_EXISTING(idx) = " >> NETVC._ARRAY._MAPPED_ARRAY_LIST.VAR_SORT::[" & CStr(idx) & "]"
                        Loop
                    End If
                    If NUM_ARRAY_EXISTING.Count > 0 Then
                        Do Until MAP_ARRAY_DATA.Count() <= 0
                            ' After the text loop has shifted every record out, MAP_ARRAY_DATA is
                            ' empty, so this loop runs only on the numeric path. Claimed slots
                            ' become NaN, which equals no finite Double, so duplicate numbers take
                            ' successive slots the same way duplicate strings do.
                            idx = Toolkit._ARRAY.VAR_INDEX_OF(NUM_ARRAY_EXISTING, VbConversions.NVAL(MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME), ""), False)

                            If idx < 0 Then Throw New Exception("Sort Failed. Unable to retrieve Value [" & CStr(VbConversions.NVAL(MAP_ARRAY_DATA(0).VAR_READ(KEY_NAME), "")) & "]")

                            MAP_ARRAY_RESULT(idx) = MAP_ARRAY_DATA(0)

                            MAP_ARRAY_DATA = Toolkit._ARRAY.VAR_SHIFT(Of MAPPED_ARRAY)(MAP_ARRAY_DATA, 1)

                            'MARK AS USED
                            NUM_ARRAY_EXISTING(idx) = Double.NaN
                        Loop
                    End If

                    'DONE
                    Return MAP_ARRAY_RESULT

                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try

            End Function
            ''' <summary>
            ''' Builds a DataSet holding one table, "MAP_ARRAY", with a column named by NAME_KEY and
            ''' a column named by VALUE_KEY. It adds one row per record, in record order, holding
            ''' that record's two values.
            ''' </summary>
            Public Shared Function VAR_TO_DATASET(ByVal MAP_ARRAY_DATA() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal NAME_KEY As String, ByVal VALUE_KEY As Object) As DataSet
                Dim ds As DataSet
                Dim i As Integer

                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(NAME_KEY, "NAME_KEY")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(VALUE_KEY, "VALUE_KEY")

                Try
                    'INIT
                    ds = New DataSet()
                    i = 0

                    'ADD TABLE - RECORDS
                    ds.Tables.Add("MAP_ARRAY")

                    'ADD COLUMN - KEY
                    ds.Tables(0).Columns.Add(NAME_KEY)

                    'ADD COLUMN - VALUE
                    ds.Tables(0).Columns.Add(VALUE_KEY)

                    ' The columns are created with only a name, so they get DataColumn's default
                    ' String type. An empty array gives a table with both columns and no rows. The
                    ' keys are not checked against any record before they are read.
                    While MAP_ARRAY_DATA.Count() > i
                        ds.Tables(0).Rows.Add(MAP_ARRAY_DATA(i).VAR_READ(NAME_KEY), MAP_ARRAY_DATA(i).VAR_READ(VALUE_KEY))
                        i += 1
                    End While

                    Return ds
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Returns each record's FIELD_KEY value as text, in record order, with one entry per
            ''' record. Convert.ToString turns Nothing into an empty string.
            ''' </summary>
            Public Shared Function VAR_TO_ARRAY_STRING(ByVal MAP_ARRAY_VAR() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal FIELD_KEY As String) As String()
                Dim idx As Integer
                Dim VAR_ARRAY() As String

                ' These checks run outside the Try, so whatever they raise is not reported to
                ' Logger by this method.
                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAP_ARRAY_VAR, "MAP_ARRAY_VAR()")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_KEY, "FIELD_KEY")

                ' Only element 0 is checked for FIELD_KEY. The loop reads every other record
                ' without this check.
                If MAP_ARRAY_VAR(0).VAR_CONTAINS_KEY(FIELD_KEY) = False Then Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(FIELD_KEY, "FIELD_KEY", "MAP_ARRAY_VAR")

                Try
                    idx = 0
                    ReDim VAR_ARRAY(MAP_ARRAY_VAR.Count() - 1)

                    Do Until (MAP_ARRAY_VAR.Count <= idx) = True
                        VAR_ARRAY(idx) = Convert.ToString(MAP_ARRAY_VAR(idx).VAR_READ(FIELD_KEY))
                        idx += 1
                    Loop
                    Return VAR_ARRAY
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Converts each record's FIELD_KEY value with VAR_DATE_VAL, passing DateTime.MinValue
            ''' as its second argument. Results are in record order, and the same checks as the
            ''' string version come first.
            ''' </summary>
            Public Shared Function VAR_TO_ARRAY_DATETIME(ByVal MAP_ARRAY_VAR() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal FIELD_KEY As String) As DateTime()
                Dim idx As Integer
                Dim VAR_ARRAY() As DateTime

                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAP_ARRAY_VAR, "MAP_ARRAY_VAR()")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_KEY, "FIELD_KEY")

                If MAP_ARRAY_VAR(0).VAR_CONTAINS_KEY(FIELD_KEY) = False Then Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(FIELD_KEY, "FIELD_KEY", "MAP_ARRAY_VAR")

                Try
                    idx = 0
                    ReDim VAR_ARRAY(MAP_ARRAY_VAR.Count() - 1)

                    Do Until (MAP_ARRAY_VAR.Count <= idx) = True
                        VAR_ARRAY(idx) = Toolkit._DATETIME.VAR_DATE_VAL(MAP_ARRAY_VAR(idx).VAR_READ(FIELD_KEY), DateTime.MinValue)
                        idx += 1
                    Loop
                    Return VAR_ARRAY
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Converts each record's FIELD_KEY value with NVALB into a Byte array in record order,
            ''' after the same non-empty, non-null and element-0 key checks.
            ''' </summary>
            Public Shared Function VAR_TO_ARRAY_BYTE(ByVal MAP_ARRAY_VAR() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal FIELD_KEY As String) As Byte()
                Dim idx As Integer
                Dim VAR_ARRAY() As Byte

                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAP_ARRAY_VAR, "MAP_ARRAY_VAR()")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_KEY, "FIELD_KEY")

                If MAP_ARRAY_VAR(0).VAR_CONTAINS_KEY(FIELD_KEY) = False Then Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(FIELD_KEY, "FIELD_KEY", "MAP_ARRAY_VAR")

                Try
                    idx = 0
                    ReDim VAR_ARRAY(MAP_ARRAY_VAR.Count() - 1)

                    Do Until (MAP_ARRAY_VAR.Count <= idx) = True
                        VAR_ARRAY(idx) = VbConversions.NVALB(MAP_ARRAY_VAR(idx).VAR_READ(FIELD_KEY), "")
                        idx += 1
                    Loop
                    Return VAR_ARRAY
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Converts each record's FIELD_KEY value with NVALI into an Integer array in record
            ''' order, after the same checks as the other typed extractors.
            ''' </summary>
            Public Shared Function VAR_TO_ARRAY_INTEGER(ByVal MAP_ARRAY_VAR() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal FIELD_KEY As String) As Integer()
                Dim idx As Integer
                Dim VAR_ARRAY() As Integer

                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAP_ARRAY_VAR, "MAP_ARRAY_VAR()")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_KEY, "FIELD_KEY")

                If MAP_ARRAY_VAR(0).VAR_CONTAINS_KEY(FIELD_KEY) = False Then Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(FIELD_KEY, "FIELD_KEY", "MAP_ARRAY_VAR")

                Try
                    idx = 0
                    ReDim VAR_ARRAY(MAP_ARRAY_VAR.Count() - 1)

                    Do Until (MAP_ARRAY_VAR.Count <= idx) = True
                        VAR_ARRAY(idx) = VbConversions.NVALI(MAP_ARRAY_VAR(idx).VAR_READ(FIELD_KEY), "")
                        idx += 1
                    Loop
                    Return VAR_ARRAY
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Converts each record's FIELD_KEY value with NVALL into a Long array in record order,
            ''' after the same checks as the other typed extractors.
            ''' </summary>
            Public Shared Function VAR_TO_ARRAY_LONG(ByVal MAP_ARRAY_VAR() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal FIELD_KEY As String) As Long()
                Dim idx As Integer
                Dim VAR_ARRAY() As Long

                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAP_ARRAY_VAR, "MAP_ARRAY_VAR()")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_KEY, "FIELD_KEY")

                If MAP_ARRAY_VAR(0).VAR_CONTAINS_KEY(FIELD_KEY) = False Then Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(FIELD_KEY, "FIELD_KEY", "MAP_ARRAY_VAR")

                Try
                    idx = 0
                    ReDim VAR_ARRAY(MAP_ARRAY_VAR.Count() - 1)

                    Do Until (MAP_ARRAY_VAR.Count <= idx) = True
                        VAR_ARRAY(idx) = VbConversions.NVALL(MAP_ARRAY_VAR(idx).VAR_READ(FIELD_KEY), "")
                        idx += 1
                    Loop
                    Return VAR_ARRAY
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
            ''' <summary>
            ''' Converts each record's FIELD_KEY value with NVAL into a Double array in record
            ''' order. NVAL is the same conversion VAR_SORT uses on its numeric path.
            ''' </summary>
            Public Shared Function VAR_TO_ARRAY_DOUBLE(ByVal MAP_ARRAY_VAR() As Toolkit._ARRAY.MAPPED_ARRAY, ByVal FIELD_KEY As String) As Double()
                Dim idx As Integer
                Dim VAR_ARRAY() As Double

                Toolkit.ArgumentValidator.VAR_VALIDATE_EMPTY(MAP_ARRAY_VAR, "MAP_ARRAY_VAR()")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(FIELD_KEY, "FIELD_KEY")

                If MAP_ARRAY_VAR(0).VAR_CONTAINS_KEY(FIELD_KEY) = False Then Toolkit.ArgumentValidator.VAR_VALIDATE_ITEM_NOT_EXISTS(FIELD_KEY, "FIELD_KEY", "MAP_ARRAY_VAR")

                Try
                    idx = 0
                    ReDim VAR_ARRAY(MAP_ARRAY_VAR.Count() - 1)

                    Do Until (MAP_ARRAY_VAR.Count <= idx) = True
                        VAR_ARRAY(idx) = VbConversions.NVAL(MAP_ARRAY_VAR(idx).VAR_READ(FIELD_KEY), "")
                        idx += 1
                    Loop
                    Return VAR_ARRAY
                Catch ex As Exception
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                    Throw ex
                End Try
            End Function
        End Class
    End Class

    Partial Public Class _IMAGE
        ''' <summary>
        ''' Passes the image's PixelFormat to _PXFORMAT.VAR_IS_INDEXED. There is no null check, so a
        ''' Nothing image fails on the property read and is logged and rethrown.
        ''' </summary>
        Public Shared Function VAR_IS_INDEXED(ByVal IMAGE_DATA As Image) As Boolean
            Try
                Return Toolkit._IMAGE._PXFORMAT.VAR_IS_INDEXED(IMAGE_DATA.PixelFormat)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Reads the file, encodes it to bytes, disposes the file-backed image, then rebuilds an
        ''' image from the bytes and the original pixel format. The result therefore no longer
        ''' depends on the file. TEMP_IMAGE is typed Image, so the return narrows it to Bitmap, and
        ''' that conversion fails at run time if VAR_TO_BITMAP returns another Image subtype.
        ''' </summary>
        Public Shared Function VAR_LOAD_FILE(ByVal IMAGE_PATH As String) As Bitmap
            Dim BYTE_DATA() As Byte = Nothing
            Dim PIXEL_FORMAT As PixelFormat = PixelFormat.Undefined
            Dim TEMP_IMAGE As Image = Nothing

            Toolkit.ArgumentValidator.VAR_VALIDATE_FILE_NOT_EXISTS(IMAGE_PATH, "IMAGE_PATH")

            Try
                'CONVERT >> BYTE ARRAY 
                Using SOURCE_IMAGE As System.Drawing.Image = System.Drawing.Image.FromFile(IMAGE_PATH)
                    ' Image.FromFile keeps the file open until the image is disposed. Taking the
                    ' bytes and the pixel format inside the Using block lets the file be released
                    ' before the copy is built.
                    BYTE_DATA = Toolkit._IMAGE.VAR_TO_BYTE_ARRAY(SOURCE_IMAGE)
                    PIXEL_FORMAT = SOURCE_IMAGE.PixelFormat
                End Using

                'LOAD FROM TEMP IMAGE
                TEMP_IMAGE = Toolkit._IMAGE.VAR_TO_BITMAP(BYTE_DATA, PIXEL_FORMAT)

                ' The byte array is no longer needed once the new image has been built from it.
                BYTE_DATA = Nothing
                PIXEL_FORMAT = PixelFormat.Undefined

                'CAST >> COPY OF SOURCE IMAGE AS BITMAP
                Return TEMP_IMAGE
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                ' A second log entry records which path failed, since the first report holds only
                ' the exception.
                Toolkit.Logger.VAR_ERROR("", "IMAGE_PATH : [" & IMAGE_PATH & "]")
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Saves the image into a MemoryStream in the format its RawFormat reports and returns the
        ''' stream's bytes. ImageFormat.Equals compares format GUIDs, so each branch matches exactly
        ''' one known format.
        ''' </summary>
        Public Shared Function VAR_TO_BYTE_ARRAY(ByVal IMAGE_DATA As Image) As Byte()
            Dim ms As MemoryStream

            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_DATA, "IMAGE_DATA")

            Try
                'INIT
                ms = New MemoryStream()

                'COPIES TO MEMORY STREAM
                Try
                    ' An image with no RawFormat is written as BMP.
                    If IMAGE_DATA.RawFormat Is Nothing Then
                        'DEFAULT MODE
                        IMAGE_DATA.Save(ms, ImageFormat.Bmp)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Bmp) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Bmp)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Emf) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Emf)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Exif) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Exif)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Gif) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Gif)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Icon) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Icon)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Jpeg) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Jpeg)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.MemoryBmp) = True Then
                        ' MemoryBmp marks a bitmap that exists only in memory and has no file
                        ' format of its own, so it is written as PNG.
                        IMAGE_DATA.Save(ms, ImageFormat.Png)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Png) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Png)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Tiff) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Tiff)
                    ElseIf IMAGE_DATA.RawFormat.Equals(ImageFormat.Wmf) = True Then
                        IMAGE_DATA.Save(ms, ImageFormat.Wmf)
                    Else
                        ' Any other raw format is rejected. The Finally below still disposes the
                        ' stream before the outer Catch logs the error.
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("IMAGE_DATA.RawFormat", False))
                    End If

                    ' The encoded bytes must pass VAR_IS_IMAGE before they are returned. Each
                    ' ToArray call makes a new copy of the stream's contents.
                    If Toolkit._IMAGE.VAR_IS_IMAGE(ms.ToArray()) = False Then Throw New Exception("Image data has incorrectly converted")

                    Return ms.ToArray()
                Finally
                    ' ms is assigned before this inner Try starts, so it is always set when the
                    ' Finally runs.
                    If ms IsNot Nothing Then DirectCast(ms, IDisposable).Dispose()
                End Try
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Reads the image's width and height and passes them to the overload below. The result has
        ''' the same {width, height} layout.
        ''' </summary>
        Public Shared Function VAR_COMPUTE_MAX_DIMENSION(ByVal IMAGE_DATA As Image, ByVal MAX_SIZE As Integer) As Integer()
            Dim CURRENT_HEIGHT As Integer
            Dim CURRENT_WIDTH As Integer

            'VALIDATE - IMAGE_DATA
            Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(IMAGE_DATA, "IMAGE_DATA")

            Try
                'SET VALUES 
                CURRENT_WIDTH = IMAGE_DATA.Width
                CURRENT_HEIGHT = IMAGE_DATA.Height

                'COMPUTE DIMENSION
                Return Toolkit._IMAGE.VAR_COMPUTE_MAX_DIMENSION(CURRENT_WIDTH, CURRENT_HEIGHT, MAX_SIZE)
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Returns {width, height} scaled so that the longer side is at most MAX_SIZE, keeping the
        ''' aspect ratio. An image that already fits is returned at its own size, so the result is
        ''' never larger than the input.
        ''' </summary>
        Public Shared Function VAR_COMPUTE_MAX_DIMENSION(ByVal CURRENT_WIDTH As Integer, ByVal CURRENT_HEIGHT As Integer, ByVal MAX_SIZE As Integer) As Integer()
            Dim VAR_DIMENSION() As Integer

            Try
                'INIT
                VAR_DIMENSION = New Integer() {0, 0}

                'COMPUTE DIMENSION
                If CURRENT_WIDTH > CURRENT_HEIGHT AndAlso CURRENT_WIDTH > MAX_SIZE Then
                    VAR_DIMENSION(0) = MAX_SIZE
                    ' The height is scaled by MAX_SIZE / width. The / operator divides as Double,
                    ' and storing the result in the Integer array rounds it to the nearest whole
                    ' number. Example: 1000x333 with MAX_SIZE 300 gives 333 - 333 * 0.7 = 99.9,
                    ' which becomes {300, 100}.
                    VAR_DIMENSION(1) = CURRENT_HEIGHT - ((CURRENT_HEIGHT * ((CURRENT_WIDTH - VAR_DIMENSION(0)) / CURRENT_WIDTH)))

                ElseIf CURRENT_HEIGHT > CURRENT_WIDTH AndAlso CURRENT_HEIGHT > MAX_SIZE Then
                    VAR_DIMENSION(1) = MAX_SIZE
                    ' This is the landscape case mirrored: the width is scaled by MAX_SIZE /
                    ' height. Example: 500x1000 with MAX_SIZE 300 gives {150, 300}.
                    VAR_DIMENSION(0) = CURRENT_WIDTH - ((CURRENT_WIDTH * ((CURRENT_HEIGHT - VAR_DIMENSION(1)) / CURRENT_HEIGHT)))

                ElseIf CURRENT_WIDTH = CURRENT_HEIGHT AndAlso CURRENT_WIDTH > MAX_SIZE Then
                    ' A square larger than MAX_SIZE becomes MAX_SIZE on both sides.
                    VAR_DIMENSION(0) = MAX_SIZE
                    VAR_DIMENSION(1) = MAX_SIZE

                Else
                    ' Reached when the longer side is already at most MAX_SIZE. The dimensions are
                    ' returned unchanged.
                    VAR_DIMENSION(0) = CURRENT_WIDTH
                    VAR_DIMENSION(1) = CURRENT_HEIGHT
                End If
                Return VAR_DIMENSION
            Catch ex As Exception
                Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)
                Throw ex
            End Try
        End Function
    End Class

End Class
