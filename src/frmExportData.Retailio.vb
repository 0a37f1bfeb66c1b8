' Pushes data from the local accounting database to a remote service as JSON: item stock and
' prices, outstanding invoices for orders placed through the service, and per-customer outstanding
' summaries. Each routine checks connectivity and stages rows into a scratch table with SELECT
' INTO. It then reads the table back in pages or batches, wraps each one as {"data": [...]}, sends
' it through PostRequest, and stops at the first one for which CheckStatusErr reports an error.
' The item and outstanding syncs record what was accepted (QtyRetailio in ItemAPISync,
' OSAmtRETAILIO in Billost), so later runs send only changed rows, while the due list keeps no
' marker and resends everything. All three share the form fields mJsonStr, mStrResponse and
' mStatusCode, and the last two share the zzTmpRetailioDue table, so two running at once would
' overwrite each other's payload and staging data.
Imports Newtonsoft.Json
Imports System.Data.OleDb

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends every item whose closing quantity differs from the quantity last confirmed to the
    ''' service, or that was never sent, 200 per request, and records the new quantity after each
    ''' accepted page. Failures are written to log files rather than raised.
    ''' </summary>
    Private Sub SyncItem_RETAILIO(lUrlItem As String)
        Dim dt As New DataTable
        Dim lTotalQty As String
        Dim lPageSize As Integer
        Dim lAdminDb, mDefSaleOnMrpLess As String
        Dim lTotalPages As Integer
        Dim lPageNo As Int64
        Dim lPicOrPack, mNoNarration, lSql As String
        Dim mQty As Integer = 0
        lTotalPages = 0
        lPageSize = 200
        lPageNo = 0
        lSql = ""
        Dim mItemList As String
        Dim lNolock As String = ""
        mNoNarration = ""
        mItemList = ""
        lPicOrPack = ""
        mDefSaleOnMrpLess = ""
        lTotalQty = ""
        lAdminDb = ""

        TimerAPI.Interval = mInterval
        Try
            ' Without connectivity the method logs and returns before touching the database, so no
            ' sync markers change.
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogRETAILIO_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogRETAILIO_Item2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            ' The nolock hint is SQL Server syntax, so it is left out when the data comes from
            ' Access.
            If gFromAccess = False Then lNolock = " with (nolock) "
            ' Item, Company and Master tables may live in another database; the name is
            ' bracket-quoted with any ] doubled, e.g. Ad]min gives [Ad]]min].dbo.
            If mAdminDbName <> "" Then lAdminDb = String.Format("[{0}].dbo.", Replace(mAdminDbName, "]", "]]"))

            ' Reported stock is reduced by mStockLessPer percent, but only when an admin database
            ' is set; e.g. 10 gives convert(int,i.Clqty*90/100), so 47 on hand is sent as 42.
            If mStockLessPer > 0 And mAdminDbName <> "" Then
                lTotalQty = String.Format("convert(int,i.Clqty*{0}/100)", 100 - mStockLessPer)
            Else
                lTotalQty = " i.Clqty "
            End If

            ' For this one trade name, items whose name starts with a dot are also sent as
            ' inactive through the isActive CASE below.
            If mTradename.ToUpper = "FENLALIN" Then mNoNarration = " or isnull(i.name,'') like '.%' "

            ' Registers any item code not yet tracked; new rows have a null QtyRetailio and so
            ' count as changed in the next query.
            lSql = String.Format("insert into ItemAPISync (itemc) select i.code from {0}item i " & lNolock & " where i.code > 0 and i.code not in (select itemc from ItemAPISync)", lAdminDb)
            gda.InsertUpdateDeleteRecord(lSql)

            ' Uses the same changed-quantity test as the staging query, so the page total matches
            ' the rows staged.
            mQty = gda.GetRecordsCount(String.Format("Select count(*) from {0}item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where (i.clqty <> it.QtyRetailio or it.QtyRetailio is null) ", lAdminDb))
            ' Assigning a floating division to an Integer rounds it, and the next line turns that
            ' into a ceiling: 450 items give 2.25, rounded to 2, then raised to 3 pages; 350 give
            ' 1.75, rounded to 2, which already covers them.
            lTotalPages = mQty / lPageSize
            If lTotalPages < mQty / lPageSize Then lTotalPages = lTotalPages + 1

            ' SELECT INTO fails if the target table exists, so a table left by an earlier failed
            ' run is removed before the early exit and before rebuilding.
            DropTable("zzTmpRETAILIOItem")
            If mQty = 0 Then
                Exit Sub
            End If
            ' For trade names with this seven-character prefix, items whose DefSaleOnMrpLess is
            ' set but does not contain this branch's code become inactive, and pack is taken from
            ' Pic; quotes in the branch code are doubled because it is spliced into the LIKE
            ' pattern.
            If Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Then
                mDefSaleOnMrpLess = " or (i.DefSaleOnMrpLess is not null and i.DefSaleOnMrpLess<>'' and isnull(i.DefSaleOnMrpLess,'') not like '%" + Replace(mBranchCode, "'", "''") + "%') "
                lPicOrPack = ",isnull(i.Pic,'')"
            Else
                If Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Or mTradename = "ELNOREL" Then
                    lPicOrPack = ",isnull(i.Pic,'')"
                Else
                    lPicOrPack = ",isnull(i.Pack,'')"
                End If
            End If
            If gFromAccess = False Then
                ' Column aliases become the JSON property names, since the DataTable is serialized
                ' as-is. Examples: sscm1 10 and sscm2 1 give scheme "10+1"; MaxInvQty -5 gives
                ' minSaleQty 5 and a null maxSaleQty, +5 the reverse; status '*' or '#BAN', a gift
                ' flag or a name starting with '*' makes isActive false.
                lSql = "select isnull(i.Name,'') as [name], c.name as [manufacturerName],null as [description],i.Hsncode as [hsnCode],null as [brand], convert(nvarchar,i.Code) as [distributorItemCode] " _
                    & lPicOrPack & " as [pack],m.name as [packForm],null as [packQuantity],convert(decimal(18,2),isnull(i.Mrp,0)) as [mrp],convert(decimal(18,2),isnull(i.Srate,0)) as [ptr] " _
                    & " ,convert(int,isnull(" & lTotalQty & ",0)) as [stock],case when i.sscm1<>0 then convert(nvarchar,i.sscm1) + '+' + convert(nvarchar,i.sscm2) else null End as [scheme] " _
                    & " ,case when i.status='*' or i.status='#BAN' or lower(isnull(i.Flag,''))='gift' or isnull(i.name,'') like '*%' " & mNoNarration & mDefSaleOnMrpLess & " then cast(0 as bit) else cast(1 as bit) end as [isActive] " _
                    & ",case when isnull(i.MaxInvQty,0)<0 then ABS(i.MaxInvQty) else NULL End as [minSaleQty],case when isnull(i.MaxInvQty,0)>0 then ABS(i.MaxInvQty) else NULL End as [maxSaleQty] " _
                    & " into zzTmpRETAILIOItem from {0}item i with(nolock) inner join ItemAPISync it with(nolock) on i.code = it.itemc " _
                    & " left join {0}Company c with(nolock) on c.code=i.Compcode" _
                    & " left join {0}Master m with(nolock) on m.code=i.ItemCat And m.slcd='IC' " _
                    & " where i.code > 0 and (i.clqty <> it.QtyRetailio or it.QtyRetailio is null)" _
                    & " order by i.code ; "
                ' Cleans names after staging: double quotes and semicolons are removed, brackets
                ' become parentheses and backslashes slashes, e.g. Tab "A" [10] becomes Tab A
                ' (10).
                lSql = lSql & " update zzTmpRETAILIOItem set " _
                    & " Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/') " _
                    & ",manufacturerName = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(manufacturerName,'""',''),']',')'),'[','('),';',''),'\','/') "
            Else
                'Access Query
                lSql = "select str(i.Code) as [Code],Replace(Replace(i.Name,'&',''),'%','') as [Name],Fix(i.clqty) as [Qty],i.Pack,val(format(i.Mrp,'Standard')) as [Mrp],val(format(i.Srate,'Standard')) as [Srate] " _
                    & " ,Replace(Replace(c.name,'&',''),'%','') as Company,format(i.CGST,'Standard') as [Cgstper],format(i.SGST,'Fixed') as [Sgstper],format(i.IGST,'Fixed') as [Igstper],i.Hsncode " _
                    & " into zzTmpRETAILIOItem from ( item i " _
                    & " left join Company c on c.code=i.Compcode)  where i.code > 0 and i.Mrp >0 and i.Srate>0 and i.clqty>0" _
                    & " order by i.code ;"
            End If
            ' Fills every {0} placeholder with the admin database prefix, empty when none is set.
            gda.InsertUpdateDeleteRecord(String.Format(lSql, lAdminDb))

            Me.BackgroundWorker1.ReportProgress(lTotalPages)
            For x = 1 To lTotalPages
                ' Reports a percentage of pages done, e.g. page 2 of 4 gives 50.
                Me.BackgroundWorker1.ReportProgress(100 / lTotalPages * x)
                If gFromAccess = False Then
                    ' Keyset paging: each page takes the next 200 items whose code is above the
                    ' last code sent, compared numerically so that 1000 follows 999 instead of
                    ' sorting before it as text.
                    lSql = "select top " & lPageSize & " * from zzTmpRETAILIOItem where convert(int,distributorItemCode) > " & lPageNo & " order by convert(int,distributorItemCode)"
                Else
                    lSql = "select top " & lPageSize & " * from zzTmpRETAILIOItem where val(distributorItemCode)>" & lPageNo & " order by val(distributorItemCode)"
                End If
                dt = gda.ExecuteDataTable(lSql)
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' The last row holds the highest code because the page is ordered ascending;
                    ' it becomes the lower bound for the next page.
                    lPageNo = CLng(dt.Rows(dt.Rows.Count - 1)("distributorItemCode").ToString)
                    ' The codes of this page, joined as 101,102,105, later mark exactly these
                    ' items as confirmed.
                    Dim ItemList1 = (From DataRow In dt Select ItemCode = DataRow("distributorItemCode").ToString).ToList
                    mItemList = String.Join(",", ItemList1.ToArray)
                    mJsonStr = "{  ""data"" :" & mJsonStr & "}"
                    mStatusCode = 0
                    mStrResponse = PostRequest(lUrlItem, mJsonStr, "RETAILIO")
                    ' When isErrRetailio is set, the response and this page's payload are saved as
                    ' Item_RETAILIO_<page>.json.
                    If isErrRetailio Then
                        CreateTextFile("Item_RETAILIO_" & x & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""
                End If
                ' A rejected page ends the loop without updating QtyRetailio, so its items and all
                ' later ones still count as changed on the next run.
                If CheckStatusErr() Then
                    CreateTextFile("ErrlogRETAILIO_Item3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit For
                Else
                    ' Stores the raw closing quantity, not the reduced stock sent, because the
                    ' change test compares QtyRetailio against i.clqty.
                    gda.InsertUpdateDeleteRecord(String.Format("update It set It.QtyRetailio = i.clqty from ItemAPISync It inner join {0}item i on It.itemc = i.code  where It.itemc in (" & mItemList & ")", lAdminDb))
                    mJsonStr = ""
                    mItemList = ""
                End If
            Next

            ' Reached only on completion; after an exception the table remains until the next run
            ' drops it first.
            DropTable("zzTmpRETAILIOItem")
        Catch ex As Exception
            CreateTextFile("ErrlogRETAILIO_Item4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        End Try
    End Sub
    ''' <summary>
    ''' Sends every open client bill (nonzero Osamt, slcd 'CL') that is linked through its sale
    ''' voucher to an order of type RETAILIO, 200 per request. Nothing is recorded after a page is
    ''' accepted, so each run resends the whole list.
    ''' </summary>
    Private Sub SyncDueList_RETAILIO(lUrlDueList As String)
        Dim mPageSize As Integer
        Dim dt As New DataTable
        Dim lTotalPages As Integer
        Dim mPageNo As Int64
        Dim lSql As String
        Dim mQty As Integer = 0
        Dim x As Integer
        lTotalPages = 0
        mPageSize = 200
        mPageNo = 0
        lSql = ""
        Dim mCaption As String
        Dim lNolock As String = ""
        mCaption = "RETAILIO"
        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_RetailioDue1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_RetailioDue2.txt", ex.Message, False)
            Exit Sub
        End Try
        Try
            If gFromAccess = False Then lNolock = "with (nolock)"
            ' The inner join on PorderCount keeps only bills whose sale voucher carries a RETAILIO
            ' order, and the staging query uses the same joins and filters, so this count matches
            ' the staged rows.
            mQty = gda.GetRecordsCount("Select count(*) from billost b " & lNolock & " left join Salepurchase1 s1 with (nolock) on ( S1.vtyp = b.Vtype and S1.Vno = b.vno) " _
                & " inner join PorderCount po with(nolock) on (convert(nvarchar,po.ordno)=s1.OrdNo and po.OrdType='" & mCaption & "') where b.Osamt <> 0 and b.slcd='CL' ")
            ' Same rounding-then-ceiling as the item sync: 201 bills give 1.005, rounded to 1,
            ' then raised to 2 pages.
            lTotalPages = mQty / mPageSize
            If lTotalPages < mQty / mPageSize Then lTotalPages = lTotalPages + 1

            DropTable("zzTmpRetailioDue")
            If mQty = 0 Then
                Exit Sub
            End If
            If gFromAccess = False Then
                ' Style 106 writes a day, abbreviated month name and four-digit year; dueDate
                ' falls back to the bill date. invoiceStatus is Pending when Acamt >= Osamt, e.g.
                ' 1000 billed with 400 open.
                lSql = "select isnull(s1.vtyp,'') as [invoicePrefix],b.Vno as [invoiceNumber],CONVERT(nvarchar,b.vdt,106) as [invoiceDate] " _
                    & " ,CONVERT(varchar,ISNULL(b.DueDate,b.vdt),106) as [dueDate],b.Acamt as [invoiceAmount],b.Osamt as [outstandingAmount]  ,b.Acno as [distributorRetailerCode]" _
                    & ",case when b.Acamt>=b.Osamt then 'Pending' else 'Paid' End as [invoiceStatus], po.CustOrdNo as [orderUniqueId] " _
                    & " into zzTmpRetailioDue from billost b with(nolock) " _
                    & " left join Salepurchase1 s1 with (nolock) on ( S1.vtyp = b.Vtype and S1.Vno = b.vno)" _
                    & " inner join PorderCount po with(nolock) on (convert(nvarchar,po.ordno)=s1.OrdNo and po.OrdType='" & mCaption & "')  " _
                    & " where b.Osamt <> 0 and b.slcd='CL' ;"
            End If
            gda.InsertUpdateDeleteRecord(lSql)
            ' Bills have no single numeric key, so an identity column numbered from 1 gives the
            ' paging a strictly increasing value to continue from.
            gda.InsertUpdateDeleteRecord("alter table zzTmpRetailioDue add srno int Not Null identity(1,1)")
            Me.BackgroundWorker1.ReportProgress(lTotalPages)
            For x = 1 To lTotalPages
                Me.BackgroundWorker1.ReportProgress(100 / lTotalPages * x)
                lSql = "select top " & mPageSize & " * from zzTmpRetailioDue where srno > " & mPageNo & " order by srno"
                dt = gda.ExecuteDataTable(lSql)
                If dt.Rows.Count > 0 Then
                    mPageNo = Convert.ToInt32(dt.Rows(dt.Rows.Count - 1)("srno").ToString.Trim)
                    ' srno is removed only after the next lower bound is read from it, so it never
                    ' reaches the payload.
                    dt.Columns.Remove("srno")
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    mJsonStr = "{  ""data"" :" & mJsonStr & "}"
                    mStrResponse = PostRequest(lUrlDueList, mJsonStr, "RETAILIO")
                    If isErrRetailio Then
                        CreateTextFile("Due_RETAILIO_" & x & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""
                End If
                ' A rejected page ends the loop; since no marker is kept, the next run sends
                ' everything again.
                If CheckStatusErr() Then
                    CreateTextFile("Errlog_RetailioDue3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit For
                End If
            Next
            DropTable("zzTmpRetailioDue")
        Catch ex As Exception
            CreateTextFile("Errlog_RetailioDue4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            ' Runs also after the Exit Sub taken when nothing is due, so the bar is always reset.
            Me.ProgressBar1.Value = 0
        End Try
    End Sub
    ''' <summary>
    ''' Sends per-customer outstanding summaries with their pending bills and credit notes, three
    ''' customers per request, only for customers with bill rows changed since their last accepted
    ''' send.
    ''' </summary>
    Private Sub SyncOutStanding_RETAILIO(lUrlOutStanding As String)
        Dim lSql, lNolock As String
        Dim recs As OleDbDataReader
        Dim lHasDocuments As Boolean
        Dim mCustList As String
        Dim mPageSize As Integer
        Dim mCrntBills, mCustCode As String
        Dim dt As New DataTable
        Dim dtCreditNotes As New DataTable
        Dim pg As Integer
        Dim mJsonStr1, mCrntNotes As String
        Dim mQty As Integer = 0
        pg = 1
        ' Acts as a running threshold on the customer counter pg, not a fixed size: it starts at 3
        ' and grows by 3 after each batch, so batches close at pg 3, 6, 9 and so on.
        mPageSize = 3
        mCustList = ""
        Dim mTotalOs, mInvQty, mCrntQty As String
        Dim mCaption As String = "RETAILIO"
        mCustCode = ""
        mInvQty = ""
        mCrntQty = ""
        mTotalOs = ""
        mCrntBills = ""
        mCrntNotes = ""
        lHasDocuments = False
        TimerAPI.Interval = mInterval
        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_OS_" & mCaption & ".txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_OS_" & mCaption & ".txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then lNolock = "with (nolock)"
            ' Flags with the -999 marker each client bill of the listed types whose outstanding
            ' amount differs from the last confirmed value, for customers whose name does not
            ' start with '~'; all later queries select by this marker.
            gda.InsertUpdateDeleteRecord("update Billost set OSAmtRETAILIO = -999 where slcd = 'CL' " _
                    & " and vtype in ('SB','SR','CN','DN','BC','BE') and (osAmt <> OSAmtRETAILIO or OSAmtRETAILIO is null) " _
                    & " and Acno in (select code from Acm " & lNolock & " where SUBSTRING(name,1,1) <> '~' and Slcd = 'CL' )")

            DropTable("zzTmpRetailioDue")
            If gFromAccess = False Then

                ' One row per flagged customer: count of flagged vouchers, count of CN and DN
                ' notes, and summed balance; e.g. two bills and one CN with balances 500, 300 and
                ' 200 give 3, 1 and 1000.
                lSql = "select convert(varchar,acno) as [customerCode], " _
                    & " count (vno) as [totalOutstandingBills],count(case when vtype in('DN','CN') then Vno end)  totalPendingCreditnotes," _
                    & "sum(osamt) as [totalOutstandingAmount] " _
                    & " into zzTmpRetailioDue from billost where slcd='CL' and OSAmtRETAILIO = -999  group by Acno order by CONVERT(int,acno)"
            End If
            gda.InsertUpdateDeleteRecord(lSql)
            ' Counting grouped rows yields the number of customers, used both for progress and to
            ' detect the final batch.
            mQty = gda.ExecuteDataTable("Select count(customerCode) from zzTmpRetailioDue " & lNolock & "  " _
                & " group by customerCode order by CONVERT(int,customerCode) ").Rows.Count

            If mQty = 0 Then
                Exit Sub
            End If

            Me.BackgroundWorker1.ReportProgress(mQty)

            ' The reader stays open while the loop runs other queries; it is closed in Finally.
            recs = gda.GetRecords("select * from zzTmpRetailioDue")
            mJsonStr = ""
            If recs.HasRows Then
                Do While recs.Read()
                    ' Percentage of customers read, e.g. pg 2 of 8 gives 25.
                    Me.BackgroundWorker1.ReportProgress(100 / mQty * pg)
                    mCustCode = recs("customerCode")
                    mInvQty = recs("totalOutstandingBills")
                    mCrntQty = recs("totalPendingCreditnotes")
                    mTotalOs = recs("totalOutstandingAmount")
                    lHasDocuments = False
                    ' Bills of types SB, SR, BC and RQ for this customer; order fields are filled
                    ' only when the matching PorderCount row is a RETAILIO order, else empty.
                    ' Style 102 gives yyyy.mm.dd and the dots become dashes.
                    mStrsql = "select isnull(b.vtype,'') as [invPrefix],b.Vno as [invoiceNumber],case when isnull(po.OrdType,'')='" & mCaption & "' then isnull(po.CustOrdNo,'') else '' end as [ordered] " _
                        & " ,case when isnull(po.OrdType,'')='" & mCaption & "' then convert(nvarchar,isnull(po.ordno,'')) else '' end as [erpRefId]," _
                        & "replace(CONVERT(nvarchar,b.vdt,102),'.','-') as [invDate] , " _
                        & " replace(CONVERT(varchar,ISNULL(b.DueDate,b.vdt),102),'.','-') as [dueDate],b.Acamt as [invAmt],b.Osamt as [balAmt],0 as [days] from billost b  " _
                        & " left join PorderCount po with(nolock) on (po.purvno=b.vno) " _
                        & " and (po.purvdt=b.vdt) and (po.purvtype=b.vtype)" _
                        & " where b.OSAmtRETAILIO = -999 and b.Vtype in ('SB','SR','BC','RQ') and b.acno=" & mCustCode & ""
                    dt = gda.ExecuteDataTable(mStrsql)
                    ' A customer whose flagged rows are all of other types, such as BE, yields no
                    ' arrays and is left out of the payload.
                    If dt.Rows.Count > 0 Then
                        lHasDocuments = True
                        mJsonStr1 = JsonConvert.SerializeObject(dt)
                        mCrntBills = ",""" & "currentOutstanding" & """: " & mJsonStr1
                    End If
                    dt.Dispose()
                    mStrsql = "select isnull(b.vtype,'') as [crntPrefix],b.Vno as [CreditNoteNumber],case when isnull(po.OrdType,'')='" & mCaption & "' then isnull(po.CustOrdNo,'') else '' end as [ordered] " _
                        & " ,case when isnull(po.OrdType,'')='" & mCaption & "' then convert(nvarchar,isnull(po.ordno,'')) else '' end as [erpRefId] " _
                        & " ,replace(CONVERT(nvarchar,b.vdt,102),'.','-') as [creditNoteDate],b.Acamt as [CreditNoteAmt],0 as [days] from billost b  " _
                        & " left join PorderCount po with(nolock) on (po.purvno=b.vno) " _
                        & " and (po.purvdt=b.vdt) and (po.purvtype=b.vtype)" _
                        & " where b.OSAmtRETAILIO = -999 and b.Vtype in ('CN','DN') and b.acno=" & mCustCode & ""
                    dtCreditNotes = gda.ExecuteDataTable(mStrsql)
                    If dtCreditNotes.Rows.Count > 0 Then
                        lHasDocuments = True
                        mJsonStr1 = JsonConvert.SerializeObject(dtCreditNotes)
                        mCrntNotes = ",""" & "pendingCreditnotes" & """: " & mJsonStr1
                    End If
                    dtCreditNotes.Dispose()
                    If lHasDocuments = True Then
                        ' The object is assembled by hand, with counts and amount sent as strings,
                        ' and ends with a comma trimmed when the batch closes.
                        mJsonStr = mJsonStr & "{""customerCode"" :""" & mCustCode & """,""totalOutstandingBills"" :""" & mInvQty & """,""totalPendingCreditnotes"" :""" & mCrntQty & """,""totalOutstandingAmount"" :""" & mTotalOs & """"
                        mJsonStr = mJsonStr & mCrntBills & mCrntNotes & "},"
                    End If
                    mCrntBills = ""
                    mCrntNotes = ""
                    ' Every customer read joins the list, including those left out of the payload,
                    ' so the next successful post also clears their markers.
                    mCustList = mCustList & "," & mCustCode
                    ' A batch closes at the threshold or at the last customer, provided something
                    ' was collected; e.g. 7 customers are sent after pg 3, 6 and 7.
                    If (pg = mPageSize Or pg >= mQty) And mJsonStr <> "" Then
                        ' Drops the trailing comma, so {..},{..}, becomes [{..},{..}].
                        mJsonStr = "{""" & "data" & """:[" & mJsonStr.Substring(0, Len(mJsonStr) - 1) & "]}"
                        mStatusCode = 0
                        mStrResponse = PostRequest(lUrlOutStanding, mJsonStr, "RETAILIO")
                        If isErrRetailio Then
                            ' The threshold in the file name differs per batch, so each batch gets
                            ' its own dump.
                            CreateTextFile("OS_Retailio_" & mPageSize & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                        End If

                        ' Rejected customers keep the -999 marker and are flagged again on the
                        ' next run; only accepted ones get their confirmed amount stored.
                        If CheckStatusErr() Then
                            CreateTextFile("ErrlogRES_OS_" & mCaption & mStatusCode.ToString & ".txt", mStrResponse & vbCrLf & vbCrLf & mJsonStr, False)
                            mCustList = ""
                        Else
                            ' Substring(1) removes the leading comma, so ",12,15" becomes 12,15.
                            gda.InsertUpdateDeleteRecord("update Billost set OSAmtRETAILIO = osAmt where OSAmtRETAILIO = -999 and acno in (" & mCustList.Substring(1) & ")")
                            mCustList = ""
                        End If
                        mJsonStr = ""
                        mCustCode = ""
                        ' Raising the threshold here, before the check below, keeps that check
                        ' from raising it again for a batch just sent.
                        mPageSize = mPageSize + 3
                    End If

                    ' A batch whose customers had nothing to send still moves the threshold on.
                    If pg = mPageSize And mJsonStr = "" Then mPageSize = mPageSize + 3
                    pg = pg + 1
                Loop
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_OS_" & mCaption & ".txt", ex.Message, False)
        Finally
            Me.ProgressBar1.Value = 0
            ' Runs on both success and failure, so the reader is closed and the summary table
            ' never outlives the run.
            If recs IsNot Nothing Then recs.Close()
            DropTable("zzTmpRetailioDue")
        End Try
    End Sub

End Class
