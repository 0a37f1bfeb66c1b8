' Pushes product stock, customer and sales rep records from the local database to a remote web API
' as JSON, one page at a time. Each routine checks connectivity and copies the pending rows into a
' zzTmp work table with SELECT INTO. It then reads that table in pages ordered by numeric code and
' posts each page through PostRequest. After a good status it marks the sent rows so later runs
' skip them. Products record the last quantity sent in ItemAPISync.QtyWN and reset it once a day
' by the WN_ITEM date in ModuleName, while customers and reps get 'W' appended to SyncMark. The
' form fields mJsonStr and mStrResponse carry each page's payload and reply, and each routine
' drops its work tables in Finally.
Imports System.Data.OleDb
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

#Region "Sync WN columns"
    ''' <summary>
    ''' Sends only items whose closing quantity differs from the last value recorded in
    ''' ItemAPISync.QtyWN, and sends every item on the first run of a day. lUrl is the endpoint
    ''' base, and the user path and token are appended to it.
    ''' </summary>
    Private Sub SyncProduct_WN(ByVal lUrl As String)
        Dim dt As New DataTable
        Dim tDt As DateTime
        Dim lJsonArray As JToken
        Dim dr As OleDbDataReader
        Dim rowCount As Integer = 0
        Dim totalPage As Integer
        Dim pageSize As Integer
        ' Highest pcode already read. Each page asks for codes above it, so pages never overlap,
        ' even though the work table has no row numbers.
        Dim maxCode As Long
        Dim qry As String
        Dim syncID As String
        Dim lHttpPostUrl As String
        Dim tMrp As String
        Dim TDstr As String
        Dim fromDB As String
        Dim itemList As List(Of String)
        Dim idStr As String

        totalPage = 0
        pageSize = 1000
        maxCode = 0
        qry = ""
        tMrp = ""
        idStr = ""
        Dim sync As String = "WN"
        Dim tblName As String = "zzTmp" & sync & "Item"
        syncID = ""
        fromDB = ""
        itemList = Nothing
        ' The posting path is the user ID, with mWNAccessToken passed as access_token.
        lHttpPostUrl = String.Format("{0}?access_token={1}", mUserID, mWNAccessToken)

        ' Same dd-MMM-yy text as stored in Dt1 and written back below.
        TDstr = Now.ToString("dd-MMM-yy")
        ' Sets the API timer interval from mInterval before any work is done.
        TimerAPI.Interval = mInterval

        Try
            ' When there is no connection, writes a log file and returns before the database is
            ' touched, so the day marker and sync flags stay unchanged.
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogWN_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogWN_Item2.txt", ex.Message, False)
            Exit Sub
        End Try

        ' Dt1 for WN_ITEM holds the last day a full product resend finished.
        mStrsql = "select Dt1 from modulename where mCaption='WN_ITEM'"
        dr = gda.GetRecords(mStrsql)
        If dr.HasRows Then
            dr.Read()
            ' Formatting to dd-MMM-yy drops the time of day, so the check below compares whole
            ' days only.
            tDt = Format(dr.Item("Dt1"), "dd-MMM-yy")
        Else
            ' On the first run there is no marker row. Seeding it with yesterday makes tDt differ
            ' from today, so this run resets QtyWN and sends every item.
            tDt = Now.AddDays(-1).ToString("dd-MMM-yy")
            gda.InsertUpdateDeleteRecord("Insert into ModuleName (mCaption,Dt1) values('WN_ITEM','" & tDt & "')")
        End If
        dr.Close()
        Try
            If mAdminDbName <> "" Then
                ' Qualifies the item and company tables with another database. Doubling any ']'
                ' keeps the bracketed name intact.
                fromDB = String.Format("[{0}].dbo.", Replace(mAdminDbName, "]", "]]"))
            End If

            ' With a stock-less percentage and an admin database, the quantity sent is reduced and
            ' truncated. For example, with mStockLessPer 10, Clqty 57 gives convert(int,57*90/100)
            ' = 51.
            If mStockLessPer > 0 And mAdminDbName <> "" Then
                tMrp = String.Format("convert(int,i.Clqty*{0}/100)", 100 - mStockLessPer)

            Else
                tMrp = " i.Clqty "
            End If

            ' On the first run of a day, setting QtyWN to -1 makes every item count as changed
            ' against its clqty.
            If tDt <> CDate(TDstr) Then
                gda.InsertUpdateDeleteRecord("Update ItemAPISync set QtyWN=-1")
            End If


            ' Adds a tracking row for each item code above zero that does not have one yet. A new
            ' row has a null QtyWN, so the item is picked up below.
            gda.InsertUpdateDeleteRecord(String.Format("insert into ItemAPISync (itemc) select code from {0}item with (nolock) where code > 0  and code not in (select itemc from ItemAPISync)", fromDB))
            rowCount = gda.GetRecordsCount(String.Format("Select count(*) from {0}item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where (i.clqty <> it.QtyWN or it.QtyWN is null)", fromDB))
            ' Assigning the Double quotient to an Integer rounds it, and the check that follows
            ' raises the result to a ceiling. 2400 rows give 2.4, which rounds to 2 and becomes 3.
            ' 2600 rows give 2.6, which rounds to 3 and stays 3.
            totalPage = rowCount / pageSize
            If totalPage < rowCount / pageSize Then
                totalPage = totalPage + 1
            End If

            ' Drops any work table left over from an earlier run before SELECT INTO creates it
            ' again.
            DropTable(tblName)

            If rowCount = 0 Then
                Exit Sub
            End If
            If gFromAccess = False Then
                ' The rows to send are copied into the work table once, so paging reads a fixed
                ' set. {0} is filled with fromDB below.
                qry = " select '" & Replace(mUserID, "'", "''") & "' as [distributorId]," & _
                      "CONVERT(varchar,i.code) as [pcode], " & _
                      " c.name as [manufName]," & _
                      "i.name as [pdescr],i.Pack as [pack],'' as [batchId],'' as [batch],'' as [manufDate], " & _
                      " i.Strength5 as [expiryDate]," & tMrp & " as [qty],'' as [fqty], " & _
                      " case when i.sscm1 = 0 then '' else convert(varchar,i.sscm1) + ' + ' +  CONVERT(varchar,i.sscm2) end as offer, " & _
                      " convert(varchar,i.srate) as [rmrp],convert(varchar,i.prate) as [dmrp]," & _
                      " convert(varchar,i.Mrp) as [mrp], " & _
                      " '' as effDate,'' as [lQty],'' as [expQty]," & _
                      "i.HSNCode as [hsnCode], " & _
                      " convert(varchar,i.CGST) AS [cGst],convert(varchar,i.SGST) as [sGst],convert(varchar,i.IGST) as  [cEss]  " & _
                      " INTO " & tblName & _
                      " from {0}Item i with(nolock) inner join ItemAPISync it on i.code = it.itemc " & _
                      " left join {0}Company c with(nolock) on c.code=i.Compcode " & _
                      " where i.code > 0 and (i.clqty <> it.QtyWN or it.QtyWN is null) " & _
                      " order by  convert(int,i.code) ;"
                ' In the work table, removes double quotes and semicolons, turns square brackets
                ' into parentheses and turns backslashes into slashes in the maker and description
                ' text.
                qry = qry & " update " & tblName & " set  manufName = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(manufName,'""',''),']',')'),'[','('),';',''),'\','/') " & _
                            ",pdescr = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(pdescr,'""',''),']',')'),'[','('),';',''),'\','/') "
            End If
            ' Runs the copy and the clean-up as one batch.
            gda.InsertUpdateDeleteRecord(String.Format(qry, fromDB))

            ' The first report sends the page count, and each later report sends the percentage
            ' done. With 3 pages the loop reports 33, 67 and 100.
            BackgroundWorker1.ReportProgress(totalPage)
            For myPage As Integer = 1 To totalPage


                BackgroundWorker1.ReportProgress(100 / totalPage * myPage)

                If gFromAccess = False Then
                    ' Keyset paging: takes the next pageSize rows by numeric pcode, starting after
                    ' the last one sent.
                    qry = "select top " & pageSize & " * from " & tblName &
                           " where convert(int,pcode) > " & maxCode & " order by convert(int,pcode)"

                Else
                    qry = "select top " & pageSize & " * from " & tblName &
                       " where val(code)>" & maxCode & " order by val(pcode)"

                End If
                dt = gda.ExecuteDataTable(qry)
                If dt.Rows.Count > 0 Then
                    ' Serialising a DataTable gives a JSON array of row objects. The next line
                    ' drops the outer characters and wraps the content in spaced brackets.
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    mJsonStr = "[ " & mJsonStr.Substring(1, mJsonStr.Length - 2) & " ]"
                    ' Moves the paging cursor to the last, highest pcode of this page.
                    maxCode = dt.Rows(dt.Rows.Count - 1)("pcode").ToString()

                    itemList = (From p In dt
                                Select CStr(p!pcode)).ToList()
                    ' The comma list of this page's numeric codes feeds the IN clause below.
                    idStr = String.Join(",", itemList.ToArray())

                    mStrResponse = PostRequest(lUrl & lHttpPostUrl, mJsonStr, "WN")

                    ' When isErrWN is set, the reply and the payload are saved to a numbered file.
                    ' The file name starts with FullItem on the daily full resend.
                    If isErrWN = True Then
                        If tDt <> CDate(TDstr) Then
                            CreateTextFile("FullItem_WN_" & myPage & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                        Else
                            CreateTextFile("Item_WN_" & myPage & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                        End If
                    End If

                    mJsonStr = ""
                    ' Parsing the reply throws when it is not JSON, which sends control to the
                    ' Catch.
                    lJsonArray = JToken.Parse(mStrResponse)
                    ' On a bad status, logs the reply and leaves before QtyWN is updated, so this
                    ' page and the later pages are picked up again next run.
                    If CheckStatusErr() = True Then
                        CreateTextFile("Errlog_Product_" & mStatusCode.ToString & "_" & Now.ToString("ddMMyyHHmmssff") & ".txt", mStrResponse, False)
                        mdr.Close()
                        lblUploadText.Text = ""
                        Exit Sub
                    End If

                    ' The raw clqty is stored, not the reduced quantity sent, because the change
                    ' test above compares against clqty.
                    gda.InsertUpdateDeleteRecord(String.Format("update It set It.QtyWN = i.clqty from ItemAPISync It inner join {0}item i on It.itemc = i.code " &
                            " where It.itemc in (" & idStr & ")", fromDB))
                    mJsonStr = ""
                    syncID = ""

                End If
            Next

            dt.Dispose()
            dt = Nothing
            ' Marks today as done only after every page went through. An earlier exit leaves the
            ' old day, so the next run resets and resends everything again.
            If tDt <> CDate(TDstr) Then
                gda.InsertUpdateDeleteRecord("update ModuleName set dt1 ='" & TDstr & "' where mCaption='WN_ITEM'")
            End If

        Catch ex As Exception
            ' Any failure, including a parse failure, is logged with the last status code in the
            ' file name.
            CreateTextFile("ErrlogWN_Product" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            ' Runs on every exit path, including the early returns inside the Try, so the work
            ' table is not left behind.
            DropTable(tblName)
        End Try
    End Sub

    ''' <summary>
    ''' Sends customer accounts (slcd 'CL') whose SyncMark has no 'W', optionally limited to one
    ''' central sale unit. Each page that is accepted gets 'W' appended, so it is not sent again.
    ''' </summary>
    Private Sub SyncCust_WN(ByVal lUrlCustomer As String)

        Dim dt As New DataTable
        Dim rowCount As Integer = 0
        Dim totalPage As Integer
        Dim pageSize As Integer
        Dim maxCode As Long
        Dim qry As String
        Dim centralSaleUnitStr As String
        Dim lHttpPostUrl As String
        Dim itemList As List(Of String)

        totalPage = 0
        ' Customers go in pages of 1500 rows; products use 1000.
        pageSize = 1500
        maxCode = 0
        qry = ""
        centralSaleUnitStr = ""
        Dim idStr As String = ""
        lHttpPostUrl = String.Format("{0}?access_token={1}", mUserID, mWNAccessToken)

        TimerAPI.Interval = mInterval
        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogWN_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogWN_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try


        Try
            ' The unit filter compares the first three characters of AlterCode. Single quotes in
            ' the unit are doubled so the SQL literal stays closed.
            If mAdminDbName <> "" And mCentralSaleUnit <> "" Then
                centralSaleUnitStr = String.Format(" and LEFT(a.AlterCode,3)='{0}'", Replace(mCentralSaleUnit, "'", "''"))
            End If
            If gFromAccess = False Then
                ' maxCode is still 0 here, so this counts every pending customer with a code above
                ' zero.
                rowCount = gda.GetRecordsCount("Select count(*) from acm a with(nolock) where code > " & maxCode & " and slcd = 'CL' and (SyncMark  NOT like '%W%' or SyncMark ='' or SyncMark is null) " & centralSaleUnitStr)
            Else
                rowCount = gda.GetRecordsCount("Select count(*) from acm a where code > " & maxCode & " and slcd = 'CL' and (SyncMark  NOT like '%W%' or SyncMark ='' or SyncMark is null) " & centralSaleUnitStr)
            End If


            ' Rounds the page count up in the same way as the product sync.
            totalPage = rowCount / pageSize
            If totalPage < rowCount / pageSize Then
                totalPage = totalPage + 1
            End If
            DropTable("zzTmpWNCust")
            DropTable("zzTmpCustOsAmt")
            ' Builds a per-account total of positive outstanding amounts on sale voucher types SB
            ' and S1 to S9. It is built before the rowCount check, and Finally drops it.
            gda.InsertUpdateDeleteRecord("select Acno,sum(osamt) as [OSAmt] into zzTmpCustOsAmt from Billost where slcd='CL' and acno>0 and osamt>0 and vtype in ('SB','S1','S2','S3','S4','S5','S6','S7','S8','S9') group by Acno")
            ' Returns when nothing is pending. Finally still drops both work tables.
            If rowCount = 0 Then
                Exit Sub
            End If

            If gFromAccess = False Then

                ' address1 joins the address lines that are not empty with ", " and adds " - PIN".
                ' For example, "12 Main", "", "Ward 3" and PIN 400001 give "12 Main, Ward 3 -
                ' 400001". When the first line is empty, address1 is null. billAllow is 0 when the
                ' latest due date of an open sale bill is more than CrLimitLock days ago, for
                ' example 40 days against a lock of 30. With no open bill the gap is 0 days. Style
                ' 102 dates become yyyy-mm-dd with T00:00:00 appended.
                qry = "select '" & Replace(mUserID, "'", "''") & "' as [distributorId],convert(varchar,a.code) as [ccode],a.Name as [name], " & _
                             " case when a.address<>'' then ( a.address + (case when a.address1<>'' then ', ' + a.address1 else '' end) + (case when a.address2<>'' then ', ' + a.address2 else '' end) " & _
                             " + (case when a.address3 <>'' then ', ' + a.address3 else '' end) + (case when ac.PIN <>'' then ' - ' + convert(nvarchar,ac.PIN) else '' end) ) else null end as [address1], " & _
                             " isnull(ac.City,'') as [place], " & _
                             " case when a.telephone <> '' then a.telephone  else a.Mobile End as [phone], " & _
                             " a.CrLimit as [creditLimit],convert(bit,case when a.status='*' then  0 else 1 end) as [active], " & _
                             " convert(bit,case when DATEDIFF(day,isnull((select top 1 bi.DueDate as d1 from Billost bi where bi.acno=a.code and bi.vtype like 'S[1-9B]' and bi.osamt>0 order by bi.DueDate desc),GETDATE()),GETDATE())> a.CrLimitLock then 0 else 1 end) as [billAllow], " & _
                             " convert(varchar,m.code) as [repId],m.name as [repName],isnull(replace(convert(nvarchar(10),a.ModDt,102),'.','-') + 'T00:00:00','')  as [modifiedDate],'' as [lastUpdate] " & _
                             " into zzTmpWNCust from acm a with(nolock) left join master m with(nolock) on a.sman=m.code and m.slcd='SM' " & _
                             " left join acmextra ac with(nolock) on  (ac.code=a.code and ac.slcd='CL')" & _
                             " left join zzTmpCustOsAmt zz with(nolock) on (zz.acno=a.code)  " & _
                             " where a.slcd='CL' and a.code > 0 and (a.SyncMark  NOT like '%W%' or a.SyncMark ='' or a.SyncMark is null) " & centralSaleUnitStr & _
                             " order by convert(int,a.code) ; "
                ' Applies the same character clean-up as the product text to the name, phone,
                ' place and address fields.
                qry = qry & " update zzTmpWNCust set "
                qry = qry & " name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(name,'""',''),']',')'),'[','('),';',''),'\','/') "
                qry = qry & ",phone = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(phone,'""',''),']',')'),'[','('),';',''),'\','/') "
                qry = qry & ",place = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(place,'""',''),']',')'),'[','('),';',''),'\','/') "
                qry = qry & ",address1 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(address1,'""',''),']',')'),'[','('),';',''),'\','/') "

            Else
                qry = "select a.Code as [Code],a.Name,iif(isnull(a.address),'',a.address) as [Address]," & _
                      "iif(isnull(a.Address1),'',a.Address1) as [Address1] " & _
                      " ,iif(isnull(a.Address2),'',a.Address2) as [Address2]," & _
                      "iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as Dlno," & _
                      "a.GSTNo as [Gstno] " & _
                      " into zzTmpWNCust from acm a where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'') "
            End If


            gda.InsertUpdateDeleteRecord(qry)


            BackgroundWorker1.ReportProgress(totalPage)
            For myPage As Integer = 1 To totalPage
                BackgroundWorker1.ReportProgress(100 / totalPage * myPage)
                ' Pages by numeric ccode, starting after the last code sent.
                qry = "select top " & pageSize & " * from zzTmpWNCust" & _
                      " where convert(int,ccode) > " & maxCode & " order by convert(int,ccode)"

                dt = gda.ExecuteDataTable(qry)
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    itemList = (From p In dt
                                Select CStr(p!ccode)).ToList()
                    idStr = String.Join(",", itemList.ToArray())
                    ' Keeps the last code of the page as the cursor for the next page.
                    maxCode = dt.Rows(dt.Rows.Count - 1)("ccode").ToString()
                    ' Unlike the product payload, the serialised array is posted as it is.
                    mStrResponse = PostRequest(lUrlCustomer & lHttpPostUrl, mJsonStr, "WN")
                    If isErrWN = True Then
                        CreateTextFile("CustWN_" & myPage & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""
                End If
                ' The status is checked after every page. A failure logs the reply and stops, so
                ' the unmarked customers are sent again next run.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogWN_Cust3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit Sub
                Else
                    ' Appends 'W' only to customers of this page that are still unmarked, so a
                    ' flag is never doubled.
                    qry = "update acm set SyncMark =(isnull(SyncMark,'')+'W') where slcd='CL' and code in (" & idStr & ") and (SyncMark  NOT like '%W%' or SyncMark ='' or SyncMark is null) "
                    gda.InsertUpdateDeleteRecord(qry)
                    idStr = ""

                End If
            Next
        Catch ex As Exception
            ' Exceptions are logged under a separate name that carries the last status code.
            CreateTextFile("ErrlogWN_Cust4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            ' Removes both work tables on every exit path.
            DropTable("zzTmpWNCust")
            DropTable("zzTmpCustOsAmt")
        End Try
    End Sub
    ''' <summary>
    ''' Sends sales reps (master rows with slcd 'SM') whose SyncMark has no 'W', using the same
    ''' count, copy, page, post and mark steps as the customer sync. The id column carries the
    ''' master code.
    ''' </summary>
    Private Sub SyncSalesman_WN(ByVal lUrl As String)
        Dim dt As New DataTable
        Dim rowCount As Integer = 0
        Dim totalPage As Integer
        Dim pageSize As Integer
        Dim maxCode As Long
        Dim qry As String
        Dim idStr As String
        Dim centralSaleUnitStr As String
        Dim lHttpPostUrl As String
        Dim itemList As List(Of Integer)

        totalPage = 0
        ' Reps go in pages of 1500 rows.
        pageSize = 1500
        maxCode = 0
        qry = ""
        idStr = ""
        Dim sync As String = "WN"
        Dim smTable As String = "zzTmp" & sync & "Sman"
        centralSaleUnitStr = ""
        lHttpPostUrl = String.Format("{0}?access_token={1}", mUserID, mWNAccessToken)

        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & sync & "_Sman1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & sync & "_Sman1.txt", ex.Message, False)
            CreateTextFile("WN" & sync & "", ex.Message, False)
            Exit Sub
        End Try


        Try
            If mAdminDbName <> "" And mCentralSaleUnit <> "" Then
                ' The central sale unit filter uses the first three characters of AlterCode, with
                ' quotes escaped.
                centralSaleUnitStr = String.Format(" and LEFT(AlterCode,3)='{0}'", Replace(mCentralSaleUnit, "'", "''"))
            End If
            If gFromAccess = False Then
                ' Counts the pending reps with codes above zero, after the unit filter.
                qry = "Select count(*) from master with (nolock) where code > 0 " &
                    " and slcd='SM' " &
                    " and (SyncMark  NOT like '%W%' or SyncMark ='' or SyncMark is null)" & centralSaleUnitStr
            Else

            End If

            rowCount = gda.GetRecordsCount(qry)
            totalPage = rowCount / pageSize
            If totalPage < rowCount / pageSize Then
                totalPage = totalPage + 1
            End If

            DropTable(smTable)

            ' Returns when nothing is pending. Finally drops the work table.
            If rowCount = 0 Then
                Exit Sub
            End If
            If gFromAccess = False Then
                ' isActive is 0 for status '*' and 1 otherwise. A missing mobile number becomes an
                ' empty string. lastUpdate takes the form yyyy-mm-ddT00:00:00, or an empty string
                ' when ModDt is null.
                qry = "select '" & Replace(mUserID, "'", "''") & "' as [distributorId]," &
                                "name as [name],  " &
                                " ISNULL(Mobile,'') as phone, " &
                                 " code as [id], " &
                                 " case when status='*' then 0 else 1 end as [isActive]," &
                                "isnull(replace(convert(nvarchar(10),ModDt,102),'.','-') + 'T00:00:00','') as [lastUpdate] " &
                                 " into " & smTable &
                                 "  from master where slcd='SM' and (SyncMark  NOT like '%W%' or SyncMark ='' or SyncMark is null) and code > 0 " & centralSaleUnitStr &
                                 " order by code ;"

                ' Removes pipe characters from rep names before they are sent.
                qry = qry & "  update " & smTable & " set  name = REPLACE(name,'|','') "

            Else

            End If
            gda.InsertUpdateDeleteRecord(qry)

            BackgroundWorker1.ReportProgress(totalPage)
            For myPage As Integer = 1 To totalPage
                BackgroundWorker1.ReportProgress(100 / totalPage * myPage)

                ' Pages by id in ascending order, continuing after the highest id already sent.
                qry = "select top " & pageSize & " * from " & smTable & " where id > " & maxCode & " order by id"
                dt = gda.ExecuteDataTable(qry)
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' Reads the ids as integers, so the IN list below holds bare numbers.
                    itemList = (From p In dt
                                Select CInt(p!id)).ToList()
                    idStr = String.Join(",", itemList.Select(Function(a) a.ToString).ToArray)

                    ' The page's last id becomes the lower bound for the next page.
                    maxCode = dt.Rows(dt.Rows.Count - 1)("id").ToString()
                    mStrResponse = PostRequest(lUrl & lHttpPostUrl, mJsonStr, "WN")
                    If isErrWN = True Then
                        CreateTextFile("SMan_WN_" & myPage & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If
                    mJsonStr = ""
                    ' A bad status logs the reply and stops before marking, so this page is sent
                    ' again next run.
                    If CheckStatusErr() = True Then
                        CreateTextFile("ErrlogWN_Sman3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                        Exit Sub
                    Else
                        ' Marks each rep of this page in the work table by matching the master
                        ' code, as text, to id. The guard avoids a second 'W'.
                        qry = "update m set m.SyncMark =(isnull(m.SyncMark,'')+'W') from Master m inner join " & smTable & " zz on convert(nvarchar,m.code)=zz.id where m.slcd='SM' and zz.id in (" & idStr & ") and " &
                            "(m.SyncMark  NOT like '%W%' or m.SyncMark ='' or m.SyncMark is null) "
                        gda.InsertUpdateDeleteRecord(qry)
                        idStr = ""
                    End If

                End If
            Next
        Catch ex As Exception
            ' The last reply is added to the log to show what the server returned before the
            ' failure.
            CreateTextFile("ErrlogWN_Sman4.txt", ex.Message & vbCrLf & mStrResponse, False)
        Finally
            ' Drops the rep work table whether the routine finished, returned early or failed.
            DropTable(smTable)
        End Try
    End Sub

#End Region
End Class
