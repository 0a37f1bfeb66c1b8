''' <summary>The KEIMD job (four endpoints with ?key=) and the MEDLEY job.</summary>
Public Class KeimdMedleyTests
    ''' <summary>
    ''' Builds one branch-B1 dataset shared by the KEIMD and MEDLEY tests: control's keimedcode '55'
    ''' becomes the partner code, item 11 has itemcat 9, the same code as master row 9 ('IC',
    ''' 'Tablet'), and bill 501 is tied to order K77 through pordercount's purvno, purvdt and
    ''' purvtype.
    ''' </summary>
    Private Sub SeedErp(ByVal lUserType As String)
        ResetDatabase(lUserType)
        Query("insert into control (branchcode, compname1, keimedcode) values ('B1', 'City Distributors', '55')")
        ' Account 55 has the partner code's number but is of another branch, so it is never sent.
        Query("insert into acm (code, slcd, name, altercode, address, mobile, branchcode, status, crlimitlock) values (1, 'CL', 'Apex Pharma', 'A1', 'Main Rd', '900', 'B1', '', 30), (55, 'CL', 'Other Branch', '', '', '', 'B9', '', 0)")
        Query("insert into master (code, slcd, name, mobile, pwd, altercode, branchcode, status) values (8, 'SM', 'Raj', '98', 'pw', 'R8', 'B1', ''), (9, 'IC', 'Tablet', '', '', '', '', '')")
        Query("insert into companygroup (code, name) values (3, 'Cipla Group')")
        Query("insert into company (code, name, compgroup) values (7, 'Cipla', 3)")
        Query("insert into item (code, name, compcode, itemcat, pack, barcode, hsncode, mrp, prate, srate, clqty, sscm1, sscm2, cgst, sgst, igst, box) values (11, 'Paracip', 7, 9, '10s', 'B11', '3004', 20.5, 12, 15, 40, 10, 1, 6, 6, 12, 10)")
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt, duedate) values (1, 501, 'CL', 'SB', 1000, 400, '2026-11-02', '2026-12-02')")
        Query("insert into pordercount (ordno, purvno, purvdt, purvtype, ordtype, custordno) values ('77', 501, '2026-11-02', 'SB', 'KEI', 'K77')")
    End Sub

    <Fact>
    Public Sub Sync_SendsKeimdCustomersProductsSalesmenAndOutstandingAndMarksThem()
        SeedErp("KEIMD")
        ' For KEIMD the service URL sits in token and the key in authtoken, and mapby is 'N',
        ' unlike the MEDLEY test, whose panel saves 'Y'.
        Query("insert into tpsettings (tpname, token, authtoken, mapby) values ('KEIMD', 'http://keimd.test/api', 'keimd-key', 'N')")
        WithForm(Sub(f) Sync(f))
        Dim lCustomer = Assert.Single(Received("KEIMD", "SyncCustomer"))
        ' Only account 1 is sent, because account 55 is in branch B9; the 55 here comes from
        ' control's keimedcode, not from an account.
        Assert.Equal("55|1|Apex Pharma", String.Join("|", {"partnercode", "customerid", "customername"}.Select(Function(k) lCustomer(k).ToString)))
        Assert.Equal("11|40", String.Join("|", {"itemid", "stock"}.Select(Function(k) Assert.Single(Received("KEIMD", "SyncProduct"))(k).ToString)))
        Assert.Equal("98|8", String.Join("|", {"username", "salesmanid"}.Select(Function(k) Assert.Single(Received("KEIMD", "SyncSalesman"))(k).ToString)))
        Assert.Equal("501", Assert.Single(Received("KEIMD", "syncoutstandingDetails"))("InvoiceNum").ToString)
        ' Ordered by code, "K|" means account 1 got mark K and account 55, never sent, kept a null
        ' mark that isnull turns into an empty string.
        Assert.Equal("K|", String.Join("|", Query("select isnull(syncmark, '') from acm order by code").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Assert.Equal("K", Query("select syncmark from master where code = 8").Rows(0)(0))
        ' The stock sent, clqty 40, is recorded in itemapisync's qtykeimed column.
        Assert.Equal(40D, CDec(Query("select qtykeimed from itemapisync").Rows(0)(0)))
        ' The bill's osamt of 400 is copied into osamtkeimd once its outstanding row is sent.
        Assert.Equal(400D, CDec(Query("select osamtkeimd from billost").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_SendsEveryKeimdInvoiceOfAPagesLastCustomer()
        SeedErp("KEIMD")
        Query("insert into tpsettings (tpname, token, authtoken, mapby) values ('KEIMD', 'http://keimd.test/api', 'keimd-key', 'N')")
        ' Customer 1 has 701 invoices and customer 55 has 400, more than one 1000-row page.
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt) select case when g <= 700 then 1 else 55 end, 1000 + g, 'CL', 'SB', 10, 10, '2026-11-02' from generate_series(1, 1100) g")
        ' Each new bill gets its own pordercount row with the same number, date and type, with
        ' order g and customer order 'K' followed by g.
        Query("insert into pordercount (ordno, purvno, purvdt, purvtype, ordtype, custordno) select g, 1000 + g, '2026-11-02', 'SB', 'KEI', 'K' || g from generate_series(1, 1100) g")
        WithForm(Sub(f) Sync(f))
        ' A count of 1101 means no bill is lost where a 1000-row page ends partway through a
        ' customer, and the other-branch account's bills are sent even though the account itself
        ' is not.
        Assert.Equal(1101, Received("KEIMD", "syncoutstandingDetails").Count)
    End Sub

    <Fact>
    Public Sub Sync_WithWrongKeimdKeyLogsAndMarksNothing()
        SeedErp("KEIMD")
        ' This is the same row as in the passing test, but with a key the service refuses.
        Query("insert into tpsettings (tpname, token, authtoken, mapby) values ('KEIMD', 'http://keimd.test/api', 'wrong-key', 'N')")
        WithForm(Sub(f) Sync(f))
        ' The refusal goes to a log file whose name carries the call and the status 401.
        Assert.Contains("Unauthorized", ErrLog("ErrlogKEI_Mst3_401.txt"))
        ' No partnerdata\KEIMD folder may exist after the refused call.
        Assert.False(Directory.Exists(Path.Combine(Application.StartupPath, "partnerdata", "KEIMD")))
        ' Neither accounts nor salesmen may carry a K mark after the refusal.
        Assert.Equal(0, Query("select code from acm where syncmark like '%K%' union all select code from master where syncmark like '%K%'").Rows.Count)
        ' The itemapisync row exists, but its KEIMD quantity stays null.
        Assert.True(IsDBNull(Query("select qtykeimed from itemapisync").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_SendsMedleyCustomersAndProductsAndKeepsTheMapByFiles()
        ' No tpsettings row is inserted here; the panel's Save button writes it, so this also
        ' covers what Save stores for MEDLEY.
        SeedErp("MEDLEY")
        WithForm(Sub(f)
                     f.txt_MedleyUrl.Text = "http://medley.test"
                     f.txt_MedleyId.Text = "MED-77"
                     f.btn_SaveSettings.PerformClick()
                     Sync(f)
                 End Sub)
        ' Unlike KEIMD, both accounts are sent in code order, including account 55 of branch B9.
        Assert.Equal({"1", "55"}, Received("MEDLEY", "get-customer").Select(Function(r) r("Code").ToString))
        ' Values come back with two decimals (mrp 20.5 as 20.50, igst 12 as 12.00), and the
        ' category is the name of master row 9, the item's itemcat.
        Assert.Equal("11|20.50|12.00|Tablet", String.Join("|", {"Code", "Mrp", "Igstper", "Category"}.Select(Function(k) Assert.Single(Received("MEDLEY", "get-product"))(k).ToString)))
        ' Both sent accounts get mark Y.
        Assert.Equal("Y|Y", String.Join("|", Query("select syncmark from acm order by code").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Assert.Equal(40D, CDec(Query("select qtymedley from itemapisync").Rows(0)(0)))
        ' The panel saves MapBy 'Y' for MEDLEY, so the code keeps each request and response.
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(Application.StartupPath, "ErrLog"), "*MEDLEY*"))
    End Sub
End Class
