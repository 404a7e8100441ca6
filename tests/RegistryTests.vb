Public Class RegistryTests

    ''' <summary>
    ''' Builds a registry tree for the registry stand-in with one Prolific adapter per port, a
    ''' serenum entry of another kind of device between them, and points the stand-in at it.
    ''' </summary>
    Friend Shared Sub UseRegistry(ByVal ParamArray ports() As String)
        Dim root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim system As String = Path.Combine(root, "HKEY_LOCAL_MACHINE", "SYSTEM", "CurrentControlSet")
        Dim serenum As String = Path.Combine(system, "Services", "serenum", "Enum")
        Directory.CreateDirectory(serenum)
        Dim entries As New List(Of String)
        For i As Integer = 0 To ports.Length - 1
            Dim instance As String = "5&2f0e&0&" & (ports.Length - i)
            Dim parameters As String = Path.Combine(system, "Enum", "USB", "Vid_067b&Pid_2303", instance, "Device Parameters")
            Directory.CreateDirectory(parameters)
            File.WriteAllText(Path.Combine(parameters, "PortName"), ports(i))
            entries.Add("USB\Vid_067b&Pid_2303\" & instance)
            entries.Add("FTDIBUS\VID_0403+PID_6001+A1\0000")
        Next
        For i As Integer = 0 To entries.Count - 1
            File.WriteAllText(Path.Combine(serenum, CStr(i)), entries(i))
        Next
        Environment.SetEnvironmentVariable("SYDEZA_REGISTRY", root)
    End Sub

    <Fact>
    Public Sub TwoAdaptersAreFoundInSerenumOrder()
        UseRegistry("/dev/ttyUSB6", "/dev/ttyUSB7")
        TEST_USB_PORT()
        Assert.Equal(2, USB_Number)
        Assert.Equal("/dev/ttyUSB6", Prolific_USB(0))
        Assert.Equal("/dev/ttyUSB7", Prolific_USB(1))
    End Sub

    <Fact>
    Public Sub MissingTreeFindsNoAdapter()
        Environment.SetEnvironmentVariable("SYDEZA_REGISTRY", "/nonexistent/registry")
        TEST_USB_PORT()
        Assert.Equal(0, USB_Number)
    End Sub

End Class
