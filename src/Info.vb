Partial Public Class Info

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim fb As New Process()
        ' On .NET Framework this opens the URL in the default browser.
        fb.StartInfo.FileName = "http://www.beispiel-sicherheit.example"
        ' Mono on Linux cannot shell-execute an address: xdg-open hands it to the browser.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            fb.StartInfo.Arguments = fb.StartInfo.FileName
            fb.StartInfo.FileName = "xdg-open"
        End If
        fb.Start()
    End Sub
End Class
