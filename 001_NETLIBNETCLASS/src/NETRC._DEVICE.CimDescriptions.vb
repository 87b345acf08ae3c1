Partial Public Class NETRC

#Region "_DEVICE"
    Partial Class _DEVICE

#Region "CimDescriptions"
        ''' <summary>
        ''' Texts of the CIM/WMI codes that the _MOTHERBD getters return. As in
        ''' _MOTHERBD.REF_POWER_MANAGEMENT_CAPABILITIES_TO_STRING, a code outside the table throws.
        ''' </summary>
        Class CimDescriptions

            ''' <summary>
            ''' The text at INDEX of DESCRIPTIONS. An index outside the table throws, logged, naming the code.
            ''' </summary>
            Private Shared Function REF_CODE_TO_STRING(ByVal DESCRIPTIONS() As String, ByVal INDEX As Integer, ByVal VALUE_NAME As String, ByVal VALUE As Integer) As String

                ' Both the range check below and any other failure in this block end in the same
                ' Catch, so an unknown code is logged once here before it reaches the caller.
                Try

                    ' INDEX is already the position in DESCRIPTIONS, not the raw code. Each caller
                    ' subtracts its own base, so 0 and the table's length are both rejected here.
                    If INDEX < 0 OrElse INDEX >= DESCRIPTIONS.Length Then
                        ' The message carries the caller's VALUE_NAME and the original code rather
                        ' than INDEX. A log entry shows e.g. "AVAILABILITY_VALUE : 0", which
                        ' matches what the device reported.
                        Throw New Exception(Toolkit._ERROR.VAR_ARGUMENT_EXCEPTION_UNSUPPORTED_TYPE(VALUE_NAME & " : " & VALUE, False))
                    End If

                    'return
                    Return DESCRIPTIONS(INDEX)

                Catch ex As Exception

                    ' The error is logged at low level and then thrown on, so callers still see
                    ' the exception; nothing falls back to a default text.
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

            ''' <summary>
            ''' CIM_LogicalDevice.Availability, codes 1 to 21.
            ''' </summary>
            Public Shared Function REF_AVAILABILITY_TO_STRING(ByVal AVAILABILITY_VALUE As Integer) As String

                ' The table starts at code 1, so position 0 holds code 1 ("Other") and position 20
                ' holds code 21 ("Quiesced"), 21 entries in all.
                Dim DESCRIPTIONS() As String = {"Other", "Unknown", "Running/Full Power", "Warning", "In Test", "Not Applicable", _
                    "Power Off", "Off Line", "Off Duty", "Degraded", "Not Installed", "Install Error", "Power Save - Unknown", _
                    "Power Save - Low Power Mode", "Power Save - Standby", "Power Cycle", "Power Save - Warning", "Paused", _
                    "Not Ready", "Not Configured", "Quiesced"}

                ' The code is shifted down by one to become an index. For example, 3 gives index
                ' 2, "Running/Full Power", and 0 gives index -1, which throws.
                Return REF_CODE_TO_STRING(DESCRIPTIONS, AVAILABILITY_VALUE - 1, "AVAILABILITY_VALUE", AVAILABILITY_VALUE)

            End Function

            ''' <summary>
            ''' Win32 ConfigManagerErrorCode (the Device Manager problem code), codes 0 to 31.
            ''' </summary>
            Public Shared Function REF_CONFIG_MANAGER_ERROR_CODE_TO_STRING(ByVal CONFIG_MANAGER_ERROR_CODE_VALUE As Integer) As String

                ' This table starts at code 0, so position equals code across its 32 entries, 0 to
                ' 31. Codes 25 and 26 both map to the same text.
                Dim DESCRIPTIONS() As String = {"Device is working properly.", "Device is not configured correctly.", _
                    "Windows cannot load the driver for this device.", _
                    "Driver for this device might be corrupted, or the system may be low on memory or other resources.", _
                    "Device is not working properly. One of its drivers or the registry might be corrupted.", _
                    "Driver for the device requires a resource that Windows cannot manage.", _
                    "Boot configuration for the device conflicts with other devices.", "Cannot filter.", _
                    "Driver loader for the device is missing.", _
                    "Device is not working properly. The controlling firmware is incorrectly reporting the resources for the device.", _
                    "Device cannot start.", "Device failed.", "Device cannot find enough free resources to use.", _
                    "Windows cannot verify the device's resources.", "Device cannot work properly until the computer is restarted.", _
                    "Device is not working properly due to a possible re-enumeration problem.", _
                    "Windows cannot identify all of the resources that the device uses.", _
                    "Device is requesting an unknown resource type.", "Device drivers must be reinstalled.", _
                    "Failure using the VxD loader.", "Registry might be corrupted.", _
                    "System failure. If changing the device driver is ineffective, see the hardware documentation. Windows is removing the device.", _
                    "Device is disabled.", _
                    "System failure. If changing the device driver is ineffective, see the hardware documentation.", _
                    "Device is not present, not working properly, or does not have all of its drivers installed.", _
                    "Windows is still setting up the device.", "Windows is still setting up the device.", _
                    "Device does not have valid log configuration.", "Device drivers are not installed.", _
                    "Device is disabled. The device firmware did not provide the required resources.", _
                    "Device is using an IRQ resource that another device is using.", _
                    "Device is not working properly. Windows cannot load the required device drivers."}

                ' No shift is made because the codes already start at 0. For example, 22 gives
                ' "Device is disabled." and 32 throws.
                Return REF_CODE_TO_STRING(DESCRIPTIONS, CONFIG_MANAGER_ERROR_CODE_VALUE, "CONFIG_MANAGER_ERROR_CODE_VALUE", CONFIG_MANAGER_ERROR_CODE_VALUE)

            End Function

            ''' <summary>
            ''' CIM_LogicalDevice.StatusInfo, codes 1 to 5.
            ''' </summary>
            Public Shared Function REF_STATUS_INFO_TO_STRING(ByVal STATUS_INFO_VALUE As Integer) As String

                ' These are five texts for codes 1 to 5, stored from position 0.
                Dim DESCRIPTIONS() As String = {"Other", "Unknown", "Enabled", "Disabled", "Not Applicable"}

                ' The code is shifted by one as for Availability. For example, 5 gives index 4,
                ' "Not Applicable", and 6 throws.
                Return REF_CODE_TO_STRING(DESCRIPTIONS, STATUS_INFO_VALUE - 1, "STATUS_INFO_VALUE", STATUS_INFO_VALUE)

            End Function

        End Class
#End Region

#Region "ManagementObjectReader"
        Partial Class ManagementObjectReader

            ''' <summary>
            ''' True when the object has a property named KEY, whether its value is set or not. Names
            ''' are compared ignoring case, as the object's own lookup does.
            ''' </summary>
            Public Shared Function REF_CONTAINS( _
                ByVal MO As System.Management.ManagementObject, _
                ByVal KEY As String) As Boolean

                ' A Nothing MO fails when its Properties are read; that error is logged and
                ' rethrown like any other.
                Try

                    ' Only the names are scanned, never the values, so a property that exists with
                    ' a null value still counts as present.
                    For Each PROPERTY_DATA As System.Management.PropertyData In MO.Properties
                        ' The scan returns on the first name that matches, and an ordinal
                        ' ignore-case comparison means no culture rules affect the match.
                        If String.Equals(PROPERTY_DATA.Name, KEY, StringComparison.OrdinalIgnoreCase) Then Return True
                    Next

                    'return
                    Return False

                Catch ex As Exception

                    ' A failure here is not turned into False; it is logged and rethrown, so a
                    ' caller cannot mistake an error for a missing property.
                    Toolkit.Logger.VAR_REPORT_ERROR(ex, eLOG_LEVEL.LOW, False)

                    'return
                    Throw ex

                End Try

            End Function

        End Class
#End Region

#Region "DeviceIdentity"
        Partial Class DeviceIdentity

            ''' <summary>
            ''' The machine's fingerprint, read afresh on every call: Manufacturer, Product,
            ''' SerialNumber and Version of the first Win32_BaseBoard and Manufacturer, Name,
            ''' ProcessorId and Revision of the first Win32_Processor, as text under BASEBD_ and CPU_
            ''' keys. As in _MOTHERBD, a property the machine does not give is stored as "null".
            ''' </summary>
            Public Shared Function REF_IDENTIFIERS() As Toolkit._ARRAY.MAPPED_ARRAY

                ' Both WMI queries run inside one Try, so a failure in either one is logged and
                ' rethrown. No partly filled map is returned.
                Try

                    ' The map is named after the fingerprint it holds, and the two Using blocks
                    ' below fill it in order, board keys first.
                    Dim DEVICE_IDENTIFIER As New Toolkit._ARRAY.MAPPED_ARRAY("DEVICE_IDENTIFIER")

                    ' The Using block disposes of the searcher, and with it the WMI query, once
                    ' the first board has been read or none was found.
                    Using BASEBD As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_BaseBoard")
                        ' If WMI reports no base board, the loop body never runs and none of the
                        ' four BASEBD_ keys are added to the map.
                        For Each MO As System.Management.ManagementObject In BASEBD.Get()
                            ' Every value passes through ManagementObjectReader.REF_READ with
                            ' "null" as its third argument, so all four board entries follow that
                            ' reader's handling of absent properties.
                            DEVICE_IDENTIFIER.VAR_ADD("BASEBD_MANUFACTURER", ManagementObjectReader.REF_READ(MO, "Manufacturer", "null"))
                            DEVICE_IDENTIFIER.VAR_ADD("BASEBD_PRODUCT", ManagementObjectReader.REF_READ(MO, "Product", "null"))
                            DEVICE_IDENTIFIER.VAR_ADD("BASEBD_SERIAL_NUMBER", ManagementObjectReader.REF_READ(MO, "SerialNumber", "null"))
                            DEVICE_IDENTIFIER.VAR_ADD("BASEBD_VERSION", ManagementObjectReader.REF_READ(MO, "Version", "null"))
                            'exit for
                            Exit For
                        Next
                    End Using

                    ' A second, separate query reads the processor after the board searcher has
                    ' been disposed of.
                    Using CPU As New System.Management.ManagementObjectSearcher("SELECT * FROM Win32_Processor")
                        ' On a machine with several Win32_Processor instances, the Exit For below
                        ' keeps only the first one the query returns.
                        For Each MO As System.Management.ManagementObject In CPU.Get()
                            ' The CPU_ keys are added after the BASEBD_ keys, so the map holds at
                            ' most eight entries: four per query.
                            DEVICE_IDENTIFIER.VAR_ADD("CPU_MANUFACTURER", ManagementObjectReader.REF_READ(MO, "Manufacturer", "null"))
                            DEVICE_IDENTIFIER.VAR_ADD("CPU_NAME", ManagementObjectReader.REF_READ(MO, "Name", "null"))
                            DEVICE_IDENTIFIER.VAR_ADD("CPU_PROCESSOR_ID", ManagementObjectReader.REF_READ(MO, "ProcessorId", "null"))
                            DEVICE_IDENTIFIER.VAR_ADD("CPU_REVISION", ManagementObjectReader.REF_READ(MO, "Revision", "null"))
                            'exit for
                            Exit For
                        Next
                    End Using

                    'return
                    Return DEVICE_IDENTIFIER

                Catch ex As Exception

                    ' Errors from the WMI service, such as a failed query, are logged at low level
                    ' here and then passed on unchanged to the caller.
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
