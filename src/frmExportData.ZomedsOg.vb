' Pushes local customer, item-stock and outstanding-bill data to a remote endpoint in pages, and
' separately logs in to a second service to fetch and store a client id. Each Sync routine follows
' the same path: check connectivity, load mToken from the tpsettings row whose AuthToken equals
' the URL passed in, count pending rows, copy them into a zzTmp table, then walk that table in
' ascending code order, post each page as JSON and, on success, mark what was sent. gFromAccess
' picks SQL Server or Access SQL throughout. The routines share form-level state (mToken,
' mJsonStr, mStrResponse, mStatusCode), so calls must not overlap. LoginApi_OG must run before
' GETClientInfo_OG, which stops when mToken is empty.
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form


#Region "ZOMEDS"

    ''' <summary>
    ''' Sends credit customers (slcd 'CL') that have either licence number. On SQL Server it only
    ''' sends those whose SyncMark has no 'Z' yet. The URL argument is both the endpoint and the key
    ''' for the tpsettings lookup.
    ''' </summary>
    Private Sub SyncCustZOMEDS(lUrlCustomer As String)
        Dim dt As New DataTable
        Dim rc, i, l_Qty As Integer

        Dim CustLastId As Long
        Dim sqlStr As String
        Dim custs As String

        rc = 0
        i = 0
        ' Page size. Both the page count and each "select top" use it, so they stay in step.
        l_Qty = 500
        CustLastId = 0
        sqlStr = ""
        custs = ""
        TimerAPI.Interval = mInterval


        Try
            ' Any connectivity failure or error is written to its own log file, and the routine
            ' returns before touching the database.
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogZOMEDS_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogZOMEDS_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            ' Quotes in the URL are doubled so it can sit inside the literal. If no row matches,
            ' mToken keeps whatever value it already had.
            mdr = gda.ExecuteDataReader("select * from tpsettings where TPName like '%ZOMEDS%' and AuthToken='" & Replace(lUrlCustomer, "'", "''") & "'")
            If mdr.HasRows = True Then
                mdr.Read()
                mToken = mdr.Item("Token").ToString
                mdr.Close()
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogCustZOMEDS.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                ' Only the SQL Server count excludes customers already marked 'Z'. The Access path
                ' has no marking, so it sends every qualifying customer on every run.
                rc = gda.GetRecordsCount("Select count(*) from acm with(nolock) where code > " & CustLastId & " and slcd = 'CL' and ( DLNO<>'' or DLNO1<>'') and (SyncMark  NOT like '%Z%' or SyncMark='' or SyncMark is null) ")
            Else
                rc = gda.GetRecordsCount("Select count(*) from acm where code > " & CustLastId & " and slcd = 'CL' and ( DLNO<>'' or DLNO1<>'') ")
            End If

            ' This rounds rc / l_Qty and then bumps it up when the rounding went down, which gives
            ' a ceiling. For example, 1200 rows gives 2.4, which rounds to 2 and is bumped to 3
            ' pages. 1300 rows gives 2.6, which rounds to 3 and stays 3.
            i = rc / l_Qty
            If i < (rc / l_Qty) Then
                i = i + 1
            End If

            ' Any leftover temp table from an earlier run that failed part-way is dropped first,
            ' even when there is nothing to send.
            DropTable("zzTmpZOMEDSCust")
            If rc = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' Builds the snapshot with Code as text. Mobile falls back to telephone and then
                ' telephone1, and Dlno prefers DLNO over DLNO1.
                sqlStr = "select convert(nvarchar,a.Code) as [Code],a.Name,isnull(a.address,'') as [Address],isnull(a.Address1,'') as [Address1]  " & _
                      ",isnull(a.Address2,'') as [Address2],case when mobile<>'' then mobile else (case when telephone='' then isnull(telephone1,'') else telephone End) End as [Mobile]  " & _
                      ",case when isnull(a.DLNO,'')<>'' then a.DLNO else isnull(a.DLNO1,'') end as Dlno,a.GSTNo as [Gstno] into zzTmpZOMEDSCust from acm a with(nolock)   " & _
                     "where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'') and (SyncMark  NOT like '%Z%' or SyncMark='' or SyncMark is null)  order by a.code ; "

                ' The six REPLACE calls remove double quotes and semicolons, turn brackets into
                ' parentheses and backslashes into slashes, and turn & into $. The & must go
                ' because the body is joined into fields with &.
                sqlStr = sqlStr & " update zzTmpZOMEDSCust set " & _
                 " Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') " & _
                 ",Address = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') " & _
                 ",Address1 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address1,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') " & _
                 ",Address2 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address2,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') " & _
                 ",Dlno = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Dlno,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') " & _
                 ",Gstno = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Gstno,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') " & _
                 ",Mobile = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Mobile,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') "
            Else
                ' The Access snapshot has no Mobile column and gets no character cleanup, so its
                ' payload differs from the SQL Server one.
                sqlStr = "select str(a.Code) as [Code],a.Name,iif(isnull(a.address),'',a.address) as [Address],iif(isnull(a.Address1),'',a.Address1) as [Address1]  " & _
                  ",iif(isnull(a.Address2),'',a.Address2) as [Address2],iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as Dlno,a.GSTNo as [Gstno]  " & _
                  "into zzTmpZOMEDSCust from acm a where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'') "
            End If


            gda.InsertUpdateDeleteRecord(sqlStr, 0)

            ' Each page then reports 100 / i * rc. With i = 3 the reports are 33, 67 and 100.
            BackgroundWorker1.ReportProgress(i)
            For rc = 1 To i
                BackgroundWorker1.ReportProgress(100 / i * rc)

                ' Keyset paging: each page takes rows whose code is above the last one sent. Code
                ' is compared as a number because text order would put "10" before "9".
                If gFromAccess = False Then
                    sqlStr = "select top " & l_Qty & " * from zzTmpZOMEDSCust " & _
                        "where convert(int,code) > " & CustLastId & " order by convert(int,Code)"
                Else
                    sqlStr = "select top " & l_Qty & " * from zzTmpZOMEDSCust " & _
                        "where val(code)>" & CustLastId & " order by val(code)"
                End If
                dt = gda.ExecuteDataTable(sqlStr)
                If dt.Rows.Count > 0 Then


                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' The page's codes are kept as a comma list for the SyncMark update after a
                    ' successful post.
                    Dim lstCust As List(Of String) = (From row In dt.AsEnumerable Select (row.Field(Of String)("code"))).ToList()
                    custs = String.Join(",", lstCust.ToArray())
                    ' The last code in the page becomes the lower bound for the next page.
                    CustLastId = dt.Rows(dt.Rows.Count - 1).Item("code").ToString


                    mJsonStr = "did=" & mDeveloperID & "&customerDetail= {  ""Customer"" :" & mJsonStr & "}"


                    mStrResponse = methodRequest(lUrlCustomer, mJsonStr, "POST", "")

                    ' When isErrZomed is set, each page's response and payload are written to a
                    ' file numbered by page.
                    If isErrZomed = True Then
                        CreateTextFile(String.Format("Customer_{0}{1}.txt", "ZOMEDS", rc), (mStrResponse & vbCrLf & mJsonStr), False)
                    End If

                    mJsonStr = ""

                End If
                ' This check also runs after an empty page, and then it reads the status left by
                ' the previous request. A failed page is logged and left unmarked, and the loop
                ' moves on to later pages. The failed customers are sent again on a later run.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogZOMEDS_Cust3_" + mStatusCode.ToString() + ".txt", mStrResponse, False)
                Else
                    If gFromAccess = False Then
                        ' Appends 'Z' only to this page's customers. The NOT LIKE guard keeps the
                        ' mark from being added twice.
                        sqlStr = "update acm set SyncMark =(isnull(SyncMark,'')+'Z') where slcd='CL' and code in (" & custs & ")" & " and (SyncMark  NOT like '%Z%' or SyncMark='' or SyncMark is null)"
                        gda.InsertUpdateDeleteRecord(sqlStr, 0)
                        custs = ""
                    End If
                End If
            Next


            ' This drop is skipped when an exception occurs, but the drop at the start of the next
            ' run clears the table.
            DropTable("zzTmpZOMEDSCust")
        Catch ex As Exception
            CreateTextFile("ErrlogZOMEDS_Cust4_.txt", ex.Message & vbCrLf & mStrResponse, False)
        End Try
    End Sub

    ''' <summary>
    ''' Sends items whose closing stock differs from the quantity last recorded as sent in
    ''' ItemAPISync.QtyZOMEDS. The Access path sends all items every time.
    ''' </summary>
    Private Sub SyncItemZomeds(lUrlItem As String)
        Dim dt As New DataTable
        Dim rc, i, l_Qty As Integer
        Dim ItemLastId As Long
        Dim sqlStr As String
        Dim Items As String
        Dim lNolock As String = ""

        Dim packsize As String

        rc = 0
        i = 0
        l_Qty = 500
        ItemLastId = 0
        sqlStr = ""
        Items = ""
        packsize = ""
        TimerAPI.Interval = mInterval


        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogZOMEDS_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogZOMEDS_Item2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            mdr = gda.ExecuteDataReader("select * from tpsettings where TPName like '%ZOMEDS%' and AuthToken='" & Replace(lUrlItem, "'", "''") & "'")
            If mdr.HasRows = True Then
                mdr.Read()
                mToken = mdr.Item("Token").ToString
                mdr.Close()
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogItemZOMEDS.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                ' Adds the QtyZOMEDS column when it is missing, so the queries below can refer to
                ' it.
                gda.InsertUpdateDeleteRecord("IF NOT EXISTS (SELECT 1  FROM SYS.COLUMNS WHERE OBJECT_ID = OBJECT_ID(N'[dbo].[ItemAPISync]') AND name = 'QtyZOMEDS') " &
                                            "BEGIN ALTER TABLE [dbo].[ItemAPISync] ADD QtyZOMEDS decimal(18,2) END ", 0)
                lNolock = " with (nolock) "
                ' Registers new item codes in ItemAPISync. Their QtyZOMEDS starts null, so the
                ' count below treats them as changed and they are sent.
                gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select code from item with (nolock) " &
                                            "where code > 0 and code not in(select itemc from ItemAPISync) ", 0)
                ' The count includes items with negative stock, but the snapshot keeps only clqty
                ' >= 0. The loop can therefore run extra pages that find nothing and skip the
                ' post.
                rc = gda.GetRecordsCount("Select count(*) from item i " & lNolock & " inner join ItemAPISync it on i.code = it.itemc " &
                                         "where i.code > 0 and (i.clqty <> it.QtyZOMEDS or it.QtyZOMEDS is null )")

            Else
                rc = gda.GetRecordsCount("Select count(*) from item " & lNolock & " where code > 0 ")

            End If

            i = rc / l_Qty
            If i < (rc / l_Qty) Then
                i = i + 1
            End If

            DropTable("zzTmpZOMEDSItem")
            If rc = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then


                ' For certain trade names the Pic column is sent as Pack instead of the Pack
                ' column.
                If Strings.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Then
                    packsize = ",i.Pic as [Pack]"
                Else
                    packsize = ",i.Pack  as [Pack]"
                End If

                ' Qty is truncated to an integer, and prices go out with two decimals. Scheme
                ' joins sscm1 and sscm2, so 10 and 1 give "10,1". It stays empty when sscm1 is 0.
                sqlStr = "select convert(nvarchar,i.Code) as [Code],isnull(i.Name,'') as [Name],convert(int,isnull(i.Clqty,0)) as [Qty]" & packsize & ",convert(decimal(18,2) ,isnull(i.Mrp,0)) as [Mrp] " & _
                    ",convert(decimal(18,2),isnull(i.Srate,0)) as [Srate]" & _
                    ",case when i.sscm1<>0 then convert(nvarchar,i.sscm1) + ',' + convert(nvarchar,i.sscm2) else '' End as [Scheme]  " & _
                    ", isnull(c.name,'') as Company,convert(nvarchar,i.Cgst) as [Cgstper],convert(nvarchar,i.SGST) as [Sgstper],convert(nvarchar,i.IGST) as [Igstper],i.Hsncode  into zzTmpZOMEDSItem from item i with(nolock) inner join ItemAPISync it on i.code = it.itemc left join Company c with(nolock) on c.code=i.Compcode  " & _
                    " where i.code > 0 and i.clqty>=0 and (i.clqty <> it.QtyZOMEDS or it.QtyZOMEDS is null ) order by i.code ; "

                ' Only Name and Company get the character cleanup; the other columns are numeric
                ' or codes.
                sqlStr = sqlStr & " update zzTmpZOMEDSItem set " & _
                        " Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') " & _
                        ",Company = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Company,'""',''),']',')'),'[','('),';',''),'\','/'),'&','$') "
            Else
                ' On Access, & and % are removed from names, and in Company & becomes $.
                sqlStr = "select str(i.Code) as [Code],Replace(Replace(i.Name,'&',''),'%','') as [Name],Fix(i.clqty) as [Qty],i.Pack,val(format(i.Mrp,'Standard')) as [Mrp]" & _
                  ",val(format(i.Srate,'Standard')) as [Srate] " & _
                  " ,Replace(Replace(c.name,'&','$'),'%','') as Company,format(i.CGST,'Standard') as [Cgstper],format(i.SGST,'Fixed') as [Sgstper],format(i.IGST,'Fixed') as [Igstper],i.Hsncode  into zzTmpZOMEDSItem from ( item i  left join Company c on c.code=i.Compcode)  " & _
                  "where i.code > 0  and i.clqty>=0 order by i.code ;"
            End If
            gda.InsertUpdateDeleteRecord(sqlStr, 0)

            BackgroundWorker1.ReportProgress(i)
            For rc = 1 To i
                BackgroundWorker1.ReportProgress(100 / i * rc)

                If gFromAccess = False Then

                    ' Same numeric keyset paging on Code as the customer sync.
                    sqlStr = "select top " & l_Qty & " * from zzTmpZOMEDSItem " & _
                         "where convert(int,Code) > " & ItemLastId & " order by convert(int,Code)"

                Else

                    sqlStr = "select top " & l_Qty & " * from zzTmpZOMEDSItem " & _
                           "where val(code)>" & ItemLastId & " order by val(code)"

                End If


                dt = gda.ExecuteDataTable(sqlStr)
                If dt.Rows.Count > 0 Then

                    mJsonStr = JsonConvert.SerializeObject(dt)

                    Dim lstItems As List(Of String) = (From row In dt.AsEnumerable Select (row.Field(Of String)("code"))).ToList()
                    Items = String.Join(",", lstItems.ToArray())
                    ' The last item code sent becomes the lower bound for the next page.
                    ItemLastId = dt.Rows(dt.Rows.Count - 1).Item("code").ToString


                    mJsonStr = "did=" & mDeveloperID & "&inventory= {  ""Product"" :" & mJsonStr & "}"

                    mStrResponse = methodRequest(lUrlItem, mJsonStr, "POST", "")

                    If isErrZomed = True Then
                        CreateTextFile(String.Format("Product_{0}{1}.txt", "ZOMEDS", rc), (mStrResponse & vbCrLf & mJsonStr), False)
                    End If

                    mJsonStr = ""

                End If

                ' On an error the page's QtyZOMEDS is left unchanged, so those items count as
                ' changed and are sent again next run. The loop still continues with later pages.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogZOMEDS_Item3_" + mStatusCode.ToString() + ".txt", mStrResponse, False)
                ElseIf gFromAccess = False And Items <> "" Then
                    ' This records the stock just sent so that unchanged items are skipped next
                    ' time. It copies the current item.clqty at the moment of the update, not the
                    ' value held in the payload. Access has no QtyZOMEDS and sends every item, and
                    ' an empty batch has no codes to record.
                    gda.InsertUpdateDeleteRecord("update It set It.QtyZOMEDS = i.clqty from ItemAPISync It inner join item i on It.itemc = i.code  where It.itemc in (" & Items & ")", 0)
                    Items = ""
                End If
            Next

            DropTable("zzTmpZOMEDSItem")
        Catch ex As Exception
            CreateTextFile("ErrlogZOMEDS_Item4.txt", ex.Message & vbCrLf & mStrResponse, False)
        End Try
        Return

    End Sub

    ''' <summary>
    ''' Sends every outstanding bill of credit accounts in full on each run. Nothing is marked
    ''' afterwards, so the next run resends the whole list.
    ''' </summary>
    Private Sub SyncDuelistZomeds(lUrlOutStanding As String)
        ' On Access this stays Nothing, and concatenating Nothing gives an empty string, so the
        ' count query still reads correctly.
        Dim lNolock As String
        Dim rc, i, l_Qty As Integer
        Dim dtoustd As New DataTable
        Dim strqry As String
        Dim CustLastId As Long

        rc = 0
        i = 0
        l_Qty = 500
        CustLastId = 0
        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogZOMEDS_Due1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogZOMEDS_Due2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            mdr = gda.ExecuteDataReader("select * from tpsettings where TPName like '%ZOMEDS%' and AuthToken='" & Replace(lUrlOutStanding, "'", "''") & "'")
            If mdr.HasRows = True Then
                mdr.Read()
                mToken = mdr.Item("Token").ToString
                mdr.Close()
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogItemZOMEDS.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                lNolock = "with (nolock)"
            End If


            ' This count only sizes the loop. Pages follow Custcode, and "with ties" can make a
            ' page larger than 500 rows, so later iterations may find no rows and skip the post.
            rc = gda.GetRecordsCount("Select count(*) from billost " & lNolock & " where Osamt <> 0 and slcd='CL' ")
            i = rc / l_Qty

            If i < (rc / l_Qty) Then
                i = i + 1
            End If

            DropTable("zzTmpZOMEDSDue")
            If rc = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then
                ' Style 106 gives day, abbreviated month and year separated by spaces, and the
                ' replace turns the spaces into hyphens. A missing DueDate falls back to the bill
                ' date.
                strqry = "select convert(varchar,Acno) as [Custcode],convert(varchar,Vno) as [Billno],replace(CONVERT(nvarchar,vdt,106),' ','-') as [Billdate] ,Acamt as [Amt]," & _
                    "Osamt as [Osamt],replace(CONVERT(nvarchar,ISNULL(DueDate,vdt),106),' ','-') as [Duedate]  " & _
                    "into zzTmpZOMEDSDue  from billost where Osamt >= 0 and slcd='CL' ;"
            Else
                ' Access formats both dates with the form's DateFormat string instead of style
                ' 106.
                strqry = "select Acno as [Custcode],Vno as [Billno],format(vdt,'" & DateFormat & "') as [Billdate] ,Acamt as [Amt]," & _
                      "Osamt as [Osamt],iif(ISNULL(DueDate),format(vdt,'" & DateFormat & "'),format(DueDate,'" & DateFormat & "')) as [Duedate]  " & _
                      "into zzTmpZOMEDSDue  from billost where Osamt >= 0 and slcd='CL' ;"

            End If

            gda.InsertUpdateDeleteRecord(strqry, 0)

            BackgroundWorker1.ReportProgress(i)
            For rc = 1 To i
                BackgroundWorker1.ReportProgress(100 / i * rc)

                ' The due list is paged by Custcode, the customer number, not by bill number. With
                ' ties keeps all bills of the page's last customer together; Access's top already
                ' returns ties.
                If gFromAccess = False Then
                    strqry = "select top " & l_Qty & " with ties * from zzTmpZOMEDSDue " & _
                         "where convert(int,Custcode) > " & CustLastId & " order by convert(int,Custcode)"
                Else
                    strqry = "select top " & l_Qty & " * from zzTmpZOMEDSDue " & _
                         "where val(Custcode)>" & CustLastId & " order by val(Custcode)"
                End If
                dtoustd = gda.ExecuteDataTable(strqry)
                If dtoustd.Rows.Count > 0 Then

                    mJsonStr = JsonConvert.SerializeObject(dtoustd)
                    ' Paging resumes after the last customer number, so that customer's bills are
                    ' not split across pages.
                    CustLastId = dtoustd.Rows(dtoustd.Rows.Count - 1).Item("Custcode").ToString


                    mJsonStr = "did=" & mDeveloperID & "&outstandingDetail= {  ""Outstanding"" :" & mJsonStr & "}"

                    mStrResponse = methodRequest(lUrlOutStanding, mJsonStr, "POST", "")

                    If isErrZomed = True Then
                        CreateTextFile(String.Format("Duelist_{0}{1}.txt", "ZOMEDS", rc), (mStrResponse & vbCrLf & mJsonStr), False)
                    End If

                    mJsonStr = ""

                End If

                ' Unlike the other two syncs, the first error stops the loop, and the remaining
                ' pages are not sent on this run.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogZOMEDS_Due3_" + mStatusCode.ToString() + ".txt", mStrResponse, False)
                    Exit For
                End If

            Next

            DropTable("zzTmpZOMEDSDue")

        Catch ex As Exception
            ' The log name carries the last status code even when the exception did not come from
            ' a request.
            CreateTextFile("ErrlogZOMEDS_Due4_" + mStatusCode.ToString() + ".txt", ex.Message, False)
        End Try
        Return

    End Sub
#End Region

#Region "OG"
    ''' <summary>
    ''' Posts the email and password as a JSON body and keeps the returned token in mToken for
    ''' GETClientInfo_OG.
    ''' </summary>
    Private Sub LoginApi_OG(lURl As String)
        Dim parsedResponse As JObject
        Dim strReq As String
        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_OG_Login.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_OG_Login.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            strReq = "{ ""email"":""" & mUserID & """,""password"":""" & mPassword & """}"
            mStrResponse = PostRequest(lURl, strReq, "")

            ' On an error status the old mToken is left as it was.
            If CheckStatusErr() = True Then
                CreateTextFile("Errlog_OG_Login_" + mStatusCode.ToString() + ".txt", mStrResponse, False)
                Exit Sub
            End If
            ' If the body is not JSON or has no "token" key, the exception is logged and mToken is
            ' left unchanged.
            parsedResponse = JObject.Parse(mStrResponse)
            mToken = parsedResponse.Item("token").ToString

        Catch ex As Exception
            CreateTextFile("Errlog_OG_Login3.txt", ex.ToString, False)

        Finally
            ' Clears the shared response buffer so later routines never read this login reply.
            mStrResponse = ""
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the client id using the token from LoginApi_OG and saves it, together with that
    ''' token, into the OG row of TPSettings.
    ''' </summary>
    Private Sub GETClientInfo_OG(lURl As String)
        Dim parsedResponse As JObject
        Dim strSQLQuery As String = ""

        ' Cleared first, so any early exit or failure leaves mStkID empty rather than holding a
        ' previous client id.
        mStkID = ""
        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Err_OG_Info.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Err_OG_Info.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            ' The login must have succeeded earlier in the same session; with no token the request
            ' is not attempted.
            If mToken = "" Then
                CreateTextFile("Errlog_OG_Token.txt", "Login Token Not Found.", False)
                Exit Sub
            End If

            mStrResponse = methodRequestGet(lURl, "", "OG", "GET")

            If CheckStatusErr() = True Then
                CreateTextFile("Errlog_OG_Info_" + mStatusCode.ToString() + ".txt", mStrResponse, False)
                Exit Sub
            End If
            parsedResponse = JObject.Parse(mStrResponse)
            ' A missing ClientID key raises an exception, which is caught and logged below. An
            ' empty value goes to the "not found" log.
            mStkID = parsedResponse.Item("ClientID").ToString
            If Not mStkID = "" Then

                ' Both values have their quotes doubled. Only the row whose TPName is exactly 'OG'
                ' is updated.
                strSQLQuery = "update TPSettings set StoreID='" & Replace(mStkID, "'", "''") & "',AuthToken='" & Replace(mToken, "'", "''") & "' where TPName='OG' "
                gda.InsertUpdateDeleteRecord(strSQLQuery, 0)

            Else
                CreateTextFile("Errlog_OG_STK.txt", "Stockist Not Found.", False)
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_OG_Info3.txt", ex.ToString, False)

        Finally
            ' The response buffer is cleared whatever the outcome, just as in the login routine.
            mStrResponse = ""
        End Try
    End Sub
#End Region

End Class
