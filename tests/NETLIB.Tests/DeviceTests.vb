Imports System.IO

' NETRC._DEVICE jobs through stubs/System.Management, which answers from /sys/class/dmi/id and
' /proc/cpuinfo: the values expected here are read from the same places.
Public Class DeviceTests

    <Fact>
    Public Sub MotherboardGettersGiveThisMachinesValuesAndTexts()
        NETRC._DEVICE._MOTHERBD.REF_REFRESH()
        NETRC._DEVICE._MOTHERBD.REF_LOG()
        Assert.Equal(Environment.MachineName, NETRC._DEVICE._MOTHERBD.REF_SYSTEM_NAME())
        Assert.Equal(If(Directory.Exists("/sys/bus/pci"), "PCI", "null"), NETRC._DEVICE._MOTHERBD.REF_PRIMARY_BUS_TYPE())
        ' A property the machine does not give reads as "null", that is code 0.
        Assert.Equal("null", NETRC._DEVICE._MOTHERBD.REF_STATUS())
        Assert.Equal(0, NETRC._DEVICE._MOTHERBD.REF_AVAILABILITY())
        Assert.Equal("null", NETRC._DEVICE._MOTHERBD.REF_POWER_MANAGEMENT_CAPABILITIES())
        Assert.Equal("Unknown", NETRC._DEVICE._MOTHERBD.REF_POWER_MANAGEMENT_CAPABILITIES_TO_STRING())
        ' No code table has a code 0, so a text form of it throws.
        Assert.ThrowsAny(Of Exception)(Function() NETRC._DEVICE._MOTHERBD.REF_STATUS_INFO_TO_STRING())
    End Sub

    <Fact>
    Public Sub EqualsOnlyForThisMachinesIdentity()
        Dim ID = NETRC._DEVICE.DeviceIdentity.REF_IDENTIFIERS()
        Assert.True(NETRC._DEVICE.DeviceIdentity.REF_EQUALS(ID))
        ID.VAR_SET("CPU_PROCESSOR_ID", "0000000000000000")
        Assert.False(NETRC._DEVICE.DeviceIdentity.REF_EQUALS(ID))
    End Sub

End Class
