''' <summary>The settings job: Save stores the visible panel's TPSettings row.</summary>
Public Class SettingsTests
    <Fact>
    Public Sub Save_StoresRetailioRowAndConnects()
        ResetDatabase("RETAILIO")
        WithForm(Sub(f)
                     f.txt_TokenRetailio.Text = "TOKEN-1"
                     f.txt_BaseUrlRetailio.Text = "http://retailio.test"
                     f.btn_SaveSettings.PerformClick()
                     ' Save must write exactly one row.
                     Dim lRows As DataTable = Query("select tpname, token, authtoken, mapby, admindbname, stocklessper from tpsettings")
                     Assert.Equal(1, lRows.Rows.Count)
                     ' Numbers are shown with no decimals, so stocklessper reads 0; mapby comes
                     ' out as N and admindbname as empty.
                     Assert.Equal("RETAILIO|TOKEN-1|http://retailio.test|N||0", String.Join("|", lRows.Rows(0).ItemArray.Select(Function(v) If(IsNumeric(v), CDec(v).ToString("0"), CStr(v)))))
                     ' Label2 reads Connected after a good save.
                     Assert.Equal("Connected", f.Label2.Text)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Save_WithBlankRequiredFieldShowsMessageAndStoresNothing()
        ResetDatabase("RETAILIO")
        WithForm(Sub(f)
                     ' Only the token is filled in; Base URL is left blank.
                     f.txt_TokenRetailio.Text = "TOKEN-1"
                     f.btn_SaveSettings.PerformClick()
                     ' Save stops with the message for the blank Base URL, writes no row and
                     ' leaves the panel visible.
                     Assert.Contains("Enter Base URL.", Messages)
                     Assert.Equal(0, Query("select * from tpsettings").Rows.Count)
                     Assert.True(f.Gb_Retailio.Visible)
                 End Sub)
    End Sub
End Class
