''' <summary>
''' Toolkit._DATETIME and Toolkit._DICTIONARY.
''' </summary>
Public Class ToolkitDateTests

    <Fact>
    Public Sub DatesFormatCompareAndBound()
        ' D carries hour, minute and second values, so the begin-of-month and begin-of-day checks
        ' show that the time part is dropped, and 13 in the output shows 24-hour formatting.
        Dim D As New DateTime(2024, 3, 4, 13, 5, 6)
        Assert.Equal("2024-03-04 13:05:06", _DATETIME.VAR_TO_STRING(D, _DATETIME.FORMAT_DATE_YYYY_MM_DD, _DATETIME.FORMAT_TIME_HH_mm_ss, "-"))
        Assert.Equal(2L, _DATETIME.VAR_DATEDIFF(_DATETIME.DATE_INTERVAL_DAY, D, D.AddDays(2)))
        Assert.Equal(New DateTime(2024, 3, 1), _DATETIME.VAR_BEGIN_OF_MONTH(D))
        Assert.Equal(New DateTime(2024, 3, 4), _DATETIME.VAR_BEGIN_OF_DAY(D))
        ' Nothing in a DateTime array is the type's default value (year 1, midnight), so the
        ' maximum is still D plus one day.
        Assert.Equal(D.AddDays(1), _DATETIME.VAR_MAX(New DateTime() {D, D.AddDays(1), Nothing}))
        Assert.Equal(New DateTime(2024, 3, 4), VAR_DATE_VAL("2024-03-04"))
    End Sub

    <Fact>
    Public Sub DateMends()
        ' An unreadable date gives the MinValue fallback, not the current time.
        Assert.Equal(DateTime.MinValue, VAR_DATE_VAL("not a date", DateTime.MinValue))
        ' A bad time code is reported under its own name.
        Dim ERR = Assert.Throws(Of ArgumentException)(Function() _DATETIME.VAR_TO_STRING(Now, 2, 99))
        Assert.Equal("TIME_FORMAT_TYPE", ERR.ParamName)
    End Sub

    <Fact>
    Public Sub DictionaryAddsAndReadsPairs()
        ' The result of VAR_ADD_ITEM is indexed straight away, so the method must return the
        ' dictionary with the new pair in it.
        Dim DICT = _DICTIONARY.VAR_ADD_ITEM(New Dictionary(Of String, String), "k1", "one")
        Assert.Equal("one", DICT("k1"))
        Assert.Equal(2, _DICTIONARY.VAR_ADD_ITEM_AS_ARRAY(New String(,) {{"a", "1"}, {"b", "2"}}).Count)
        ' Without square brackets, "k, v" is not taken as a dictionary value.
        Assert.False(_DICTIONARY.VAR_IS_DICTIONARY_VALUE("k, v"))
        ' Both brackets are trimmed.
        Assert.Equal(New String() {"k", "v"}, _DICTIONARY.VAR_READ_DICTIONARY_VALUE("[k, v]"))
    End Sub

End Class
