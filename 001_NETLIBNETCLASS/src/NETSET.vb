''' <summary>
''' Global settings shared by the library and the programs that use it.
''' </summary>
Public Class NETSET
    Public Shared COMPANY_NAME As String = ""
    ''' <summary>
    ''' Server base address with no trailing slash; request paths start with "/".
    ''' </summary>
    Public Shared SERVER_URL As String = ""
    ''' <summary>
    ''' Further server addresses. Allocated so that element 0 can be written at once.
    ''' </summary>
    Public Shared SERVER_URL_SUBS() As String = New String(9) {}
    Public Shared MAP_ARRAY As Toolkit._ARRAY.MAPPED_ARRAY = Nothing
    ''' <summary>
    ''' Set by Toolkit._DEBUG.VAR_SWITCH_MODE. Adds the caller's name to Logger's popups.
    ''' </summary>
    Public Shared DEBUG_MODE As Boolean = False
    ''' <summary>
    ''' When True, Logger shows no popups.
    ''' </summary>
    Public Shared BACKGROUND_MODE As Boolean = False
    Public Shared APPLICATION_INFO As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo = Nothing
    Public Shared APPLICATION_SETTINGS As Object = Nothing
    Public Shared APPLICATION_ICON As Icon = Nothing

    ''' <summary>
    ''' Keeps the application's identity, settings object and icon.
    ''' </summary>
    Public Shared Sub VAR_LOAD_SETTINGS(ByVal APP_INFO As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo, ByVal APP_SETTINGS As Object, ByVal APP_ICON As Icon)
        APPLICATION_INFO = APP_INFO
        APPLICATION_SETTINGS = APP_SETTINGS
        APPLICATION_ICON = APP_ICON
    End Sub
End Class
