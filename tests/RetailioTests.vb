''' <summary>The RETAILIO job: retailers and products reach the service once, changes again.</summary>
Public Class RetailioTests
    Private Sub Seed()
        ResetDatabase("RETAILIO")
        ' RETAILIO keeps the token in token and the URL in authtoken; stocklessper is 0 and
        ' admindbname is empty here.
        Query("insert into tpsettings (tpname, token, authtoken, mapby, admindbname, stocklessper) values ('RETAILIO', 'retailio-token', 'http://retailio.test', 'N', '', 0)")
        ' Account 3 is a supplier ('SU'), and account 2 has status '*'; further down, item 12 has
        ' status '#BAN' and item 11 has maxinvqty -2.
        Query("insert into acm (code, slcd, name, email, address, address1, contactperson1, contact1mobile, dlno, status, maxosamt) values " &
              "(1, 'CL', 'Apex Pharma', 'apex@x.in', 'Main Rd', 'Pune', 'Ravi', '900', 'DL1', '', 0), (2, 'CL', 'Blue Med', '', '', '', '', '', 'DL2', '*', 0), (3, 'SU', 'Supplier', '', '', '', '', '', '', '', 0)")
        Query("insert into acmextra (code, slcd, city, pin) values (1, 'CL', 'Pune', '411001')")
        Query("insert into company (code, name) values (7, 'Cipla')")
        Query("insert into master (code, slcd, name) values (9, 'IC', 'Tablet')")
        Query("insert into item (code, name, compcode, itemcat, pack, hsncode, mrp, srate, clqty, sscm1, sscm2, status, maxinvqty) values " &
              "(11, 'Paracip 500', 7, 9, '10s', '3004', 20.5, 15, 40, 10, 1, '', -2), (12, 'Azee 250', 7, 9, '6s', '3004', 99, 80, 5, 0, 0, '#BAN', 3)")
    End Sub

    <Fact>
    Public Sub Sync_SendsRetailersAndProductsOnceAndChangedStockAgain()
        Seed()
        WithForm(Sub(f)
                     Sync(f)
                     Dim lRetailers = Received("RETAILIO", "retailer")
                     ' Only the 'CL' accounts 1 and 2 are sent; supplier account 3 is skipped.
                     Assert.Equal({"1", "2"}, lRetailers.Select(Function(r) CStr(r("distributorRetailerCode"))))
                     Assert.Equal("Apex Pharma", CStr(lRetailers(0)("name")))
                     Assert.Equal("apex@x.in", CStr(lRetailers(0)("EMail")))
                     ' The address text joins address and address1 with ", " and then adds " - "
                     ' and the acmextra pin.
                     Assert.Equal("Main Rd, Pune - 411001", CStr(lRetailers(0)("addressText")))
                     ' Account 2, with status '*', is sent as inactive.
                     Assert.False(CBool(lRetailers(1)("isActive")))
                     Dim lProducts = Received("RETAILIO", "product")
                     Assert.Equal({"11", "12"}, lProducts.Select(Function(r) CStr(r("distributorItemCode"))))
                     Assert.Equal("10.00+1.00", CStr(lProducts(0)("scheme")))
                     Assert.Equal(40, CInt(lProducts(0)("stock")))
                     Assert.Equal(20.5D, CDec(lProducts(0)("mrp")))
                     ' Item 11's maxinvqty of -2 comes out as a minimum sale quantity of 2.
                     Assert.Equal(2, CInt(lProducts(0)("minSaleQty")))
                     ' Item 12, with status '#BAN', is sent as inactive.
                     Assert.False(CBool(lProducts(1)("isActive")))
                     ' Accounts 1 and 2 get mark R; supplier 3 stays null, which ToString shows as
                     ' empty.
                     Assert.Equal("R|R|", String.Join("|", Query("select syncmark from acm order by code").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))
                     ' Both items' sent stock, 40 and 5, is recorded in qtyretailio in item order.
                     Assert.Equal("40.00|5.00", String.Join("|", Query("select qtyretailio from itemapisync order by itemc").Rows.Cast(Of DataRow).Select(Function(r) r(0).ToString)))

                     ' Only item 11's stock changes, from 40 to 35, before the second Sync on the
                     ' same form.
                     Query("update item set clqty = 35 where code = 11")
                     Sync(f)
                     ' The marked retailers are not sent again, and the product list grows only by
                     ' item 11.
                     Assert.Equal(2, Received("RETAILIO", "retailer").Count)
                     Assert.Equal({"11", "12", "11"}, Received("RETAILIO", "product").Select(Function(r) CStr(r("distributorItemCode"))))
                 End Sub)
    End Sub

    <Fact>
    Public Sub Sync_SendsStockLessItsPercentageAndTheTradeNamesPackAndBranchRule()
        Seed()
        ' stocklessper 10 makes the sent stock 40 less 10 percent, which is 36.
        Query("update tpsettings set admindbname = 'AlnodorHO', stocklessper = 10")
        ' The trade name is read from modulename's TRADENAME row.
        Query("insert into modulename (mcaption, mvalue) values ('TRADENAME', 'CYNODEX')")
        Query("insert into control (branchcode, compname1, keimedcode) values ('B1', 'City Distributors', '0')")
        ' Item 11 gets pic 'Strip', which the sent pack then shows instead of '10s', and
        ' defsaleonmrpless 'B2', while control's branch is 'B1'.
        Query("update item set pic = 'Strip', defsaleonmrpless = 'B2' where code = 11")
        WithForm(Sub(f) Sync(f))
        Dim lProduct = Received("RETAILIO", "product")(0)
        ' Under these settings item 11 goes with stock 36 and pack Strip, and it is sent as
        ' inactive.
        Assert.Equal("11|36|Strip|False", String.Join("|", {"distributorItemCode", "stock", "pack", "isActive"}.Select(Function(k) lProduct(k).ToString)))
    End Sub
End Class

''' <summary>A refused token: the code's Errlog is written and nothing is marked.</summary>
Public Class RefusedTokenTests
    <Fact>
    Public Sub Sync_WithRefusedTokenLogsAndMarksNothing()
        ResetDatabase("RETAILIO")
        Query("insert into tpsettings (tpname, token, authtoken, mapby) values ('RETAILIO', 'wrong-token', 'http://retailio.test', 'N')")
        ' Only one bare account and one bare item are needed to reach both refused calls.
        Query("insert into acm (code, slcd, name) values (1, 'CL', 'Apex')")
        Query("insert into item (code, name, clqty) values (11, 'Paracip', 40)")
        WithForm(Sub(f) Sync(f))
        ' The customer call's log must hold "Unauthorized"; for the item call, only the log's
        ' presence is checked.
        Assert.Contains("Unauthorized", ErrLog("ErrlogRETAILIO_Cust3_401.txt"))
        Assert.NotNull(ErrLog("ErrlogRETAILIO_Item3_401.txt"))
        ' The account stays unmarked and no item stock is recorded.
        Assert.Equal("", Query("select isnull(syncmark, '') from acm").Rows(0)(0))
        Assert.True(IsDBNull(Query("select qtyretailio from itemapisync").Rows(0)(0)))
    End Sub
End Class
