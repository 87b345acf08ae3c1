Imports System.IO
Imports System.Linq

' NETRC._DEVICE jobs through stubs/System.Management, which answers from /sys/class/dmi/id and
' /proc/cpuinfo: the values expected here are read from the same places.
Public Class DeviceTests

    ' The first processor's value of a /proc/cpuinfo field, Nothing when the machine gives none.
    Private Shared Function Cpu(field As String) As String
        Dim line = File.ReadLines("/proc/cpuinfo").FirstOrDefault(Function(l) l.Split(":"c)(0).Trim() = field)
        Return If(line Is Nothing, Nothing, line.Substring(line.IndexOf(":"c) + 1).Trim())
    End Function

    Private Shared Function Dmi(name As String) As String
        Dim path = "/sys/class/dmi/id/" & name
        Return If(File.Exists(path), File.ReadAllText(path).Trim(), "null")
    End Function

    <Fact>
    Public Sub MotherboardGettersGiveThisMachinesValuesAndTexts()
        NETRC._DEVICE._MOTHERBD.REF_REFRESH()
        NETRC._DEVICE._MOTHERBD.REF_LOG()
        Assert.Equal(Environment.MachineName, NETRC._DEVICE._MOTHERBD.REF_SYSTEM_NAME())
        Assert.Equal("Motherboard", NETRC._DEVICE._MOTHERBD.REF_DEVICE_ID())
        Assert.Equal("Win32_MotherboardDevice", NETRC._DEVICE._MOTHERBD.REF_CREATION_CLASS_NAME())
        Assert.Equal(If(Directory.Exists("/sys/bus/pci"), "PCI", "null"), NETRC._DEVICE._MOTHERBD.REF_PRIMARY_BUS_TYPE())
        Assert.Equal("OK", NETRC._DEVICE._MOTHERBD.REF_STATUS())
        Assert.False(NETRC._DEVICE._MOTHERBD.REF_POWER_MANAGEMENT_SUPPORTED())
        ' Codes and their texts; a property the machine does not give reads as "null", that is 0.
        Assert.Equal(3, NETRC._DEVICE._MOTHERBD.REF_AVAILABILITY())
        Assert.Equal("Running/Full Power", NETRC._DEVICE._MOTHERBD.REF_AVAILABILITY_TO_STRING())
        Assert.Equal(0, NETRC._DEVICE._MOTHERBD.REF_CONFIG_MANAGER_ERROR_CODE())
        Assert.Equal("Device is working properly.", NETRC._DEVICE._MOTHERBD.REF_CONFIG_MANAGER_ERROR_CODE_TO_STRING())
        Assert.Equal("null", NETRC._DEVICE._MOTHERBD.REF_POWER_MANAGEMENT_CAPABILITIES())
        Assert.Equal("Unknown", NETRC._DEVICE._MOTHERBD.REF_POWER_MANAGEMENT_CAPABILITIES_TO_STRING())
        ' StatusInfo has no code 0, so its text form throws.
        Assert.Equal(0, NETRC._DEVICE._MOTHERBD.REF_STATUS_INFO())
        Assert.ThrowsAny(Of Exception)(Function() NETRC._DEVICE._MOTHERBD.REF_STATUS_INFO_TO_STRING())
        Assert.Equal("Enabled", NETRC._DEVICE.CimDescriptions.REF_STATUS_INFO_TO_STRING(3))
    End Sub

    <Fact>
    Public Sub IdentifiersGiveTheEightFields()
        Dim ID = NETRC._DEVICE.DeviceIdentity.REF_IDENTIFIERS()
        Assert.Equal(Dmi("board_vendor"), ID.VAR_READ("BASEBD_MANUFACTURER"))
        Assert.Equal(Dmi("board_name"), ID.VAR_READ("BASEBD_PRODUCT"))
        Assert.Equal(Dmi("board_version"), ID.VAR_READ("BASEBD_VERSION"))
        Assert.NotNull(ID.VAR_READ("BASEBD_SERIAL_NUMBER")) ' board_serial is readable by root only
        Assert.Equal(Cpu("vendor_id"), ID.VAR_READ("CPU_MANUFACTURER"))
        Assert.Equal(Cpu("model name"), ID.VAR_READ("CPU_NAME"))
        Assert.Equal(CStr(CInt(Cpu("model")) * 256 + CInt(Cpu("stepping"))), ID.VAR_READ("CPU_REVISION"))
        Assert.Matches("^[0-9A-F]{16}$", ID.VAR_READ("CPU_PROCESSOR_ID"))
    End Sub

    <Fact>
    Public Sub EqualsOnlyForThisMachinesIdentity()
        Dim ID = NETRC._DEVICE.DeviceIdentity.REF_IDENTIFIERS()
        Assert.True(NETRC._DEVICE.DeviceIdentity.REF_EQUALS(ID))
        ID.VAR_SET("CPU_PROCESSOR_ID", "0000000000000000")
        Assert.False(NETRC._DEVICE.DeviceIdentity.REF_EQUALS(ID))
    End Sub

End Class
