''' <summary>The ZOMEDS job: customers, inventory and due list reach their three URLs.</summary>
Public Class ZomedsTests
    <Fact>
    Public Sub Sync_SendsCustomersInventoryAndDueListWithEachRowsToken()
        ResetDatabase("ZOMEDS")
        ' Account 1's &, [ and ] are expected back as $, ( and ). Account 2 has no dlno and is
        ' expected to be left out of the customer upload.
        Query("insert into acm (code, slcd, name, address, mobile, dlno, gstno) values (1, 'CL', 'Apex & Sons', 'Main [Rd]', '900', 'DL1', 'G1'), (2, 'CL', 'No Licence', '', '', '', ''), (3, 'CL', 'Care', '', '', 'DL3', '')")
        Query("insert into company (code, name) values (7, 'Cipla')")
        ' Item 12 has a stock of -3 and is expected to be left out of the inventory upload.
        Query("insert into item (code, name, compcode, pack, hsncode, mrp, srate, clqty, sscm1, sscm2, cgst, sgst, igst) values (11, 'Paracip', 7, '10s', '3004', 20.5, 15, 40, 10, 1, 6, 6, 12), (12, 'Minus', 7, '1s', '', 1, 1, -3, 0, 0, 0, 0, 0)")
        ' The bill has no due date, yet the expected Duedate, 02-Nov-2026, is the bill's vdt.
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt, duedate) values (1, 501, 'CL', 'SB', 1000, 400, '2026-11-02', null)")
        WithForm(Sub(f)
                     f.txt_DistIDZO.Text = "D100"
                     f.txt_ItemUrlZO.Text = "http://zomeds.test/inventory"
                     f.txt_ItemTokenZO.Text = "zomeds-inventory-token"
                     f.txt_CustUrlZO.Text = "http://zomeds.test/customer"
                     f.txt_CustTokenZO.Text = "zomeds-customer-token"
                     f.txt_DueUrlZO.Text = "http://zomeds.test/duelist"
                     f.txt_DueTokenZO.Text = "zomeds-duelist-token"
                     ' Saving the form is expected to write three tpsettings rows sharing the
                     ' store id D100, one for each URL and token pair.
                     f.btn_SaveSettings.PerformClick()
                     Assert.Equal(3, Query("select * from tpsettings where tpname like 'ZOMEDS%' and storeid = 'D100'").Rows.Count)
                     Sync(f)
                     Dim lCustomers = Received("ZOMEDS", "customerDetail")
                     Assert.Equal({"1", "3"}, lCustomers.Select(Function(r) CStr(r("Code"))))
                     Assert.Equal("Apex $ Sons", CStr(lCustomers(0)("Name")))
                     Assert.Equal("Main (Rd)", CStr(lCustomers(0)("Address")))
                     Dim lItems = Received("ZOMEDS", "inventory")
                     Assert.Equal("11", CStr(Assert.Single(lItems)("Code")))
                     ' sscm1 10 and sscm2 1 come out as the scheme 10.00,1.00.
                     Assert.Equal("10.00,1.00", CStr(lItems(0)("Scheme")))
                     Assert.Equal(40, CInt(lItems(0)("Qty")))
                     ' The due list is sent whole on every run: the timer's and the pressed one.
                     Assert.Equal({"1|02-Nov-2026", "1|02-Nov-2026"}, Received("ZOMEDS", "outstandingDetail").Select(Function(r) r("Custcode").ToString & "|" & r("Duedate").ToString))
                     ' Accounts 1 and 3 are marked Z after being sent, and account 2 stays
                     ' unmarked.
                     Assert.Equal("Z||Z", String.Join("|", Query("select syncmark from acm order by code").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
                     ' Rows are ordered by item code, so 40.00 is item 11's sent stock and item
                     ' 12's value is empty.
                     Assert.Equal("40.00|", String.Join("|", Query("select qtyzomeds from itemapisync order by itemc").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Sync_SendsTheSecondLicenceAndEveryBillOfADueListPagesLastCustomer()
        ResetDatabase("ZOMEDS")
        ' The three rows are written directly, and each keeps its URL in authtoken and its token
        ' in token.
        Query("insert into tpsettings (tpname, storeid, authtoken, token, mapby) values ('ZOMEDSInventory', 'D100', 'http://zomeds.test/inventory', 'zomeds-inventory-token', 'N'), ('ZOMEDSCustomer', 'D100', 'http://zomeds.test/customer', 'zomeds-customer-token', 'N'), ('ZOMEDSDuelist', 'D100', 'http://zomeds.test/duelist', 'zomeds-duelist-token', 'N')")
        ' Account 1 has a licence only in dlno1, and that licence, DL9, is expected to be sent as
        ' its Dlno.
        Query("insert into acm (code, slcd, name, dlno, dlno1) values (1, 'CL', 'Apex', '', 'DL9'), (2, 'CL', 'Care', 'DL2', '')")
        ' Customer 1 has 400 bills and customer 2 has 200, more than one 500-bill page.
        Query("insert into billost (acno, vno, slcd, vtype, acamt, osamt, vdt) select case when g <= 400 then 1 else 2 end, g, 'CL', 'SB', 10, 10, '2026-11-02' from generate_series(1, 600) g")
        WithForm(Sub(f) Sync(f))
        Assert.Equal({"1|DL9", "2|DL2"}, Received("ZOMEDS", "customerDetail").Select(Function(r) r("Code").ToString & "|" & r("Dlno").ToString))
        ' Bill numbers are counted with Distinct because the due list can arrive more than once in
        ' a sync. All 200 of customer 2's bills must still appear.
        Assert.Equal(200, Received("ZOMEDS", "outstandingDetail").Where(Function(r) r("Custcode").ToString = "2").Select(Function(r) r("Billno").ToString).Distinct.Count)
    End Sub
End Class
