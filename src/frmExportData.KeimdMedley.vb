' Sends local customer, salesman and product records to two remote services in batches, and marks
' what was sent so later runs send only new or changed rows. Each routine follows the same path.
' It checks connectivity and counts pending rows, then copies them into a temp table with SELECT
' INTO. It pages through that table by ascending id, serializes each page with Newtonsoft.Json,
' posts it through PostRequest and, if CheckStatusErr passes, marks those ids. The routines share
' form state (mJsonStr, mStrResponse, mStatusCode, the error flags, gda, BackgroundWorker1), and
' each drops its temp tables in a Finally block.
Imports Newtonsoft.Json

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

#Region "KEI"

    ''' <summary>
    ''' Uploads branch customers (slcd 'CL') whose SyncMark has no 'K', 800 per post, and appends
    ''' 'K' to each batch once the post succeeds.
    ''' </summary>
    Private Sub SyncCust_KEI(lUrl As String)
        Dim dt As New DataTable
        Dim mResIds As List(Of Integer)
        Dim mResIdstr As String
        Dim mTotalCount As Integer
        Dim mTotalFetches As Integer
        Dim mFetchCount As Integer
        Dim mCustId As Long
        Dim mQry As String
        Dim mPrefix As String
        Dim mTempTableName As String
        mTotalCount = 0
        mTotalFetches = 0
        ' Batch size, used both for the number of pages and for the TOP clause of each page query.
        mFetchCount = 800
        mCustId = 0
        mQry = ""
        mResIdstr = ""
        mPrefix = "KEI"
        mTempTableName = "zzTmp" & mPrefix & "Cust"

        ' Resets the timer interval from mInterval before any work, so an early exit still leaves
        ' the timer set.
        TimerAPI.Interval = mInterval

        Try
            ' With no connectivity, the method logs to a file and returns before any temp table
            ' exists, so there is nothing to clean up.
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & mPrefix & "_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & mPrefix & "_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try

            ' Single quotes in mBranchCode are doubled so the branch code stays inside its SQL
            ' string literal.
            mTotalCount = gda.GetRecordsCount("Select count(*) from acm with(nolock) where code >0 and slcd = 'CL' and branchcode ='" & Replace(mBranchCode, "'", "''") & "' and (SyncMark  NOT like '%K%' or SyncMark='' or SyncMark is null) ")
            ' Rounds the page count up. For 1700 rows, 1700/800 = 2.125 and CInt gives 2, which is
            ' below 2.125, so the count becomes 3. For 2000 rows, CInt(2.5) gives 2 under banker's
            ' rounding and the check lifts it to 3. For 1200 rows, CInt(1.5) gives 2 and no
            ' increment is needed.
            mTotalFetches = CInt(mTotalCount / mFetchCount)
            If mTotalFetches < CDbl(mTotalCount / mFetchCount) Then
                mTotalFetches = mTotalFetches + 1
            End If

            ' SELECT INTO fails if the target already exists, so tables left over from an earlier
            ' run are dropped first. The Exit Sub below still runs the Finally block.
            DropTable(mTempTableName)
            DropTable("zzTmpCustOsAmt" & mPrefix)
            If mTotalCount = 0 Then
                Exit Sub
            End If
            ' Totals positive outstanding amounts per account over sale voucher types SB and
            ' S1–S9. The customer query joins this total to compute the balance and the O/S limit
            ' test.
            gda.InsertUpdateDeleteRecord("select Acno,sum(osamt) as [OSAmt] into zzTmpCustOsAmt" & mPrefix & " from Billost where slcd='CL' and acno>0 and osamt>0 and vtype in ('SB','S1','S2','S3','S4','S5','S6','S7','S8','S9') group by Acno", Nothing)

            If gFromAccess = False Then
                ' The CASE chains are evaluated in order. Status '*' or flag '#HIDE' wins first.
                ' When MaxOSAmt > 0 the result depends only on whether outstanding exceeds it, so
                ' the DL-expiry and overdue-day tests are reached only when MaxOSAmt <= 0.
                ' Example: the latest due date among open sale bills is 40 days ago and
                ' CrLimitLock is 30, so Lock = 1 with reason 'Day Cr. Limit Exceeds'. With no open
                ' bill, the subquery falls back to GETDATE and gives 0 days.
                mQry = "select " & mPartnerCode & " as partnercode,a.Code as [customerid], a.Name as [customername],a.Altercode as [customercode]  " &
                    ",case when a.address<>'' then ( a.address + (case when a.address1<>'' then ', ' + a.address1 else '' end) + (case when a.address2<>''  then a.address2 else '' end)+ (case when a.address3<>'' then ', ' + a.address3 else '' end)) else null end as [customeraddress]  " &
                    ",case when  isnull(a.DLNO,'')<>'' then isnull(a.DLNO,'') else isnull(a.DLNO1,'') end as [dlnumber]" &
                    ",isnull(a.EMail ,'') as [customeremail]  ,a.GSTNo as [gstnumber], a.mobile as [mobile],isnull(a.telephone,isnull(a.telephone1,'')) as [telephone],a.crlimit as [creditlimit]  " &
                    ",replace(convert(nvarchar,isnull(a.DLExpiry,''),106),' ','-') as [DLExpiry],isnull(ae.City,'') as [city],isnull(ae.PIN,'') as [pincode]  " &
                    ",case when a.status='*' or a.Flag='#HIDE' then 'Inactive' when a.MaxOSAmt > 0 then (case when isnull(zz.OSAmt,0.00) > a.MaxOSAmt then 'Inactive'  else 'Active' end ) else 'Active' end as [customerstatus]  " &
                    ",isnull(zz.OSAmt,0.00) as [outstandingbal],a.CrLimitLock as CreditLockDays,isnull(sm.Code,0) as [salesmancode],isnull(ar.Code,0) as [salesmanarea],isnull(mr.Code,0) as [salesmanroute]  " &
                    ",case when isnull(a.ContactPerson1,'')<>'' then isnull(a.ContactPerson1,'') else isnull(a.ContactPerson2,'') End as [Contact],isnull(a.StateCode,'') as [State]  " &
                    ",case when a.status='*' or a.Flag='#HIDE' then 1 when a.MaxOSAmt > 0 then  (case when isnull(zz.OSAmt,0.00) > a.MaxOSAmt then 1  else 0 end ) " &
                    "when a.DLExpiry<GETDATE() then 1" &
                    " when DATEDIFF(day,isnull((select top 1 bi.DueDate as d1 from Billost bi  where bi.acno=a.code and bi.vtype like 'S[1-9B]' and bi.osamt>0 order by bi.DueDate desc),GETDATE()),GETDATE())> a.CrLimitLock " &
                    "then 1 else 0 end as [Lock]  " &
                    ",(case when a.status='*' or a.Flag='#HIDE' then 'Manual Lock' when a.MaxOSAmt > 0 then (case when isnull(zz.OSAmt,0.00) > a.MaxOSAmt then 'O/S Limit Exceeds'   else '' end) " &
                    "when a.DLExpiry<GETDATE() then 'DL Expired'  " &
                    "when DATEDIFF(day,isnull((select top 1 bi.DueDate as d1 from Billost bi where bi.acno=a.code and bi.vtype like 'S[1-9B]' and bi.osamt>0 order by bi.DueDate desc),GETDATE()),GETDATE())> a.CrLimitLock " &
                    "then 'Day Cr. Limit Exceeds' else '' end  ) as [LockReason],a.branchcode as [BranchCode]  into {0} from acm a with(nolock) " &
                    "left join AcmExtra ae with(nolock) on (ae.Code=a.code and ae.slcd='CL') " &
                    "left join zzTmpCustOsAmt" & mPrefix & " zz with(nolock) on (zz.acno=a.code)  left join Master sm with(nolock) on a.sman=sm.code and sm.slcd='SM' left join Master ar with(nolock) on a.Area=ar.code and ar.slcd='AR' left join Master mr with(nolock) on a.Route=mr.code and mr.slcd='RT'  " &
                    "where a.slcd='CL' and a.code > 0 and a.branchcode ='" & Replace(mBranchCode, "'", "''") & "' and (a.SyncMark  NOT like '%K%' or a.SyncMark ='' or a.SyncMark is null) order by a.code ; "
                ' Appended to the same batch, this scrubs text columns in the temp table. It
                ' removes double quotes and semicolons, turns square brackets into parentheses and
                ' turns backslashes into slashes.
                mQry = mQry &
                       " update {0} set "
                mQry = mQry & " customername = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(customername,'""',''),']',')'),'[','('),';',''),'\','/') "
                mQry = mQry & ",customeraddress = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(customeraddress,'""',''),']',')'),'[','('),';',''),'\','/') "
                mQry = mQry & ",dlnumber = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(dlnumber,'""',''),']',')'),'[','('),';',''),'\','/') "
            End If

            ' Fills every {0} placeholder in the batch with the temp table name, so the create and
            ' the cleanup hit the same table.
            gda.InsertUpdateDeleteRecord(String.Format(mQry, mTempTableName), 0)
            BackgroundWorker1.ReportProgress(mTotalFetches)

            For iLoop As Integer = 1 To mTotalFetches
                ' Progress is a percentage. With 3 pages, iLoop 1 gives 33.3, which is converted
                ' to 33 when passed as an Integer.
                BackgroundWorker1.ReportProgress(100 / mTotalFetches * iLoop)
                ' Keyset paging: each page starts after the last customerid of the previous page,
                ' which relies on the ORDER BY customerid.
                mQry = "select top " & mFetchCount & " * from {0} where customerid > " & mCustId & " order by customerid "
                dt = gda.ExecuteDataTable(String.Format(mQry, mTempTableName))
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)

                    ' The ids are gathered before posting but are used only in the SyncMark update
                    ' after the status check passes.
                    mResIds = (From dr1 As DataRow In dt.AsEnumerable
                              Select CInt(dr1.Item("customerid"))).ToList

                    mResIdstr = String.Join(",", mResIds.ToArray())

                    ' The last id of this page becomes the lower bound of the next page. The
                    ' string is converted implicitly to Long.
                    mCustId = dt.Rows(dt.Rows.Count - 1).Item("customerid").ToString

                    mStrResponse = PostRequest(lUrl, mJsonStr, "KEI")
                    ' When isErrKEI is set, the URL, response and payload are written to a file
                    ' numbered by page, for inspection.
                    If isErrKEI Then
                        CreateTextFile("Cust_KEI_" & iLoop & ".json", lUrl & mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""
                End If

                ' A failed status ends the method before the SyncMark update, so this batch stays
                ' unmarked and is picked up again next run. The Finally block still drops the temp
                ' tables.
                If CheckStatusErr() Then
                    CreateTextFile("ErrlogKEI_Cust3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit Sub
                End If

                ' Removes any existing 'K' and then appends one, so the mark holds a single 'K'
                ' and other letters are kept. Example: 'Y' becomes 'YK'.
                mQry = "update acm set SyncMark =(replace(isnull(SyncMark,''),'K','')+'K') where slcd='CL' and code in (" & mResIdstr & ") and (SyncMark  NOT like '%K%' or SyncMark='' or SyncMark is null) "
                gda.InsertUpdateDeleteRecord(mQry, 0)
                mResIdstr = ""
            Next
        Catch ex As Exception
            ' Any exception is logged together with the last response. Batches already marked stay
            ' marked.
            CreateTextFile("ErrlogKEI_Cust4.txt", ex.Message & vbNewLine & mStrResponse, False)
        Finally
            DropTable(mTempTableName)
            DropTable("zzTmpCustOsAmt" & mPrefix)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads branch salesmen (slcd 'SM') who have a mobile number and no 'K' in SyncMark, 800 per
    ''' post, and marks each posted batch with 'K'.
    ''' </summary>
    Private Sub SyncMaster_KEI(lUrl As String)
        Dim dt As New DataTable
        Dim mResCodes As List(Of Integer)
        Dim mResIdstr As String
        Dim mTotalCount As Integer
        Dim mTotalFetches As Integer
        Dim mFetchCount As Integer
        Dim mCode As Long
        Dim mQry As String
        Dim mPrefix As String
        Dim mTempTableName As String

        mTotalCount = 0
        mTotalFetches = 0
        mFetchCount = 800
        mCode = 0
        mQry = ""
        mResIdstr = ""
        mPrefix = "KEI"
        mTempTableName = "zzTmp" & mPrefix & "Mst"

        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & mPrefix & "_Mst1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & mPrefix & "_Mst2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try

            If gFromAccess = False Then
                ' The count runs only when gFromAccess is False. Otherwise mTotalCount stays 0 and
                ' the method returns at the zero-count check.
                mTotalCount = gda.GetRecordsCount("Select count(*) from master with(nolock) where code >0 and slcd = 'SM' and isnull(mobile,'') <>'' and branchcode='" & Replace(mBranchCode, "'", "''") & "'and (SyncMark  NOT like '%K%' or SyncMark ='' or SyncMark is null) ")
            End If

            ' Same round-up as for customers: for example, 801 rows gives 2 pages.
            mTotalFetches = CInt(mTotalCount / mFetchCount)
            If mTotalFetches < CDbl(mTotalCount / mFetchCount) Then
                mTotalFetches = mTotalFetches + 1
            End If

            DropTable(mTempTableName)
            If mTotalCount = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' The mobile number is sent as the username. Active is 0 for status '*' or flag
                ' '#HIDE' and 1 otherwise.
                mQry = "select " & mPartnerCode & " as partnercode,M.mobile as [username],m.pwd as [userpassword],M.code as [salesmanid],M.AlterCode as [salesmancode],M.Name as [salesmanname]  " &
                    ",isnull(M.mobile,0) as [mobile],case when isnull(m.telephone,'')<>'' then m.telephone else isnull(m.telephone1,'') end as [telephone]  " &
                    ",isnull(MonthlyTarget,0) as salesmantarget,isnull(convert(varchar,m.Commission),'') as  [salesmancommision]  " &
                    ",case when isnull(M.Status,'')='*' or isnull(M.Flag,'')='#HIDE' then 0 else 1 End as [Active]  into {0} from master M with(nolock) " &
                    "where code >0 and m.branchcode='" & Replace(mBranchCode, "'", "''") & "' and slcd = 'SM' and m.mobile<>'' and (m.SyncMark  NOT like '%K%' or m.SyncMark ='' or m.SyncMark is null) "
            End If

            gda.InsertUpdateDeleteRecord(String.Format(mQry, mTempTableName), 0)

            BackgroundWorker1.ReportProgress(mTotalFetches)

            For iLoop As Integer = 1 To mTotalFetches
                BackgroundWorker1.ReportProgress(100 / mTotalFetches * iLoop)
                ' Pages by salesmanid in ascending order, starting after the last id of the
                ' previous page.
                mQry = "select top " & mFetchCount & " * from {0} where salesmanid > " & mCode & " order by salesmanid"
                dt = gda.ExecuteDataTable(String.Format(mQry, mTempTableName))
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)

                    mResCodes = (From dr1 As DataRow In dt.AsEnumerable
                              Select CInt(dr1.Item("salesmanid"))).ToList

                    mResIdstr = String.Join(",", mResCodes.ToArray())

                    mCode = dt.Rows(dt.Rows.Count - 1).Item("salesmanid").ToString

                    mStrResponse = PostRequest(lUrl, mJsonStr, mPrefix)
                    If isErrKEI Then
                        CreateTextFile("SMan_KEI_" & iLoop & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""
                End If

                ' Returns before marking, so a batch the service rejected is resent on the next
                ' run.
                If CheckStatusErr() Then
                    CreateTextFile("ErrlogKEI_Mst3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit Sub
                End If

                ' Same single-'K' marking as for customers, applied to the Master table's salesman
                ' rows.
                mQry = "update master set SyncMark =(replace(isnull(SyncMark,''),'K','')+'K') where slcd='SM' and code in (" & mResIdstr & ") and (SyncMark  NOT like '%K%' or SyncMark ='' or SyncMark is null)"
                gda.InsertUpdateDeleteRecord(mQry, 0)
                mResIdstr = ""
            Next
        Catch ex As Exception
            ' The log file name includes the last HTTP status code seen.
            CreateTextFile("ErrlogKEI_Mst4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            DropTable(mTempTableName)
        End Try
    End Sub
#End Region


#Region "MEDLEY"

    ''' <summary>
    ''' Uploads all customers (slcd 'CL') whose SyncMark has no 'Y', in pages of 10000. Each page is
    ''' wrapped with the token mToken, and sent rows get 'Y' appended to SyncMark.
    ''' </summary>
    Private Sub SyncCustomer_MEDLEY(lUrlCustomer As String)
        Dim dt As New DataTable
        Dim mResCodes As List(Of String)
        Dim mResIdstr As String
        Dim mTotalCount As Integer
        Dim mTotalFetches As Integer
        Dim mFetchCount As Integer
        Dim mCode As Long
        Dim mQry As String
        Dim mWhere As String

        mTotalCount = 0
        mTotalFetches = 0
        mFetchCount = 10000
        mCode = 0
        mQry = ""
        mWhere = ""
        mResIdstr = ""

        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogMEDLEY_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogMEDLEY_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try

            If gFromAccess = False Then
                ' mCode is still 0 here, so this counts every positive code. The Access variant
                ' differs only by leaving out the nolock hint.
                mTotalCount = gda.GetRecordsCount("Select count(*) from acm a with(nolock) where code > " & mCode & " and slcd = 'CL' and (SyncMark  NOT like '%Y%' or SyncMark ='' or SyncMark is null)")
            Else
                mTotalCount = gda.GetRecordsCount("Select count(*) from acm a where code > " & mCode & " and slcd = 'CL' and (SyncMark  NOT like '%Y%' or SyncMark ='' or SyncMark is null)")
            End If

            mTotalFetches = CInt(mTotalCount / mFetchCount)
            If mTotalFetches < CDbl(mTotalCount / mFetchCount) Then
                mTotalFetches = mTotalFetches + 1
            End If

            DropTable("zzTmpMEDLEYCust")
            If mTotalCount = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' Code is stored as varchar in the temp table, so ordering and paging convert it
                ' back to int to keep numeric order (10 after 9, not after 1).
                mQry = "select convert(varchar,a.code) as [Code],a.Name as [Name],isnull(ac.City,'') as [City],isnull(a.statecode,'') as [State], " &
                        " isnull(a.address,'') as [Address],isnull(a.address1,'') as [Address1],isnull(a.address3,'') as [Address2]," &
                        "isnull(convert(varchar,ac.Pin),'') as [Pincode], " &
                        " case when a.telephone <> '' then a.telephone  else a.Mobile End as [Mobile],isnull(a.email,'') as [Email],isnull(a.Dlno,'') as [Dlno],isnull(a.GSTNo,'') as [Gstno]  into zzTmpMEDLEYCust" &
                        " from acm a with(nolock)  left join acmextra ac with(nolock) on  (ac.code=a.code and ac.slcd='CL') " &
                        "   where a.slcd='CL' and a.code > 0 and (a.SyncMark  NOT like '%Y%' or a.SyncMark ='' or a.SyncMark is null) " & mWhere & " order by convert(int,a.code) ; "
                mQry = mQry & " update zzTmpMEDLEYCust set "
                mQry = mQry & " Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/') "
                mQry = mQry & ",Mobile = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Mobile,'""',''),']',')'),'[','('),';',''),'\','/') "
                mQry = mQry & ",Address1 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address1,'""',''),']',')'),'[','('),';',''),'\','/') "
            Else
                ' On the Access path, the temp table holds only customers that have a DL number,
                ' with no SyncMark filter and no Pincode, Mobile or Email columns.
                mQry = "select a.Code as [Code],a.Name,iif(isnull(a.address),'',a.address) as [Address],iif(isnull(a.Address1),'',a.Address1) as [Address1] " &
                       " ,iif(isnull(a.Address2),'',a.Address2) as [Address2],iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as Dlno,a.GSTNo as [Gstno]  into zzTmpMEDLEYCust from acm a where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'')"
            End If
            gda.InsertUpdateDeleteRecord(mQry, 0)
            BackgroundWorker1.ReportProgress(mTotalFetches)

            For iLoop As Integer = 1 To mTotalFetches
                BackgroundWorker1.ReportProgress(100 / mTotalFetches * iLoop)
                mQry = "select top " & mFetchCount & " * from zzTmpMEDLEYCust where convert(int,code) > " & mCode & " order by convert(int,code)"
                dt = gda.ExecuteDataTable(mQry)
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' Strips the outer brackets from the serialized array and nests the rows in an
                    ' object. For example, [{...},{...}] becomes {"MedleyId" :"token","Customer":
                    ' [ {...},{...} ]}. Rows.Count > 0 guarantees the brackets are there.
                    mJsonStr = "{""MedleyId"" :""" & mToken & """,""Customer"": [ " & mJsonStr.Substring(1, mJsonStr.Length - 2) & " ]}"

                    ' Column 0 is Code, the first column selected into the temp table.
                    mResCodes = (From dr1 As DataRow In dt.AsEnumerable
                                 Select Id = dr1.Item(0).ToString
                         ).ToList

                    mResIdstr = String.Join(",", mResCodes.ToArray())
                    mCode = dt.Rows(dt.Rows.Count - 1).Item("Code").ToString

                    mStrResponse = PostRequest(lUrlCustomer, mJsonStr, "MEDLEY")

                    If isErrMedley Then
                        CreateTextFile("CustMEDLEY_" & iLoop & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""
                End If

                ' A failed status stops the run before these codes are marked, leaving them for
                ' the next sync.
                If CheckStatusErr() Then
                    CreateTextFile("ErrlogMEDLEY_Cust3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit Sub
                End If

                ' Appends 'Y' only to rows still without one, so rows marked earlier are not
                ' doubled.
                mQry = "update acm set SyncMark =(isnull(SyncMark,'')+'Y') where slcd='CL' and code in (" & mResIdstr & ") and (SyncMark  NOT like '%Y%' or SyncMark ='' or SyncMark is null) "
                gda.InsertUpdateDeleteRecord(mQry, 0)
                mResIdstr = ""
            Next
        Catch ex As Exception
            CreateTextFile("ErrlogMEDLEY_Cust4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            DropTable("zzTmpMEDLEYCust")
            DropTable("zzTmpCustOsAmt")
        End Try
    End Sub

    ''' <summary>
    ''' Uploads products whose closing quantity differs from the last quantity sent to the service,
    ''' in pages of 30000. ItemAPISync stores that sent quantity in QtyMEDLEY, one row per item.
    ''' </summary>
    Private Sub SyncProduct_MEDLEY(lUrl As String)
        Dim dt As New DataTable
        Dim mResIds As List(Of String)
        Dim mResIdstr As String
        Dim mTotalCount As Integer
        Dim mTotalFetches As Integer
        Dim mFetchCount As Integer
        Dim mCode As Long
        Dim mQry As String
        Dim mWhere As String
        Dim mPrefix As String
        Dim mTempTableName As String

        mTotalCount = 0
        mTotalFetches = 0
        mFetchCount = 30000
        mCode = 0
        mQry = ""
        mResIdstr = ""
        mPrefix = "MEDLEY"
        mTempTableName = "zzTmp" & mPrefix & "Item"
        mWhere = ""
        mResIds = Nothing
        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogMEDLEY_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogMEDLEY_Item2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            ' Adds an ItemAPISync row for every positive item code not yet listed. The new rows
            ' have a null QtyMEDLEY, so the count and temp table below treat them as pending.
            gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select code from item with (nolock) where code > 0  and code not in (select itemc from ItemAPISync)", 0)

            ' An item is pending when its clqty differs from QtyMEDLEY or when QtyMEDLEY is null.
            mTotalCount = gda.GetRecordsCount("Select count(*) from  item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where (i.clqty <> it.QtyMEDLEY or it.QtyMEDLEY is null)")

            mTotalFetches = CInt(mTotalCount / mFetchCount)
            If mTotalFetches < CDbl(mTotalCount / mFetchCount) Then
                mTotalFetches = mTotalFetches + 1
            End If
            DropTable(mTempTableName)

            If mTotalCount = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' Scheme is always sent as an empty string. The GST rates are converted to
                ' varchar.
                mQry = " select CONVERT(varchar,i.code) as [Code],i.name as [Name],i.clqty as [Qty],i.Pack as [Pack],'' as [Scheme],isnull(i.mrp,0) as [Mrp],isnull(i.Srate,0) as [Srate]," &
                   " isnull(c.name,'') as [Company],isnull(m.name,'') as [Category],CONVERT(varchar,i.Cgst) as Cgstper,CONVERT(varchar,i.Sgst) as Sgstper,CONVERT(varchar,i.Igst) as Igstper,isnull(i.hsncode,'') as Hsncode  " &
                   "into " & mTempTableName & " from item i with(nolock) left join " &
                   " Company c with(nolock) on c.code=i.Compcode " &
                   " left join Master m with(nolock) on (i.ItemCat =m.code and m.slcd='IC') " &
                   " left join ItemAPISync it on i.code = it.itemc " &
                   " where i.code > 0 and (i.clqty <> it.QtyMEDLEY or it.QtyMEDLEY is null) " &
                   " order by  convert(int,i.code) ;"
                ' Applies the same character scrub as the customer uploads to Company and Name.
                mQry = mQry & " update " & mTempTableName & " set " &
                 " Company = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Company,'""',''),']',')'),'[','('),';',''),'\','/') " &
                 ",Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/') "
            End If
            gda.InsertUpdateDeleteRecord(mQry, 0)
            BackgroundWorker1.ReportProgress(mTotalFetches)

            For iLoop As Integer = 1 To mTotalFetches
                BackgroundWorker1.ReportProgress(100 / mTotalFetches * iLoop)

                If gFromAccess = False Then
                    mQry = "select top " & mFetchCount & " * from " & mTempTableName & " where convert(int,Code) > " & mCode & " order by convert(int,Code)"
                Else
                    ' The Access path uses val() for the numeric comparison and ordering that SQL
                    ' Server does with convert(int).
                    mQry = "select top " & mFetchCount & " * from " & mTempTableName & " where val(Code)>" & mCode & " order by val(Code)"
                End If
                dt = gda.ExecuteDataTable(mQry)
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' Same wrapping as for customers, with the rows placed under a "Product" array
                    ' next to MedleyId.
                    mJsonStr = "{""MedleyId"" :""" & mToken & """,""Product"": [ " & mJsonStr.Substring(1, mJsonStr.Length - 2) & " ]}"
                    mCode = dt.Rows(dt.Rows.Count - 1).Item("Code").ToString

                    mResIds = (From dr1 As DataRow In dt.AsEnumerable
                              Select Id = dr1.Item(0).ToString
                       ).ToList

                    mResIdstr = String.Join(",", mResIds.ToArray)

                    mStrResponse = PostRequest(lUrl, mJsonStr, "MEDLEY")

                    If isErrMedley Then
                        CreateTextFile("Item_MEDLEY_" & iLoop & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""

                    ' Here the status check sits inside the rows branch. On failure it closes mdr,
                    ' clears the upload label and returns before QtyMEDLEY is updated, so the page
                    ' is resent next run.
                    If CheckStatusErr() Then
                        CreateTextFile("ErrlogMEDLEY_Product_" & mStatusCode.ToString & "_" & Now.ToString("ddMMyyHHmmssff") & ".txt", mStrResponse, False)
                        mdr.Close()
                        lblUploadText.Text = ""
                        Exit Sub
                    End If

                    ' Copies each sent item's current clqty into QtyMEDLEY, so the item drops out
                    ' of the pending set until its quantity changes again.
                    gda.InsertUpdateDeleteRecord("update It set It.QtyMEDLEY = i.clqty from ItemAPISync It inner join  item i on It.itemc = i.code " &
                                                 " where It.itemc in (" & mResIdstr & ")", 0)
                    mJsonStr = ""
                    mWhere = ""
                End If
            Next
            ' The last page's DataTable is released here, after the loop ends normally.
            dt.Dispose()
            dt = Nothing

        Catch ex As Exception
            CreateTextFile("ErrlogMEDLEY_Product" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            ' The product temp table is dropped in every case, including the early returns.
            DropTable(mTempTableName)
        End Try
    End Sub
#End Region

End Class
