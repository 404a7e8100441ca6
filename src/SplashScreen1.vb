''' <summary>
''' A splash form whose Load handler checks the application title but changes nothing.
''' </summary>
Public NotInheritable Class SplashScreen1
    Inherits System.Windows.Forms.Form

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If My.Application.Info.Title <> "" Then
        Else
        End If

    End Sub

End Class
