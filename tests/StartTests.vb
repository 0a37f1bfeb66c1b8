''' <summary>The start job: Load connects and shows the first partner's panel that has no settings.</summary>
Public Class StartTests
    <Fact>
    Public Sub Load_ShowsPanelOfFirstPartnerWithoutSettings()
        ResetDatabase("AIOCD,WN")
        Query("insert into tpsettings (tpname, storeid, userid, pword, mapby) values ('AIOCD', 'D1', 'U1', 'P1', 'N')")
        WithForm(Sub(f)
                     Assert.True(f.Gb_WantedNote.Visible)
                     Assert.False(f.Gb_AIOCD.Visible)
                     Assert.True(f.Gb_SettingCtrl.Visible)
                     Assert.False(f.TimerAPI.Enabled)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Load_ConnectsAndStartsTimerWhenEveryPartnerHasSettings()
        ResetDatabase("RETAILIO")
        Query("insert into tpsettings (tpname, token, authtoken, mapby) values ('RETAILIO', 'T1', 'http://retailio.test', 'N')")
        WithForm(Sub(f)
                     Assert.Equal("Connected", f.Label2.Text)
                     Assert.False(f.Gb_Retailio.Visible)
                     Assert.True(f.TimerAPI.Enabled)
                 End Sub)
    End Sub
End Class
