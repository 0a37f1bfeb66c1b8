''' <summary>The PHR job (five endpoints with the two API key headers) and the MEDIB job.</summary>
Public Class PhrMedibTests
    Private Sub SeedErp(ByVal lUserType As String)
        ResetDatabase(lUserType)
        ' Sets every control row's branchcode to lower-case 'b1', or inserts a row if control is
        ' empty; the party's FirmId is then expected as 'B1'.
        Query("update control set branchcode = 'b1'; insert into control (branchcode, compname1, keimedcode) select 'b1', 'Dist', '0' where not exists (select 1 from control)")
        Query("insert into acm (code, slcd, name, address, mobile, status) values (1, 'CL', 'Apex Pharma', 'Main Rd', '900', '')")
        Query("insert into acmextra (code, slcd, city, pin) values (1, 'CL', 'Pune', '411001')")
        Query("insert into master (code, slcd, name) values (8, 'SM', 'Raj'), (9, 'IC', 'Tablet')")
        Query("insert into company (code, name) values (7, 'Cipla')")
        Query("insert into item (code, name, compcode, itemcat, pack, barcode, hsncode, mrp, prate, srate, clqty, sscm1, sscm2, add_sc, cgst, sgst, igst) values (11, 'Paracip', 7, 9, '10s', 'B11', '3004', 20.5, 12, 15, 40, 10, 1, 'Q', 6, 6, 12)")
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt) values (1, 501, 'CL', 'SB', 1000, 400, '2026-11-02')")
    End Sub

    <Fact>
    Public Sub Sync_SendsPhrPartiesProductsSalesmenSchemesAndOutstanding()
        SeedErp("PHR")
        ' For PHR, userid holds the distributor key, token holds the service URL and authtoken
        ' holds the token.
        Query("insert into tpsettings (tpname, userid, token, authtoken, mapby) values ('PHR', 'phr-distributor-key', 'http://phr.test', 'phr-token', 'N')")
        WithForm(Sub(f) Sync(f))
        Dim lParty = Received("PHR", "GetParty")(0)
        ' FirmId is control's branchcode 'b1' upper-cased, and PartyCode is the account code.
        Assert.Equal("B1|Apex Pharma|1", String.Join("|", {"FirmId", "PartyName", "PartyCode"}.Select(Function(k) lParty(k).ToString)))
        Assert.Equal("11", Received("PHR", "GetProducts")(0)("ProductCode").ToString)
        Assert.Equal("8", Received("PHR", "GetSalesmans")(0)("SalesmanCode").ToString)
        ' The scheme is sscm1 and sscm2 as 10.00+1.00, with no brackets, unlike MEDSMART.
        Assert.Equal("10.00+1.00", Received("PHR", "GetSchemes")(0)("Scheme").ToString)
        ' TotalBalance is the bill's osamt of 400, with two decimals.
        Assert.Equal("501|400.00", String.Join("|", {"InvoiceNo", "TotalBalance"}.Select(Function(k) Received("PHR", "Outstanding")(0)(k).ToString)))
        Assert.Equal(40D, CDec(Query("select qtyphr from itemapisync").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_WithWrongPhrKeyLogsAndMarksNothing()
        SeedErp("PHR")
        ' Only the distributor key in userid is wrong; the URL and token match the passing test.
        Query("insert into tpsettings (tpname, userid, token, authtoken, mapby) values ('PHR', 'wrong-key', 'http://phr.test', 'phr-token', 'N')")
        WithForm(Sub(f) Sync(f))
        ' The customer and item calls each meet the refusal and each writes its own 401 log.
        Assert.Contains("Unauthorized", ErrLog("ErrlogPHR_Cust3_401.txt"))
        Assert.Contains("Unauthorized", ErrLog("ErrlogPHR_Item3_401.txt"))
        Assert.False(Directory.Exists(Path.Combine(Application.StartupPath, "partnerdata", "PHR")))
        ' No stock is recorded for PHR after the refusals.
        Assert.True(IsDBNull(Query("select qtyphr from itemapisync").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_SendsMedibProductsFromSettingsEnteredInItsPanel()
        SeedErp("MEDIB")
        WithForm(Sub(f)
                     ' The MEDIB panel shows because the database was reset with user type MEDIB.
                     Assert.True(f.Gb_MEDIB.Visible)
                     ' The URL and key are typed into the panel and saved before Sync, so the run
                     ' uses what Save stored.
                     f.txt_MEDIBURL.Text = "http://medib.test"
                     f.txtMEDIBAuthToken.Text = "medib-key"
                     f.btn_SaveSettings.PerformClick()
                     Sync(f)
                 End Sub)
        Dim lProduct = Assert.Single(Received("MEDIB", "productInventory"))
        ' Qty is clqty 40 with two decimals, Category is the name of master row 9 and HSNCode
        ' comes from hsncode.
        Assert.Equal("11|Paracip|40.00|10.00+1.00|20.50|Tablet|3004", String.Join("|", {"Code", "Name", "Qty", "Scheme", "Mrp", "Category", "HSNCode"}.Select(Function(k) lProduct(k).ToString)))
        Assert.Equal(40D, CDec(Query("select qtymedib from itemapisync").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_SendsOnlyTheChangedMedibItemPastTheFirstBatch()
        SeedErp("MEDIB")
        ' Here the MEDIB URL is in websync and token is empty.
        Query("insert into tpsettings (tpname, websync, token, authtoken, mapby) values ('MEDIB', 'http://medib.test', '', 'medib-key', 'N')")
        ' 2001 items were sent before; only the last by code has changed since.
        Query("insert into item (code, name, clqty) select g, 'Item ' || g, 5 from generate_series(1001, 3000) g")
        ' Records every item's current stock as already sent, so no item differs yet.
        Query("insert into itemapisync (itemc, qtymedib) select code, clqty from item")
        ' Only item 3000 now differs, with 6 against the 5 recorded; in code order it is the
        ' 2001st item, past a first batch of 2000.
        Query("update item set clqty = 6 where code = 3000")
        WithForm(Sub(f) Sync(f))
        ' Exactly one product is sent: the change is found beyond the first batch, and unchanged
        ' items are not sent again.
        Assert.Equal("3000", Assert.Single(Received("MEDIB", "productInventory"))("Code").ToString)
    End Sub
End Class
