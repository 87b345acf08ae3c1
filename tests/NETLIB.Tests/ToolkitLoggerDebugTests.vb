''' <summary>
''' Toolkit.Logger (HTML log file), Toolkit._DEBUG and the argument checks and messages the
''' Toolkit jobs rest on.
''' </summary>
Public Class ToolkitLoggerDebugTests

    <Fact>
    Public Sub LoggerWritesHtmlEntries()
        ' The GUID makes the mark unique, so the assertions match only this run's entries even
        ' when the log folder still holds older files.
        Dim MARK As String = "toolkit-log-" & Guid.NewGuid.ToString("N")
        Logger.VAR_INFO("TOOLKIT_TEST", MARK & " <info>")
        Logger.VAR_REPORT_ERROR(New InvalidOperationException(MARK & " failure"))
        Dim LOG_DIR As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log")
        ' Every .html file in the log folder is read and joined, so the test does not depend on
        ' which file the logger wrote to.
        Dim TEXT As String = String.Join("", IO.Directory.GetFiles(LOG_DIR, "*.html").Select(Function(F) IO.File.ReadAllText(F)))
        Assert.Contains(MARK & " &lt;info&gt;", TEXT)
        ' The error text must appear directly after the CONTENT_ERR marker, and the full details
        ' section must be written as well.
        Assert.Contains("CONTENT_ERR"">" & MARK & " failure", TEXT)
        Assert.Contains("FULL DETAILS", TEXT)
    End Sub

    <Fact>
    Public Sub DebugModeSwitchesWithAndWithoutPassword()
        Try
            ' Switching on takes no password.
            Assert.True(_DEBUG.VAR_SWITCH_MODE(True))
            Assert.True(NETSET.DEBUG_MODE)
            ' App.config holds the SHA-256 of "toolkit-debug" as DEBUG_PASSWORD.
            Assert.False(_DEBUG.VAR_SWITCH_MODE(False, True, "wrong"))
            Assert.True(NETSET.DEBUG_MODE)
            Assert.True(_DEBUG.VAR_SWITCH_MODE(False, True, "toolkit-debug"))
            Assert.False(NETSET.DEBUG_MODE)
        Finally
            ' DEBUG_MODE is shared state, so it is reset even when an assertion fails, and later
            ' tests do not run in debug mode.
            NETSET.DEBUG_MODE = False
        End Try
    End Sub

    <Fact>
    Public Sub ValidatorsThrowWithStandardMessages()
        ' Popping zero items is out of range; the message gives the allowed range as 1 to
        ' Int32.MaxValue.
        Dim RANGE = Assert.Throws(Of ArgumentOutOfRangeException)(Function() _ARRAY.VAR_POP(New Integer() {1}, 0))
        Assert.Equal("ITEMS_TO_POP", RANGE.ParamName)
        Assert.Contains("from 1 to " & Int32.MaxValue, RANGE.Message)
        ' A Nothing name raises NullReferenceException, and the message names the argument.
        Dim NULL_REF = Assert.Throws(Of NullReferenceException)(Function() New _ARRAY.MAPPED_ARRAY(Nothing, 10))
        Assert.Contains("MAPPED_ARRAY_NAME", NULL_REF.Message)
        ' Empty search and replacement arrays are rejected.
        Assert.Throws(Of ArgumentException)(Function() StringHelper.VAR_REPLACE("x", New String() {}, New String() {}))
        ' One search item against two replacements fails because the lengths differ.
        Dim SIZES = Assert.Throws(Of ArgumentException)(Function() StringHelper.VAR_REPLACE("x", {"a"}, {"b", "c"}))
        Assert.Contains("do not match", SIZES.Message)
        Dim MAP As New _ARRAY.MAPPED_ARRAY("rec", 10) : MAP.VAR_ADD("code", "a")
        ' Asking for a field that the map does not hold fails, and the message names both the key
        ' and the map.
        Dim MISSING = Assert.Throws(Of ArgumentException)(Function() _ARRAY.MAPPED_ARRAY_LIST.VAR_TO_ARRAY_STRING({MAP}, "qty"))
        Assert.Contains("FIELD_KEY [qty] was not found in MAP_ARRAY_VAR", MISSING.Message)
        Dim UNSUPPORTED = Assert.Throws(Of ArgumentException)(Function() _DATETIME.VAR_TO_STRING(Now, 99))
        Assert.Contains("DATE_FORMAT_TYPE [99] is not supported", UNSUPPORTED.Message)
        Assert.Throws(Of IO.FileNotFoundException)(Function() _IMAGE.VAR_LOAD_FILE(IO.Path.Combine(IO.Path.GetTempPath(), "toolkit-missing.png")))
        ' The lower-case key is still rejected, and the message shows it in upper case; the thrown
        ' type must be exactly Exception.
        Dim RESERVED = Assert.Throws(Of Exception)(Sub() Call New _ARRAY.MAPPED_ARRAY("m", 10).VAR_ADD("array_type", 1))
        Assert.Contains("reserved keyword: ARRAY_TYPE", RESERVED.Message)
    End Sub

End Class
