' Keeps the splash screen up for at least 1500 milliseconds; this is set before the base
' initialization runs.
Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Function OnInitialize(ByVal commandLineArgs As System.Collections.ObjectModel.ReadOnlyCollection(Of String)) As Boolean
            Me.MinimumSplashScreenDisplayTime = 1500
            Return MyBase.OnInitialize(commandLineArgs)
        End Function

    End Class

End Namespace
