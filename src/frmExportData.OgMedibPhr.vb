' Pushes ERP data to remote web APIs in batches: salesmen and outstanding bills to the OG
' endpoint, items whose stock has changed to MEDIB, and customers to PHR. Each routine checks
' connectivity and counts the pending rows. It then copies them into a scratch zzTmp table with
' SELECT INTO and pages through that table by an ascending numeric key. Each page is serialized
' with Json.NET and posted through PostRequest, and CheckStatusErr then decides whether to stop,
' skip or record the page as sent. The routines share the form-level fields mJsonStr, mStrResponse
' and mStatusCode, report progress through BackgroundWorker1 and drop their scratch table in a
' Finally block.
Imports Newtonsoft.Json

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sends salesmen (master rows with slcd 'SM') whose SyncMark lacks 'O' to lUrl in pages of
    ''' 800. After a post that CheckStatusErr accepts, it appends 'O' to each row of that page, so
    ''' those rows drop out of the next run's count.
    ''' </summary>
    Private Sub SyncMaster_OG(ByVal lUrl As String)
        Dim mSalesManDT As New DataTable
        Dim mCodes As String
        Dim rowCnt, cycles, readrows As Integer
        Dim offVal As Long
        Dim mSql As String

        Dim isInternetActive As Boolean

        rowCnt = 0
        cycles = 0
        readrows = 800
        offVal = 0
        mSql = ""
        mCodes = ""
        Dim mModuleName As String = "OG"
        TimerAPI.Interval = mInterval


        Try
            ' A failed check or an exception writes a log file and returns before any scratch
            ' table exists.
            isInternetActive = CheckForInternetConnection()
            If isInternetActive = False Then
                CreateTextFile("Errlog" & mModuleName & "_Mst1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & mModuleName & "_Mst2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                ' This filter is the same one used to fill the scratch table and to guard the
                ' final SyncMark update, so a row leaves the count only once it has been marked.
                rowCnt = gda.GetRecordsCount("Select count(*) from master with(nolock) where code >0 and slcd = 'SM' and (SyncMark  NOT like '%O%' or SyncMark ='' or SyncMark is null) ")
            Else
                rowCnt = gda.GetRecordsCount("Select count(*) from master where code > " & offVal & " and slcd = 'SM' and (SyncMark  NOT like '%O%' or SyncMark ='' or SyncMark is null) ")
            End If
            ' Gives the ceiling of rowCnt/readrows. Assigning the Double quotient to an Integer
            ' rounds it, and the check adds one when the rounding went down. For example, 1700
            ' rows give 2.125, which rounds to 2 and then becomes 3; 1200 rows give 1.5, which
            ' rounds to 2 and stays 2.
            cycles = rowCnt / readrows
            If cycles < rowCnt / readrows Then
                cycles = cycles + 1
            End If

            ' Clears any scratch table left by an aborted run, because SELECT INTO can only create
            ' a table that does not exist yet.
            DropTable("zzTmpOGMst")

            ' With nothing pending the method returns here, and the Finally block drops the table
            ' again.
            If rowCnt = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' Login_Name and UserName are built from TrimName followed by the numeric code; the
                ' password is the salesman's own from the master row.
                mSql = "select " & mStkID & " as ClientID,M.TrimName +convert(nvarchar,M.code) as Login_Name,M.TrimName +convert(nvarchar,M.code) as UserName,isnull(M.pwd,'') as [password] " & _
                " ,M.name as Full_Name,isnull(M.mobile,0) as [Mobile_No],isnull(M.email,'')  as [email],convert(nvarchar,M.code) as ERPSalesmanID,0 as Latitude,0 as Longitude " & _
                " ,case when M.status='*' then 0 else 1 end as [Active],'' as ProfileImage,'User' as [Role],'3' as Role_ID,'' as UserTasks,isnull(MonthlyTarget,0) as Salesman_Target " & _
                " into zzTmpOGMst from master M with(nolock) where code >0 and slcd = 'SM' and (SyncMark  NOT like '%O%' or SyncMark ='' or SyncMark is null) "
            Else
                ' On the Access side the scratch table is built from customer rows that have a
                ' DLNO or DLNO1, and Dlno prefers DLNO over DLNO1.
                mSql = "select a.Code as [Code],a.Name,iif(isnull(a.address),'',a.address) as [Address],iif(isnull(a.Address1),'',a.Address1) as [Address1] " & _
                " ,iif(isnull(a.Address2),'',a.Address2) as [Address2],iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as Dlno,a.GSTNo as [Gstno] " & _
                " into zzTmpOGMst from acm a where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'') "
            End If

            ' Fills the scratch table once, so every page below reads this snapshot rather than
            ' master itself.
            gda.InsertUpdateDeleteRecord(mSql, 0)
            ' The first report passes the cycle count itself. Each pass then reports (100 /
            ' cycles) * i, so 3 cycles give about 33, 67 and 100.
            BackgroundWorker1.ReportProgress(cycles)
            For i = 1 To cycles
                BackgroundWorker1.ReportProgress((100 / cycles) * i)
                ' Keyset paging: each page takes the next 800 rows whose numeric ERPSalesmanID is
                ' greater than offVal. This only works because the ascending ORDER BY puts the
                ' largest ID of the previous page last.
                mSql = "select top " & readrows & " * from zzTmpOGMst where convert(int,ERPSalesmanID) > " & offVal & " order by convert(int,ERPSalesmanID)"
                mSalesManDT = gda.ExecuteDataTable(mSql)
                If mSalesManDT.Rows.Count > 0 Then
                    ' Serializing a DataTable yields a JSON array with one object per row, keyed
                    ' by the column aliases of the scratch table.
                    mJsonStr = JsonConvert.SerializeObject(mSalesManDT)

                    Dim MasterCodes As List(Of String) = (From row In mSalesManDT Select CodeStr = row.Item("ERPSalesmanID").ToString).ToList()
                    mCodes = String.Join(",", MasterCodes.ToArray())
                    ' Because of the ORDER BY, the last row holds the highest ID of the page; its
                    ' string is converted to Long for the next query.
                    offVal = mSalesManDT.Rows(mSalesManDT.Rows.Count - 1)("ERPSalesmanID").ToString

                    mStrResponse = PostRequest(lUrl, mJsonStr, "OG")
                    ' When isErrOG is set, each page writes its response and payload to a numbered
                    ' file for diagnosis.
                    If isErrOG = True Then CreateTextFile("SMan_OG_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    mJsonStr = ""
                End If

                ' A failed status stops the loop before the SyncMark update. That page and all
                ' later ones stay unmarked and are sent again next run, while pages already marked
                ' stay marked.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogOG_Mst3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    Exit For
                End If

                ' Appending keeps any other letters already in SyncMark, and the NOT LIKE guard
                ' keeps a row from getting a second 'O'.
                mSql = "update master set SyncMark =(isnull(SyncMark,'')+'O') where slcd='SM' and code in (" & mCodes & ") and (SyncMark  NOT like '%O%' or SyncMark ='' or SyncMark is null)"
                gda.InsertUpdateDeleteRecord(mSql, 0)
                mCodes = ""

            Next
        Catch ex As Exception
            ' The status code in the file name is whatever the last post left in mStatusCode.
            CreateTextFile("ErrlogOG_Mst4_" & mStatusCode.ToString() & ".txt", ex.Message, False)
        Finally
            DropTable("zzTmpOGMst")
        End Try
    End Sub


    ''' <summary>
    ''' Sends 'CL' bills whose outstanding amount has changed since the last full success to lUrl in
    ''' pages of 500, inside an InvoiceDetails envelope. Changed rows are first flagged with -999 in
    ''' OSAmtTPSync, and only after every page succeeds is OSAmtTPSync set to osAmt.
    ''' </summary>
    Private Sub AllInvOS_OG(ByVal lUrl As String)
        Dim mPendingOrdersDT As New DataTable
        Dim cycles, readrows, p As Integer
        Dim offVal As Long
        Dim mSql, TmpJsonStr, mTableName As String
        Dim SuccessFlg As Boolean

        Dim rowCnt As Integer = 0
        cycles = 0
        readrows = 500
        offVal = 0
        mSql = ""
        TmpJsonStr = ""
        mTableName = "zzTmpOGOutStanding"
        Dim mModuleName As String = "OG"
        SuccessFlg = True
        TimerAPI.Interval = mInterval


        Try
            Dim isInternetActive As Boolean = CheckForInternetConnection()
            If isInternetActive = False Then
                CreateTextFile("Errlog" & mModuleName & "_OS1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & mModuleName & "_OS2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            ' Flags a row with -999 when its osAmt differs from the last synced value or was never
            ' synced. Rows left at -999 by a failed run are flagged again, because osAmt is
            ' non-negative and so always differs from -999.
            gda.InsertUpdateDeleteRecord("update Billost set OSAmtTPSync = -999 where slcd = 'CL' and vtype in ('SB','SR','CN','DN','BC','RQ') and (osAmt <> OSAmtTPSync or OSAmtTPSync is null)  and osAmt>=0", 0)
            ' Only the flagged rows are counted, and that count sets the number of pages.
            rowCnt = gda.GetRecordsCount("Select count(*) from billost with (nolock) where [slcd]='CL' and [OSAmtTPSync]=convert(decimal(18,2),-999) ")
            cycles = rowCnt / readrows
            If cycles < rowCnt / readrows Then
                cycles = cycles + 1
            End If

            DropTable(mTableName)
            If rowCnt = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' srno comes from ROW_NUMBER ordered by DueDate, giving a dense 1..n paging key
                ' with the oldest due bills first. InvoiceNo uses GSTVno when present, otherwise
                ' Vno followed by Vtype. Bills from orders with OrdType 'OG' get isOgInvoice 1 and
                ' their CustOrdNo as OrderID. CreditDebit is 1 for CN, 2 for DN and 0 otherwise.
                ' Dates use style 106 with spaces turned into hyphens, giving dd-Mon-yyyy.
                mSql = "select Row_Number() Over (Order By bi.DueDate ) As srno,case when s1.GSTvno is null or s1.GSTVno ='' then (convert(varchar,bi.Vno)+bi.Vtype) else s1.GSTVno End as InvoiceNo, " & _
               mStkID & " as StockistID,bi.acno as ERPChemistID ,case when po.OrdType='OG' then 1 else 0 End as isOgInvoice,replace(convert(nvarchar,isnull(bi.Vdt,''),106),' ','-') as InvoiceDate,case when po.OrdType='OG' then isnull(po.CustOrdNo,'') else NULL end as OrderID  " & _
               ",1 as [Status],replace(convert(nvarchar,isnull(bi.Vdt,''),106),' ','-') as CreatedOn  ," & _
               mStkID & " as CreatedBy,isnull(Po.Remarks,'') as [Remark],convert(decimal(18,2),isnull(s1.Amt,0) + isnull(s1.disamtit,0))  as [TotalAmount]," & _
               "convert(decimal(18,2),isnull(s1.disamtit,0)) as TotalDiscount  ,convert(decimal(18,2),isnull(s1.Amt,0)) as [NetAmount],convert(int,isnull(bi.Osamt,0)) as [BalanceAmount],isnull(s1.NoOfItem,0) as [Items],case when bi.Vtype='CN' then 1 when bi.vtype='DN' then 2 else 0 End as CreditDebit  ,bi.Vtype as [Invoice_Type]," & _
               "convert(decimal(18,2),(isnull(Amt01,0)+isnull(disamtit,0)+isnull(Hsamt,0))) as [BillAmount],isnull(Taxamt,0) as [GSTAmount],case when isnull(bi.Hold,'')='Y' then 1 else 0 end as [Credit_hold] " & _
               " into " & mTableName & " from Billost bi with(nolock) left join Salepurchase1 s1 with(nolock) on (bi.Vno=s1.Vno And bi.vdt=s1.Vdt And bi.Vtype=s1.Vtyp) " & _
              "left join PorderCount po with(nolock) on (s1.OrdNo=convert(nvarchar,po.OrdNo) )  where bi.slcd='CL' and bi.OSAmtTPSync = -999 order by bi.DueDate asc "
            End If

            gda.InsertUpdateDeleteRecord(mSql, 0)
            BackgroundWorker1.ReportProgress(cycles)
            For p = 1 To cycles
                BackgroundWorker1.ReportProgress((100 / cycles) * p)
                ' Takes the next 500 rows after the last srno sent.
                mSql = "select top " & readrows & " * from " & mTableName & " where srno > " & offVal & " order by srno"
                mPendingOrdersDT = gda.ExecuteDataTable(mSql)
                If mPendingOrdersDT Is Nothing = False Then
                    ' offVal is read before srno is removed, so the paging key is kept but never
                    ' appears in the posted JSON.
                    offVal = mPendingOrdersDT.Rows(mPendingOrdersDT.Rows.Count - 1)("srno")
                    mPendingOrdersDT.Columns.Remove("srno")

                    TmpJsonStr = JsonConvert.SerializeObject(mPendingOrdersDT)
                    ' Wraps the page array as
                    ' {"InvoiceDetails":[...],"InvoiceItemDetails":[],"InvoiceItemPricingTerms":[]}.
                    TmpJsonStr = "{""InvoiceDetails"":" & TmpJsonStr & ",""InvoiceItemDetails"":[],""InvoiceItemPricingTerms"":[]}"
                    mStrResponse = PostRequest(lUrl, TmpJsonStr, mModuleName)
                    If isErrOG = True Then CreateTextFile("Inv_OG_" & p & ".json", mStrResponse & vbCrLf & TmpJsonStr, False)
                    ' A failed page is logged and skipped, and the loop goes on. Setting
                    ' SuccessFlg to False blocks the final update, so every flagged row is sent
                    ' again next run.
                    If CheckStatusErr() = True Then
                        CreateTextFile("Errlog" & mModuleName & "OS3_" & mStatusCode.ToString() & ".txt", TmpJsonStr & vbCrLf & mStrResponse, False)
                        SuccessFlg = False
                        mPendingOrdersDT.Dispose()

                        Continue For
                    End If

                    TmpJsonStr = ""
                End If
                mPendingOrdersDT.Dispose()
            Next

            If SuccessFlg = True Then
                ' Clears all flags at once by copying osAmt. Each row then stays out of the change
                ' filter until its osAmt moves again.
                gda.InsertUpdateDeleteRecord("update Billost set OSAmtTPSync = osAmt where OSAmtTPSync = -999 ", 0)
            End If

        Catch ex As Exception
            CreateTextFile("Errlog" & mModuleName & "_OS4_" & mStatusCode.ToString() & ".txt", ex.Message, False)
        Finally
            DropTable(mTableName)
        End Try

    End Sub


    '4.Product
    Private Sub SyncProduct_MEDIB(ByVal lUrl As String)

        ' Sends items whose closing quantity differs from the last quantity sent to MEDIB, in
        ' pages of 2000 wrapped as {"Product": [...]}. ItemAPISync.QtyMEDIB records the sent
        ' quantity after each accepted page.
        Dim rowCnt, cycles, readrows As Integer
        Dim offVal As Long
        Dim mSql As String
        Dim BatchMsg As String
        Dim mCodes As String
        Dim mModuleName As String = "MEDIB"
        Dim isInternetActive As Boolean
        Dim mTableName As String = "zzTmp" & mModuleName & "Item"
        Dim StrPackColumn, stkWhere As String
        Dim mItemDT As New DataTable
        Dim TEMP_JSON As Newtonsoft.Json.Linq.JToken
        Dim strResp As String
        Dim lCodesList As List(Of String) = Nothing

        rowCnt = 0
        cycles = 0
        readrows = 2000
        offVal = 0
        mCodes = ""
        strResp = ""
        BatchMsg = ""
        stkWhere = ""
        StrPackColumn = ""
        TimerAPI.Interval = mInterval

        Try
            isInternetActive = CheckForInternetConnection()
            If isInternetActive = False Then
                CreateTextFile("ErrlogMEDIB_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogMEDIB_Item2.txt", ex.Message, False)
            Exit Sub
        End Try


        Try
            ' Adds a tracking row for each item code not yet in ItemAPISync. Its QtyMEDIB is null,
            ' so a new item counts as changed.
            gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select code from item with (nolock) where code > 0  and code not in (select itemc from ItemAPISync)", 0)
            ' The count does not apply stkWhere, so cycles can exceed the number of pages that
            ' have rows; the Rows.Count check below lets the empty passes go by.
            rowCnt = gda.GetRecordsCount("Select count(*) from item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where (i.clqty <> it.QtyMEDIB or it.QtyMEDIB is null)")
            cycles = rowCnt / readrows
            If cycles < rowCnt / readrows Then
                cycles = cycles + 1
            End If

            DropTable(mTableName)

            If rowCnt = 0 Then
                Exit Sub
            End If

            ' Trade names starting with CYNODEX get the branch filter and the Pic column. CYNOREX
            ' and ELNOREL also get Pic; every other name gets Pack.
            If Strings.Left(mTradename, 7) = "CYNODEX" Then
                ' Keeps only items with a non-empty DefSaleOnMrpLess that does not contain
                ' mBranchCode. Quotes in the branch code are doubled for the SQL literal.
                stkWhere = " and (i.DefSaleOnMrpLess is not null and i.DefSaleOnMrpLess<>'' and isnull(i.DefSaleOnMrpLess,'') not like '%" & Replace(mBranchCode, "'", "''") & "%') "
                StrPackColumn = ",isnull(i.Pic,'')"
            ElseIf Strings.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Or mTradename = "ELNOREL" Then
                StrPackColumn = ",isnull(i.Pic,'')"
            Else
                StrPackColumn = ",isnull(i.Pack,'')"
            End If

            If gFromAccess = False Then
                mSql = " select CONVERT(varchar,i.code) as [Code],i.name as [Name],i.Clqty as [Qty] " & StrPackColumn & " as [Pack]," & _
                "case when i.Sscm1>0 then Convert(varchar,i.Sscm1) + '+' + convert(varchar,i.Sscm2) else '' End as [Scheme], " & _
                " convert(decimal(18,2),i.Mrp) as [Mrp],convert(decimal(18,2),i.Srate) as [Srate], c.name as [Company],isnull(m.Name,'') as [Category]," & _
                "i.CGST AS [Cgstper],i.SGST as [Sgstper],i.IGST as  [Igstper],i.HSNCode  " & _
                " INTO " & mTableName & " from Item i with(nolock) inner join ItemAPISync it on i.code = it.itemc left join Company c with(nolock) on c.code=i.Compcode " & _
                "left join Master m with(nolock) on m.code=i.ItemCat and m.slcd='IC'  where i.code > 0 and (i.clqty <> it.QtyMEDIB or it.QtyMEDIB is null) " & BatchMsg & stkWhere & "  order by  convert(int,i.code) ;"

                ' A second statement in the same batch cleans Name and Company. It drops double
                ' quotes and semicolons, turns square brackets into parentheses and turns
                ' backslashes into slashes, so [A;B]\C becomes (AB)/C.
                mSql = mSql & " update " & mTableName & " set  Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/') " & _
                    ",Company = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Company,'""',''),']',')'),'[','('),';',''),'\','/') "
            End If

            gda.InsertUpdateDeleteRecord(mSql, 0)
            BackgroundWorker1.ReportProgress(cycles)
            For i = 1 To cycles
                BackgroundWorker1.ReportProgress((100 / cycles) * i)

                If gFromAccess = False Then
                    ' Code is varchar in the scratch table, so it is compared and ordered as a
                    ' number (convert on SQL Server, val on Access). As text, "10" would sort
                    ' before "9" and break the offset paging.
                    mSql = "select top " & readrows & " * from " & mTableName & " where convert(int,code) > " & offVal & " order by convert(int,code)"
                Else
                    mSql = "select top " & readrows & " * from " & mTableName & " where val(code)>" & offVal & " order by val(code)"
                End If

                mItemDT = gda.ExecuteDataTable(mSql)
                If mItemDT.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(mItemDT)
                    ' Strips the outer brackets of the serialized array and rewraps the rows, so
                    ' [{...},{...}] becomes {"Product": [ {...},{...} ]}.
                    mJsonStr = "{""Product"": [ " & mJsonStr.Substring(1, mJsonStr.Length - 2) & " ]}"

                    ' The highest code of the page becomes the lower bound for the next page.
                    offVal = mItemDT.Rows(mItemDT.Rows.Count - 1)("Code").ToString
                    lCodesList = (From row In mItemDT Select CodeStr = row.Item("Code").ToString).ToList()
                    mCodes = String.Join(",", lCodesList.ToArray())

                    mStrResponse = PostRequest(lUrl, mJsonStr, mModuleName)
                    If isErrMedib = True Then CreateTextFile("Item_Medib_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    mJsonStr = ""

                    ' Parsing the reply means a non-JSON response throws into the Catch, which
                    ' ends the run without updating QtyMEDIB for this page.
                    TEMP_JSON = Newtonsoft.Json.Linq.JToken.Parse(mStrResponse)
                    ' An error status ends the whole method: it closes mdr and clears the label,
                    ' and Finally still drops the table. Pages accepted before keep their recorded
                    ' quantities.
                    If CheckStatusErr() = True Then
                        CreateTextFile("Errlog_ITEM3_" & mStatusCode.ToString() & "_" & Now.ToString("ddMMyyHHmmssff") & ".txt", mStrResponse, False)
                        mdr.Close()
                        lblUploadText.Text = ""
                        Exit Sub
                    Else
                        ' Records the current clqty for each code in the page, which removes those
                        ' items from the change filter until their stock moves.
                        gda.InsertUpdateDeleteRecord("update It set It.QtyMEDIB = i.clqty from ItemAPISync It inner join item i on It.itemc = i.code  where It.itemc in (" & mCodes & ")", 0)

                    End If
                    mJsonStr = ""
                    strResp = ""
                End If

            Next
            ' The table is disposed only after the loop, so each page's DataTable is replaced
            ' without being disposed.
            mItemDT.Dispose()
            mItemDT = Nothing

        Catch ex As Exception
            CreateTextFile("ErrlogMEDIB_Item4" & mStatusCode.ToString() & ".txt", ex.Message, False)
        Finally
            DropTable(mTableName)
        End Try
    End Sub

    '1. Customers of the Firm
    Private Sub SyncCust_PHR(ByVal lUrl As String)
        ' Sends every customer (acm rows with slcd 'CL' that have an AcmExtra row) to lUrl as a
        ' JSON array. Nothing marks a customer as sent, so each run sends the whole list again.
        Dim mCustDT As New DataTable
        Dim Codes As String
        Dim rowCnt, cycles, readrows As Integer
        Dim offVal As Long
        Dim mSql As String

        Dim isInternetActive As Boolean
        Dim mModuleName As String = "PHR"
        Dim mTableName As String = "zzTmp" & mModuleName & "Cust"

        rowCnt = 0
        cycles = 0
        readrows = 50000
        offVal = 0
        mSql = ""
        Codes = ""
        TimerAPI.Interval = mInterval

        Try
            isInternetActive = CheckForInternetConnection()
            If isInternetActive = False Then
                CreateTextFile("Errlog" & mModuleName & "_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & mModuleName & "_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                If mTradename = "" Then
                    rowCnt = gda.GetRecordsCount("Select count(*) from acm with(nolock) where code >0 and slcd = 'CL' ")
                Else
                    rowCnt = gda.GetRecordsCount("Select count(*) from acm with(nolock) where code >0 and slcd = 'CL' ")
                End If
            Else

            End If

            ' Same ceiling calculation as in the other routines; with 50000 rows per cycle, most
            ' firms get a single cycle.
            cycles = rowCnt / readrows
            If cycles < rowCnt / readrows Then
                cycles = cycles + 1
            End If
            DropTable(mTableName)

            If rowCnt = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                mSql = ""
                ' FirmId is mBranchCode with quotes doubled. Address1 joins address, address1 and
                ' address2 with commas, skipping empty parts, and is null when address is empty;
                ' for example, "12 Main", "" and "Lane" give "12 Main, Lane". Locked is 1 for
                ' status '*' or flag '#HIDE'. LicenseNumber prefers DLNO over DLNO1.
                mSql = "select '" & Replace(mBranchCode, "'", "''") & "' as [FirmId],a.Name as [PartyName],convert(nvarchar,a.code) as [PartyCode], " & _
                " case when a.address<>'' then ( a.address + (case when a.address1<>'' then ', ' + a.address1 else '' end)  " & _
                " + (case when a.address2 <>''  then ', ' + a.address2 else '' end)) else null end as [Address1]," & _
                " (case when a.address3<>'' then ', ' + a.address3 else '' end) as [Address2], " & _
                " m.name as [Area],isnull(ae.City,'') as [City],convert(nvarchar,ae.PIN) as [Pincode], " & _
                " isnull(a.telephone1,'') as [Telephone],isnull(a.mobile,'') as [MobileNumber], " & _
                " isnull(a.EMail ,'') as [Email],a.CSTNo as [CSTNumber],a.gstno as [GSTNumber], " & _
                " case when isnull(a.DLNO,'')<>'' then a.DLNO else isnull(a.DLNO1,'') end as [LicenseNumber], " & _
                " m2.name as [Category],case when a.status = '*' or a.flag ='#HIDE' then 1 else 0 end as [Locked], " & _
                " m1.name as [SalesmanName],m1.altercode as [SalesmanCode],'' as [Group],a.Altercode as [DisplayPartyCode]" & _
                " into " & mTableName & " " & _
                " from acm a with(nolock) inner join AcmExtra ae with(nolock) on ae.Code=a.code and ae.slcd='CL' " & _
                " left join master m with(nolock) on (a.Area=m.code and m.slcd='AR')  " & _
                " left join master m1 with(nolock) on (a.Sman=m1.code and m1.slcd='SM' ) " & _
                " left join master m2 with(nolock) on (ae.custcat=m2.code and m2.slcd='CC') " & _
                "  where a.slcd='CL' and a.code > 0 order by a.code; "


                ' Applies the same character cleanup as the item routine to each text column
                ' before it is sent.
                mSql = mSql & " update " & mTableName & " set "
                mSql = mSql & " PartyName = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(PartyName,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & " ,PartyCode = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(PartyCode,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",Address1 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address1,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",Address2 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address2,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",Area =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Area,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",City =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(City,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",EMail =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(EMail,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",GSTNumber =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(GSTNumber,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",LicenseNumber =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(LicenseNumber,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",Category =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Category,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",SalesmanName =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(SalesmanName,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSql = mSql & ",SalesmanCode =REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(SalesmanCode,'""',''),']',')'),'[','('),';',''),'\','/') "

            Else

            End If

            gda.InsertUpdateDeleteRecord(mSql, 0)
            BackgroundWorker1.ReportProgress(cycles)
            For i = 1 To cycles
                BackgroundWorker1.ReportProgress((100 / cycles) * i)
                ' This query has no TOP, so the first pass returns every row in numeric PartyCode
                ' order and moves offVal to the last code. Later passes find no rows.
                mSql = "select * from " & mTableName & " where convert(int,PartyCode) > " & offVal & " order by convert(int,PartyCode)"
                mCustDT = gda.ExecuteDataTable(mSql)
                If mCustDT.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(mCustDT)
                    Dim CustCodes As List(Of String) = (From row In mCustDT Select CodeStr = row.Item("PartyCode").ToString).ToList()
                    Codes = String.Join(",", CustCodes.ToArray())
                    offVal = mCustDT.Rows(mCustDT.Rows.Count - 1)("PartyCode").ToString

                    mStrResponse = PostRequest(lUrl, mJsonStr, "PHR")
                    If isErrPHR = True Then CreateTextFile("Cust_PHR_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    mJsonStr = ""
                End If

                ' An error stops the loop. No sent flags are kept, so there is nothing to undo.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogPHR_Cust3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    Exit For
                End If
                Codes = ""

            Next
        Catch ex As Exception
            ' The log also carries the last response so the failure can be traced.
            CreateTextFile("ErrlogPHR_Cust4.txt", ex.Message & vbCrLf & mStrResponse, False)
        Finally
            DropTable(mTableName)
        End Try
    End Sub
End Class
