' Module-level conversion and formatting shortcuts that pass their arguments through to
' NumberHelper or _DATETIME from the imported Toolkit namespace. Only DVAL, NVALB and CWORDS add
' anything of their own. Because the members sit in a Public Module, callers can use them without
' a qualifying name.
Imports NETLIB.NETCLASS.Toolkit
Public Module VbConversions
    Public Function DVAL(VALUE_TO_CONVERT As Object) As Date
        ' Nothing becomes Date's default value here, so callers of DVAL cannot choose the fallback
        ' that VAR_DATE_VAL below lets them set.
        Return _DATETIME.VAR_DATE_VAL(VALUE_TO_CONVERT, Nothing)
    End Function
    Public Function NVAL(TEXT_TO_CONVERT As Object, Optional CURRENCY_CODE As String = "") As Double
        Return NumberHelper.VAR_NUMBER_VALUE(TEXT_TO_CONVERT, CURRENCY_CODE)
    End Function
    Public Function NVALL(TEXT_TO_CONVERT As Object, Optional CURRENCY_CODE As String = "") As Long
        Return NumberHelper.VAR_LONG_VALUE(TEXT_TO_CONVERT, CURRENCY_CODE)
    End Function
    Public Function NVALI(TEXT_TO_CONVERT As Object, Optional CURRENCY_CODE As String = "") As Integer
        Return NumberHelper.VAR_INTEGER_VALUE(TEXT_TO_CONVERT, CURRENCY_CODE)
    End Function
    Public Function NVALB(TEXT_TO_CONVERT As Object, Optional CURRENCY_CODE As String = "") As Byte
        ' CByte narrows the helper's result to Byte, so a numeric value outside 0 to 255 raises an
        ' OverflowException.
        Return CByte(NumberHelper.VAR_BYTE_VALUE(TEXT_TO_CONVERT, CURRENCY_CODE))
    End Function
    Public Function NVALBOOL(VALUE_TO_CONVERT As Object) As Boolean
        Return NumberHelper.VAR_TO_BOOLEAN(VALUE_TO_CONVERT)
    End Function
    ''' <summary>
    ''' Takes a String rather than an Object, and leaving the fallback out gives the same call DVAL
    ''' makes.
    ''' </summary>
    Public Function VAR_DATE_VAL(ByVal STRING_VAL As String, Optional ByVal SET_DATE_IF_FAILED As Date = Nothing) As Date
        Return _DATETIME.VAR_DATE_VAL(STRING_VAL, SET_DATE_IF_FAILED)
    End Function
    Public Function NLEN(NUMERIC_VAL As Object) As Integer
        Return NumberHelper.VAR_NUMERIC_LENGTH(NUMERIC_VAL)
    End Function
    Public Function CWORDS(ByVal INPUT_VALUE As Object, Optional ByVal NEGATIVE_REP As String = "Minus",
                                  Optional ByVal DECIMAL_REP As String = "",
                                  Optional ByVal CURRENCY_NAME As String = "",
                                  Optional ByVal UCASE_RESULT As Boolean = False) As String
        ' The sixth argument is always False, so callers of CWORDS cannot change it.
        Return NumberHelper.VAR_CURRENCY_TO_WORDS(INPUT_VALUE, NEGATIVE_REP, DECIMAL_REP, CURRENCY_NAME,
                                          UCASE_RESULT, False)
    End Function
    ''' <summary>
    ''' Being a Byte, DECIMAL_SIZE only accepts 0 to 255 and defaults to two places.
    ''' </summary>
    Public Function CFORMAT(ByVal INPUT_VALUE As Object, Optional ByVal DECIMAL_SIZE As Byte = 2, Optional ByVal CURRENCY_CODE As String = "") As String
        Return NumberHelper.VAR_CURRENCY_FORMAT(INPUT_VALUE, DECIMAL_SIZE, CURRENCY_CODE)
    End Function
    Public Function DFORMAT(ByVal INPUT_VALUE As Object) As String
        Return NumberHelper.VAR_DOUBLE_FORMAT(INPUT_VALUE)
    End Function
    Public Function LFORMAT(ByVal INPUT_VALUE As Object) As String
        Return NumberHelper.VAR_LONG_FORMAT(INPUT_VALUE)
    End Function
    Public Function PFORMAT(ByVal INPUT_VALUE As Object) As String
        Return NumberHelper.VAR_PERCENT_FORMAT(INPUT_VALUE)
    End Function
End Module
