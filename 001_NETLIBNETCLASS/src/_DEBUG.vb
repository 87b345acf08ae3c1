Partial Public Class Toolkit
    Public Class _DEBUG
        ''' <summary>
        ''' Sets public variable for Debugging mode enable or disable 
        ''' </summary>
        ''' <param name="DEBUG_MODE_ENABLED">TRUE - Enable, FALSE - Disable</param>
        ''' <param name="USE_AUTHENTICATION">Should Password be hashed and Authenticated</param>
        '''  <param name="DEBUG_PASSWORD">If authentication required; it's a password that will be required, depends on Add or Verify</param> 
        ''' <remarks></remarks>
        Public Shared Function VAR_SWITCH_MODE(ByVal DEBUG_MODE_ENABLED As Boolean, Optional ByVal USE_AUTHENTICATION As Boolean = False, Optional ByVal DEBUG_PASSWORD As String = "") As Boolean
            ' This check sits before Try, so a missing or empty DEBUG_PASSWORD setting throws
            ' without going through Logger.
            If USE_AUTHENTICATION AndAlso (Len(VAR_APPCONFIG_PASSWORD()) <= 0) Then Throw _ERROR.VAR_RAISERROR(New System.NullReferenceException(_ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("DEBUG_PASSWORD key", "appConfig file.", False)))
            Try
                If USE_AUTHENTICATION Then
                    ' A wrong password returns False and leaves DEBUG_MODE unchanged. Without
                    ' authentication the mode is always set.
                    If Not NETRC._HASH.REF_PASSWORD_VERIFY(DEBUG_PASSWORD, VAR_APPCONFIG_PASSWORD()) Then Return False
                End If
                NETSET.DEBUG_MODE = DEBUG_MODE_ENABLED
                Return True
            Catch ex As Exception
                Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.MODERATE, False)
                Throw ex
            End Try
        End Function
        ''' <summary>
        ''' Gets the stored DEBUG_PASSWORD value of the config file
        ''' </summary>
        ''' <returns>String</returns>
        ''' <remarks></remarks>
        Public Shared Function VAR_APPCONFIG_PASSWORD() As String
            ' An absent key gives an empty string, so the length check in VAR_SWITCH_MODE
            ' covers both missing and empty settings.
            If System.Configuration.ConfigurationManager.AppSettings.Item("DEBUG_PASSWORD") Is Nothing Then Return ""
            Return System.Configuration.ConfigurationManager.AppSettings.Item("DEBUG_PASSWORD").ToString
        End Function
    End Class
End Class
