Public Class DongleTests

    Private Shared Function Run(ByVal file As String, ByVal arguments As String) As Process
        Dim info As New ProcessStartInfo(file, arguments)
        info.UseShellExecute = False
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Starts a dongle stand-in behind a socat pty linked to port, in place of a link that a
    ''' killed socat left.
    ''' </summary>
    Private Shared Sub StartDongle(ByVal port As String, ByVal numbers As String, ByVal running As List(Of Process))
        Dim far As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        File.Delete(port)
        running.Add(Run("socat", "pty,raw,echo=0,link=" & port & " pty,raw,echo=0,link=" & far))
        Dim waited As Stopwatch = Stopwatch.StartNew()
        Do Until File.Exists(far) AndAlso File.Exists(port) OrElse waited.ElapsedMilliseconds > 5000
            Threading.Thread.Sleep(20)
        Loop
        Dim dongle As String = Path.Combine(Path.GetDirectoryName(GetType(DongleTests).Assembly.Location), _
                                            "..", "..", "..", "..", "stubs", "dongle", "bin", "Debug", "net48", "Dongle.exe")
        running.Add(Run("mono", dongle & " " & far & " " & numbers))
    End Sub

    <Fact>
    Public Sub TwoDonglesAreListedOneAfterTheOther()
        Dim form As Form_main = Global.SydeZa.My.MyProject.Forms.Form_main
        Dim running As New List(Of Process)
        Try
            StartDongle("/dev/ttyUSB8", "12.34.56.78 1.2 0 4", running)
            StartDongle("/dev/ttyUSB9", "0a.0b.0c.0d 2.0 1 5", running)
            RegistryTests.UseRegistry("/dev/ttyUSB8", "/dev/ttyUSB9")
            TEST_USB_PORT()
            form.ListBox1.Items.Clear()
            D_Check.Adapter_pruefen(USB_Number)

            Dim waited As Stopwatch = Stopwatch.StartNew()
            Do While form.ListBox1.Items.Count < 10 AndAlso waited.ElapsedMilliseconds < 20000
                Application.DoEvents()
                Threading.Thread.Sleep(5)
            Loop
            Dim line As String = "==========================================="
            Assert.Equal(New Object() {"USB-SN: 12.34.56.78", "Version: 1.2", "Type Dongle", "secuENTRY SYSTEM-Software", line, _
                                       "USB-SN: a.b.c.d", "Version: 2.0", "Type Enrollment", "secuENTRY SYSTEM PLUS-Software", line}, _
                         form.ListBox1.Items.Cast(Of Object)().ToArray())
            Assert.Equal("/dev/ttyUSB9", OBJ_Init.ComNummer)
            Assert.Equal(Drawing.Color.Green, form.ToolStripLabel1.ForeColor)
        Finally
            SerialPort1_Schliessen()
            For Each p As Process In running
                If Not p.HasExited Then p.Kill()
            Next
        End Try
    End Sub

End Class
