''' <summary>
''' Toolkit.StringHelper, NumberHelper and the VbConversions wrappers.
''' </summary>
Public Class ToolkitTextTests

    <Fact>
    Public Sub StringHelperExtractsCleansAndSplits()
        Assert.Equal("b", StringHelper.VAR_TEXT_BETWEEN("a[b]c", "[", "]"))
        Assert.Equal("00x", StringHelper.VAR_FIX("  x ", Nothing, 3, -1, "0", False))
        Assert.Equal(New String() {"ab", "cd", "ef"}, StringHelper.VAR_CHOP("abcdef", 2))
        Assert.Equal("xYZdef", StringHelper.VAR_REPLACE_LEFT("abcdef", "abc", "xYZ"))
        Assert.Equal("hello", StringHelper.VAR_BASE64_DECODE(StringHelper.VAR_BASE64_ENCODE("hello")))
        Assert.Equal(2L, StringHelper.VAR_COUNT("abab", "ab"))
    End Sub

    <Fact>
    Public Sub StringHelperMends()
        ' The reverse search keeps the last character.
        Assert.Equal("ab", StringHelper.VAR_TEXT_BETWEEN_REVERSE("x[ab]", "[", "]"))
        Assert.Equal("b", StringHelper.VAR_TEXT_BETWEEN_REVERSE("[a[b]", "[", "]"))
        ' Nothing to generate throws instead of looping for ever.
        Assert.Throws(Of ArgumentException)(Function() StringHelper.VAR_RANDOM(5, False, False, False))
        Assert.Throws(Of ArgumentException)(Function() StringHelper.VAR_RANDOM_SPCHR(5, False, False, False))
        ' Hex digits A-F are read and the character itself is written.
        Assert.Equal("caf" & ChrW(&HE9) & " AB", StringHelper.VAR_UNICODE_UNESCAPE("caf\u00e9 \u0041\u0042"))
        ' The character after each end marker is not skipped.
        Assert.Equal({"x", "y", "z"}, StringHelper.VAR_ALL_TEXT_BETWEEN("[x][y][z]", "[", "]"))
    End Sub

    <Fact>
    Public Sub NumbersParseAndFormat()
        Assert.Equal(1234.5, NVAL("1,234.5"))
        Assert.Equal(2048.0, NVAL("2K"))
        Assert.Equal(-12.5, NVAL("(12.5)"))
        Assert.Equal(12L, NVALL("USD 12", "USD"))
        Assert.True(NVALBOOL("true"))
        Assert.False(NVALBOOL("0"))
        Assert.Equal(3, NLEN(-12.5))
        Assert.Equal("1,234.50", CFORMAT(1234.5))
        Assert.Matches("^[A-Z]{8}$", StringHelper.VAR_RANDOM(8, True, False, False))
    End Sub

    <Fact>
    Public Sub NumberHelperMends()
        ' Decoding no longer fails on the debug message of VAR_INDEX_OF.
        Assert.Equal(65L, NumberHelper.VAR_FROM_ALPHA32(NumberHelper.VAR_TO_ALPHA32(65)))
        ' The 64-symbol alphabet is read case-sensitively ("b" is 27, "B" is 1).
        Assert.Equal(27L, NumberHelper.VAR_FROM_ALPHA64(NumberHelper.VAR_TO_ALPHA64(27)))
        ' A letter "P" stays; the yen and peso signs go.
        Assert.Equal("P5", NumberHelper.VAR_TRIM("P5"))
        Assert.Equal("5", NumberHelper.VAR_TRIM(ChrW(&H20B1) & "5"))
        ' A negative value is scaled by its suffix too.
        Assert.Equal(-2048.0, NumberHelper.VAR_NUMBER_VALUE("-2K"))
        ' A 7-character text with a leading "#" is read as hex, in either case.
        Assert.Equal({Color.FromArgb(26, 43, 60).ToArgb, Color.FromArgb(255, 136, 0).ToArgb}, {_COLOR.VAR_COLOR_VALUE("#1A2B3C").ToArgb, _COLOR.VAR_COLOR_VALUE("#ff8800").ToArgb})
    End Sub

End Class
