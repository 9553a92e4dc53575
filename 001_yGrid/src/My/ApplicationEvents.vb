Imports LibLorbetoWin
Imports LibLorbetoWin.Globals

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The settings are loaded before the main form is made, because its overlays read theirs
        ''' when they are made (clsDrawShiftLights its ShifterScale); frmMain loads them again as it
        ''' starts.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            cSettings.LoadSettings(IO.Path.Combine(New clsFindSettingsFolder().FindSettingsFolder(ExeRoot & ".ini", False), ExeRoot & ".ini"))
        End Sub

    End Class

End Namespace
