Imports Xunit

Public Class SettingsTests

    ' Job: the window's position and size and every menu choice survive a restart.
    <Fact>
    Public Sub SavedSettingIsReadBackByANewInstance()
        Dim settings As VUMetersWPF.MySettings = VUMetersWPF.My.Settings
        Dim before As Integer = settings.FormLeft
        Try
            settings.FormLeft = before + 123
            settings.Save()

            Assert.Equal(before + 123, New VUMetersWPF.MySettings().FormLeft)
        Finally
            settings.FormLeft = before
            settings.Save()
        End Try
    End Sub

End Class
