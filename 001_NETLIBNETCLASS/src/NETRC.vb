' Reads one motherboard device from WMI (Win32_MotherboardDevice), keeps its properties as text in
' a shared cache, and returns them typed or as descriptions. ManagementObjectReader.REF_READ turns
' each WMI property into a string, with "null" stored when the property is absent or unset.
' _MOTHERBD.REF_PREPARE fills the shared MOTHERBD_DEVICE_INFO map once, and every getter and
' REF_LOG calls it first, so no separate setup call is needed. REF_REFRESH drops the cache and
' queries again. DeviceIdentity.REF_EQUALS compares two identifier maps field by field, with no
' use of this cache.
Partial Public Class NETRC

#Region "_DEVICE"
    Partial Class _DEVICE

#Region "ManagementObjectReader"
        Partial Class ManagementObjectReader

            ''' <summary>
            ''' Returns one property of a WMI object as text. String arrays are joined, other set
            ''' values become their ToString form, and a missing property falls back to
            ''' DEFAULT_VALUE. A missing property with no usable default throws.
            ''' </summary>
            Public Shared Function REF_READ( _
                ByVal MO As System.Management.ManagementObject, _
                ByVal KEY As String, _
                Optional ByVal DEFAULT_VALUE As String = Nothing) As String
                ' Both checks run before the Try, so an exception for a null argument goes
                ' straight to the caller and is not logged by this method's catch.
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(MO, "MO")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(KEY, "KEY")

                Try

                    ' The lookup runs once here and its result is reused by every branch below, so
                    ' no branch repeats it.
                    Dim IS_CONTAINS As Boolean = REF_CONTAINS(MO, KEY)

                    ' This branch runs only when the runtime type name is exactly
                    ' "System.String[]". Arrays of any other element type reach the next branch
                    ' and are turned into text by ToString.
                    If IS_CONTAINS AndAlso Toolkit.VariableChecks.VAR_TYPE(MO(KEY)) = "System.String[]" Then

                        ' Joins the array items with FLAG_SEPARATOR into one string, so a
                        ' multi-valued property fits in a single map entry.
                        Return Toolkit.StringHelper.VAR_ARRAY_TO_STR(MO(KEY), Toolkit.StringHelper._CONST.FLAG_SEPARATOR, True)

                    ElseIf IS_CONTAINS AndAlso Toolkit.VariableChecks.VAR_ISSET(MO(KEY)) Then

                        ' A scalar value becomes its string form, e.g. an integer 3 becomes "3"
                        ' and a Boolean becomes "True" or "False". The getters convert this text
                        ' back later.
                        Return MO(KEY).ToString()

                    ElseIf IS_CONTAINS = False AndAlso Toolkit.VariableChecks.VAR_ISSET(DEFAULT_VALUE) = False Then

                        ' A missing key throws only when no usable default was supplied. Every
                        ' motherboard read passes "null", so for those calls this branch depends
                        ' on how VAR_ISSET treats that text.
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_ITEM_NOT_FOUND("KEY : " & KEY, "Management Object", False))

                    Else

                        ' This branch covers two cases: a missing key with a default, and a
                        ' present key whose value is not set. With the "null" default used below,
                        ' both cases store the text "null".
                        Return DEFAULT_VALUE

                    End If

                Catch ex As Exception

                    ' Logs at LOW level and rethrows, so the caller still sees the failure.
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

        End Class
#End Region

#Region "_MOTHERBD"
        ''' <summary>
        ''' Holds the cached motherboard properties and the getters that read them. Each getter
        ''' calls REF_PREPARE before reading the map, so the first call of any getter runs the WMI
        ''' query.
        ''' </summary>
        Class _MOTHERBD

#Region "PARAMETER"
            ''' <summary>
            ''' This map is the cache, shared by all callers. Nothing means "not loaded yet", which
            ''' is the test REF_PREPARE uses to decide whether to query.
            ''' </summary>
            Private Shared MOTHERBD_DEVICE_INFO As Toolkit._ARRAY.MAPPED_ARRAY = Nothing
#End Region

            ''' <summary>
            ''' Clearing the field first makes REF_PREPARE skip its early return, so WMI is queried
            ''' again instead of reusing the old map.
            ''' </summary>
            Public Shared Sub REF_REFRESH()
                MOTHERBD_DEVICE_INFO = Nothing
                REF_PREPARE()
            End Sub

            ''' <summary>
            ''' Loads the cache only when it is empty. Once it is filled, later calls return without
            ''' touching WMI until REF_REFRESH or a failure clears the field.
            ''' </summary>
            Private Shared Sub REF_PREPARE()

                Try

                    ' Cache hit: later getter calls end here, so every getter after the first
                    ' reads the same snapshot.
                    If Toolkit.VariableChecks.VAR_ISSET(MOTHERBD_DEVICE_INFO) Then
                        Return
                    End If
                    ' The Using block disposes the searcher even when a read inside the loop
                    ' throws.
                    Using MOTHERBD As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_MotherboardDevice")
                        'make new array, before the loop, so a query that returns no device
                        'still fills the cache and a getter reports the missing key
                        MOTHERBD_DEVICE_INFO = New Toolkit._ARRAY.MAPPED_ARRAY("MOTHERBD", 300)

                        ' Only the first returned object is read, because Exit For ends the loop
                        ' after one pass. On a machine that reports several motherboard devices,
                        ' only the first one is stored. Every read passes "null" as its default,
                        ' so an absent or unset property is stored as the text "null" rather than
                        ' throwing.
                        For Each MO As System.Management.ManagementObject In MOTHERBD.Get()

                            'read device information
                            'http://msdn.microsoft.com/en-us/library/windows/desktop/aa394075(v=vs.90).aspx

                            'Availability
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_AVAILABILITY", ManagementObjectReader.REF_READ(MO, "Availability", "null"))
                            'Caption
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_CAPTION", ManagementObjectReader.REF_READ(MO, "Caption", "null"))
                            'Config Manager Error Code
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_CONFIG_MANAGER_ERROR_CODE", ManagementObjectReader.REF_READ(MO, "ConfigManagerErrorCode", "null"))
                            'Config Manager Userconfig
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_CONFIG_MANAGER_USER_CONFIG", ManagementObjectReader.REF_READ(MO, "ConfigManagerUserConfig", "null"))
                            'Creation Class Name
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_CREATION_CLASS_NAME", ManagementObjectReader.REF_READ(MO, "CreationClassName", "null"))
                            'Description
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_DESCRIPTION", ManagementObjectReader.REF_READ(MO, "Description", "null"))
                            'Device ID
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_DEVICE_ID", ManagementObjectReader.REF_READ(MO, "DeviceID", "null"))
                            'Error Cleared
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_ERROR_CLEARED", ManagementObjectReader.REF_READ(MO, "ErrorCleared", "null"))
                            'Error Description
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_ERROR_DESCRIPTION", ManagementObjectReader.REF_READ(MO, "ErrorDescription", "null"))
                            'Install Date
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_INSTALL_DATE", ManagementObjectReader.REF_READ(MO, "InstallDate", "null"))
                            'Last Error Code
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_LAST_ERROR_CODE", ManagementObjectReader.REF_READ(MO, "LastErrorCode", "null"))
                            'Name
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_NAME", ManagementObjectReader.REF_READ(MO, "Name", "null"))
                            'PnP Device ID
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_PNP_DEVICE_ID", ManagementObjectReader.REF_READ(MO, "PNPDeviceID", "null"))
                            'Power Management Capabilities
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_POWER_MANAGEMENT_CAPABILITIES", ManagementObjectReader.REF_READ(MO, "PowerManagementCapabilities", "null"))
                            'Power Management Supported
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_POWER_MANAGEMENT_SUPPORTED", ManagementObjectReader.REF_READ(MO, "PowerManagementSupported", "null"))
                            'Primary Bus Type
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_PRIMARY_BUS_TYPE", ManagementObjectReader.REF_READ(MO, "PrimaryBusType", "null"))
                            'Revision
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_REVISION_NUMBER", ManagementObjectReader.REF_READ(MO, "RevisionNumber", "null"))
                            'Secondary Bus Type
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_SECONDARY_BUS_TYPE", ManagementObjectReader.REF_READ(MO, "SecondaryBusType", "null"))
                            'Status
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_STATUS", ManagementObjectReader.REF_READ(MO, "Status", "null"))
                            'Statusinfo
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_STATUS_INFO", ManagementObjectReader.REF_READ(MO, "StatusInfo", "null"))
                            'System Creation Class Name
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_SYSTEM_CREATION_CLASS_NAME", ManagementObjectReader.REF_READ(MO, "SystemCreationClassName", "null"))
                            'SystemName
                            MOTHERBD_DEVICE_INFO.VAR_ADD("MOTHERBD_SYSTEM_NAME", ManagementObjectReader.REF_READ(MO, "SystemName", "null"))

                            'exit for
                            Exit For

                        Next
                    End Using

                Catch ex As Exception

                    ' Failures are logged and rethrown at every level. A query failure reached
                    ' through REF_AVAILABILITY_TO_STRING is logged three times: here, in
                    ' REF_AVAILABILITY and in REF_AVAILABILITY_TO_STRING. A failed query leaves
                    ' no cache, so the next call queries again.
                    MOTHERBD_DEVICE_INFO = Nothing
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Sub

            ''' <summary>
            ''' Converts the cached text to an Integer with NVALI. A stored "null" becomes 0, as the
            ''' doc comment further down notes.
            ''' </summary>
            Public Shared Function REF_AVAILABILITY() As Integer

                Try

                    ' Must run before the read below, or the field could still be Nothing on the
                    ' first call.
                    REF_PREPARE()

                    'return
                    Return VbConversions.NVALI(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_AVAILABILITY"), "")

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Gets the number through REF_AVAILABILITY, so this call loads the cache if needed,
            ''' and then returns whatever text CimDescriptions maps that number to.
            ''' </summary>
            Public Shared Function REF_AVAILABILITY_TO_STRING() As String

                Try

                    'return
                    Return NETRC._DEVICE.CimDescriptions.REF_AVAILABILITY_TO_STRING(REF_AVAILABILITY)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored text unchanged. A property that WMI did not supply comes back as
            ''' "null", not Nothing.
            ''' </summary>
            Public Shared Function REF_CAPTION() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_CAPTION"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Reads the stored error code and converts it to an Integer with NVALI, the same way
            ''' REF_AVAILABILITY does.
            ''' </summary>
            Public Shared Function REF_CONFIG_MANAGER_ERROR_CODE() As Integer

                Try

                    REF_PREPARE()

                    'return
                    Return VbConversions.NVALI(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_CONFIG_MANAGER_ERROR_CODE"), "")

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Passes the number from REF_CONFIG_MANAGER_ERROR_CODE to CimDescriptions, so a stored
            ''' "null" is looked up as code 0.
            ''' </summary>
            Public Shared Function REF_CONFIG_MANAGER_ERROR_CODE_TO_STRING() As String

                Try

                    'return
                    Return NETRC._DEVICE.CimDescriptions.REF_CONFIG_MANAGER_ERROR_CODE_TO_STRING(REF_CONFIG_MANAGER_ERROR_CODE)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' REF_READ stored the Boolean as "True" or "False", and NVALBOOL turns that text back
            ''' into a Boolean.
            ''' </summary>
            Public Shared Function REF_CONFIG_MANAGER_USER_CONFIG() As Boolean

                Try

                    REF_PREPARE()

                    'return
                    Return VbConversions.NVALBOOL(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_CONFIG_MANAGER_USER_CONFIG"))

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored text as read from WMI, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_CREATION_CLASS_NAME() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_CREATION_CLASS_NAME"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored description text, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_DESCRIPTION() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_DESCRIPTION"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored device ID text, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_DEVICE_ID() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_DEVICE_ID"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Converts the stored "True" or "False" text back to a Boolean with NVALBOOL.
            ''' </summary>
            Public Shared Function REF_ERROR_CLEARED() As Boolean

                Try

                    REF_PREPARE()

                    'return
                    Return VbConversions.NVALBOOL(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_ERROR_CLEARED"))

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored error description, which is "null" whenever WMI reported none.
            ''' </summary>
            Public Shared Function REF_ERROR_DESCRIPTION() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_ERROR_DESCRIPTION"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' The install date is kept as the text WMI returned, and DVAL converts that text to a
            ''' Date on each call.
            ''' </summary>
            Public Shared Function REF_INSTALL_DATE() As Date

                Try

                    REF_PREPARE()

                    'return
                    Return VbConversions.DVAL(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_INSTALL_DATE"))

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Converts the stored last error code to an Integer with NVALI.
            ''' </summary>
            Public Shared Function REF_LAST_ERROR_CODE() As Integer

                Try

                    REF_PREPARE()

                    'return
                    Return VbConversions.NVALI(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_LAST_ERROR_CODE"), "")

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored name text, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_NAME() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_NAME"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored PnP device ID text, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_PNP_DEVICE_ID() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_PNP_DEVICE_ID"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the text REF_READ produced for this property: a FLAG_SEPARATOR-joined string
            ''' for a string array, otherwise the value's ToString form.
            ''' </summary>
            Public Shared Function REF_POWER_MANAGEMENT_CAPABILITIES() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_POWER_MANAGEMENT_CAPABILITIES"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Converts the cached text to a number as the other getters do ("null" gives 0) and
            ''' passes it to the Integer overload below, which maps one code to its description.
            ''' </summary>
            Public Shared Function REF_POWER_MANAGEMENT_CAPABILITIES_TO_STRING() As String

                Try

                    'return
                    Return REF_POWER_MANAGEMENT_CAPABILITIES_TO_STRING(VbConversions.NVALI(REF_POWER_MANAGEMENT_CAPABILITIES, ""))

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Maps a single code from 0 to 7 to its text, e.g. 3 gives "Enabled" and 0 gives
            ''' "Unknown".
            ''' </summary>
            Public Shared Function REF_POWER_MANAGEMENT_CAPABILITIES_TO_STRING( _
              ByVal POWER_MANAGEMENT_CAPABILITIES_VALUE As Integer) As String

                Try

                    ' The branches are tested in order from 0 upward, and only an exact match
                    ' returns text.
                    If POWER_MANAGEMENT_CAPABILITIES_VALUE = 0 Then

                        'return
                        Return "Unknown"

                    ElseIf POWER_MANAGEMENT_CAPABILITIES_VALUE = 1 Then

                        'return
                        Return "Not Supported"

                    ElseIf POWER_MANAGEMENT_CAPABILITIES_VALUE = 2 Then

                        'return
                        Return "Disabled"

                    ElseIf POWER_MANAGEMENT_CAPABILITIES_VALUE = 3 Then

                        'retunr
                        Return "Enabled"

                    ElseIf POWER_MANAGEMENT_CAPABILITIES_VALUE = 4 Then

                        'return 
                        Return "Power Saving Modes Entered Automatically"

                    ElseIf POWER_MANAGEMENT_CAPABILITIES_VALUE = 5 Then

                        'return
                        Return "Power State Settable"

                    ElseIf POWER_MANAGEMENT_CAPABILITIES_VALUE = 6 Then

                        'return 
                        Return "Power Cycling Supported"

                    ElseIf POWER_MANAGEMENT_CAPABILITIES_VALUE = 7 Then

                        'return
                        Return "Timed Power On Supported"

                    Else

                        ' Any code outside 0 to 7, such as 8 or -1, throws. The exception is
                        ' logged in the catch below and rethrown to the caller.
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE("POWER_MANAGEMENT_CAPABILITIES_VALUE : " & POWER_MANAGEMENT_CAPABILITIES_VALUE, False))

                    End If

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Converts the stored "True" or "False" text back to a Boolean with NVALBOOL.
            ''' </summary>
            Public Shared Function REF_POWER_MANAGEMENT_SUPPORTED() As Boolean

                Try

                    REF_PREPARE()

                    'return
                    Return VbConversions.NVALBOOL(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_POWER_MANAGEMENT_SUPPORTED"))

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored bus type text unconverted, unlike the numeric fields.
            ''' </summary>
            Public Shared Function REF_PRIMARY_BUS_TYPE() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_PRIMARY_BUS_TYPE"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored revision text, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_REVISION_NUMBER() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_REVISION_NUMBER"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored secondary bus type text unconverted.
            ''' </summary>
            Public Shared Function REF_SECONDARY_BUS_TYPE() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_SECONDARY_BUS_TYPE"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored status text, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_STATUS() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_STATUS"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Converts the stored status info to an Integer with NVALI, so "null" becomes 0.
            ''' </summary>
            Public Shared Function REF_STATUS_INFO() As Integer

                Try

                    REF_PREPARE()

                    'return
                    Return VbConversions.NVALI(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_STATUS_INFO"), "")

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Passes the number from REF_STATUS_INFO to CimDescriptions, which also loads the
            ''' cache on the first call.
            ''' </summary>
            Public Shared Function REF_STATUS_INFO_TO_STRING() As String

                Try

                    'return
                    Return NETRC._DEVICE.CimDescriptions.REF_STATUS_INFO_TO_STRING(REF_STATUS_INFO)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored system creation class name, or "null" when the property was
            ''' missing.
            ''' </summary>
            Public Shared Function REF_SYSTEM_CREATION_CLASS_NAME() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_SYSTEM_CREATION_CLASS_NAME"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Returns the stored system name, or "null" when the property was missing.
            ''' </summary>
            Public Shared Function REF_SYSTEM_NAME() As String

                Try

                    REF_PREPARE()

                    'return
                    Return CType(MOTHERBD_DEVICE_INFO.VAR_READ("MOTHERBD_SYSTEM_NAME"), String)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Writes a blank line, a "MotherBoard" heading and then every cached entry to the log,
            ''' loading the cache first if it is empty.
            ''' </summary>
            Public Shared Sub REF_LOG()

                Try

                    ' Without this call, the VAR_LOG call below would run on Nothing before the
                    ' first query.
                    REF_PREPARE()

                    'br
                    Toolkit.Logger.VAR_BR()
                    'comments
                    Toolkit.Logger.VAR_COMMENTS("", "MotherBoard")
                    'device info
                    MOTHERBD_DEVICE_INFO.VAR_LOG("", False, 1)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Sub

        End Class
#End Region

#Region "DeviceIdentity"

        Partial Class DeviceIdentity

            ''' <summary>
            ''' Returns True only when all nine keys have the same string form in both maps. The And
            ''' chain stops at the first mismatch, starting with ARRAY_TYPE.
            ''' </summary>
            Public Shared Function REF_EQUALS( _
                ByVal DEVICE_IDENTIFIER As Toolkit._ARRAY.MAPPED_ARRAY, _
                ByVal COMPARE_DEVICE_IDENTIFIER As Toolkit._ARRAY.MAPPED_ARRAY) As Boolean
                ' These checks run outside the Try, so a null argument is not logged here. It is
                ' logged by the one-argument overload when the call comes through that overload.
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(DEVICE_IDENTIFIER, "DEVICE_IDENTIFIER")
                Toolkit.ArgumentValidator.VAR_VALIDATE_NULL(COMPARE_DEVICE_IDENTIFIER, "COMPARE_DEVICE_IDENTIFIER")

                ' Each value is compared by its ToString form, and any key whose text differs
                ' makes the result False. If VAR_READ yields Nothing for a key, calling ToString
                ' throws, and the catch logs and rethrows it.
                Try

                    'same type
                    If DEVICE_IDENTIFIER.VAR_READ("ARRAY_TYPE").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("ARRAY_TYPE").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("BASEBD_MANUFACTURER").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("BASEBD_MANUFACTURER").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("BASEBD_PRODUCT").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("BASEBD_PRODUCT").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("BASEBD_SERIAL_NUMBER").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("BASEBD_SERIAL_NUMBER").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("BASEBD_VERSION").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("BASEBD_VERSION").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("CPU_MANUFACTURER").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("CPU_MANUFACTURER").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("CPU_NAME").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("CPU_NAME").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("CPU_PROCESSOR_ID").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("CPU_PROCESSOR_ID").ToString AndAlso _
                       DEVICE_IDENTIFIER.VAR_READ("CPU_REVISION").ToString = COMPARE_DEVICE_IDENTIFIER.VAR_READ("CPU_REVISION").ToString Then

                        'resturn
                        Return True

                    End If

                    'return
                    Return False

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' Compares the given map against the result of REF_IDENTIFIERS by passing both to the
            ''' two-argument overload. A null argument is rejected by that overload's validation.
            ''' </summary>
            Public Shared Function REF_EQUALS( _
                ByVal DEVICE_IDENTIFIER As Toolkit._ARRAY.MAPPED_ARRAY) As Boolean

                Try

                    'return
                    Return REF_EQUALS(REF_IDENTIFIERS, DEVICE_IDENTIFIER)

                Catch ex As Exception

                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

        End Class
#End Region

    End Class
#End Region

End Class
