Public Class InfoTests

    <Fact>
    Public Sub WebLinkHandsTheAddressToTheBrowser()
        Dim received As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Dim browser As String = received & ".sh"
        File.WriteAllText(browser, "echo ""$1"" > " & received & vbLf)
        Environment.SetEnvironmentVariable("BROWSER", "sh " & browser)
        Dim form As New Info()
        Try
            ' Raises LinkClicked as a click on the link does.
            GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic) _
                .Invoke(form.LinkLabel1, New Object() {New LinkLabelLinkClickedEventArgs(form.LinkLabel1.Links(0))})

            Dim waited As Stopwatch = Stopwatch.StartNew()
            Do Until File.Exists(received) AndAlso File.ReadAllText(received).EndsWith(vbLf) OrElse waited.ElapsedMilliseconds > 10000
                Threading.Thread.Sleep(20)
            Loop
            Assert.Equal("http://www.beispiel-sicherheit.example" & vbLf, File.ReadAllText(received))
        Finally
            form.Dispose()
            Environment.SetEnvironmentVariable("BROWSER", Nothing)
            File.Delete(browser)
            File.Delete(received)
        End Try
    End Sub

End Class
