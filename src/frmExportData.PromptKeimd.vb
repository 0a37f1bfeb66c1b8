' Sends customer outstanding bills, scheme offers and item stock from the local database to the
' PROMPT and KEIMD/KEI web endpoints as JSON batches. Each sync method follows the same path. It
' checks connectivity, then counts the pending rows. It copies them with SELECT INTO into a zzTmp
' work table and pages through that table in ascending numeric key order, using lastJobId as the
' cursor. Each page is serialized with Json.NET and posted through PostRequest. After the post,
' CheckStatusErr is tested, and where the method keeps sync state, the sent rows are marked as
' done. The methods share the mJsonStr, mStrResponse and mStatusCode fields, report progress
' through BackgroundWorker1, and write every failure to a text log file instead of throwing.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copied into TimerAPI.Interval at the start of every sync method.
    ''' </summary>
    Private mInterval As Integer    'Timer Value

    ''' <summary>
    ''' Holds the serialized JSON of the current batch and is cleared right after each post.
    ''' </summary>
    Private mJsonStr As String
    ''' <summary>
    ''' Last response text from PostRequest; the error logs and the debug dumps write it out.
    ''' </summary>
    Private mStrResponse As String
    ''' <summary>
    ''' Only read here, as part of error log file names.
    ''' </summary>
    Private mStatusCode As Integer

    ''' <summary>
    ''' mUserID and mToken go into the query string of the PROMPT posts; the KEIMD and KEI posts use
    ''' lUrl as given.
    ''' </summary>
    Public mUserID As String
    Public mToken As String
    ''' <summary>
    ''' Used only in the CYNODEX item filter, with single quotes doubled before it is put into SQL.
    ''' </summary>
    Public mBranchCode As String

    ''' <summary>
    ''' Flags open CL bills with the marker -999 in OSAmtPROMPT and copies them into zzTmpPROMPTDue.
    ''' It then sends them to lUrl in batches of up to 2000 rows per customer-code range. After each
    ''' batch that succeeds, it sets OSAmtPROMPT back to osAmt for the customers it sent.
    ''' </summary>
    Private Sub SyncOutStanding_PROMPT(lUrl As String)

        Dim dt As New DataTable
        Dim lCustCodes As List(Of String)

        Dim rowId As Integer
        Dim rowCount As Integer
        Dim recCount As Integer
        ' Paging cursor: the highest CustomerCode sent so far. Each batch asks only for codes
        ' above it.
        Dim lastJobId As Long
        Dim lstr As String
        Dim sqlstr As String = ""
        Dim urlQstr As String
        Dim lNolock As String = ""

        rowCount = 0
        rowId = 0
        recCount = 2000
        lastJobId = 0
        lstr = ""

        ' Appended to lUrl on every post, so the credentials travel in the query string.
        urlQstr = String.Format("?Username={0}&Userkey={1}", mUserID, mToken)
        lCustCodes = Nothing

        TimerAPI.Interval = mInterval

        Try
            ' Without connectivity the method logs a message and returns before any table is
            ' marked.
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogPROMPT_outstand.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_outstand.txt", ex.Message, False)
            Exit Sub
        End Try

        Try

            ' The nolock hint is valid only on SQL Server, so the Access path leaves it empty.
            If gFromAccess = False Then
                lNolock = "with (nolock)"
            End If

            ' Marks the pending bills. Only document types SB, SR, CN, DN, BC and RQ are marked,
            ' and only for CL accounts whose name does not start with '~'. Every later query finds
            ' them by this -999 marker.
            gda.InsertUpdateDeleteRecord("update Billost set OSAmtPROMPT = -999 where slcd = 'CL' " &
                                         " and vtype in ('SB','SR','CN','DN','BC','RQ') " &
                                         " and Acno in (select code from Acm " & lNolock & " where SUBSTRING(name,1,1) <> '~' and Slcd = 'CL' )")


            ' The marker is compared as decimal(18,2) so the count matches the value the update
            ' above stored.
            rowCount = gda.GetRecordsCount("Select count(*) from billost " & lNolock & " where [slcd]='CL' and [OSAmtPROMPT]=convert(decimal(18,2),-999) ")

            ' Rounds the batch count up. For example, 4500/2000 = 2.25 and CInt gives 2; because 2
            ' < 2.25 it becomes 3. For 3200 rows, 1.6 rounds to 2, which is not below 1.6, so it
            ' stays 2.
            rowId = CInt(rowCount / recCount)
            If rowId < rowCount / recCount Then
                rowId += 1
            End If
            ' SELECT INTO fails if the target table already exists, so any leftover copy is
            ' dropped first.
            DropTable("zzTmpPROMPTDue")

            ' The Finally block still runs on this early exit.
            If rowCount = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' Style 102 gives yyyy.mm.dd; replacing the dots and appending T00:00:00 turns it
                ' into an ISO date-time. DueDate falls back to vdt and uses style 103, dd/mm/yyyy.
                lstr = "select convert(varchar,Acno) as [CustomerCode],convert(varchar,Vno) as [DocumentNumber],replace(convert(nvarchar(10),vdt,102),'.','-') + 'T00:00:00' as [DocumentDate] ,Acamt as [Amount],(Acamt-osamt) as [AdjustedAmount],Osamt as [PendingAmount],CONVERT(varchar,ISNULL(DueDate,vdt),103) as [DueDate]  ,'' as [Remarks] into zzTmpPROMPTDue from billost where slcd='CL' and OSAmtPROMPT = -999 "
            Else
                ' Access has no CONVERT styles, so dates use the application's DateFormat. Its
                ' quotes are doubled so it can sit inside a SQL literal. AdjustedAmount is a
                ' constant '0', and there is no Remarks column.
                lstr = "select Acno as [CustomerCode],Vno as [DocumentNumber],format(vdt,'" & Replace(DateFormat, "'", "''") & "') as [DocumentDate] ,Acamt as [Amount],Osamt as [PendingAmount],'0' as [AdjustedAmount],iif(ISNULL(DueDate),format(vdt,'" & Replace(DateFormat, "'", "''") & "'),format(DueDate,'" & Replace(DateFormat, "'", "''") & "')) as [DueDate]  into zzTmpPROMPTDue  from billost where slcd='CL' and OSAmtPROMPT = -999 "
            End If

            gda.InsertUpdateDeleteRecord(lstr)

            BackgroundWorker1.ReportProgress(rowId)
            Dim i As Integer
            For i = 1 To rowId

                ' Gives the share of batches started. With 3 batches the values are 33.3, 66.7 and
                ' 100, which become integers when passed to ReportProgress.
                BackgroundWorker1.ReportProgress((100 / rowId) * i)
                'CustomerCode,DocumentNumber,DocumentDate,Amount,AdjustedAmount,PendingAmount,DueDate
                lstr = "select top " & recCount & " with ties * from zzTmpPROMPTDue where convert(int,CustomerCode) > " & lastJobId & " order by convert(int,CustomerCode)"
                ' Takes the next 2000 rows by numeric customer code. WITH TIES also returns every
                ' row that shares the last code, so one customer's documents never span two
                ' batches and the "> lastJobId" filter skips none of them.
                dt = gda.ExecuteDataTable(lstr)

                If dt.Rows.Count > 0 Then

                    ' Json.NET writes the DataTable as an array of row objects, one property per
                    ' column.
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' A customer with several documents appears several times in this list, which
                    ' the IN clause tolerates.
                    lCustCodes = dt.AsEnumerable().Select(Function(r) r.Field(Of String)("CustomerCode")).ToList
                    ' The comma-joined codes become the IN list of the update below.
                    sqlstr = String.Join(",", lCustCodes.ToArray)

                    ' Rows are ordered by code, so the last row carries the highest code and
                    ' becomes the cursor for the next batch.
                    lastJobId = CLng(dt.Rows(dt.Rows.Count - 1)("CustomerCode").ToString)
                    mStrResponse = PostRequest(lUrl & urlQstr, mJsonStr, "PROMPT")

                    ' When the flag is set, the response and the payload of each batch are saved
                    ' side by side for inspection.
                    If isErrPrompt = True Then
                        CreateTextFile("OS_PROMPT_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""

                End If

                ' This runs even for an empty batch. On an error the loop stops before the update
                ' below, so the unsent bills keep -999 and are picked up again on a later run.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogPROMPT_OutStand3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit For
                End If

                ' Puts the real outstanding amount back in place of the marker for every -999 row
                ' of the accounts just sent. Those rows then no longer match the batch query or
                ' the next count.
                lstr = "update Billost set OSAmtPROMPT = osAmt where OSAmtPROMPT = -999 and acno in (" & sqlstr & ")"
                If sqlstr <> "" Then gda.InsertUpdateDeleteRecord(lstr)
                sqlstr = ""
            Next i
            DropTable("zzTmpPROMPTDue")
        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_OutStand4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            ' Runs on every exit path, including the early Exit Sub and caught exceptions, so the
            ' work table does not outlive the call.
            DropTable("zzTmpPROMPTDue")
        End Try
    End Sub

    ''' <summary>
    ''' Sends every fifo row with a non-zero scm1 to lUrlScheme as product scheme offers, in batches
    ''' of up to 2000 rows per product-code range. It keeps no per-row marker, so each call sends
    ''' the full current set again.
    ''' </summary>
    Private Sub SyncSchemeOffers_PROMPT(lUrlScheme As String)

        Dim dt As New DataTable
        Dim itemc As List(Of String)

        Dim rowId As Integer
        Dim rowCount As Integer
        Dim recCount As Integer
        Dim lastJobId As Long
        Dim lstr As String
        Dim sqlstr As String = ""
        Dim urlQstr As String
        Dim lNolock As String = ""

        rowCount = 0
        rowId = 0
        recCount = 2000
        lastJobId = 0
        lstr = ""

        itemc = Nothing
        urlQstr = String.Format("?Username={0}&Userkey={1}", mUserID, mToken)

        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogPROMPT_Sch1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_Sch2.txt", ex.Message, False)
            Exit Sub
        End Try


        Try

            If gFromAccess = False Then
                lNolock = " with(nolock) "
            End If


            ' Counts the same rows that the SELECT INTO below copies, so the batch count fits the
            ' work table.
            rowCount = gda.GetRecordsCount("Select count(*) from fifo " & lNolock & " where scm1<>0 ")

            rowId = CInt(rowCount / recCount)
            If rowId < rowCount / recCount Then
                rowId += 1
            End If
            ' Dropped first because SELECT INTO needs a table name that does not exist yet.
            DropTable("zzTmpPROMPTSch")

            If rowCount = 0 Then
                Exit Sub
            End If

            ' This ORDER BY does not fix the order of the copied table. The batch query below
            ' does its own ordering.
            lstr = "select  convert(varchar,itemc) as [ProductCode],scm1 as [Quantity],scm2 as [FreeQuantity],0 as [MinQuantity] " &
                 " ,0 as [SchemePercentage],'' as [SchemeStartDate],'' as [SchemeExpiryDate] " &
                 " into zzTmpPROMPTSch " &
                 " from fifo " & lNolock & " where scm1 <> 0 order by Itemc ;"

            ' Creates zzTmpPROMPTSch. ProductCode is stored as varchar, and the batch query
            ' converts it back to int for numeric ordering.
            gda.InsertUpdateDeleteRecord(lstr)

            BackgroundWorker1.ReportProgress(rowId)
            Dim i As Integer
            For i = 1 To rowId

                BackgroundWorker1.ReportProgress((100 / rowId) * i)

                ' WITH TIES keeps all fifo rows of one product in the same batch, so the ">
                ' lastJobId" cursor does not skip the rest of them.
                lstr = "select top " & recCount & " with ties * from zzTmpPROMPTSch where convert(int,ProductCode) > " & lastJobId & " order by convert(int,ProductCode)"
                dt = gda.ExecuteDataTable(lstr)

                If dt.Rows.Count > 0 Then

                    mJsonStr = JsonConvert.SerializeObject(dt)
                    itemc = dt.AsEnumerable().Select(Function(r) r.Field(Of String)("ProductCode")).ToList
                    sqlstr = String.Join(",", itemc.ToArray)

                    ' The highest ProductCode in this batch becomes the lower bound for the next
                    ' one.
                    lastJobId = CLng(dt.Rows(dt.Rows.Count - 1)("ProductCode").ToString)
                    mStrResponse = PostRequest(lUrlScheme & urlQstr, mJsonStr, "PROMPT")

                    If isErrPrompt = True Then
                        CreateTextFile("Sch_PROMPT_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""

                End If

                ' Any error status ends the loop; the batches still to come are not sent in this
                ' call.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogPROMPT_SCM_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit For
                End If

            Next i
            DropTable("zzTmpPROMPTSch")

        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_Sch4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            DropTable("zzTmpPROMPTSch")
        End Try

    End Sub


    ''' <summary>
    ''' Sends changed SB bill balances to lUrl in batches of up to 1000 rows per customer id. A bill
    ''' is sent only when its OsAmtKEIMD differs from Osamt or is null. Each row joins the bill with
    ''' its PorderCount purchase-order record and its Acm account details.
    ''' </summary>
    Private Sub SyncOutStanding_KEIMD(lUrl As String)

        Dim dt As New DataTable
        Dim lCustCodes As List(Of Integer)


        Dim rowId As Integer
        Dim rowCount As Integer
        Dim recCount As Integer
        Dim lastJobId As Long
        Dim lstr As String
        Dim sqlstr As String = ""
        ' The platform name builds both the work table name, zzTmpKEIMDOuts, and the log file
        ' names.
        Dim platform As String = "KEIMD"
        Dim outsTable As String = "zzTmp" & platform & "Outs"

        rowCount = 0
        rowId = 0
        recCount = 1000
        lastJobId = 0
        lstr = ""
        lCustCodes = Nothing
        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & platform & "_Outstan.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & platform & "_Outstan.txt", ex.Message, False)
            Exit Sub
        End Try


        Try

            ' In the Access path rowCount stays 0, so the method returns below without sending
            ' anything.
            If gFromAccess = False Then
                ' Unlike the PROMPT version, this marks only bills whose last sent amount differs
                ' from the current Osamt or was never set. Unchanged balances are not sent again.
                gda.InsertUpdateDeleteRecord("update Billost set OsAmtKEIMD = -999 where slcd = 'CL' " &
                                         " and vtype in ('SB')  " &
                                         " and Acno in (select code from Acm with(nolock)" &
                                         " where SUBSTRING(name,1,1) <> '~' and Slcd = 'CL' )" &
                                         " and (OsAmtKEIMD <> Osamt or OsAmtKEIMD is null)")

                ' The count uses the same joins as the copy below, so it only counts bills that
                ' have a matching PorderCount row.
                rowCount = gda.GetRecordsCount("Select count(*) from billost b with(nolock) inner join PorderCount po " &
                                           " with(nolock) on  (po.PurVno=b.Vno and po.PurVdt=b.Vdt and po.PurVtype=b.Vtype) " &
                                           " inner join Acm a with(nolock) on a.code=b.acno where b.slcd='CL' and OsAmtKEIMD = -999")
            End If

            rowId = CInt(rowCount / recCount)
            If rowId < rowCount / recCount Then
                rowId += 1
            End If
            ' Dropped before the SELECT INTO below, which needs the name to be free.
            DropTable(outsTable)

            If rowCount = 0 Then
                Exit Sub
            End If


            If gFromAccess = False Then

                ' mPartnerCode is inserted as a quoted string literal. The inner joins drop bills
                ' that have no PorderCount match or no Acm account.
                lstr = "select A.code as custid,a.altercode as custcode,a.name as customername, " &
                        " a.address as address,a.telephone as telephone,a.mobile as mobile,'" & mPartnerCode & "' as partnercode, " &
                        " po.purvtype as Invoice_Type,po.purvno as InvoiceNum,po.purvdt as InvoiceDate,0 as CreditDebit," &
                        " po.custordno as  OrderNumber,'Y' as status,b.vdt as CreatedOn,'' as CreatedBy,b.acamt as TotalAmount, " &
                        " 0 as TotalDiscount,b.acamt as NetAmount,b.Osamt as BalanceAmount,Po.amt  as BillAmount,0 as GSTAmount, " &
                        " a.CrLimit as Credit_hold,b.sman as Smancode,b.Area as Area,b.Route as Routeid,'' as Remarks " &
                        " into " & outsTable & " from  billost b with(nolock) inner join PorderCount po  with(nolock)" &
                        " on  (po.PurVno=b.Vno and po.PurVdt=b.Vdt and po.PurVtype=b.Vtype) " &
                        " inner join Acm a with(nolock) on a.code=b.acno" &
                        " where b.slcd='CL' and OsAmtKEIMD = -999 order by b.vdt"
            End If

            gda.InsertUpdateDeleteRecord(lstr)

            'custid,custcode,customername,address,telephone,mobile,partnercode,invoice_type,invoicenum,invoicedate,creditdebit,ordernumber,status,createdon,createdby
            'totalamount,totaldiscount,netamount,balanceamount,billamount,gstamount,credit_hold,smancode,area,routeid,remarks

            BackgroundWorker1.ReportProgress(rowId)
            Dim i As Integer
            For i = 1 To rowId

                BackgroundWorker1.ReportProgress((100 / rowId) * i)
                ' WITH TIES on Custid keeps all bills of one customer in the same batch, which the
                ' "> lastJobId" cursor depends on.
                lstr = "select top " & recCount & " with ties * from " & outsTable & " where Custid > " & lastJobId & " order by Custid"
                dt = gda.ExecuteDataTable(lstr)

                If dt.Rows.Count > 0 Then

                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' Field(Of Integer) needs Custid to come back as Int32. Any other column type
                    ' throws and ends up in the catch below.
                    lCustCodes = dt.AsEnumerable().Select(Function(r) r.Field(Of Integer)("Custid")).ToList
                    ' The integer ids are turned into text so they can be joined into the IN list
                    ' of the update below.
                    sqlstr = String.Join(",", (From n In lCustCodes Select s = n.ToString).ToArray)

                    lastJobId = CLng(dt.Rows(dt.Rows.Count - 1)("Custid").ToString)
                    ' Posted to lUrl with no credential query string, unlike the PROMPT posts.
                    mStrResponse = PostRequest(lUrl, mJsonStr, "KEIMD")

                    If isErrKEI = True Then
                        CreateTextFile("OS_KEIMD_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""

                End If
                ' On an error status the loop ends before the update, so the bills in that batch
                ' keep -999 and are resent on a later run.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogKEIMD_OutStand3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit For
                End If

                ' Records the amount just sent as the synced amount. The "<> Osamt" test in the
                ' marking update then skips these bills until their balance changes.
                If dt.Rows.Count > 0 Then
                    lstr = "update Billost set OsAmtKEIMD = osAmt where OsAmtKEIMD = -999 and acno in (" & sqlstr & ")"
                    gda.InsertUpdateDeleteRecord(lstr)

                End If
                sqlstr = ""
            Next i


        Catch ex As Exception
            ' The last response is logged too, since an exception here often follows an unexpected
            ' reply.
            CreateTextFile("Errlog" & platform & "_Outstan.txt", ex.Message & vbCrLf & mStrResponse, False)
        Finally
            DropTable(outsTable)
        End Try
    End Sub


    ''' <summary>
    ''' Sends item master and stock data to lUrl in batches of up to 1000 items. An item is sent
    ''' when its closing quantity differs from the QtyKeimed value last recorded in ItemAPISync.
    ''' After each batch that succeeds, the current clqty is saved so the item is skipped until its
    ''' stock changes again.
    ''' </summary>
    Private Sub SyncProduct_KEI(lUrl As String)

        Dim dt As New DataTable
        Dim itemc As List(Of Integer)

        Dim rowId As Integer
        Dim rowCount As Integer
        Dim recCount As Integer
        Dim lastJobId As Long
        Dim platform, itemTable As String
        Dim lstr As String
        Dim sqlstr, cQueryItemExcept, packType, folderid_filter, ColorStr As String
        Dim lNolock As String

        sqlstr = ""
        rowCount = 0
        rowId = 0
        recCount = 1000
        lastJobId = 0
        platform = "KEI"
        ' Builds the work table name zzTmpKEIItem.
        itemTable = "zzTmp" & platform & "Item"
        cQueryItemExcept = ""
        folderid_filter = ""
        ColorStr = ""
        itemc = Nothing
        lNolock = ""
        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile(String.Format("Errlog_{0}_Item1.txt", platform), "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile(String.Format("Errlog{0}_Item2.txt", platform), ex.Message, False)
            Exit Sub
        End Try


        Try

            If gFromAccess = False Then
                ' Only lNolock changes on this path; the item queries below write their nolock
                ' hints inline.
                lNolock = " with (nolock) "
            End If

            ' cQueryItemExcept is still empty at this point; it is only assigned below.
            If mTradename.ToUpper = "ELNOREL" Then
                ' Leaves out items whose company is locked in CustItemLock under slcd 'CC' and
                ' lock type 'CO'. The same filter is added to the registration insert, the count
                ' and the copy.
                folderid_filter = " and i.Compcode not in (select LockCode from CustItemLock where slcd='CC' and LockType = 'CO' ) " & cQueryItemExcept
                ' Scheme text for ELNOREL. With Add_sc 'Q' or null it reads Sscm1+Sscm2, for
                ' example 10+1. With Add_sc 'P' it reads the total quantity plus the free share as
                ' a percent. A half-scheme part follows after " , ".
                ColorStr = "case when i.Sscm1=0 then '' else concat((case when isnull(Add_sc,'Q')='P' then concat((i.Sscm1+i.Sscm2),'+',convert(varchar,convert(decimal(18,2),(i.Sscm2/(i.Sscm1+i.Sscm2)*100))),'%') else concat(i.Sscm1,'+',i.Sscm2) End ),case when i.Hscm='Y'  then case when ie.HScmQty>0 then concat(' , ',ie.HScmQty,'+',ie.HScmPer,'%') else case when isnull(Add_sc,'Q')='Q' then concat(' , ',convert(decimal(18,2),convert(int,(((i.Sscm1+i.Sscm2)/2)+0.99))),'+0.5') else concat(' , ',convert(decimal(18,2),convert(int,(((i.Sscm1+i.Sscm2)/2)+0.99))),'+',convert(varchar,convert(decimal(18,2),(i.Sscm2/(i.Sscm1+i.Sscm2)*100))),'%') end end else '' end) End "
            Else
                ' Joins up to five schemes with " , " and writes a separator only when an earlier
                ' part is non-zero. For example, sscm 10/1, ascm 0 and bscm 20/3 with no HScm or
                ' QScm values give "10 + 1 , 20 + 3".
                ColorStr = "case when i.sscm1 = 0 then '' else convert(varchar,i.sscm1) + ' + ' +  CONVERT(varchar,i.sscm2) end " &
                            " + case when i.ascm1 = 0 then '' else case when i.sscm1 = 0 then '' else ' , ' end + convert(varchar,i.ascm1) + ' + ' +  CONVERT(varchar,i.ascm2) end" &
                            " +  case when i.bscm1 = 0 then '' else case when (i.sscm1 + i.ascm1) = 0 then '' else ' , ' end + convert(varchar,i.bscm1) + ' + ' +  CONVERT(varchar,i.bscm2) end" &
                            " +  case when ie.HScmQty = 0 or ie.HScmQty is null then '' else case when (i.sscm1 + i.ascm1 + i.bscm1) = 0 then ''  else ' , ' end + convert(varchar,ie.HScmQty) +  ' + ' +  CONVERT(varchar,ie.HScmPer) + '%' end" &
                            " + case when ie.QScmQty = 0 or ie.QScmQty is null then '' else case when (i.sscm1 + i.ascm1 + i.bscm1 +  ie.HScmQty) = 0 then '' else ' , ' end + convert(varchar,ie.QScmQty) + ' + ' +  CONVERT(varchar,ie.QScmPer) + '%' end "
            End If

            ' Registers items not yet tracked. Their QtyKeimed starts out null, so each new item
            ' passes the "changed" test below and is sent once.
            gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select i.code from item i with (nolock) where i.code > 0 " & _
                                             "and i.code not in (select itemc from ItemAPISync) " & folderid_filter)

            ' The count does not use the Company and CompanyGroup joins of the copy below, so it
            ' can exceed the copied rows. Batches left over at the end read no rows and send
            ' nothing.
            rowCount = gda.GetRecordsCount("Select count(*) from item i with (nolock)  inner join ItemAPISync it on i.code = it.itemc where i.code>0 " & _
                                           "and (i.clqty <> it.QtyKeimed or it.QtyKeimed is null) " & folderid_filter)

            ' Rounds the batch count up, the same way as in the other methods.
            rowId = CInt(rowCount / recCount)
            If rowId < rowCount / recCount Then
                rowId += 1
            End If
            ' Dropped first so the SELECT INTO below can create the table again.
            DropTable(itemTable)

            If rowCount = 0 Then
                Exit Sub
            End If


            ' For CYNODEX trade names, an item whose DefSaleOnMrpLess is set but does not contain
            ' this branch code is reported as Inactive. This happens through the extra OR added to
            ' the itemstatus CASE below.
            If Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Then
                cQueryItemExcept = " or (i.DefSaleOnMrpLess is not null and i.DefSaleOnMrpLess<>'' and isnull(i.DefSaleOnMrpLess,'') not like '%" & Replace(mBranchCode, "'", "''") & "%') "
                packType = "isnull(i.Pic,'')"
            ElseIf Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Or mTradename = "ELNOREL" Then
                ' CYNOREX and ELNOREL send Pic as the pack size; all other trade names send
                ' Pack.
                packType = "isnull(i.Pic,'')"
            Else
                ' Trade names other than those above send Pack as the pack size.
                packType = "isnull(i.Pack,'')"
            End If

            If gFromAccess = False Then
                ' An item is Inactive when status is '*' or '#BAN', Flag is '#HIDE', Flag is
                ' 'gift' in any case, or the CYNODEX branch rule applies. The substitute column
                ' joins up to six salt names with commas and skips empty or null ones, so 'A', ''
                ' and 'B' give "A,B". The inner join on CompanyGroup drops items whose company has
                ' no group.
                lstr = "select " & mPartnerCode & " as [partnercode]," &
                    "i.code as [itemid],isnull(i.barcode,'') as [itemcode],isnull(i.name,'') as [itemname]  ," &
                    "c.name as [manufacturer]," & packType & " as [packsize],i.srate as [pts],isnull(i.Srate,0.00) as [ptr],convert(decimal,isnull(i.mrp,0.00)) as [mrp]  ," &
                    "isnull(i.Box,0) as [boxsize],convert(int,i.clqty) as [stock],isnull(i.Hscm,'') as [Halfscheme]," & ColorStr & " as [Scheme]," & _
                  "case when i.status='*' or i.Flag='#HIDE' or i.status='#BAN' or lower(isnull(i.Flag,''))='gift' " & cQueryItemExcept & " then 'Inactive' else 'Active' end as [itemstatus],i.vdt as [creationdate], " &
                    " isnull(s1.Name,'') + case when s2.Name <>'' then  ','+ s2.Name else '' End + case when s3.Name <>'' then  ','+ s3.Name else '' End +" &
                    " case when s4.Name <>'' then  ','+ s4.Name else '' End + case when s5.Name <>'' then  ','+ s5.Name else '' End +" &
                    " case when s6.Name <>'' then  ','+ s6.Name else '' End as [substitute]," &
                    "isnull(cg.name,'') as [manufacturergroup]  into " & itemTable &
                    " from item i with(nolock) left join ItemExtra ie on (i.code=ie.itemc) " &
                    " inner join ItemAPISync it with(nolock) on i.code = it.itemc " &
                    "left join Company c with(nolock) on c.code=i.Compcode " &
                    " left join Salt s1 with (nolock) on i.Saltcode=s1.code left join Salt s2  with (nolock)" &
                     " on i.saltcode1=s2.code  left join Salt s3 with (nolock)" &
                     "on i.saltcode2=s3.code left join Salt s4 with (nolock) on i.saltcode3=s4.code " &
                     " left join Salt s5 with (nolock) on i.saltcode4=s5.code left join Salt s6 with (nolock) on i.saltcode5=s6.code " &
                    " inner join CompanyGroup cg with(nolock) on cg.code=C.CompGroup " &
                    " where i.code > 0 and (i.clqty <> it.QtyKeimed or it.QtyKeimed is null) " & folderid_filter & "  order by i.code ;"

                ' Runs in the same batch as the copy. In itemname and manufacturer it removes
                ' double quotes and semicolons, changes square brackets to parentheses and changes
                ' backslashes to forward slashes. For example, Tab [10] "X" becomes Tab (10) X.
                lstr = lstr & " update " & itemTable & " set  itemname = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(itemname,'""',''),']',')'),'['," &
                    "'('),';',''),'\','/') ,manufacturer = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(manufacturer,'""',''),']',')'),'[','(')," &
                    "';',''),'\','/') "

            End If
            'itemid,itemcode,itemname,manufacturer,
            'packsize,pts,ptr,mrp,boxsize,stock,
            'halfscheme,scheme,itemstatus,creationdate,substitute,partnercode
            sqlstr = ""
            ' On the Access path lstr is still empty here, so nothing runs and no work table is
            ' created.
            gda.InsertUpdateDeleteRecord(lstr)
            BackgroundWorker1.ReportProgress(rowId)

            Dim i As Integer
            For i = 1 To rowId

                BackgroundWorker1.ReportProgress((100 / rowId) * i)

                ' No WITH TIES here, so each batch holds at most 1000 rows, ordered by itemid.
                lstr = "select top " & recCount & " * from " & itemTable & " where itemid > " & lastJobId & " order by itemid"
                dt = gda.ExecuteDataTable(lstr)

                If dt.Rows.Count > 0 Then

                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' The last itemid of this ordered batch becomes the cursor for the next query.
                    lastJobId = CLng(dt.Rows(dt.Rows.Count - 1)("itemid").ToString)

                    ' Field(Of Integer) needs itemid to be Int32. These ids become the IN list of
                    ' the update below.
                    itemc = dt.AsEnumerable().Select(Function(r) r.Field(Of Integer)("itemid")).ToList

                    ' Posted to lUrl with no credential query string.
                    mStrResponse = PostRequest(lUrl, mJsonStr, platform)

                    If isErrKEI = True Then
                        CreateTextFile("Item_KEI_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""

                    ' Unlike the outstanding methods, the status check and the update sit inside
                    ' the non-empty branch, so empty trailing batches do neither.
                    If CheckStatusErr() = True Then
                        CreateTextFile("ErrlogKEI_Item3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                        Exit For
                    Else
                        ' Saves each sent item's current clqty as QtyKeimed, read from item at
                        ' this moment. The count and copy then skip the item until its stock
                        ' changes.
                        sqlstr = String.Join(",", itemc.ToArray())
                        gda.InsertUpdateDeleteRecord("update It set It.QtyKeimed = i.clqty from ItemAPISync It inner join item i with(nolock) on It.itemc = i.code  " & _
                             "where it.itemc in(" & sqlstr & ")")
                        sqlstr = ""
                    End If

                End If

            Next i

        Catch ex As Exception
            ' The caught message is logged with the last status code in the file name, and the
            ' Finally block still drops the work table.
            CreateTextFile("ErrlogKEI_Item4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            DropTable(itemTable)
        End Try

    End Sub


End Class
