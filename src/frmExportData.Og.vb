' Pushes customers, products and stock from the local accounting tables to a remote web API as
' JSON, in batches. Each routine counts the pending rows, copies them into a zz temp table, and
' cleans up text columns. It then pages through that table by numeric code, posts each batch with
' PostRequest and, once CheckStatusErr passes, marks the rows as sent: SyncMark gets an 'O' on
' acm, and QtyOG is set on ItemAPISync. Shared form fields carry results between calls: mJsonStr,
' mStrResponse, mStatusCode and isErrOG are read after each post. SyncStock_OG only picks up items
' whose QtyOG is already set, which SyncProduct_OG does for new items, so products must sync
' before their stock does.
Imports Newtonsoft.Json
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Sends every CL customer not yet marked with 'O' in SyncMark, in batches of i = 800 rows.
    ''' Each batch is wrapped under ERPChemists, and the batch's codes are marked in acm after a
    ''' successful post.
    ''' </summary>
    Private Sub SyncCust_OG(ByVal lUrl As String)
        Dim dtCust = New DataTable
        Dim mCust As String
        Dim mTotalRecords, mCurrentCount, mLoopCount As Integer
        Dim i As Integer
        Dim lLastCustomerCode As Long
        Dim lStrSql As String
        Dim mCBLOCKED As String
        Dim mCSTATUS As String

        mTotalRecords = 0
        mLoopCount = 0
        i = 800
        lLastCustomerCode = 0
        lStrSql = ""
        mCust = ""
        Dim tSlcd As String = "OG"
        mCBLOCKED = ""
        mCSTATUS = ""

        TimerAPI.Interval = mInterval
        Try
            ' With no connection the routine logs and returns before any temp table is built or
            ' any customer is marked.
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & tSlcd & "_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & tSlcd & "_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try
        Try
            ' For GALAXY, '#LOCK' in MiscSettings adds a blocked case. In isBlocked that branch
            ' comes after the status and MaxOSAmt branches, so it only applies when neither of
            ' those matched. In Block_Reason, mCSTATUS is placed first, so 'Manual Lock' outranks
            ' every other reason.
            If mTradename = "GALAXY" Then
                mCBLOCKED = " when a.MiscSettings like '%#LOCK%' then 0 "
                mCSTATUS = " when a.MiscSettings like '%#LOCK%' then 'Manual Lock'  "
            End If
            If gFromAccess = False Then
                ' The count uses the same SyncMark filter as the temp-table query and the final
                ' update, so rows already carrying 'O' are never counted or resent. The Access
                ' branch drops the SQL Server nolock hint.
                mTotalRecords = gda.GetRecordsCount("Select count(*) from acm with(nolock) where code >0 and slcd = 'CL' and (SyncMark  NOT like '%O%' or SyncMark='' or SyncMark is null) ")
            Else
                mTotalRecords = gda.GetRecordsCount("Select count(*) from acm where code > " & lLastCustomerCode & " and slcd = 'CL' and (SyncMark  NOT like '%O%' or SyncMark ='' or SyncMark is null) ")
            End If
            ' Assigning the Double quotient to an Integer rounds it, and the next line lifts it to
            ' a ceiling. For example, 1700 / 800 = 2.125 becomes 2 and is then raised to 3, while
            ' 1600 / 800 stays at 2.
            mLoopCount = mTotalRecords / i
            If mLoopCount < mTotalRecords / i Then mLoopCount = mLoopCount + 1

            ' Both temp tables are dropped before rebuilding, because SELECT INTO fails if its
            ' target table already exists.
            DropTable("zzTmpOGCust")
            DropTable("zzTmpCustOsAmt")
            If mTotalRecords = 0 Then
                Exit Sub
            End If
            ' Builds the per-customer total of open balances, using only sale voucher types SB and
            ' S1 to S9 with osamt > 0. The customer query left-joins this table as zz, so a
            ' customer with no open bills gets outstandingBal 0.
            gda.InsertUpdateDeleteRecord("select Acno,sum(osamt) as [OSAmt] into zzTmpCustOsAmt from Billost where slcd='CL' and acno>0 and osamt>0 and vtype in ('SB','S1','S2','S3','S4','S5','S6','S7','S8','S9') group by Acno", 0)
            If gFromAccess = False Then
                ' allowCredit takes the latest due date among the customer's open sale bills and
                ' counts the days since then. If that exceeds CrLimitLock (creditDays), credit is
                ' refused. With no open bill, GETDATE is used, giving 0 days. Block_Reason applies
                ' its checks in order: inactive, O/S limit, DL expiry, then day limit.
                lStrSql = "select " & mStkID & " as StockistID,a.TrimName as Chemist_Name,((case when isnull(a.Altercode,'') <>'' then a.Altercode + ' - ' else '' End) + isnull(a.Name,'')) as Chemist_Legal_Name,convert(nvarchar,a.Code) as ChemistCode  " &
                    ",case when a.address<>'' then ( a.address + (case when a.address1<>'' then ', ' + a.address1 else '' end) + (case when a.address2<>''  then ', ' + a.address2 else '' end)+ (case when a.address3<>'' then ', ' + a.address3 else '' end)) else null end as [Address]  " &
                    ",a.mobile as MobileNo,case when isnull(a.DLNO,'')<>'' then a.DLNO else isnull(a.DLNO1,'') end as DLNumber,isnull(ae.City,'') as [City],isnull(a.StateCode,'') as [State]  " &
                    ",a.GSTNo as GSTNumber,isnull(ae.PIN,'') as Pincode,isnull(a.telephone,isnull(a.telephone1,'')) as Tel_No,isnull(a.EMail ,'') as [email]  " &
                    ",replace(convert(nvarchar,isnull(a.DLExpiry,''),106),' ','-') as [DLExpiry],isnull(zz.OSAmt,0.00) as [outstandingBal],a.CrLimitLock as creditDays,a.crlimit as creditLimit  " &
                    ",case when DATEDIFF(day,isnull((select top 1 bi.DueDate as d1 from Billost bi where bi.acno=a.code and bi.vtype like 'S[1-9B]' and bi.osamt>0 order by bi.DueDate desc),GETDATE()),GETDATE())> a.CrLimitLock then 0 else 1 end as allowCredit  " &
                    ",case when a.status='*' then 0 " &
                    "when a.MaxOSAmt > 0 then " &
                    "(case when isnull(zz.OSAmt,0.00) > a.MaxOSAmt then 0  else 1 end ) " & mCBLOCKED & " else 1 end as [isBlocked]  " &
                    ",(case " & mCSTATUS & " when a.status='*' or a.Flag='#HIDE' then 'Inactive' when a.MaxOSAmt > 0 then " &
                    "(case when isnull(zz.OSAmt,0.00) > a.MaxOSAmt then 'O/S Limit Exceeds'   else '' end) " &
                    "when a.DLExpiry<GETDATE() then 'DL Expired'  " &
                    "when DATEDIFF(day,isnull((select top 1 bi.DueDate as d1 from Billost bi where bi.acno=a.code and bi.vtype like 'S[1-9B]' and bi.osamt>0 order by bi.DueDate desc),GETDATE()),GETDATE())> a.CrLimitLock then 'Day Cr. Limit Exceeds' else '' end  ) as [Block_Reason]  " &
                    "into zzTmpOGCust from acm a with(nolock) left join AcmExtra ae with(nolock) on (ae.Code=a.code and ae.slcd='CL') left join zzTmpCustOsAmt zz with(nolock) on (zz.acno=a.code)  where a.slcd='CL' and a.code > 0 and (SyncMark  NOT like '%O%' or SyncMark ='' or SyncMark is null) order by a.code ; "
                lStrSql = lStrSql & " update zzTmpOGCust set "
                ' These REPLACE calls remove double quotes and semicolons, turn square brackets
                ' into parentheses, and turn backslashes into forward slashes in names and
                ' addresses before they are serialized.
                lStrSql = lStrSql & " Chemist_Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Chemist_Name,'""',''),']',')'),'[','('),';',''),'\','/') "
                lStrSql = lStrSql & " ,Chemist_Legal_Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Chemist_Legal_Name,'""',''),']',')'),'[','('),';',''),'\','/') "
                lStrSql = lStrSql & ",Address = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address,'""',''),']',')'),'[','('),';',''),'\','/') "

            Else
                ' The Access branch uses Jet iif/isnull syntax and builds a smaller column set,
                ' keeping only customers that have a DL number.
                lStrSql = "select a.Code as [Code],a.Name,iif(isnull(a.address),'',a.address) as [Address],iif(isnull(a.Address1),'',a.Address1) as [Address1]  " &
                    ",iif(isnull(a.Address2),'',a.Address2) as [Address2],iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as Dlno,a.GSTNo as [Gstno]  " &
                    "into zzTmpOGCust from acm a where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'') "
            End If
            gda.InsertUpdateDeleteRecord(lStrSql, 0)
            BackgroundWorker1.ReportProgress(mLoopCount)
            For mCurrentCount = 1 To mLoopCount
                ' Reports a percentage for each batch. With 3 batches this gives 33, 67 and 100
                ' after conversion to Integer.
                BackgroundWorker1.ReportProgress(100 / mLoopCount * mCurrentCount)

                ' Keyset paging: each batch starts after the highest ChemistCode already sent, in
                ' numeric order. lLastCustomerCode is moved to the last code of the batch below.
                lStrSql = "select top " & i & " * from zzTmpOGCust where convert(int,ChemistCode) > " & lLastCustomerCode & " order by convert(int,ChemistCode)"

                dtCust = gda.ExecuteDataTable(lStrSql)
                If dtCust.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dtCust)
                    ' The comma-separated list of codes in this batch feeds the SyncMark update
                    ' below, so only the rows actually posted get marked.
                    Dim newListOfIds = dtCust.AsEnumerable().[Select](Function(k) k("ChemistCode").ToString()).ToList()
                    mCust = String.Join(",", newListOfIds.ToArray())
                    ' The last row holds the highest code in this batch because the query orders
                    ' by convert(int, ChemistCode).
                    lLastCustomerCode = dtCust.Rows(dtCust.Rows.Count - 1)("ChemistCode").ToString()

                    mJsonStr = "{  ""ERPChemists"" :" & mJsonStr & "}"
                    mStrResponse = PostRequest(lUrl, mJsonStr, "OG")
                    ' When isErrOG is set, the server reply and the exact payload are saved to a
                    ' per-batch file for inspection.
                    If isErrOG = True Then
                        CreateTextFile("Cust_OG_" & mCurrentCount & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""
                End If
                ' On an error status, control jumps past the SyncMark update. The failed batch and
                ' all later batches stay unmarked, so they are picked up again on the next run.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogOG_Cust3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    GoTo Dataend
                End If
                ' Appending 'O' to SyncMark takes these customers out of every later count and
                ' temp-table query.
                lStrSql = "update acm set SyncMark =(isnull(SyncMark,'')+'O') where slcd='CL' and code in (" & mCust & ") and (SyncMark  NOT like '%O%' or SyncMark='' or SyncMark is null) "
                gda.InsertUpdateDeleteRecord(lStrSql, 0)
                mCust = ""
            Next
Dataend:
        Catch ex As Exception
            CreateTextFile("ErrlogOG_Cust4.txt", ex.Message & vbCrLf & mStrResponse, False)
        Finally
            ' Finally runs on normal completion, on the GoTo Dataend exit and after an exception,
            ' so the temp tables never outlive the call.
            DropTable("zzTmpOGCust")
            DropTable("zzTmpCustOsAmt")
        End Try
    End Sub

    ''' <summary>
    ''' Sends product details, each with one nested stock object, for items whose closing quantity
    ''' differs from the last quantity sent, or that were never sent. Each loop pass fetches a
    ''' single product. The JSON accumulates until 800 products are buffered or the last record is
    ''' reached, and is then posted.
    ''' </summary>
    Private Sub SyncProduct_OG(ByVal lUrl As String) 'Product - Item
        Dim lStrProdCode As Object
        Dim I, iTotalRecords, icurrentCount, iLoopCount As Integer
        Dim mCount As Integer = 0
        Dim mJsonPart As String = ""
        Dim itemwhr As String = ""
        Dim mHideCondn As String = ""
        Dim mMiscFiltr As String = ""
        Dim mStockQty As String = ""
        Dim mColumn As String
        Dim mStkProdCode As String

        Dim dt_Product As DataTable = New DataTable
        Dim dtstock As DataTable = New DataTable
        Application.DoEvents()
        TimerAPI.Interval = mInterval
        I = 800

        Try
            If CheckForInternetConnection() = False Then
                lblUploadText.Text = ""
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_OGItem_" & mStatusCode.ToString() & ".txt", ex.Message, False)
        End Try
        ' For ELNOREL, items whose company code is locked in CustItemLock (slcd CC, type CO) are
        ' excluded everywhere itemwhr is appended.
        If mTradename.ToUpper = "ELNOREL" Then
            itemwhr = " and i.Compcode not in (select LockCode from CustItemLock where slcd='CC' and LockType = 'CO' ) " & mMiscFiltr
            ' ELNOREL scheme text is "sscm1+sscm2 , n", where n is worked out the same way as
            ' MinQty below.
            mStockQty = "convert(varchar(5),i.sscm1) + '+' + convert(varchar(5),i.sscm2) +  ' , '  + convert(varchar(5),convert(int,case when '" & mSaleScmByPer & "' = 'Y' then case when ie.HScmQty>0 then ie.HScmQty else ((i.Sscm1+i.Sscm2)/2)+.99 end  else (i.Sscm1/2)+.99 end))"
        Else
            ' Joins up to five schemes (sscm, ascm, bscm, then the half and quantity schemes with
            ' a percent) and puts ' , ' only after a non-empty earlier part. For example, sscm
            ' 10+1, ascm 0 and bscm 20+3 give "10 + 1 , 20 + 3".
            mStockQty = "case when i.sscm1 = 0 then '' else convert(varchar,i.sscm1) + ' + ' +  CONVERT(varchar,i.sscm2) end  " & _
                         "+ case when i.ascm1 = 0 then '' else case when i.sscm1 = 0 then '' else ' , ' end + convert(varchar,i.ascm1) + ' + ' +  CONVERT(varchar,i.ascm2) end " & _
                         "+  case when i.bscm1 = 0 then '' else case when (i.sscm1 + i.ascm1) = 0 then '' else ' , ' end + convert(varchar,i.bscm1) + ' + ' +  CONVERT(varchar,i.bscm2) end " & _
                         "+  case when ie.HScmQty = 0 or ie.HScmQty is null then '' else case when (i.sscm1 + i.ascm1 + i.bscm1) = 0 then ''  else ' , ' end + convert(varchar,ie.HScmQty) +  ' + ' +  CONVERT(varchar,ie.HScmPer) + '%' end " & _
                         "+ case when ie.QScmQty = 0 or ie.QScmQty is null then '' else case when (i.sscm1 + i.ascm1 + i.bscm1 +  isnull(ie.HScmQty,0)) = 0 then '' else ' , ' end + convert(varchar,ie.QScmQty) + ' + ' +  CONVERT(varchar,ie.QScmPer) + '%' end "
        End If
        ' Registers items not yet in ItemAPISync. Their QtyOG is left null, which makes them
        ' pending below.
        gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select i.code from item i with (nolock) where i.code > 0 and i.code not in (select itemc from ItemAPISync) " & itemwhr, 0)
        ' An item is pending when clqty differs from the QtyOG last sent, or when QtyOG is null.
        iTotalRecords = gda.GetRecordsCount("Select count(*) from item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where (i.clqty <> it.QtyOG or it.QtyOG is null) " & itemwhr)
        iLoopCount = iTotalRecords / I
        If iLoopCount < iTotalRecords / I Then iLoopCount = iLoopCount + 1
        lStrProdCode = 0
        DropTable("zzTmpOGItem")
        If iTotalRecords = 0 Then
            Exit Sub
        End If
        Try
            ' Snapshots the pending items, so later stock changes during the run do not shift the
            ' paging.
            gda.InsertUpdateDeleteRecord("select * into zzTmpOGItem from item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where i.code > 0 and (i.clqty <> it.QtyOG or it.QtyOG is null) " & itemwhr, 0)

            ' Replaces quotes, brackets, braces, semicolons, percent signs, backslashes and
            ' apostrophes with a backtick in the four text columns that go into the payload.
            mStrsql = "update zzTmpOGItem set name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`'), " & _
"pack = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(pack,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`'), " & _
"pic = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(pic,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`'), " & _
"compname = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(compname,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`')"
            gda.InsertUpdateDeleteRecord(mStrsql, 0)

            BackgroundWorker1.ReportProgress(iTotalRecords)
            mJsonStr = ""
            mStkProdCode = ""
            ' For CYNODEX, an item is also inactive when DefSaleOnMrpLess is filled but does not
            ' contain this branch code. For these trade names, Packsize is taken from Pic instead
            ' of Pack.
            If Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Then
                mHideCondn = " or (i.DefSaleOnMrpLess is not null and i.DefSaleOnMrpLess<>'' and isnull(i.DefSaleOnMrpLess,'') not like '%" & mBranchCode & "%') "
                mColumn = "isnull(i.Pic,'')"
            ElseIf Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Or mTradename = "ELNOREL" Then
                mColumn = "isnull(i.Pic,'')"
            Else
                mColumn = "isnull(i.Pack,'')"
            End If
            mJsonStr = ""
            mStkProdCode = ""

            ' The loop runs once per pending record. Each pass reads the next single product after
            ' lStrProdCode in numeric code order.
            For icurrentCount = 1 To iTotalRecords

                BackgroundWorker1.ReportProgress(100 / iTotalRecords * icurrentCount)
                dt_Product.Rows.Clear()
                dtstock.Rows.Clear()
                mCount = mCount + 1

                mStrsql = "select Top 1 " & mStkID & " as Stockist_Client_ID,convert(nvarchar,i.Code) as [Stk_Prod_code],isnull(i.Name,'') as [Stk_Prod_desc]" &
                            " ,isnull(i.Compname,'') as [Manufacturer]," & mColumn & " as [Packsize]" &
                            " ,isnull(i.Prate,0.00) as [PTS],isnull(i.Srate,0.00) as [PTR] " &
                            " ,isnull(i.Mrp,0.00) as [MRP],'' as Narco_Product_limit" &
                            " ,case when i.status='*' or i.Flag='#HIDE' or i.status='#BAN' or lower(isnull(i.Flag,''))='gift' " & mHideCondn & " then 0 else 1 end as [Active] " &
                            " ,case when i.MiscSettings like '%#SHORTSUPPLY%' then 1 else 0 end as [short_supply],i.Box as [BoxSize] from zzTmpOGItem i " &
                            " where convert(int,i.Code) > " & lStrProdCode & " order by convert(int,i.code) "
                dt_Product = gda.ExecuteDataTable(mStrsql)

                If dt_Product.Rows.Count > 0 Then
                    mJsonPart = JsonConvert.SerializeObject(dt_Product)

                    ' A one-row DataTable serializes as [{...}]. For the first product the
                    ' trailing "}]" is cut, leaving "[{..." open after the ERP_Products key. Later
                    ' products also lose their leading "[", so only "{..." is appended.
                    If mJsonStr = "" Then
                        mJsonStr = "{""ERP_Products"":" & mJsonPart.Substring(0, Len(mJsonPart) - 2)
                    Else
                        mJsonStr = mJsonStr & mJsonPart.Substring(1, Len(mJsonPart) - 3)
                    End If
                    ' This code becomes both the paging key for the next pass and the filter of
                    ' the stock query below. It is also collected into the list used to update
                    ' QtyOG.
                    lStrProdCode = dt_Product.Rows(dt_Product.Rows.Count - 1)("Stk_Prod_code").ToString()
                    mStkProdCode = mStkProdCode & lStrProdCode & ","

                    ' MinQty applies only when Hscm is 'Y' and Sscm1 > 0. Adding .99 before
                    ' convert(int) truncates lifts any fractional half to the next whole number:
                    ' 5.5 + .99 = 6.49 gives 6, while 5 + .99 gives 5.
                    mStrsql = "select top 1 " &
                            "'0000' as Batch_No,i.Clqty as Qty,'' as Expiry_Date" &
                            ",isnull(i.Srate,0.00) as Rate,isnull(i.Costrate,0.00) as CP,isnull(i.Srate,0.00) as [PTR] " &
                            " , " & mStkID & " as Client_ID,isnull(i.Mrp,0.00) as [MRP]," & _
                            mStockQty & " as[Scheme] " &
                            " ,case when isnull(Add_sc,'Q')='P' then 'YES' else 'NO' End as [PercentScheme], case when isnull(i.Hscm,'') = 'Y' then 'YES' else 'NO' end as HalfScheme " &
                            " ,convert(int,case when i.Hscm='Y' and i.Sscm1>0 then (case when '" & mSaleScmByPer & "' = 'Y' then case when ie.HScmQty>0 then ie.HScmQty else ((i.Sscm1+i.Sscm2)/2)+.99 end  else (i.Sscm1/2)+.99 end ) else 0 end) as [MinQty] " &
                            " ,isnull(i.MaxInvQty,0) as [MaxQty] " &
                            " from zzTmpOGItem i left join ItemExtra ie on (i.code=ie.itemc) where convert(int,i.Code) =" & lStrProdCode
                    dtstock = gda.ExecuteDataTable(mStrsql)
                    mJsonPart = JsonConvert.SerializeObject(dtstock)
                    ' Removing the outer brackets turns the stock array into a single object.
                    ' Adding "}," closes the open product object, so each product reads
                    ' {...,"stock":{...}} followed by a comma.
                    mJsonStr = mJsonStr & ",""stock"":" & mJsonPart.Substring(1, Len(mJsonPart) - 2) & "},"
                End If
                dt_Product.Dispose()
                dtstock.Dispose()

                ' A batch is flushed at the 800th pass, at the last record, or whenever mCount
                ' reaches 800. mCount is reset after each post, so flushes repeat every 800
                ' products.
                If (I = icurrentCount Or iTotalRecords = icurrentCount Or mCount = I) And mJsonStr <> "" Then
                    ' Drops the trailing comma and closes the array and wrapper. For example, a
                    ' product {"A":1} with stock {"Q":5} yields
                    ' {"ERP_Products":[{"A":1,"stock":{"Q":5}}]}.
                    mJsonStr = mJsonStr.Substring(0, Len(mJsonStr) - 1) & "]}"

                    mStkProdCode = mStkProdCode.Substring(0, Len(mStkProdCode) - 1)

Final:
                    mStrResponse = PostRequest(lUrl, mJsonStr, "OG")
                    If isErrOG = True Then
                        CreateTextFile("Item_OG_" & icurrentCount & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    ' While mStatusCode is 5, the same payload is posted again at once.
                    If mStatusCode = 5 Then
                        GoTo Final
                    End If
                    ' On an error status the routine exits before QtyOG is updated, so this batch
                    ' is resent on a later run. Finally still drops zzTmpOGItem.
                    If CheckStatusErr() = True Then
                        CreateTextFile("Errlog_OGItem_" & mStatusCode.ToString() & "_" & Now.ToString("ddMMyyHHmmssff") & ".txt", mStrResponse, False)
                        mdr.Close()
                        lblUploadText.Text = ""
                        Exit Sub
                    End If
                    ' Stores the current clqty as QtyOG for the posted items, so the pending count
                    ' skips them until their quantity changes again.
                    gda.InsertUpdateDeleteRecord("update It set It.QtyOG = i.clqty from ItemAPISync It inner join item i on It.itemc = i.code  where It.itemc in (" & mStkProdCode & ")", 0)
                    mJsonStr = ""
                    mStkProdCode = ""
                    mCount = 0
                End If
            Next
            dt_Product.Dispose()
            dt_Product = Nothing
            lblUploadText.Text = ""

        Catch ex As Exception
            CreateTextFile("Errlog_OGItem_End_" & mStatusCode.ToString() & ".txt", ex.Message, False)
        Finally
            DropTable("zzTmpOGItem")
            mStrsql = ""
            mStrResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Sends quantities and rates only, in batches of 800 taken directly with Top I, for items
    ''' already known to ItemAPISync whose clqty has changed since the last send.
    ''' </summary>
    Private Sub SyncStock_OG(ByVal lUrl As String)
        Dim lStrProdCode As Object
        Dim I, iTotalRecords, iCurrentCount, iLoopCount As Integer
        Dim mStkProdCode As String = ""
        Dim mColumn As String = ""
        Dim mWhere As String = ""
        Dim mMiscFiltr As String = ""
        Dim dt_Product As DataTable = New DataTable
        Application.DoEvents()
        TimerAPI.Interval = mInterval
        I = 800
        Try
            If CheckForInternetConnection() = False Then
                lblUploadText.Text = ""
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_OGItem_" & mStatusCode.ToString() & ".txt", ex.Message, False)
        End Try
        If mTradename = "ELNOREL" Then
            mWhere = " and i.compcode not in (select lockcode from custitemlock where slcd='CC' and LockType = 'CO') " & mMiscFiltr
        End If
        ' clqty <> QtyOG is never true when QtyOG is null, so items that were never sent are left
        ' out here and must first go through SyncProduct_OG.
        iTotalRecords = gda.GetRecordsCount("Select count(*) from item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where i.clqty <> it.QtyOG and i.Code>0 " & mWhere)
        iLoopCount = iTotalRecords / I
        If iLoopCount < iTotalRecords / I Then iLoopCount = iLoopCount + 1
        lStrProdCode = 0
        DropTable("zzTmpOGItem")
        If iTotalRecords = 0 Then
            Exit Sub
        End If
        Try
            gda.InsertUpdateDeleteRecord("select * into zzTmpOGItem from item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where i.clqty <> it.QtyOG and i.code>0 " & mWhere, 0)
            mStrsql = "update zzTmpOGItem set name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`'), " & _
"pack = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(pack,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`'), " & _
"pic = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(pic,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`'), " & _
"compname = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(compname,'""','`'),']','`'),'[','`'),'}','`'),'{','`'),';','`'),'%','`'),'\','`'),'''','`')"
            gda.InsertUpdateDeleteRecord(mStrsql, 0)
            ' Unlike the product sync, this loop runs once per batch rather than once per record.
            ' The batch count is worked out the same way as in the customer sync.
            BackgroundWorker1.ReportProgress(iLoopCount)
            For iCurrentCount = 1 To iLoopCount
                BackgroundWorker1.ReportProgress(100 / iLoopCount * iCurrentCount)
                mJsonStr = ""
                mStkProdCode = ""
                dt_Product.Rows.Clear()

                ' CYNODEX and CYNOREX select Pic, other trade names Pack. This mColumn is not used
                ' in the stock query below.
                If Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Then
                    mColumn = "i.Pic"
                Else
                    mColumn = "i.Pack"
                End If
                ' This uses keyset paging on the numeric code. Each batch starts after the highest
                ' Product_Code already posted, and lStrProdCode is moved forward below.
                mStrsql = "select Top " & I & " convert(nvarchar,i.Code) as [Product_Code],'' as Batch_No," & mStkID & " as Client_ID,convert(int,i.clqty) as Qty ,'' as MFG_Date,'' as [Expiry_Date],isnull(i.Prate,0.00) as [Rate],0 as CP,isnull(i.Srate,0.00) as [PTR],isnull(i.Mrp,0.00) as [MRP]," & mStkID & " as CreatedBy,'1' as Createdon,NULL as ModifiedBy,'1' as Modifiedon  from zzTmpOGItem i where convert(int,i.Code) > " & lStrProdCode & " order by convert(int,i.code)"
                dt_Product = gda.ExecuteDataTable(mStrsql)
                If dt_Product.Rows.Count > 0 Then
                    ' The whole DataTable is serialized as one array under Stockist_Stock_Temp.
                    ' There is no string splicing here, unlike the product sync.
                    mJsonStr = "{ ""Stockist_Stock_Temp"":" & JsonConvert.SerializeObject(dt_Product) & "}"
                    lStrProdCode = dt_Product.Rows(dt_Product.Rows.Count - 1)("Product_Code").ToString()

                    Dim newListOfIds = dt_Product.AsEnumerable().[Select](Function(k) k("Product_Code").ToString()).ToList()
                    mStkProdCode = String.Join(",", newListOfIds.ToArray())

Final:
                    mStrResponse = PostRequest(lUrl, mJsonStr, "OG")
                    If isErrOG = True Then
                        CreateTextFile("Stock_OG_" & iCurrentCount & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    ' A status of 5 makes the same batch post again immediately, as in the product
                    ' sync.
                    If mStatusCode = 5 Then
                        GoTo Final
                    End If
                    If CheckStatusErr() = True Then
                        CreateTextFile("Errlog_OGItem_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                        mdr.Close()
                        lblUploadText.Text = ""
                        Exit Sub
                    End If
                    ' Updates QtyOG only for the codes in this batch, and only after the status
                    ' check has passed.
                    gda.InsertUpdateDeleteRecord("update It set It.QtyOG = i.clqty from ItemAPISync It inner join item i on It.itemc = i.code  where It.itemc in (" & mStkProdCode & ")", 0)
                End If
            Next
            dt_Product.Dispose()
            dt_Product = Nothing
            lblUploadText.Text = ""
        Catch ex As Exception
            CreateTextFile("Errlog_OGItem_End_" & mStatusCode.ToString() & ".txt", ex.Message, False)
        Finally
            ' Dropping the snapshot in Finally keeps the next call's SELECT INTO from failing on
            ' an existing table.
            DropTable("zzTmpOGItem")
            mStrsql = ""
            mStrResponse = ""
        End Try
    End Sub

End Class
