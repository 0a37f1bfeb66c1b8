''' <summary>The AIOCD job: six kinds of '|' text, deflated, reach the fixed host.</summary>
Public Class AiocdTests
    ''' <summary>
    ''' Fills one customer, one cash account, an area and a salesman, two salts of one item, two
    ''' bills and one scheme row; every test starts from it with its own password.
    ''' </summary>
    Private Sub Seed(ByVal lPassword As String)
        ResetDatabase("AIOCD")
        Query("insert into tpsettings (tpname, storeid, userid, pword, mapby) values ('AIOCD', 'DEV1', 'USER1', '" & lPassword & "', 'N')")
        ' The pipe in Apex|Pharma checks that names lose their '|' before being sent, since '|'
        ' separates the fields.
        Query("insert into acm (code, slcd, name, altercode, address, mobile, dlno, gstno, status, area) values (1, 'CL', 'Apex|Pharma', 'A1', 'Main Rd', '900', 'DL1', 'G1', '', 4), (2, 'CL', '~Cash', '', '', '', '', '', '*', 0)")
        Query("insert into acmextra (code, slcd, city, pin) values (1, 'CL', 'Pune', '411001')")
        Query("insert into master (code, slcd, name, mobile, status) values (4, 'AR', 'Camp', '', ''), (8, 'SM', 'Raj', '98', 'A')")
        Query("insert into salt (code, name) values (1, 'Paracetamol'), (2, 'Caffeine')")
        Query("insert into item (code, name, pack, barcode, box, itcase, mrp, prate, srate, clqty, saltcode, saltcode1) values (11, 'Paracip', '10s', 'B11', 10, 100, 20.5, 12, 15, 40, 1, 2)")
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt, duedate) values (1, 501, 'CL', 'SB', 1000, 400, '2026-11-02', '2026-12-02'), (2, 502, 'CL', 'SB', 50, 50, '2026-11-03', null)")
        Query("insert into fifo (itemc, psrlno, scm1, scm2) values (11, 1, 10, 1)")
    End Sub

    <Fact>
    Public Sub Sync_SendsSixKindsOnceADayAndChangesAgain()
        ' The password holds &, # and + to check that it reaches the host intact.
        Seed("PASS&1#+")
        WithForm(Sub(f)
                     Sync(f)
                     ' Received keeps every row sent to the host across syncs, so later counts in
                     ' this test include the first run's rows.
                     Assert.Equal({"1", "2"}, Received("AIOCD", "Customers").Select(Function(r) r("Code").ToString))
                     Dim lCustomer = Received("AIOCD", "Customers")(0)
                     ' Deleted is FALSE for customer 1, whose status is blank; its area name Camp
                     ' comes from the master row with code 4.
                     Assert.Equal("1|A1|ApexPharma|Main Rd|Pune|Camp|411001|900|DL1|G1|FALSE", String.Join("|", {"Code", "CompanionCode", "Name", "Address1", "City", "Area", "Pincode", "Cell", "DrugLic1", "GSTN", "Deleted"}.Select(Function(k) lCustomer(k).ToString)))
                     Dim lProduct = Assert.Single(Received("AIOCD", "Products"))
                     ' Content joins the names of saltcode and saltcode1 in order; prices come
                     ' back with two decimals.
                     Assert.Equal("11|B11|10|100|Paracetamol,Caffeine|20.50|12.00|15.00", String.Join("|", {"Code", "FavCode", "BoxPack", "CasePack", "Content", "MRP", "PTS", "PTR"}.Select(Function(k) lProduct(k).ToString)))
                     Assert.Equal("11|40.00", String.Join("|", Assert.Single(Received("AIOCD", "Stock")).Properties.Where(Function(p) p.Name = "ProductCode" Or p.Name = "Closing").Select(Function(p) p.Value.ToString)))
                     Assert.Equal("8|Raj|SalesMan|0", String.Join("|", {"UserCode", "UserName", "UserType", "Locked"}.Select(Function(k) Assert.Single(Received("AIOCD", "Salesmen"))(k).ToString)))
                     Dim lBill = Assert.Single(Received("AIOCD", "Outstanding"))
                     Assert.Equal("1|501|02-Nov-2026|400.00|02-Dec-2026", String.Join("|", {"CustomerCode", "DocumentNumber", "DocumentDate", "PendingAmount", "DueDate"}.Select(Function(k) lBill(k).ToString)))
                     Assert.Equal(2, Received("AIOCD", "SchemeOffers").Count)
                     Assert.Equal("11|10.00|1.00", String.Join("|", {"ProductCode", "Quantity", "FreeQuantity"}.Select(Function(k) Received("AIOCD", "SchemeOffers")(0)(k).ToString)))
                     ' A sent customer or salesman gets syncmark A, and the sent stock and pending
                     ' amount are stored so the next run can compare against them.
                     Assert.Equal("A", Query("select syncmark from acm where code = 1").Rows(0)(0))
                     Assert.Equal("A", Query("select syncmark from master where code = 8").Rows(0)(0))
                     Assert.Equal(40D, CDec(Query("select qtyaiocd from itemapisync").Rows(0)(0)))
                     Assert.Equal(400D, CDec(Query("select osamttpsync from billost where vno = 501").Rows(0)(0)))

                     ' Clearing customer 1's syncmark would make it eligible again, while stock
                     ' and the bill's pending amount change.
                     Query("update item set clqty = 30; update billost set osamt = 100 where vno = 501; update acm set syncmark = '' where code = 1")
                     Sync(f)
                     ' Customers and products stay at their first-run counts, so they go once a
                     ' day even when unmarked; stock and outstanding are sent again with the new
                     ' values 30 and 100 only.
                     Assert.Equal(2, Received("AIOCD", "Customers").Count)
                     Assert.Single(Received("AIOCD", "Products"))
                     Assert.Equal({"40.00", "30.00"}, Received("AIOCD", "Stock").Select(Function(r) r("Closing").ToString))
                     Assert.Equal({"400.00", "100.00"}, Received("AIOCD", "Outstanding").Select(Function(r) r("PendingAmount").ToString))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Sync_PagesSendEveryCustomerAndEveryBillOfAPagesLastCustomer()
        Seed("PASS&1#+")
        ' 3002 customers fill more than one 3000-row page; as text, code 5 would sort after 3999.
        Query("insert into acm (code, slcd, name, status) select g, 'CL', 'C' || g, '' from generate_series(1001, 3999) g union all select 5, 'CL', 'Five', ''")
        ' Customer 1 has 401 bills and customer 5 has 200, more than one 500-bill page.
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt) select case when g <= 400 then 1 else 5 end, 1000 + g, 'CL', 'SB', 10, 10, '2026-11-02' from generate_series(1, 600) g")
        Query("insert into modulename (mcaption, dt1, dt2) values ('AIOCDLastSyncDt', '2026-01-01', '2026-01-01'), ('OTHER', null, null)")
        WithForm(Sub(f) Sync(f))
        ' The run dates are stored in the AIOCDLastSyncDt row only.
        Assert.Equal(0, Query("select mcaption from modulename where mcaption = 'OTHER' and (dt1 is not null or dt2 is not null)").Rows.Count)
        ' 2999 generated codes plus 5, 1 and 2 make 3002 distinct customers.
        Assert.Equal(3002, Received("AIOCD", "Customers").Select(Function(r) r("Code").ToString).Distinct.Count)
        ' 600 generated bills plus bill 501 make 601; bill 502 of the cash account is not
        ' expected, as in the first test.
        Assert.Equal(601, Received("AIOCD", "Outstanding").Count)
        Assert.Equal(601, CInt(Query("select count(*) from billost where osamttpsync = osamt").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Sync_WithBlankSettingsLogsAndSendsNothing()
        Seed("")
        WithForm(Sub(f) Sync(f))
        Assert.Equal("UserId & Password Can't be blank.", ErrLog("Errlog_AIOCD.txt"))
        ' Blank credentials stop the run before any partner data folder is written.
        Assert.False(Directory.Exists(Path.Combine(Application.StartupPath, "partnerdata", "AIOCD")))
    End Sub

    <Fact>
    Public Sub Sync_WithWrongPasswordLogsAndMarksNothing()
        Seed("WRONG")
        WithForm(Sub(f) Sync(f))
        ' A rejected password leaves one log per kind, named after the kind and the HTTP status
        ' 401.
        Assert.Contains("Unauthorized", ErrLog("Errlog_Cust3_401.txt"))
        Assert.NotNull(ErrLog("Errlog_Stock3_401.txt"))
        Assert.Equal(0, Query("select code from acm where syncmark like '%A%' union all select code from master where syncmark like '%A%'").Rows.Count)
        ' After a failed send the stored pending amount is either still null or the marker -999.
        Assert.True(IsDBNull(Query("select osamttpsync from billost where vno = 501").Rows(0)(0)) OrElse Query("select osamttpsync from billost where vno = 501").Rows(0)(0) = -999D)
    End Sub
End Class
