''' <summary>
''' Toolkit._ARRAY, MAPPED_ARRAY, MAPPED_ARRAY_LIST and MAPPED_ARRAY._READER.
''' </summary>
Public Class ToolkitArrayTests

    <Fact>
    Public Sub ArrayGrowsShrinksAndSearches()
        Dim A As Integer() = {1, 2}
        A = _ARRAY.VAR_PUSH(A, 3)
        Assert.Equal(New Integer() {1, 2, 3}, A)
        Assert.Equal(New Integer() {1, 2}, _ARRAY.VAR_POP(A))
        Assert.Equal(New Integer() {2, 3}, _ARRAY.VAR_SHIFT(A))
        Assert.Equal(New Integer() {1, 3, 2}, _ARRAY.VAR_REMOVE_DUPLICATES(New Integer() {1, 2, 1, 3, 2}))
        ' A zero is a value like any other, not an emptied slot.
        Assert.Equal(New Integer() {1, 0}, _ARRAY.VAR_REMOVE_DUPLICATES(New Integer() {0, 1, 0}))
        Assert.True(_ARRAY.VAR_EMPTY(New String() {Nothing, Nothing}))
        ' The case-insensitive search no longer pops a debug message per item.
        Assert.Equal(2L, _ARRAY.VAR_INDEX_OF(New String() {"a", "b", "C"}, "c"))
        Assert.Equal(New String() {"", "", "x"}, _ARRAY.VAR_STRING_CLEAN(New String() {"", Nothing, "x"}))
    End Sub

    <Fact>
    Public Sub MappedArrayRoundTripsThroughQueryText()
        Dim MAP As New _ARRAY.MAPPED_ARRAY("user", 300)
        MAP.VAR_ADD("id", 7)
        MAP.VAR_ADD("name", "bob & co=%25 é")
        Assert.Equal("bob & co=%25 é", MAP.VAR_READ("NAME"))
        Dim TEXT As String = MAP.VAR_TO_STRING()
        Assert.StartsWith("ARRAY_TYPE=user&id=7&name=", TEXT)
        Dim BACK As _ARRAY.MAPPED_ARRAY = _ARRAY.MAPPED_ARRAY.VAR_TO_MAP_ARRAY(TEXT)
        Assert.Equal("user", BACK.VAR_NAME())
        Assert.Equal("bob & co=%25 é", BACK.VAR_READ_AS_STRING("name"))
        Assert.Equal(7, BACK.VAR_READ_AS_INTEGER("id"))
        MAP.VAR_REMOVE("id")
        Assert.False(MAP.VAR_CONTAINS_KEY("id"))
    End Sub

    <Fact>
    Public Sub MappedArrayMends()
        ' CompareTo orders maps by name instead of calling itself.
        Assert.True(New _ARRAY.MAPPED_ARRAY("a", 10).CompareTo(New _ARRAY.MAPPED_ARRAY("b", 10)) < 0)
        ' A row index past the last row is reported as not found.
        Dim MAP As New _ARRAY.MAPPED_ARRAY("rows", 300)
        Dim ERR As Exception = Assert.Throws(Of Exception)(Function() MAP.VAR_READ(400))
        Assert.Contains("was not found", ERR.Message)
        ' Rows above 250 can be removed.
        For I As Integer = 1 To 260
            MAP.VAR_ADD("k" & I, I)
        Next
        Assert.Equal(260, MAP.VAR_INDEX("k260"))
        MAP.VAR_REMOVE(260L)
        Assert.False(MAP.VAR_CONTAINS_KEY("k260"))
        ' Sorting leaves the caller's list as it was.
        Dim LIST = {"b2", "a1", "c3"}.Select(Function(C) _ARRAY.MAPPED_ARRAY.VAR_TO_MAP_ARRAY("ARRAY_TYPE=rec&code=" & C)).ToArray()
        Assert.Equal({"a1", "b2", "c3"}, _ARRAY.MAPPED_ARRAY_LIST.VAR_TO_ARRAY_STRING(_ARRAY.MAPPED_ARRAY_LIST.VAR_SORT(LIST, "code"), "code"))
        Assert.Equal({"b2", "a1", "c3"}, _ARRAY.MAPPED_ARRAY_LIST.VAR_TO_ARRAY_STRING(LIST, "code"))
        ' The fill from a data set steps over the row a removed key left free.
        Dim REC As New _ARRAY.MAPPED_ARRAY("rec", 10) : REC.VAR_ADD("sku", "") : REC.VAR_ADD("color", "") : REC.VAR_ADD("qty", 0)
        REC.VAR_REMOVE("color")
        REC.VAR_ADD_FROM_QUERY(Table("sku,qty", {"Z-9", "55"}))
        Assert.Equal({"Z-9", "55"}, {REC.VAR_READ_AS_STRING("sku"), REC.VAR_READ_AS_STRING("qty")})
        ' A key created without a value is compared, not dereferenced.
        Dim X As New _ARRAY.MAPPED_ARRAY("x", 10) : X.VAR_CREATE_KEY("k")
        Dim Y As New _ARRAY.MAPPED_ARRAY("x", 10) : Y.VAR_CREATE_KEY("k")
        Assert.True(X.VAR_EQUALS(Y))
        Y.VAR_SET("k", 1)
        Assert.False(X.VAR_EQUALS(Y))
    End Sub

    <Fact>
    Public Sub MappedArrayListExportsSortsAndReads()
        Dim A As New _ARRAY.MAPPED_ARRAY("rec", 10) : A.VAR_ADD("code", "beta") : A.VAR_ADD("qty", 2)
        Dim B As New _ARRAY.MAPPED_ARRAY("rec", 10) : B.VAR_ADD("code", "Alpha") : B.VAR_ADD("qty", 5)
        Dim LIST As _ARRAY.MAPPED_ARRAY() = _ARRAY.MAPPED_ARRAY_LIST.VAR_IMPORT(_ARRAY.MAPPED_ARRAY_LIST.VAR_EXPORT({A, B}))
        Assert.Equal(2, LIST.Length)
        Assert.Equal(New String() {"beta", "Alpha"}, _ARRAY.MAPPED_ARRAY._READER.REF_FETCH_STRING_ARRAY(LIST, "code"))
        Assert.Equal(1, _ARRAY.MAPPED_ARRAY_LIST.VAR_INDEX_OF(LIST, "qty", 5))
        Dim SORTED As _ARRAY.MAPPED_ARRAY() = _ARRAY.MAPPED_ARRAY_LIST.VAR_SORT(LIST, "code")
        Assert.Equal(New String() {"Alpha", "beta"}, _ARRAY.MAPPED_ARRAY_LIST.VAR_TO_ARRAY_STRING(SORTED, "code"))
    End Sub

End Class
