''' <summary>The MEDSMART job (JSON files over FTP) and the PROMPT job.</summary>
Public Class MedsmartPromptTests
    ''' <summary>
    ''' Seeds two customers and two items where only account 1 and item 11 carry a onemgcode; item
    ''' 11 also has negative stock of -4, and fifo gives it the scheme 10+1.
    ''' </summary>
    Private Sub SeedErp(ByVal lUserType As String)
        ResetDatabase(lUserType)
        Query("insert into acm (code, slcd, name, onemgcode, mobile, email, address, dlno, gstno, status) values (1, 'CL', 'Apex Pharma', 'MG1', '900', 'a@x.in', 'Main Rd', 'DL1', 'G1', ''), (2, 'CL', 'No Code', '', '900', 'b@x.in', '', '', '', '')")
        Query("insert into acmextra (code, slcd, city, custcat, pin) values (1, 'CL', 'Pune', 5, '411001'), (2, 'CL', 'Pune', 5, '411001')")
        Query("insert into master (code, slcd, name, mobile, email, status) values (5, 'CC', 'retail', '', '', ''), (8, 'SM', 'Raj', '98', 'r@x.in', '')")
        Query("insert into company (code, name) values (7, 'Cipla')")
        Query("insert into item (code, name, compcode, pack, onemgcode, mrp, prate, srate, clqty, sscm1, sscm2, minqty, maxqty) values (11, 'Paracip', 7, '10s', 'ONE11', 20, 12, 15, -4, 10, 1, 1, 9), (12, 'No Code', 7, '1s', '', 20, 12, 15, 3, 0, 0, 0, 0)")
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt, duedate) values (1, 501, 'CL', 'SB', 1000, 400, '2026-11-02', '2026-12-02')")
        Query("insert into fifo (itemc, psrlno, scm1, scm2) values (11, 1, 10, 1)")
    End Sub

    ''' <summary>
    ''' The FTP address goes in token, the login in userid and the password in pword; the password
    ''' is pasted into the SQL text so each test can pick a right or wrong one.
    ''' </summary>
    Private Sub SeedMedsmart(ByVal lPassword As String)
        SeedErp("MEDSMART")
        Query("insert into tpsettings (tpname, storeid, token, userid, pword, balqtytype, minorderamt, leastlevel, mapby) values ('MEDSMART', 'S1', 'ftp://127.0.0.1:12121', 'medsmart', '" & lPassword & "', 10, 0, 0, 'N')")
    End Sub

    <Fact>
    Public Sub Sync_UploadsMedsmartStockItemPriceAndMemberFiles()
        SeedMedsmart("medsmart-pass")
        WithForm(Sub(f) Sync(f))
        ' Item 11's stock of -4 is sent as 0 in the Stock file.
        Dim lStock = Assert.Single(FtpFiles("Stock"))("Product")(0)
        Assert.Equal("S1|11|0", String.Join("|", {"Store_ID", "Code", "Closing_Stock"}.Select(Function(k) lStock(k).ToString)))
        ' Only the item with a onemgcode appears; its scheme is sscm1 and sscm2, each with two
        ' decimals, inside brackets.
        Assert.Equal("ONE11|[10.00+1.00]", String.Join("|", {"MLPL_Code", "Scheme"}.Select(Function(k) Assert.Single(FtpFiles("Item"))("Product")(0)(k).ToString)))
        Assert.Equal("16.50", Assert.Single(FtpFiles("Price"))("Price")(0)("Distributor_Sale_Price").ToString)
        ' There is one Member file with one customer: account 2, which has no onemgcode, is left
        ' out.
        Dim lMember = Assert.Single(Assert.Single(FtpFiles("Member"))("Customer"))
        ' The member code is the onemgcode, not the account code, and the pincode comes from
        ' acmextra.
        Assert.Equal("MG1|Apex Pharma|IN|R|411001", String.Join("|", {"Code", "Name", "Country", "Panel", "Pincode"}.Select(Function(k) lMember(k).ToString)))
        Assert.Equal("M", Query("select syncmark from acm where code = 1").Rows(0)(0))
        ' The recorded quantity is the raw -4, not the 0 written to the Stock file.
        Assert.Equal(-4D, CDec(Query("select qtymedsmart from itemapisync where itemc = 11").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_UploadsEveryMedsmartMemberAcrossPages()
        SeedMedsmart("medsmart-pass")
        ' 2001 members fill more than one 2000-row file; as text, code 5 would sort after 2999.
        Query("insert into acm (code, slcd, name, onemgcode, mobile, email, status) select g, 'CL', 'C' || g, 'MG' || g, '900', 'c@x.in', '' from generate_series(1001, 2999) g union all select 5, 'CL', 'Five', 'MG5', '900', 'c@x.in', ''")
        Query("insert into acmextra (code, slcd, city, custcat, pin) select code, 'CL', 'Pune', 5, '411001' from acm where code = 5 or code > 1000")
        WithForm(Sub(f) Sync(f))
        ' Code 5 goes in the first file, with the codes above it.
        Assert.Contains(FtpFiles("Member"), Function(j) j("Customer").Any(Function(c) c("Code").ToString = "MG5") AndAlso j("Customer").Any(Function(c) c("Code").ToString = "MG1001"))
    End Sub

    <Fact>
    Public Sub Sync_WithWrongFtpPasswordLogsAndMarksNothing()
        SeedMedsmart("wrong")
        WithForm(Sub(f) Sync(f))
        ' A refused FTP login leaves a log whose name starts with ErrlogMEDSMART.
        Assert.NotEmpty(Directory.GetFiles(Path.Combine(Application.StartupPath, "ErrLog"), "ErrlogMEDSMART*"))
        Assert.Empty(FtpFiles("Stock"))
        ' No account gets mark M, and item 11's quantity stays null after the failed login.
        Assert.Equal(0, Query("select code from acm where syncmark like '%M%'").Rows.Count)
        Assert.True(IsDBNull(Query("select qtymedsmart from itemapisync where itemc = 11").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_SendsPromptCompanionsProductsStocksSalesmenOutstandingAndSchemes()
        SeedErp("PROMPT")
        ' For PROMPT the service URL is read from websync rather than from token.
        Query("insert into tpsettings (tpname, token, authtoken, userid, mapby, storeid, websync) values ('PROMPT', 'prompt-key', 'dev-key', 'prompt-user', 'N', 'dev-id', 'http://prompt.test')")
        WithForm(Sub(f) Sync(f))
        ' Both accounts are sent, including account 2, which MEDSMART skips for lacking a
        ' onemgcode.
        Assert.Equal({"1", "2"}, Received("PROMPT", "Companions").Select(Function(r) r("Code").ToString))
        ' Unlike the MEDSMART Stock file, the negative closing stock of -4 is sent as it is.
        Assert.Equal("11|-4.00", String.Join("|", {"ProductCode", "Closing"}.Select(Function(k) Received("PROMPT", "Products")(0)(k).ToString)))
        Assert.NotEmpty(Received("PROMPT", "Stocks"))
        Assert.Equal("8", Assert.Single(Received("PROMPT", "Salesmen"))("UserCode").ToString)
        ' Every run marks all open bills again, so the outstanding and the schemes go on each run.
        Assert.Equal({"501|400.00|600.00", "501|400.00|600.00"}, Received("PROMPT", "Outstanding").Select(Function(r) r("DocumentNumber").ToString & "|" & r("PendingAmount").ToString & "|" & r("AdjustedAmount").ToString))
        ' Pending 400.00 is the bill's osamt, and adjusted 600.00 is acamt 1000 less osamt 400;
        ' the pair appears twice because two runs happen.
        Assert.Equal("11", Received("PROMPT", "SchemeOffers")(0)("ProductCode").ToString)
        ' Both accounts get mark P, and salesman 8 gets it too.
        Assert.Equal("P|P", String.Join("|", Query("select syncmark from acm order by code").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
        Assert.Equal("P", Query("select syncmark from master where code = 8").Rows(0)(0))
        Assert.Equal(400D, CDec(Query("select osamtprompt from billost").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_SendsEveryPromptBillAndSchemeOfAPagesLastCustomerAndProduct()
        SeedErp("PROMPT")
        Query("insert into tpsettings (tpname, token, authtoken, userid, mapby, storeid, websync) values ('PROMPT', 'prompt-key', 'dev-key', 'prompt-user', 'N', 'dev-id', 'http://prompt.test')")
        ' Customer 1 has 1501 bills and customer 2 has 600; product 11 has 1501 fifo schemes and
        ' product 12 has 600: each more than one 2000-row page.
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt) select case when g <= 1500 then 1 else 2 end, 1000 + g, 'CL', 'SB', 10, 10, '2026-11-02' from generate_series(1, 2100) g")
        ' The fifo rows get psrlno 2 to 2101; item 11 also has the seeded row, so 1501 plus 600
        ' make 2101 schemes.
        Query("insert into fifo (itemc, psrlno, scm1, scm2) select case when g <= 1500 then 11 else 12 end, 1 + g, 10, 1 from generate_series(1, 2100) g")
        WithForm(Sub(f) Sync(f))
        ' Every run sends them all again, the timer's and the pressed one.
        Assert.Equal(2 * 2101, Received("PROMPT", "Outstanding").Count)
        Assert.Equal(2 * 2101, Received("PROMPT", "SchemeOffers").Count)
    End Sub
End Class
