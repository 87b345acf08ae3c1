Imports System.Drawing.Imaging

''' <summary>
''' Toolkit._COLOR, Toolkit._IMAGE and its sub-classes.
''' </summary>
Public Class ToolkitImageTests

    <Fact>
    Public Sub ColorsConvertAndBlend()
        ' VAR_CVAL accepts hex text without "#", and VAR_TO_HEX writes "#" followed by uppercase
        ' channel pairs.
        Assert.Equal("#FF8000", _COLOR.VAR_TO_HEX(_COLOR.VAR_CVAL("FF8000")))
        ' Each channel is padded to two hex digits: 10 gives 0A, 20 gives 14 and 30 gives 1E.
        Assert.Equal("#0A141E", _COLOR.VAR_TO_HEX(_COLOR.VAR_CVAL(10, 20, 30)))
        ' The expected B4 is 180 for every channel, which equals 200 + (100 − 200) × 51 / 255, so
        ' a weight of 51 moves a fifth of the way toward the second colour.
        Assert.Equal("#B4B4B4", _COLOR.VAR_TO_HEX(_COLOR.VAR_GRADIENT(Color.FromArgb(200, 200, 200), Color.FromArgb(100, 100, 100), 51)))
    End Sub

    <Fact>
    Public Sub ImagesResizeEncodeAndName()
        Using SOURCE As New Bitmap(100, 50)
            SOURCE.SetResolution(96, 96)
            ' Both sides shrink by the same factor, so 100×50 becomes 50×25 and the aspect ratio
            ' is kept.
            Using SMALL As Bitmap = _IMAGE.VAR_RESIZE(SOURCE, 50)
                Assert.Equal(New Size(50, 25), SMALL.Size)
            End Using
            ' A PNG base64 round trip must give back an image with the same pixel size.
            Using BACK As Bitmap = _IMAGE.VAR_TO_BITMAP(_IMAGE.VAR_TO_BASE64(SOURCE, False, ImageFormat.Png))
                Assert.Equal(SOURCE.Size, BACK.Size)
            End Using
        End Using
        Assert.Equal(ImageFormat.Png, _IMAGE._FORMAT.VAR_TO_IMAGE_FORMAT(".png"))
        Assert.Equal("JPEG", _IMAGE._FORMAT.VAR_TO_STRING(ImageFormat.Jpeg))
        ' The upper-case ".JPG" extension still counts as an image.
        Assert.True(_IMAGE._EXTENSION.VAR_IS_IMAGE("photo.JPG"))
        Assert.True(_IMAGE._PXFORMAT.VAR_IS_INDEXED(PixelFormat.Format8bppIndexed))
    End Sub

    <Fact>
    Public Sub JpegQualityAppliesToLoadedJpeg()
        ' A JPEG format taken from a loaded image still gets the quality setting.
        Dim DIR As String = IO.Path.Combine(IO.Path.GetTempPath(), "toolkit_jpeg_" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(DIR)
        ' Seeded random noise compresses poorly, so the JPEG quality setting changes the file size
        ' clearly, and the result is the same on every run.
        Using NOISE As New Bitmap(64, 64)
            Dim RND As New Random(1)
            For X As Integer = 0 To 63
                For Y As Integer = 0 To 63
                    NOISE.SetPixel(X, Y, Color.FromArgb(RND.Next(256), RND.Next(256), RND.Next(256)))
                Next
            Next
            Dim MS As New IO.MemoryStream()
            NOISE.Save(MS, ImageFormat.Jpeg)
            ' LOADED.RawFormat is read from the decoded stream instead of being the
            ' ImageFormat.Jpeg property itself.
            Using LOADED As New Bitmap(MS)
                _IMAGE.VAR_SAVE(LOADED, "q5.jpg", DIR, LOADED.RawFormat, 5)
                _IMAGE.VAR_SAVE(LOADED, "q100.jpg", DIR, LOADED.RawFormat, 100)
            End Using
        End Using
        ' A lower quality must give the smaller file, which shows that the quality value reached
        ' the encoder.
        Assert.True(New IO.FileInfo(IO.Path.Combine(DIR, "q5.jpg")).Length < New IO.FileInfo(IO.Path.Combine(DIR, "q100.jpg")).Length)
        IO.Directory.Delete(DIR, True)
    End Sub

End Class
