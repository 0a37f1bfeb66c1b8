' Pushes customers, products, stock quantities and salesmen from the local database to a remote
' API, one batch of rows at a time, while a background worker reports progress. Each routine runs
' in the same order: check connectivity, count pending rows, copy them into a zzTmp working table
' with API-shaped column names, then walk that table in code order. Each batch is serialized to a
' JSON array with Json.NET and posted through PostRequest. After a post without a status error,
' the sent rows are marked so later runs skip them: a 'P' in SyncMark for customers and salesmen,
' and the sent closing quantity in ItemAPISync.QtyPROMPT for items. The routines share form-level
' state such as mJsonStr, mStrResponse, mStatusCode and gda, so two running at once would
' overwrite each other's request and response.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

#Region "SYNC CUSTOMER DETAILS"
    ''' <summary>
    ''' Sends each customer account (slcd 'CL') whose SyncMark has no 'P' to lUrlCustomer in pages
    ''' of 1500, then appends 'P' to the SyncMark of each page posted without a status error.
    ''' </summary>
    Private Sub SyncCustomer_PROMPT(ByVal lUrlCustomer As String)
        Dim dt As New DataTable
        Dim SelectString As String
        Dim mTotalCount As Integer
        Dim mRecordPerPage As Integer = 1500
        Dim mTotalPage As Integer = 0
        Dim mTopCode As Long = 0
        Dim mProdCode As String = ""
        Dim qrystring As String = ""
        Dim lParameters As String
        ' Credentials travel as a query string appended to every request URL; the values are
        ' concatenated as they stand, with no URL encoding.
        lParameters = String.Format("?Username={0}&Userkey={1}", mUserID, mToken)
        TimerAPI.Interval = mInterval

        Try
            ' A failed connectivity check, or an exception from the check, writes its own log file
            ' and abandons the sync before any table is touched.
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogPROMPT_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try

            If gFromAccess = False Then
                ' mTopCode is still 0 here, so this counts every unsent customer; the nolock hint
                ' lets the count read without waiting on locks held by other writers.
                mTotalCount = gda.GetRecordsCount("Select count(*) from acm a with(nolock) where code > " & mTopCode & " and slcd = 'CL' and (SyncMark  NOT like '%P%' or SyncMark ='' or SyncMark is null)")
            Else
                ' Same count without the nolock hint, which Access SQL does not accept.
                mTotalCount = gda.GetRecordsCount("Select count(*) from acm a where code > " & mTopCode & " and slcd = 'CL' and (SyncMark  NOT like '%P%' or SyncMark ='' or SyncMark is null)")
            End If

            ' / is floating division in VB and assigning to Integer rounds, so the next line turns
            ' this into a ceiling: 3700 rows gives 2.47, rounded to 2, then bumped to 3; 3000 rows
            ' gives exactly 2 and stays 2.
            mTotalPage = mTotalCount / mRecordPerPage
            If mTotalPage < (mTotalCount / mRecordPerPage) Then mTotalPage += 1

            ' Working tables left from an earlier run are dropped first so the SELECT INTO
            ' statements below can create them again.
            DropTable("zzTmpPROMPTCust")
            DropTable("zzTmpCustOsAmt")

            ' Builds per-account outstanding totals over sales voucher types SB and S1 to S9 with
            ' a positive balance; it is rebuilt on every run and dropped in Finally.
            gda.InsertUpdateDeleteRecord("select Acno,sum(osamt) as [OSAmt] into zzTmpCustOsAmt from Billost where slcd='CL' and acno>0 and osamt>0 and vtype in ('SB','S1','S2','S3','S4','S5','S6','S7','S8','S9') group by Acno")

            ' Exit Sub inside the Try still runs the Finally block, so the tables just created are
            ' dropped.
            If mTotalCount = 0 Then Exit Sub

            If gFromAccess = False Then
                ' Copies pending customers into zzTmpPROMPTCust under the API's field names; Code
                ' is converted to varchar because the loop reads it with Field(Of String).
                ' IsLockedBilling is 0 when the latest due date of an open sales bill is more than
                ' CrLimitLock days ago; with no open bill GETDATE() is used instead, giving 0
                ' days. Cell and Phone both take telephone, falling back to Mobile when it is
                ' empty.
                SelectString = "select convert(varchar,a.code) as [Code],a.Name as [Name], " & _
                " isnull(a.address,'') as [Address1],isnull(a.address1,'') as [Address2],isnull(a.address3,'') as [Address3],isnull(a.statecode,'') as [State], " & _
                " isnull(ac.City,'') as [City],m1.name as [Area],isnull(convert(varchar,ac.Pin),'') as [Pincode],isnull(a.ContactPerson1,'') as [Keyperson], " & _
                " case when a.telephone <> '' then a.telephone  else a.Mobile End as [Cell],case when a.telephone <> '' then a.telephone  else a.Mobile End as [Phone],isnull(a.email,'') as [Email], " & _
                " case when isnull(a.DLNO,'')<>'' then a.DLNO else isnull(a.DLNO1,'') end as DrugLic1,isnull(a.DLNO1,'') as DrugLic2,'' as DrugLic3 ,'' as DrugLic4,'' as DrugLic5,'' as DrugLic6,convert(varchar,a.sman) as [SalesmenCode], " & _
                " isnull(a.GSTNo,'') as GSTIN,isnull(a.pan,'') as [PAN], " & _
                " convert(bit,case when a.status='*' then  0 else 1 end) as [IsLocked], " & _
                " convert(bit,case when DATEDIFF(day,isnull((select top 1 bi.DueDate as d1 from Billost bi where bi.acno=a.code and bi.vtype like 'S[1-9B]' and bi.osamt>0 order by bi.DueDate desc),GETDATE()),GETDATE())> a.CrLimitLock then 0 else 1 end) as [IsLockedBilling], " & _
                " 0 as [MinimumOrderingAmount],convert(bit,0) AllowDelivery " & _
                " into zzTmpPROMPTCust from acm a with(nolock) " & _
                " left join master m1 with(nolock) on a.Area=m1.code and m1.slcd='AR' " & _
                " left join acmextra ac with(nolock) on  (ac.code=a.code and ac.slcd='CL')" & _
                " left join zzTmpCustOsAmt zz with(nolock) on (zz.acno=a.code)  " & _
                " where a.slcd='CL' and a.code > 0 and (a.SyncMark  NOT like '%P%' or a.SyncMark ='' or a.SyncMark is null) " & qrystring & " order by convert(int,a.code) ; "
                ' The appended UPDATE runs in the same batch, removing double quotes and
                ' semicolons, turning square brackets into parentheses and backslashes into
                ' slashes in Name, Phone and Address1; for example 'A [B]; C\D' becomes 'A (B)
                ' C/D'.
                SelectString &= " update zzTmpPROMPTCust set "
                SelectString &= " Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(name,'""',''),']',')'),'[','('),';',''),'\','/') "
                SelectString &= ",Phone = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Phone,'""',''),']',')'),'[','('),';',''),'\','/') "
                SelectString &= ",Address1 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address1,'""',''),']',')'),'[','('),';',''),'\','/') "


            Else
                ' The Access query builds a shorter column set and selects customers by drug
                ' licence instead of by SyncMark.
                SelectString = "select a.Code as [Code],a.Name,iif(isnull(a.address),'',a.address) as [Address],iif(isnull(a.Address1),'',a.Address1) as [Address1] " & _
                " ,iif(isnull(a.Address2),'',a.Address2) as [Address2],iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as Dlno,a.GSTNo as [Gstno] " & _
                " into zzTmpPROMPTCust from acm a where a.slcd='CL' and a.code > 0 and ( a.DLNO<>'' or a.DLNO1<>'') "
            End If

            ' Runs the whole batch in one call, creating the working table and cleaning its text
            ' columns.
            gda.InsertUpdateDeleteRecord(SelectString)

            ' Reports the page count once before the per-page percentages that follow.
            BackgroundWorker1.ReportProgress(mTotalPage)

            Dim CurPage As Integer = 1
            While CurPage <= mTotalPage
                ' Progress is the share of pages done: with 3 pages, 100 / 3 * 1 is 33.3 and is
                ' passed as 33, then 67 and 100.
                BackgroundWorker1.ReportProgress(100 / mTotalPage * CurPage)

                ' Keyset paging: each page takes the next 1500 rows whose numeric code is above
                ' the last code sent. The codes are varchar, so comparing and ordering through
                ' convert(int,...) keeps '10' after '9', which a text sort would not.
                SelectString = "select top " & mRecordPerPage & " * from zzTmpPROMPTCust where convert(int,code) > " & mTopCode & " order by convert(int,code)"
                dt = gda.ExecuteDataTable(SelectString)
                If dt.Rows.Count > 0 Then
                    ' The DataTable serializes as a JSON array with one object per row, keyed by
                    ' the column aliases set above.
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' The page's codes are joined into a comma list for the IN clause that marks
                    ' them after the post.
                    Dim list As List(Of String) = (From d In dt Select d.Field(Of String)("Code")).ToList()
                    mProdCode = String.Join(",", list.ToArray())

                    ' The order by puts the highest code in the last row; its string converts
                    ' implicitly to Long and becomes the lower bound for the next page.
                    mTopCode = dt.Rows(dt.Rows.Count - 1).Item("Code").ToString


                    ' The response body stays in mStrResponse for the status check and the logs
                    ' below.
                    mStrResponse = PostRequest(lUrlCustomer & lParameters, mJsonStr, "PROMPT")

                    ' With isErrPrompt set, each page's response and request body go to a numbered
                    ' file, e.g. CustPROMPT_2.json for the second page.
                    If isErrPrompt = True Then
                        CreateTextFile("CustPROMPT_" & CurPage & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""
                End If

                ' A status error stops paging before this page is marked, so its customers stay
                ' unmarked and are sent again next run; pages already marked stay marked.
                If CheckStatusErr() = True Then
                    CreateTextFile("ErrlogPROMPT_Cust3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                    Exit While
                End If

                ' Appending 'P' takes the sent customers out of the NOT LIKE '%P%' filter, so
                ' later runs neither count nor send them; repeating that filter here keeps a code
                ' from gaining a second 'P'.
                SelectString = "update acm set SyncMark =(isnull(SyncMark,'')+'P') where slcd='CL' and code in (" & mProdCode & ") and (SyncMark  NOT like '%P%' or SyncMark ='' or SyncMark is null) "
                gda.InsertUpdateDeleteRecord(SelectString)

                ' Cleared so the next page builds its own list.
                mProdCode = ""
                CurPage += 1
            End While


        Catch ex As Exception
            ' Any exception ends the sync; the log name carries whatever status code the last post
            ' left.
            CreateTextFile("ErrlogPROMPT_Cust4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            ' Runs on every exit, including the early Exit Sub, so neither working table outlives
            ' the call.
            DropTable("zzTmpPROMPTCust")
            DropTable("zzTmpCustOsAmt")
        End Try
    End Sub
#End Region

#Region "SYNC PRODUCT"
    ''' <summary>
    ''' Sends items whose closing quantity differs from ItemAPISync.QtyPROMPT, or that have never
    ''' been sent, in pages of 2000, recording the sent quantity after each page.
    ''' </summary>
    Private Sub SyncProduct_PROMPT(ByVal lUrl As String)
        Dim dt As New DataTable
        Dim mTotalCount As Integer = 0
        Dim mTotalPage As Integer = 0
        Dim mPerPage As Integer = 2000
        Dim TopCode As Long = 0
        Dim ProCode As String = ""
        Dim SelectString As String = ""
        Dim mProductCode As List(Of String) = Nothing
        Dim lUAlias As String = "PROMPT"
        Dim mTableName As String = "zzTmp" & lUAlias & "Item"

        Dim lParameters As String
        lParameters = String.Format("?Username={0}&Userkey={1}", mUserID, mToken)

        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogPROMPT_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_Item2.txt", ex.Message, False)
            Exit Sub
        End Try

        Dim lXtraFields As String = ""


        Try

            ' Registers each item code missing from ItemAPISync with a null QtyPROMPT, so new
            ' items pass the null test below and are sent in full. The stock sync only counts
            ' items registered here.
            gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select code from item with (nolock) where code > 0  and code not in (select itemc from ItemAPISync)")

            mTotalCount = gda.GetRecordsCount("Select count(*) from  item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where (i.clqty <> it.QtyPROMPT or it.QtyPROMPT is null)")
            ' Same ceiling as the customer sync: 4100 items at 2000 per page gives 2.05, rounded
            ' to 2, then bumped to 3 pages.
            mTotalPage = mTotalCount / mPerPage
            If mTotalPage < (mTotalCount / mPerPage) Then mTotalPage += 1

            DropTable(mTableName)

            If mTotalCount = 0 Then Exit Sub
            If gFromAccess = False Then
                ' Copies pending items under the API's field names; ProductCode is varchar because
                ' the loop reads it with Field(Of String). PTS and Price both come from prate, PTR
                ' from srate and GST from igst, while Closing carries clqty, the value QtyPROMPT
                ' is compared against.
                SelectString = " select i.Upccode as [UPC],i.Barcode as [FavCode]," & _
                "CONVERT(varchar,i.code) as [ProductCode], " & _
                " i.name as [ProductName],i.Pack as [ProductPack],convert(varchar,i.Box) as [BoxPack],convert(varchar,i.ItCase) as [CasePack], " & _
                " convert(varchar,isnull(c.code,'')) as [CompanyCode],convert(varchar,isnull(cg.code,'')) as [DivisionCode],isnull(c.name,'') as [CompanyName],isnull(cg.name,'') as [DivisionName], " & _
                " '' as [GenericName],isnull(m.name,'') as [Category]," & _
                "isnull(Prate,0) as [PTS],isnull(i.Srate,0) as [PTR],isnull(i.prate,0) as [Price],isnull(i.mrp,0) as [MRP], " & _
                " isnull(i.igst,0) as [GST],i.clqty as [Closing],i.MinQty as [MinDiscount], i.MaxQty as [MaxDiscount] " & _
                " into " & mTableName & " from item i with(nolock) left join " & _
                " Company c with(nolock) on c.code=i.Compcode " & _
                " left join CompanyGroup cg with(nolock) on c.CompGroup =cg.code" & _
                " left join master m with(nolock) on (i.code =m.code and m.slcd='IC') " & _
                " left join ItemAPISync it on i.code = it.itemc " & _
                " where i.code > 0 and (i.clqty <> it.QtyPROMPT or it.QtyPROMPT is null) " & _
                " order by  convert(int,i.code) ;"
                ' CompanyName and ProductName get the same character replacements as customer
                ' names.
                SelectString = SelectString & " update " & mTableName & " set "
                SelectString = SelectString & " CompanyName = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(CompanyName,'""',''),']',')'),'[','('),';',''),'\','/') "
                SelectString = SelectString & ",ProductName = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(ProductName,'""',''),']',')'),'[','('),';',''),'\','/') "
            Else

            End If


            gda.InsertUpdateDeleteRecord(SelectString)

            BackgroundWorker1.ReportProgress(mTotalPage)
            Dim i As Integer = 1

            While i <= mTotalPage
                BackgroundWorker1.ReportProgress(100 / mTotalPage * i)
                ' SQL Server converts the varchar codes with convert(int,...) and Access with
                ' val(), so both branches compare and order numerically.
                If gFromAccess = False Then
                    SelectString = "select top " & mPerPage & " * from " & mTableName & " where convert(int,ProductCode) > " & TopCode & " order by convert(int,ProductCode)"
                Else
                    SelectString = "select top " & mPerPage & " * from " & mTableName & " where val(ProductCode)>" & TopCode & " order by val(ProductCode)"
                End If
                dt = gda.ExecuteDataTable(SelectString)
                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    ' Moves the keyset bound to the highest code in this page.
                    TopCode = dt.Rows(dt.Rows.Count - 1).Item("ProductCode").ToString
                    mProductCode = (From d In dt Select d.Field(Of String)("ProductCode")).ToList()
                    ProCode = String.Join(",", mProductCode.ToArray())

                    mStrResponse = PostRequest(lUrl & lParameters, mJsonStr, "PROMPT")
                    If isErrPrompt = True Then
                        CreateTextFile("Item_PROMPT_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""
                    ' JToken.Parse throws on a body that is not JSON; the Catch then logs it and
                    ' ends the sync without recording this page.
                    Dim jsonResponse = JToken.Parse(mStrResponse)
                    ' On a status error the routine returns at once, closing mdr and clearing the
                    ' upload label, and Finally still drops the working table. The timestamp to
                    ' hundredths of a second gives each failure its own log name.
                    If CheckStatusErr() = True Then
                        CreateTextFile("ErrlogPROMPT_Product_" & mStatusCode.ToString & "_" & Now.ToString("ddMMyyHHmmssff") & ".txt", mStrResponse, False)
                        mdr.Close()
                        lblUploadText.Text = ""
                        Exit Sub
                    End If

                    ' Writes each sent item's current clqty into QtyPROMPT, so the item drops out
                    ' of the pending count until clqty changes again.
                    gda.InsertUpdateDeleteRecord("update It set It.QtyPROMPT = i.clqty from ItemAPISync It inner join  item i on It.itemc = i.code " & _
                                   " where It.itemc in (" & ProCode & ")")

                    mJsonStr = ""
                    lXtraFields = ""
                End If
                i += 1
            End While

            ' Releases the last page's table once paging ends.
            dt.Dispose()
            dt = Nothing

        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_Product" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            ' Dropped on every exit path, including the early returns.
            DropTable(mTableName)
        End Try
    End Sub
#End Region

#Region "SYNC STOCKS"
    ''' <summary>
    ''' Sends the closing quantity of every item registered in ItemAPISync, in pages of 1000,
    ''' whether or not it changed.
    ''' </summary>
    Private Sub SyncStocks_PROMPT(ByVal lUrl As String)
        Dim dt As New DataTable
        Dim mTotalCount As Integer = 0
        Dim mTotalPage As Integer = 0
        Dim mPerPage As Integer = 1000
        Dim TopCode As Long = 0
        Dim ProductCode As String = ""
        Dim SelectString As String = ""
        Dim mProductCode As List(Of String) = Nothing
        Dim lUAlias As String = "PROMPT"
        Dim mTableName As String = "zzTmp" & lUAlias & "Stock"

        Dim lParameters As String
        lParameters = String.Format("?Username={0}&Userkey={1}", mUserID, mToken)

        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogPROMPT_Stock1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogPROMPT_Stock2.txt", ex.Message, False)
            Exit Sub
        End Try

        Dim lXtraFields As String = ""

        Try

            ' No change filter here, so each run resends every registered item's quantity; items
            ' the product sync has not yet added to ItemAPISync are left out.
            mTotalCount = gda.GetRecordsCount("Select count(*) from  item i with (nolock) inner join ItemAPISync it on i.code = it.itemc")
            mTotalPage = mTotalCount / mPerPage
            If mTotalPage < (mTotalCount / mPerPage) Then mTotalPage += 1

            DropTable(mTableName)

            If mTotalCount = 0 Then Exit Sub

            If gFromAccess = False Then
                ' The working table holds only the code as varchar and clqty as Closing, followed
                ' by the same character cleanup on ProductCode as the other syncs.
                SelectString = "select convert(varchar,i.code) as [ProductCode],i.Clqty as [Closing]  into " & mTableName & " from Item i with(nolock) inner join ItemAPISync it on i.code = it.itemc" & _
                     " where i.code > 0  order by i.code; "
                SelectString = SelectString & "update " & mTableName & " set "
                SelectString = SelectString & " ProductCode = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(ProductCode,'""',''),']',')'),'[','('),';',''),'\','/') "
            End If


            gda.InsertUpdateDeleteRecord(SelectString)

            BackgroundWorker1.ReportProgress(mTotalPage)
            Dim i As Integer = 1

            ' Same keyset paging as the product sync, keyed on ProductCode.
            While i <= mTotalPage
                BackgroundWorker1.ReportProgress(100 / mTotalPage * i)
                If gFromAccess = False Then
                    SelectString = "select top " & mPerPage & " * from " & mTableName & " where convert(int,ProductCode) > " & TopCode & " order by convert(int,ProductCode)"
                Else
                    SelectString = "select top " & mPerPage & " * from " & mTableName & " where val(ProductCode)>" & TopCode & " order by val(ProductCode)"
                End If
                dt = gda.ExecuteDataTable(SelectString)

                If dt.Rows.Count > 0 Then
                    mJsonStr = JsonConvert.SerializeObject(dt)
                    TopCode = dt.Rows(dt.Rows.Count - 1).Item("ProductCode").ToString
                    mProductCode = (From d In dt Select d.Field(Of String)("ProductCode")).ToList()
                    ProductCode = String.Join(",", mProductCode.ToArray())

                    mStrResponse = PostRequest(lUrl & lParameters, mJsonStr, "PROMPT")
                    If isErrPrompt = True Then
                        CreateTextFile("Stocks_PROMPT_" & i & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""
                    Dim jsonResponse = JToken.Parse(mStrResponse)
                    ' None of the steps in this With block use jsonResponse; the parse above still
                    ' throws on a non-JSON body and sends control to the Catch.
                    With jsonResponse
                        ' A status error returns immediately; pages posted before it keep the
                        ' quantities already recorded for them.
                        If CheckStatusErr() = True Then
                            CreateTextFile("ErrlogPROMPT_Stock_" & mStatusCode.ToString & "_" & Now.ToString("ddMMyyHHmmssff") & ".txt", mStrResponse, False)
                            mdr.Close()
                            lblUploadText.Text = ""
                            Exit Sub
                        End If

                        ' This also stores the sent quantity in QtyPROMPT. Items whose only change
                        ' was clqty then no longer differ in the product sync's count, and the
                        ' product sync will not resend them until clqty changes again. An item the
                        ' product sync has never sent keeps its null QtyPROMPT, so its details still go.
                        gda.InsertUpdateDeleteRecord("update It set It.QtyPROMPT = i.clqty from ItemAPISync It inner join  item i on It.itemc = i.code " & _
                                      " where It.QtyPROMPT is not null and It.itemc in (" & ProductCode & ")")

                        mJsonStr = ""
                        lXtraFields = ""
                    End With
                End If
                i += 1
            End While

            dt.Dispose()
            dt = Nothing

        Catch ex As Exception
            ' The status code in the log name is whatever the last post left in mStatusCode.
            CreateTextFile("ErrlogPROMPT_Stock" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            DropTable(mTableName)
        End Try
    End Sub
#End Region

#Region "SYNC SALESMAN"
    ''' <summary>
    ''' Sends salesmen (master rows with slcd 'SM') whose SyncMark has no 'P', then appends 'P' to
    ''' the ones posted.
    ''' </summary>
    Private Sub SyncSalesman_PROMPT(ByVal lUrl As String)
        Dim dt As New DataTable
        Dim mTotalCount As Integer = 0
        Dim mTotalPage As Integer = 0
        Dim mPerPage As Integer = 1500
        Dim mTopCode As Long = 0
        Dim mSmanCode As String = ""
        Dim queryStr As String = ""
        Dim lUAlias As String = "PROMPT"
        Dim mTableName As String = "zzTmp" & lUAlias & "Sman"
        Dim lParameters As String = String.Format("?Username={0}&Userkey={1}", mUserID, mToken)
        Dim list As List(Of String) = Nothing
        TimerAPI.Interval = mInterval

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & lUAlias & "_Sman1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & lUAlias & "_Sman1.txt", ex.Message, False)
            Exit Sub
        End Try


        Try

            If gFromAccess = False Then
                queryStr = "Select count(*) from master with (nolock) where code > 0 " & _
                        " and slcd='SM' " & _
                        " and (SyncMark  NOT like '%P%' or SyncMark ='' or SyncMark is null)"
            Else
            End If
            mTotalCount = gda.GetRecordsCount(queryStr)


            ' Same ceiling rounding as the other syncs, here for 1500 per page.
            mTotalPage = mTotalCount / mPerPage
            If mTotalPage < (mTotalCount / mPerPage) Then mTotalPage += 1

            DropTable(mTableName)

            If mTotalCount = 0 Then Exit Sub

            If gFromAccess = False Then
                ' Locked is 1 for an active salesman and 0 when status is '*', the same test the
                ' customer sync uses for IsLocked; the trailing UPDATE strips '|' from names.
                queryStr = "select convert(varchar,code) as [UserCode],name as [Name],  " & _
                        " ISNULL(Mobile,'') as [Mobile],isnull(email,'') as [Email],'Salesman' as [UserType]  " & _
                        " , case when status='*' then 0 else 1 end as [Locked] " & _
                        " into " & mTableName & "  from master where slcd='SM' and (SyncMark  NOT like '%P%' or SyncMark ='' or SyncMark is null) and code > 0  order by code ;"
                queryStr = queryStr & "  update " & mTableName & " set  name = REPLACE(name,'|','') "
            End If

            gda.InsertUpdateDeleteRecord(queryStr)

            BackgroundWorker1.ReportProgress(mTotalPage)
            Dim CurPage As Integer = 1

            While CurPage <= mTotalPage
                BackgroundWorker1.ReportProgress(100 / mTotalPage * CurPage)
                ' This query has no TOP, so the first pass fetches every remaining row and moves
                ' mTopCode past the highest code; later passes find nothing above it and only
                ' advance the counter.
                queryStr = "select * from " & mTableName & " where convert(int,UserCode) > " & mTopCode & " order by convert(int,UserCode)"
                dt = gda.ExecuteDataTable(queryStr)
                If dt.Rows.Count > 0 Then

                    mJsonStr = JsonConvert.SerializeObject(dt)
                    list = (From d In dt Select d.Field(Of String)("UserCode")).ToList()
                    mSmanCode = String.Join(",", list.ToArray())
                    mTopCode = dt.Rows(dt.Rows.Count - 1).Item("UserCode").ToString
                    mStrResponse = PostRequest(lUrl & lParameters, mJsonStr, "PROMPT")

                    If isErrPrompt = True Then
                        CreateTextFile("SMan_PROMPT_" & CurPage & ".json", mStrResponse & vbCrLf & mJsonStr, False)
                    End If

                    mJsonStr = ""
                    ' Stops before marking, so these salesmen stay unmarked and are sent again
                    ' next run.
                    If CheckStatusErr() = True Then
                        CreateTextFile("ErrlogPROMPT_Sman3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                        Exit While
                    End If

                    ' Marks every salesman present in the working table by joining on the code as
                    ' text; convert(nvarchar,...) lets the numeric code match the varchar
                    ' UserCode.
                    queryStr = "update m set m.SyncMark =(isnull(m.SyncMark,'')+'P') from Master m inner join " & mTableName & " zz on convert(nvarchar,m.code)=zz.Usercode" & _
                    " where m.slcd='SM' and (m.SyncMark  NOT like '%P%' or m.SyncMark ='' or m.SyncMark is null) "
                    gda.InsertUpdateDeleteRecord(queryStr)

                    mSmanCode = ""
                End If
                CurPage += 1
            End While
        Catch ex As Exception
            ' The last response body is written after the exception message so the failing reply
            ' can be read in the log.
            CreateTextFile("ErrlogPROMPT_Sman4.txt", ex.Message & vbCrLf & mStrResponse, False)
        Finally
            ' Finally drops the working table on every exit, including the early Exit Sub and a
            ' status-error break.
            DropTable(mTableName)
        End Try

    End Sub
#End Region

End Class
