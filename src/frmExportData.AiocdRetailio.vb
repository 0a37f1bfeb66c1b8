' Pushes four kinds of records (salesmen, customer outstanding bills, scheme offers and customers)
' from the local database to remote endpoints given by URL, in pages sent through PostRequest.
' Each method follows the same path: check connectivity, count the pending rows, copy them into a
' zz-prefixed working table, then read that table in pages keyed on a rising code, post each page
' and test the reply with CheckStatusErr. The first three send pipe-delimited text with a header
' line under the AIOCD tag, and the customer sync sends a JSON object under the RETAILIO tag. What
' has been sent is recorded in the source tables (SyncMark letters on master and acm, OSAmtTPSync
' on Billost), so later runs pick up only new or changed rows. gFromAccess switches every query
' between SQL Server and Access syntax, and the methods share the form's last-response and
' status-code fields.
Imports System.Data.OleDb

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends salesmen (master rows with slcd 'SM') at most once per calendar day, using the Dt3
    ''' date on the modulename row captioned AIOCDLastSyncDt. On SQL Server it sends only codes
    ''' whose SyncMark lacks an 'A'; on Access it sends every salesman.
    ''' </summary>
    Private Sub UploadSalesMan(ByVal lUrlSaleSMan As String)

        Dim mSqlQuery As String
        Dim lServerData As String
        Dim mReportData As String = ""
        Dim lRdr As OleDbDataReader
        Dim mTotalRows As Integer = 0
        Dim lTotalBatch As Integer = 0
        Dim i, mBatchSize As Integer
        ' Page cursor: each page asks only for codes above the last one read, so no row is sent
        ' twice within one run.
        Dim lLastUserCode As Long = 0

        Dim lAIOCDLastSyncDt As Date
        Dim mCodeInd As String = ""
        mBatchSize = 500

        TimerAPI.Interval = mInterval

        'Check Sales Last synch date 

        lRdr = gda.ExecuteDataReader("Select isnull(Dt3,'01-01-2000') as dt from modulename where mcaption='AIOCDLastSyncDt'")

        If lRdr.HasRows Then
            lRdr.Read()
            ' With no stored row, the fallback date is far in the past, so the daily check below
            ' never stops the first run.
            lAIOCDLastSyncDt = lRdr("dt")     'set last sync
        Else
            lAIOCDLastSyncDt = "01-jan-2000"
        End If
        lRdr.Close()


        ' Both dates are compared as text in DateFormat, so a sync already stamped today ends the
        ' call before any network or table work.
        If Format(lAIOCDLastSyncDt, DateFormat) = Format(Date.Now, DateFormat) Then
            Exit Sub
        End If

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_Sman1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_Sman2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                mSqlQuery = "Select count(*) from master with (nolock) where code > 0 and slcd='SM' and (SyncMark  NOT like '%A%' or SyncMark ='' or SyncMark is null) "
            Else
                mSqlQuery = "Select count(*) from master where code > 0 and slcd='SM' "
            End If

            mTotalRows = gda.GetRecordsCount(mSqlQuery)
            ' Integer assignment rounds the quotient, and the check below turns it into a ceiling:
            ' 1250 rows gives 2.5, rounded to 2, which is less than 2.5, so 3 batches; 1500 rows
            ' gives exactly 3.
            lTotalBatch = mTotalRows / mBatchSize

            If lTotalBatch < (mTotalRows / mBatchSize) Then
                lTotalBatch = lTotalBatch + 1
            End If

            ' Dropped before the zero-row exit, so a working table left by an earlier run never
            ' survives.
            DropTable("zzTmpAIOCDSman")

            If mTotalRows = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' The pipe character is stripped from names because it is the field separator in
                ' the posted text. Locked is '1' when status is empty, null or '*', and '0'
                ' otherwise.
                mSqlQuery = "select code as [UserCode],name as [UserName],isnull(Mobile,'') as Mobile ,isnull(Email,'') as Email,'SalesMan' as [UserType] ,case when status IS null Or status='' or status='*' then '1' else '0' End as [Locked] into zzTmpAIOCDSman  from master where slcd='SM' and code>0 and (SyncMark  NOT like '%A%' or SyncMark ='' or SyncMark is null) ; " & _
"  update zzTmpAIOCDSman set  UserName = REPLACE(UserName,'|','') "
            Else
                mSqlQuery = "select code as [UserCode],name as [UserName],Mobile ,Email,'SalesMan' as [UserType] ,iif( isnull(status) Or status='' or status='*','1' , '0') as [Locked] into zzTmpAIOCDSman  from master where slcd='SM' and code>0 ;"
            End If

            gda.InsertUpdateDeleteRecord(mSqlQuery, 0)

            BackgroundWorker1.ReportProgress(lTotalBatch)

            For i = 1 To lTotalBatch

                ' Percentages per batch: with 3 batches, 33.3, 66.7 and 100 are passed in turn.
                BackgroundWorker1.ReportProgress((100 / lTotalBatch) * i)

                ' Each page is a self-contained payload that repeats the column header line.
                lServerData = "UserCode|UserName|Mobile|Email|UserType|Locked" & vbCrLf
                ' Keyset paging: if the last page ended at code 740, the next asks for the first
                ' 500 codes above 740.
                mSqlQuery = "select top " & mBatchSize & " * from zzTmpAIOCDSman where UserCode>" & lLastUserCode & " order by UserCode"
                lRdr = gda.ExecuteDataReader(mSqlQuery)
                If lRdr.HasRows Then
                    Do While (lRdr.Read())
                        lServerData = lServerData & _
                            lRdr("UserCode").ToString + "|" + lRdr("UserName").ToString + "|" + lRdr("Mobile").ToString + "|" + _
                            lRdr("Email").ToString + "|" + lRdr("UserType").ToString + "|" + lRdr("Locked").ToString + vbCrLf

                        lLastUserCode = Convert.ToInt32(lRdr("UserCode").ToString.Trim())

                        ' Builds a list such as ",12,15,740"; the leading comma is dropped by
                        ' Substring(1) when the update is built.
                        mCodeInd = mCodeInd & "," & lLastUserCode
                    Loop
                End If
                lRdr.Close()

                mReportData = lServerData

                If mReportData <> "" Then
                    mStrResponse = PostRequest(lUrlSaleSMan, lServerData, "AIOCD")
                    If isErrAIOCD Then
                        ' The failed payload is kept on disk under the batch number, for example
                        ' UploadSman_AIOCD3.txt.
                        CreateTextFile(String.Format("UploadSman_{0}{1}.txt", "AIOCD", i), mReportData, False)
                    End If
                    mReportData = ""
                End If

                ' Unlike the other uploads, a status error here does not stop the loop; later
                ' batches are still posted and marked.
                If CheckStatusErr() Then
                    'Status  = 400/500 could be Not Connected to Internet
                    CreateTextFile("Errlog_SMan3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    mCodeInd = ""
                Else
                    If gFromAccess = False Then
                        ' The NOT LIKE '%A%' guard keeps a code from getting a second 'A'. A
                        ' batch with a status error clears mCodeInd, so its codes stay unmarked.
                        mSqlQuery = "update master set SyncMark =(isnull(SyncMark,'')+'A') where slcd='SM' and code in (" + mCodeInd.Substring(1) + ") and (SyncMark  NOT like '%A%' or SyncMark ='' or SyncMark is null)"
                        gda.InsertUpdateDeleteRecord(mSqlQuery, 0)
                        mCodeInd = ""
                    End If

                End If

            Next i

            DropTable("zzTmpAIOCDSman")


            ' Stamps today's date (update if the row exists, insert otherwise). This runs whenever
            ' the loop ends without an exception, including runs where some batches returned a
            ' status error.
            lRdr = gda.ExecuteDataReader("Select isnull(Dt3,'01-01-2000') as dt from modulename where mcaption='AIOCDLastSyncDt'")

            If lRdr.HasRows Then
                lRdr.Read()
                gda.InsertUpdateDeleteRecord("Update modulename set dt3='" + Format(Date.Now, DateFormat) + "' where mcaption='AIOCDLastSyncDt'", 0)
            Else
                gda.InsertUpdateDeleteRecord("Insert into modulename(Mcaption,dt3)values('AIOCDLastSyncDt','" + Format(Date.Now, DateFormat) + "')", 0)
            End If
            lRdr.Close()

        Catch ex As Exception
            ' The status code from the last post is part of the log name, which separates
            ' network-related failures from others.
            CreateTextFile("Errlog_SMan4_" & mStatusCode.ToString() & ".txt", ex.Message, False)

        End Try

    End Sub

    ''' <summary>
    ''' Sends customer bills whose outstanding amount changed since the last successful upload.
    ''' There is no daily limit, and the changed set is recorded only after every page has posted.
    ''' </summary>
    Private Sub UploadOutstanding(ByVal lUrlOutStanding As String)

        Dim mSqlQuery As String
        Dim lServerData As String
        Dim mReportData As String
        Dim lRdr As OleDbDataReader
        Dim mTotalRows As Integer = 0
        Dim lTotalBatch As Integer = 0
        Dim i, mBatchSize As Integer
        Dim lLastCustomerCode As Long = 0
        ' Cleared by the first failing batch; it decides whether the -999 marks are turned back
        ' into sent amounts.
        Dim lSucceeded As Boolean = True

        Dim lNolock As String

        mBatchSize = 500

        TimerAPI.Interval = mInterval

        'Check Internet Connectivity
        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_Due1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_Due2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                ' On Access, lNolock stays Nothing, which concatenates as an empty string, so the
                ' same SQL text serves both databases.
                lNolock = "with (nolock)"
            End If

            'mark changed outstanding rows with OSAmtTPSync = -999 so that they are uploaded to cloud
            gda.InsertUpdateDeleteRecord("update Billost set OSAmtTPSync = -999 where slcd = 'CL' " & _
            " and vtype in ('SB','SR','CN','DN','BC','RQ') and (osAmt <> OSAmtTPSync or OSAmtTPSync is null) " & _
            " and Acno in (select code from Acm " & lNolock & " where left(name,1) <> '~' and Slcd = 'CL' )", 0)


            ' Counts only the rows just marked -999, which are the rows the working table will
            ' hold.
            mTotalRows = gda.GetRecordsCount("Select count(*) from billost " & lNolock & " where [slcd]='CL' and [OSAmtTPSync]=-999")

            lTotalBatch = mTotalRows / mBatchSize
            If lTotalBatch < (mTotalRows / mBatchSize) Then
                lTotalBatch = lTotalBatch + 1
            End If

            DropTable("zzTmpAIOCDDue")

            If mTotalRows = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' DueDate falls back to the bill date when empty. Style 106 renders dates as text
                ' in day, month name and year form, and each row reparses that text with CDate
                ' before reformatting it. AdjustedAmount is always the constant '0'.
                mSqlQuery = "select Acno as [CustomerCode],Vno as [DocumentNumber],CONVERT(nvarchar,vdt,106) as [DocumentDate] ,Acamt as [Amount],Osamt as [PendingAmount],'0' as [AdjustedAmount],CONVERT(varchar,ISNULL(DueDate,vdt),106) as [DueDate]  into zzTmpAIOCDDue from billost where slcd='CL' and OSAmtTPSync = -999 "
            Else
                ' Access has no CONVERT style, so the dates are formatted straight into
                ' DateFormat, with the same fallback to the bill date.
                mSqlQuery = "select Acno as [CustomerCode],Vno as [DocumentNumber],format(vdt,'" & DateFormat & "') as [DocumentDate] ,Acamt as [Amount],Osamt as [PendingAmount],'0' as [AdjustedAmount],iif(ISNULL(DueDate),format(vdt,'" & DateFormat & "'),format(DueDate,'" & DateFormat & "')) as [DueDate]  into zzTmpAIOCDDue  from billost where slcd='CL' and OSAmtTPSync = -999 "
            End If

            gda.InsertUpdateDeleteRecord(mSqlQuery, 0)

            BackgroundWorker1.ReportProgress(lTotalBatch)

            For i = 1 To lTotalBatch

                BackgroundWorker1.ReportProgress((100 / lTotalBatch) * i)

                lServerData = "CustomerCode|DocumentNumber|DocumentDate|Amount|PendingAmount|AdjustedAmount|DueDate" & vbCrLf
                ' With ties keeps all bills of the page's last customer together; Access's top
                ' already returns ties.
                mSqlQuery = "select top " & mBatchSize & IIf(gFromAccess, "", " with ties") & " * from zzTmpAIOCDDue where CustomerCode > " & lLastCustomerCode & _
                " order by CustomerCode"
                lRdr = gda.ExecuteDataReader(mSqlQuery)
                If lRdr.HasRows Then
                    Do While (lRdr.Read())

                        lServerData = lServerData & _
                            lRdr("CustomerCode").ToString + "|" + _
                            lRdr("DocumentNumber").ToString + "|" + _
                            CDate(lRdr("DocumentDate").ToString).ToString(DateFormat) + "|" + _
                            lRdr("Amount").ToString + "|" + _
                            lRdr("PendingAmount").ToString + "|" + _
                            lRdr("AdjustedAmount").ToString + "|" + _
                        CDate(lRdr("DueDate").ToString).ToString(DateFormat) + vbCrLf

                        ' The cursor advances to the last customer in the page; that customer's
                        ' bills are excluded from the next page by the > test.
                        lLastCustomerCode = Convert.ToInt32(lRdr("CustomerCode").ToString.Trim())
                    Loop
                End If
                lRdr.Close()

                mReportData = lServerData

                If mReportData <> "" Then
                    mStrResponse = PostRequest(lUrlOutStanding, mReportData, "AIOCD")
                    If isErrAIOCD Then
                        CreateTextFile(String.Format("UploadOS_{0}{1}.txt", "AIOCD", i), mReportData, False)
                    End If
                    mReportData = ""
                End If

                ' On a status error the loop stops, so the rows stay at -999. The next run
                ' re-marks them (osAmt differs from -999) and sends the whole changed set again.
                If CheckStatusErr() Then
                    CreateTextFile("Errlog_Due3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    lSucceeded = False
                    Exit For
                End If

            Next i

            If lSucceeded Then
                ' Records what was sent: a bill sent with osAmt 500 gets OSAmtTPSync 500 and is
                ' skipped next run until its outstanding becomes, say, 300.
                gda.InsertUpdateDeleteRecord("update Billost set OSAmtTPSync = osAmt where OSAmtTPSync = -999 ", 0)
            End If

            DropTable("zzTmpAIOCDDue")

        Catch ex As Exception
            CreateTextFile("Errlog_Due4_" & mStatusCode.ToString() & ".txt", ex.Message, False)

        End Try

    End Sub

    ''' <summary>
    ''' Sends every fifo row with a nonzero scm1 as a scheme line on every run; nothing marks rows
    ''' as sent. MinQuantity is 0, and the percentage, date range and remarks columns are empty.
    ''' </summary>
    Private Sub UploadSchemeOffers(ByVal lUrlScheme As String)

        Dim mSqlQuery As String
        Dim lServerData As String
        Dim mReportData As String
        Dim lRdr As OleDbDataReader
        Dim mTotalRows As Integer = 0
        Dim lTotalBatch As Integer = 0
        Dim i, mBatchSize As Integer
        Dim lLastCustomerCode As Long = 0
        Dim lNolock As String


        mBatchSize = 500

        TimerAPI.Interval = mInterval

        'Check Internet Connectivity
        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_Sch1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_Sch2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                lNolock = " with(nolock) "
            End If

            ' Counts the same rows the working table will copy, so the batch count matches its
            ' size.
            mTotalRows = gda.GetRecordsCount("Select count(*) from fifo " & lNolock & " where scm1<>0 ")

            lTotalBatch = mTotalRows / mBatchSize
            If lTotalBatch < (mTotalRows / mBatchSize) Then
                lTotalBatch = lTotalBatch + 1
            End If


            DropTable("zzTmpAIOCDSch")

            If mTotalRows = 0 Then
                Exit Sub
            End If

            mSqlQuery = "select itemc as [ProductCode],scm1 as [Quantity],scm2 as [FreeQuantity],0 as [MinQuantity]  ,'' as [SchemePercentage],'' as [SchemeFrom],'' as [SchemeUpto],'' as [Remarks]  into zzTmpAIOCDSch  from fifo " & lNolock & " where scm1<>0 order by Itemc ;"


            gda.InsertUpdateDeleteRecord(mSqlQuery, 0)

            ' Adds a unique rising number to each copied row so pages can be taken with a simple
            ' srno > cursor test, independent of how product codes repeat.
            gda.InsertUpdateDeleteRecord("alter table zzTmpAIOCDSch add srno int Not Null identity(1,1)", 0)

            BackgroundWorker1.ReportProgress(lTotalBatch)

            For i = 1 To lTotalBatch

                BackgroundWorker1.ReportProgress((100 / lTotalBatch) * i)
                lServerData = "ProductCode|Quantity|FreeQuantity|MinQuantity|SchemePercentage|SchemeFrom|SchemeUpto|Remarks" & vbCrLf

                ' Here lLastCustomerCode holds the last srno read, not a customer code.
                mSqlQuery = "select top " & mBatchSize & " * from zzTmpAIOCDSch where srno > " & lLastCustomerCode & _
                " order by srno"

                lRdr = gda.ExecuteDataReader(mSqlQuery)
                If lRdr.HasRows Then
                    Do While (lRdr.Read())
                        lServerData = lServerData & _
                                   lRdr("ProductCode").ToString + "|" + _
                                   lRdr("Quantity").ToString + "|" + _
                                   lRdr("FreeQuantity").ToString + "|" + _
                                   lRdr("MinQuantity").ToString + "|" + _
                                   lRdr("SchemePercentage").ToString + "|" + _
                                   lRdr("SchemeFrom").ToString + "|" + _
                                   lRdr("SchemeUpto").ToString + "|" + _
                                   lRdr("Remarks").ToString + vbCrLf

                        lLastCustomerCode = Convert.ToInt32(lRdr("srno").ToString.Trim())
                    Loop
                End If
                lRdr.Close()

                mReportData = lServerData

                If mReportData <> "" Then
                    mStrResponse = PostRequest(lUrlScheme, mReportData, "AIOCD")
                    If isErrAIOCD Then
                        CreateTextFile(String.Format("UploadScheme_{0}{1}.txt", "AIOCD", i), mReportData, False)
                    End If
                    mReportData = ""
                End If

                ' The first failing batch stops the loop; the working table is still dropped
                ' below.
                If CheckStatusErr() Then
                    CreateTextFile("Errlog_Sch3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    Exit For
                End If

            Next i

            DropTable("zzTmpAIOCDSch")

        Catch ex As Exception
            CreateTextFile("Errlog_Sch4_" & mStatusCode.ToString() & ".txt", ex.Message, False)

        End Try

    End Sub

    ''' <summary>
    ''' Sends customers (acm rows with slcd 'CL') that lack an 'R' in SyncMark as JSON, 200 per
    ''' page. After each page posts without a status error, that page's codes get the 'R', so a
    ''' later run resends only unsent or failed pages.
    ''' </summary>
    Private Sub SyncCust_RETAILIO(ByVal lUrlCustomer As String)

        Dim dsData As New DataTable

        Dim mTotalRows As Integer = 0
        Dim mTotalBatch As Integer = 0
        Dim i, mBatchSize As Integer
        Dim lLastCustomerCode As Long = 0
        Dim mSqlQuery As String = ""
        Dim mSyncCodeInd As String = "" 'ind of customer to set as Sync
        ' Stays empty unless both an admin database name and a central sale unit are set.
        Dim mCorpCondition As String = ""

        mBatchSize = 200

        TimerAPI.Interval = mInterval


        'Check Internet Connectivity
        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogRETAILIO_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogRETAILIO_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try

            If (mAdminDbName <> "" And mCentralSaleUnit <> "") Then
                ' Limits the sync to customers whose AlterCode starts with the central sale unit's
                ' three characters; single quotes are doubled so the value stays one SQL literal.
                mCorpCondition = String.Format(" and LEFT(a.AlterCode,3)='{0}'", mCentralSaleUnit.Replace("'", "''"))
            End If

            If gFromAccess = False Then
                ' lLastCustomerCode is still 0 here, so this counts every unmarked customer.
                mTotalRows = gda.GetRecordsCount("Select count(*) from acm a with(nolock) where code > " & lLastCustomerCode & " and slcd = 'CL' and (SyncMark  NOT like '%R%' or SyncMark ='' or SyncMark is null) " & mCorpCondition)
            Else
                mTotalRows = gda.GetRecordsCount("Select count(*) from acm a where code > " & lLastCustomerCode & " and slcd = 'CL' and (SyncMark  NOT like '%R%' or SyncMark ='' or SyncMark is null) " & mCorpCondition)
            End If

            mTotalBatch = mTotalRows / mBatchSize
            If mTotalBatch < (mTotalRows / mBatchSize) Then
                mTotalBatch = mTotalBatch + 1
            End If

            DropTable("zzTmpRETAILIOCust")
            DropTable("zzTmpCustOsRET")

            If mTotalRows = 0 Then
                Exit Sub
            End If

            ' Per-customer total of positive outstanding on vouchers whose type is S followed by a
            ' digit or B. It feeds the blocking test below and is dropped inside the same batch
            ' that builds the customer table.
            gda.InsertUpdateDeleteRecord("select Acno,sum(osamt) as [OSAmt] into zzTmpCustOsRET from Billost where slcd='CL' and acno>0 and osamt>0 and vtype like 'S[0-9B]' " & _
                                         " group by Acno", 0)


            If gFromAccess = False Then
                ' isRetailerBlocked is 0 when status is '*', or when MaxOSAmt is positive and
                ' outstanding exceeds it (limit 10000 with 12000 outstanding gives 0); otherwise
                ' it is 1. The address joins the non-empty lines with commas and appends the PIN.
                ' Contact name and mobile fall back to the second contact when the first is empty.
                mSqlQuery = "select a.Name as [name],a.email,case when a.ContactPerson1<>'' then a.ContactPerson1 else a.ContactPerson2 End as [contactPerson] " & _
                 " ,case when a.Contact1Mobile <>'' then a.Contact1Mobile else a.Contact2Mobile End as [contactPersonMobileNumber], convert(nvarchar,a.Code) as [distributorRetailerCode] " & _
                 " ,isnull(ac.City,'') as [city],case when a.address<>'' then ( a.address + (case when a.address1<>'' then ', ' + a.address1 else '' end) + (case when a.address2<>'' then ', ' + a.address2 else '' end) " & _
                 " + (case when a.address3<>'' then ', ' + a.address3 else '' end) + (case when ac.PIN <>'' then ' - ' + convert(nvarchar,ac.PIN) else '' end) ) else null end as [addressText] " & _
                 " ,cast((case when a.status='*' then 0 when a.MaxOSAmt > 0 then (case when isnull(zz.OSAmt,0.00) > a.MaxOSAmt then 0  else 1 end ) else 1 end) as bit) as [isRetailerBlocked] " & _
                 " ,case when a.status='*' then cast(0 as bit) else cast(1 as bit) end as [isActive],case when isnull(a.DLNO,'')<>'' then a.DLNO else isnull(a.DLNO1,'') end as drugLicense " & _
                 " into zzTmpRETAILIOCust from acm a with(nolock) left join acmextra ac with(nolock) on " & _
                 " (ac.code=a.code and ac.slcd='CL') left join zzTmpCustOsRET zz with(nolock) on (zz.acno=a.code) " & _
                 " where a.slcd='CL' and a.code > 0 and (SyncMark  NOT like '%R%' or SyncMark ='' or SyncMark is null) " & mCorpCondition & " order by convert(int,a.code) ;  drop table zzTmpCustOsRET ;"

                mSqlQuery = mSqlQuery & " update zzTmpRETAILIOCust set "
                ' In each text column, double quotes and semicolons are removed, square brackets
                ' become round ones, and backslashes become forward slashes.
                mSqlQuery = mSqlQuery & " Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSqlQuery = mSqlQuery & ",contactPerson = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(contactPerson,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSqlQuery = mSqlQuery & ",city = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(city,'""',''),']',')'),'[','('),';',''),'\','/') "
                mSqlQuery = mSqlQuery & ",addressText = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(addressText,'""',''),']',')'),'[','('),';',''),'\','/') "

            Else
                mSqlQuery = "select a.Code as [Code],a.Name,iif(isnull(a.address),'',a.address) as [Address],iif(isnull(a.Address1),'',a.Address1) as [Address1] " & _
                " ,iif(isnull(a.Address2),'',a.Address2) as [Address2],iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as Dlno,a.GSTNo as [Gstno] " & _
                " into zzTmpRETAILIOCust from acm a where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'') "
            End If

            gda.InsertUpdateDeleteRecord(mSqlQuery, 0)

            BackgroundWorker1.ReportProgress(mTotalBatch)

            For i = 1 To mTotalBatch

                BackgroundWorker1.ReportProgress((100 / mTotalBatch) * i)

                ' The code is stored as text, so ordering and comparing go through convert(int).
                ' As strings '10' sorts before '9', which would break the > cursor.
                mSqlQuery = "select top " & mBatchSize & " * from zzTmpRETAILIOCust where convert(int,distributorRetailerCode) > " & lLastCustomerCode & _
                " order by convert(int,distributorRetailerCode)"


                dsData = gda.ExecuteDataTable(mSqlQuery)

                If dsData.Rows.Count > 0 Then

                    ' Serializing the DataTable yields a JSON array with one object per row, keyed
                    ' by the column aliases above.
                    mJsonStr = Newtonsoft.Json.JsonConvert.SerializeObject(dsData)

                    ' Reading the field as String works because the code column was converted to
                    ' nvarchar when the table was built.
                    Dim arrayCodeList = dsData.AsEnumerable() _
                                    .Select(Function(r) r.Field(Of String)("distributorRetailerCode")).ToList()

                    mSyncCodeInd = String.Join(",", arrayCodeList.ToArray())

                    ' The last row holds the highest code in the page, since the page is ordered
                    ' by that code.
                    lLastCustomerCode = dsData.Rows(dsData.Rows.Count - 1)("distributorRetailerCode").ToString

                    ' Wraps the row array as the value of a data property, giving an object of the
                    ' form {"data": [...]}.
                    mJsonStr = "{" & "  " & """data"" " & ":" & mJsonStr & "}"

                    ' Cleared before each post, so the status check below reflects this page's
                    ' request.
                    mStatusCode = 0
                    mStrResponse = PostRequest(lUrlCustomer, mJsonStr, "RETAILIO")
                    If isErrRetailio Then
                        ' The error file keeps the server's reply followed by the exact JSON sent.
                        CreateTextFile("Cust_RETAILIO_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""

                End If

                ' On a status error the page's codes are left unmarked and the loop stops, so the
                ' next run starts again from those customers.
                If CheckStatusErr() Then
                    CreateTextFile("ErrlogRETAILIO_Cust3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    Exit For
                Else
                    'Update SyncMark
                    mSqlQuery = "update acm set SyncMark =(isnull(SyncMark,'')+'R') where slcd='CL' and code in (" + mSyncCodeInd + ") and (SyncMark  NOT like '%R%' or SyncMark ='' or SyncMark is null) "
                    gda.InsertUpdateDeleteRecord(mSqlQuery, 0)
                    mSyncCodeInd = ""
                End If

            Next

            DropTable("zzTmpRETAILIOCust")

        Catch ex As Exception
            CreateTextFile("ErrlogRETAILIO_Cust4_" & mStatusCode.ToString() & ".txt", ex.Message, False)
        End Try

    End Sub

End Class
