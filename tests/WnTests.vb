''' <summary>The WN job: a token from the fixed host, then stocks, customers, salesmen and invoices.</summary>
Public Class WnTests
    ''' <summary>
    ''' Builds the WN fixture on an emptied database. The secret goes into tpsettings.authtoken. The
    ''' two passing tests give one holding &amp;, # and +, and the refused test gives a different
    ''' value.
    ''' </summary>
    Private Sub Seed(ByVal lSecret As String)
        ResetDatabase("WN")
        ' Items come from the admin database, less 10 percent, and only the central sale unit's accounts go.
        Query("insert into tpsettings (tpname, token, authtoken, userid, pword, mapby, admindbname, stocklessper) values ('WN', 'wn-client', '" & lSecret & "', 'wn-user', 'wn-pass', 'N', 'AlnodorHO', 10)")
        Query("insert into modulename (mcaption, str1) values ('CENTRALSALEUNIT', 'CSU')")
        Query("insert into control (branchcode, compname1, keimedcode) values ('B1', 'City Distributors', '0')")
        Query("insert into acm (code, slcd, name, address, mobile, telephone, crlimit, crlimitlock, sman, status) values (1, 'CL', 'Apex Pharma', 'Main Rd', '900', '020', 5000, 30, 8, ''), (2, 'CL', '~Cash', '', '', '', 0, 0, 0, ''), (3, 'CL', 'Other Unit', '', '', '', 0, 0, 0, '')")
        ' Accounts 1 and 2 get altercodes CSU1 and CSU2, and account 3 gets OTH3. The tests expect
        ' account 3 to stay out of the customer upload and unmarked.
        Query("update acm set altercode = case when code = 3 then 'OTH3' else 'CSU' || code end")
        ' Salesman 8 is the one named in account 1's sman column, and he is the single salesman
        ' expected.
        Query("insert into master (code, slcd, name, mobile, status, altercode) values (8, 'SM', 'Raj', '98', '', 'CSU8')")
        Query("insert into company (code, name) values (7, 'Cipla')")
        ' Worked numbers: clqty 40 less stocklessper 10 gives the posted qty 36. sscm1 10 and
        ' sscm2 1 give the offer 10.00 + 1.00. strength5 is read back as the expiry date.
        Query("insert into item (code, name, compcode, pack, mrp, prate, srate, clqty, sscm1, sscm2, cgst, sgst, igst, strength5) values (11, 'Paracip', 7, '10s', 20.5, 12, 15, 40, 10, 1, 6, 6, 12, '2027-08-01')")
        ' Bill 502 belongs to account 2 and has no due date, and only bill 501 is expected in the
        ' invoice upload.
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt, duedate) values (1, 501, 'CL', 'SB', 1000, 400, '2026-11-02', '2026-12-02'), (2, 502, 'CL', 'SB', 10, 10, '2026-11-02', null)")
        ' The counter file is written inside ErrLog, so the folder has to exist first.
        Directory.CreateDirectory(Path.Combine(Application.StartupPath, "ErrLog"))
        ' The invoice upload runs when the code's own counter reaches 7.
        File.WriteAllText(Path.Combine(Application.StartupPath, "ErrLog", "WNOutStanding.txt"), "6")
    End Sub

    <Fact>
    Public Sub Sync_SendsStocksCustomersSalesmenAndInvoicesWithTheToken()
        Seed("wn&secret#+")
        WithForm(Sub(f)
                     Sync(f)
                 End Sub)
        Dim lStock = Assert.Single(Received("WN", "stocks"))
        ' The fields are joined in a fixed order, so one string checks the distributor id, item
        ' code, expiry, offer and reduced quantity together.
        Assert.Equal("wn-user|11|2027-08-01|10.00 + 1.00|36", String.Join("|", {"distributorId", "pcode", "expiryDate", "offer", "qty"}.Select(Function(k) lStock(k).ToString)))
        Assert.Equal({"1", "2"}, Received("WN", "customers").Select(Function(r) r("ccode").ToString))
        ' The main telephone goes when there is no second one.
        Assert.Equal("020", Received("WN", "customers")(0)("phone").ToString)
        Assert.Equal("8", Assert.Single(Received("WN", "salesmans"))("id").ToString)
        Dim lInvoice = Assert.Single(Received("WN", "invoice"))
        ' Both sides are upper-cased, so letter case is not compared. The bill date carries a
        ' midnight time, and pAmt is the 400 outstanding with two decimals.
        Assert.Equal("1|501|2026-11-02T00:00:00|400.00|City Distributors".ToUpper, String.Join("|", {"code", "billNumber", "billDate", "pAmt", "distributorname"}.Select(Function(k) lInvoice(k).ToString)).ToUpper)
        ' Accounts 1 and 2 are marked W after being sent, and account 3 keeps no mark.
        Assert.Equal("W|W|", String.Join("|", Query("select isnull(syncmark, '') from acm order by code").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Assert.Equal("W", Query("select syncmark from master").Rows(0)(0))
        ' The stock snapshot keeps the full 40, not the 36 that was posted.
        Assert.Equal(40D, CDec(Query("select qtywn from itemapisync").Rows(0)(0)))
        Assert.Equal(400D, CDec(Query("select osamtwn from billost where vno = 501").Rows(0)(0)))
        Assert.Equal(Now.Date, CDate(Query("select dt1 from modulename where mcaption = 'WN_ITEM'").Rows(0)(0)).Date)
        ' The item run's day is stored in its own row only.
        Assert.True(IsDBNull(Query("select dt1 from modulename where mcaption = 'CENTRALSALEUNIT'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_SendsEveryInvoiceOfAPagesLastCustomer()
        Seed("wn&secret#+")
        ' Customer 1 has 1501 invoices and customer 3 has 600, more than one 2000-row page.
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt, duedate) select case when g <= 1500 then 1 else 3 end, 1000 + g, 'CL', 'SB', 10, 10, '2026-11-02', '2026-12-02' from generate_series(1, 2100) g")
        WithForm(Sub(f) Sync(f))
        ' 2101 is customer 1's 1501 bills plus customer 3's 600, so no bill may be lost where a
        ' page ends.
        Assert.Equal(2101, Received("WN", "invoice").Count)
    End Sub

    <Fact>
    Public Sub Sync_WithRefusedTokenRequestLogsAndPostsNothing()
        Seed("wrong-secret")
        WithForm(Sub(f) Sync(f))
        Assert.Contains("invalid_grant", ErrLog("Errlog_WN_Info_401.txt"))
        ' No partnerdata folder for WN means nothing was posted after the token was refused.
        Assert.False(Directory.Exists(Path.Combine(Application.StartupPath, "partnerdata", "WN")))
        Assert.Equal("", Query("select isnull(syncmark, '') from acm where code = 1").Rows(0)(0))
    End Sub
End Class
