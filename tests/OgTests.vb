''' <summary>The OG job: login, client info, then customers, products, salesmen and invoices.</summary>
Public Class OgTests
    ''' <summary>
    ''' The password is pasted into the SQL text; authtoken starts empty and storeid is not set, so
    ''' the run must fill both from the login and client-info calls.
    ''' </summary>
    Private Sub Seed(ByVal lPassword As String)
        ResetDatabase("OG")
        Query("insert into tpsettings (tpname, token, userid, pword, authtoken, mapby) values ('OG', 'http://og.test', 'og@dist.in', '" & lPassword & "', '', 'N')")
        Query("insert into acm (code, slcd, name, trimname, altercode, address, mobile, dlno, statecode, crlimitlock, crlimit, maxosamt, status, dlexpiry) values " &
              "(1, 'CL', 'Apex Pharma', 'APEX', 'A1', 'Main Rd', '900', 'DL1', 'MH', 30, 5000, 0, '', null)")
        Query("insert into master (code, slcd, name, trimname, mobile, pwd, status) values (8, 'SM', 'Raj', 'RAJ', '98', 'raj-pw', '')")
        Query("insert into company (code, name) values (7, 'Cipla')")
        Query("insert into item (code, name, compname, compcode, pack, mrp, prate, srate, costrate, clqty, sscm1, sscm2, box, maxinvqty) values (11, 'Paracip', 'Cipla', 7, '10s', 20.5, 12, 15, 11, 40, 10, 1, 10, 0)")
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt, duedate) values (1, 501, 'CL', 'SB', 1000, 400, '2026-11-02', '2026-12-02')")
        Query("insert into salepurchase1 (vno, vdt, vtyp, gstvno, amt, noofitem) values (501, '2026-11-02', 'SB', 'GST/501', 1000, 2)")
    End Sub

    <Fact>
    Public Sub Sync_LogsInAndSendsCustomersProductsSalesmenAndInvoices()
        Seed("og-pass")
        WithForm(Sub(f) Sync(f))
        ' After login, storeid holds 4501 and authtoken starts with "og-"; only the token's first
        ' three letters are compared, and they are mapped to a fixed label.
        Assert.Equal("4501|Bearer-token", Query("select storeid, left(authtoken, 3) from tpsettings").Rows.Cast(Of DataRow).Select(Function(r) r(0) & "|" & If(r(1) = "og-", "Bearer-token", r(1))).Single)
        Dim lChemist = Assert.Single(Received("OG", "CustomerSync"))
        ' The chemist name joins altercode and name with " - ", and the null dlexpiry is sent as
        ' 01-Jan-1900.
        Assert.Equal("4501|A1 - Apex Pharma|1|01-Jan-1900|1", String.Join("|", {"StockistID", "Chemist_Legal_Name", "ChemistCode", "DLExpiry", "allowCredit"}.Select(Function(k) lChemist(k).ToString)))
        Dim lProduct = Assert.Single(Received("OG", "ProductSync"))
        Assert.Equal("11", lProduct("Stk_Prod_code").ToString)
        ' The stock goes as a nested object whose Qty is clqty 40.
        Assert.Equal(40, CInt(lProduct("stock")("Qty")))
        ' The salesman's own password goes, not one built from the login name.
        Assert.Equal("RAJ8|raj-pw", String.Join("|", {"Login_Name", "password"}.Select(Function(k) Assert.Single(Received("OG", "SalesmanSync"))(k).ToString)))
        ' The invoice number sent is the gstvno of salepurchase1 row 501, which matches bill 501.
        Assert.Equal("GST/501", Assert.Single(Received("OG", "UpdateOGInvoiceNo"))("InvoiceNo").ToString)
        Assert.Equal("O", Query("select syncmark from acm").Rows(0)(0))
        Assert.Equal("O", Query("select syncmark from master").Rows(0)(0))
        Assert.Equal(40D, CDec(Query("select qtyog from itemapisync").Rows(0)(0)))
        ' The OG job records its outstanding in the osamttpsync column: 400, from the bill.
        Assert.Equal(400D, CDec(Query("select osamttpsync from billost").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_WithWrongPasswordLogsAndPostsNothing()
        Seed("wrong")
        WithForm(Sub(f) Sync(f))
        ' The failed login writes its own log, named for the login step and the status 401.
        Assert.Contains("Unauthorized", ErrLog("Errlog_OG_Login_401.txt"))
        Assert.False(Directory.Exists(Path.Combine(Application.StartupPath, "partnerdata", "OG")))
        ' The account's mark stays blank.
        Assert.Equal("", Query("select isnull(syncmark, '') from acm").Rows(0)(0))
    End Sub
End Class
