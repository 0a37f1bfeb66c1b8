' Sends customer, product and closing-stock data from the local database to remote URLs as
' pipe-delimited text, in batches. Each upload follows the same path. It checks connectivity and
' counts pending rows. It copies them into a scratch table (zzTmpAIOCDCust, zzTmpAIOCDItem or
' zzTmpAIOCDStock) with one SELECT INTO. It then pages through that table by ascending code, posts
' each page through PostRequest and stops when CheckStatusErr reports failure. The flag
' gFromAccess switches every query between a SQL Server dialect and an Access dialect, and the
' customer and product uploads record their run date in the modulename row 'AIOCDLastSyncDt'.
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

#Region "AIOCD"

    ''' <summary>
    ''' Uploads customer accounts (slcd 'CL') at most once per calendar day, judged by the Dt1
    ''' column of the 'AIOCDLastSyncDt' row. On SQL Server only customers whose SyncMark lacks 'A'
    ''' are sent, and each accepted batch gets 'A' appended, so a customer is sent once; under
    ''' Access every customer is sent on each daily run. Failures go to Errlog_Cust*.txt files
    ''' instead of being thrown.
    ''' </summary>
    Private Sub UploadCustomers(lUrlCustomer As String)
        Dim cmdCustomer1 As OleDb.OleDbDataReader
        Dim cmdCustomer2 As OleDb.OleDbDataReader
        Dim mAllIDs As String
        Dim mStrData As String
        Dim mJsonData As String
        Dim mRecordCount As Integer
        Dim mCountBatch As Integer
        Dim mBatchSize As Integer
        Dim mFetchCode As Long
        Dim mDrugLic1 As String
        Dim mNotAvailableCodes As String
        Dim mCount As Integer
        Dim mQry As String
        Dim mDtlastupdate As Date

        mRecordCount = 0
        ' Rows per posted batch; the page count below and the TOP clause of each page query both
        ' use it.
        mBatchSize = 3000
        ' Highest code read so far, which the next page starts after; 0 starts before every
        ' customer because only codes above 0 are selected.
        mFetchCode = 0
        ' Comma-prefixed list of the codes in the current batch, such as ",12,15,20"; Substring(1)
        ' strips the leading comma when it is placed in an IN clause.
        mAllIDs = ""
        mDrugLic1 = ""
        mNotAvailableCodes = ""
        TimerAPI.Interval = mInterval

        ' isnull supplies 2000-01-01 when Dt1 is empty, and the Else branch does the same when the
        ' row is missing, so a first run never matches today and goes ahead.
        cmdCustomer1 = gda.ExecuteDataReader("Select isnull(Dt1,'01-01-2000') as dt from modulename where mcaption='AIOCDLastSyncDt'")
        If cmdCustomer1.HasRows Then
            cmdCustomer1.Read()
            mDtlastupdate = CDate(cmdCustomer1("dt"))
        Else
            mDtlastupdate = CDate("01-jan-2000")
        End If
        cmdCustomer1.Close()

        ' Comparing both dates as strings in DateFormat ignores the time of day; a match means
        ' today's customer upload already ran, so it returns without any network or database work.
        If Format(mDtlastupdate, DateFormat) = Format(Date.Now, DateFormat) Then
            Exit Sub
        End If

        Try
            ' A missing connection and any exception from the check are logged to separate files
            ' and end the upload before the scratch table is touched.
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_Cust1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_Cust2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            ' For this trade name, accounts whose MiscSettings carry '#LOCK' are also reported as
            ' Deleted; the fragment is spliced into the CASE of the server query only, as an extra
            ' WHEN ahead of its ELSE.
            If mTradename = "GALAXY" Then
                mDrugLic1 = " when a.MiscSettings like '%#LOCK%' then 'TRUE' "
                mNotAvailableCodes = " when a.MiscSettings like '%#LOCK%' then 'Manual Lock'  "
            End If
            If gFromAccess = False Then
                ' mFetchCode is still 0, so this counts every unsent customer; the condition must
                ' match the WHERE of the SELECT INTO below, or the page count and the rows copied
                ' disagree.
                mCount = gda.GetRecordsCount("Select count(*) from acm with(nolock) where code > " & mFetchCode & " and slcd = 'CL' and (SyncMark  NOT like '%A%' or SyncMark='' or SyncMark is null)")
            Else
                mCount = gda.GetRecordsCount("Select count(*) from acm where code > " & mFetchCode & " and slcd = 'CL'")
            End If
            ' Rounds the page count up. With 7500 rows, 7500/3000 = 2.5, CInt gives 2 (banker's
            ' rounding), and 2 < 2.5 raises it to 3; with 9000 rows, 3.0 gives 3 and no increment.
            mRecordCount = CInt(mCount / mBatchSize)
            If mRecordCount < mCount / mBatchSize Then
                mRecordCount = mRecordCount + 1
            End If
            ' SELECT INTO fails if the target table exists, so a table left by an earlier run is
            ' removed first.
            DropTable("zzTmpAIOCDCust")

            ' Returning here skips the date update at the end, so a day with nothing to send is
            ' checked again on the next call.
            If mCount = 0 Then Exit Sub

            If gFromAccess = False Then
                ' Copies pending customers into zzTmpAIOCDCust with every payload column, turning
                ' nulls into empty strings; City falls back from acmextra to address3, DrugLic1
                ' falls back from DLNO to DLNO1, and status '*' yields Deleted = 'TRUE'.
                mQry = "select convert(nvarchar,a.Code) as Code,a.altercode as CompanionCode,a.Name,isnull(a.address,'') as Address1,isnull(a.Address1,'') as Address2,isnull(a.Address2,'') as Address3  " &
                       ",case when isnull(ac.City,'') <>'' then ac.City else isnull(a.address3,'') End as City  " &
                       ",isnull(a.StateCode,'')  as State " &
                       ",isnull(m.name,'') as Area, ac.PIN  as Pincode" &
                       ",isnull(a.ContactPerson1,'') as Keyperson  " &
                       ", isnull(a.mobile,'') as Cell,isnull(a.telephone,'') as Phone" &
                       ",isnull(a.email,'') as Email,case when isnull(a.DLNO,'')<>'' then a.DLNO else isnull(a.DLNO1,'') end as DrugLic1,isnull(a.DLNO1,'') as DrugLic2" &
                       ",'' as DrugLic3 ,'' as DrugLic4,'' as DrugLic5,'' as DrugLic6" &
                       ",a.GSTNo as GSTN  " &
                       ",case when a.status='*' then 'TRUE' " & mDrugLic1 & " else 'FALSE' end as [Deleted] " &
                       "into zzTmpAIOCDCust " &
                       "from acm a with(nolock) " &
                       "left join master m with(nolock) on ( m.code=a.area and m.slcd='AR' ) " &
                       "left join acmextra ac with(nolock) on  (ac.code=a.code and ac.slcd='CL')  " &
                       "where a.slcd='CL' and a.code > 0 and (a.SyncMark NOT like '%A%' or a.SyncMark='' or a.SyncMark is null) " &
                       "order by a.code ; "

                ' The payload uses '|' as its column separator, so pipes are removed from these
                ' text columns to keep each line at 22 fields.
                mQry = mQry & " update zzTmpAIOCDCust set " &
                        " Name = REPLACE(Name,'|','') " &
                        ",Address1 = REPLACE(Address1,'|','')" &
                        ",Address2 = REPLACE(Address2,'|','')" &
                        ",Address3 = REPLACE(Address3,'|','')" &
                        ",City = REPLACE(City,'|','')" &
                        ",State = REPLACE(State,'|','')" &
                        ",Area = REPLACE(Area,'|','')" &
                        ",Keyperson = REPLACE(Keyperson,'|','')"
            Else
                ' Access's ISNULL takes one argument and returns a Boolean, so IIF(ISNULL(x),'',x)
                ' does the null-to-empty work; here City comes only from address3, Pincode is
                ' empty, and no SyncMark filter applies.
                mQry = "select a.Code as [Code],a.altercode as CompanionCode,a.Name" &
                        ",iif(isnull(a.address),'',a.address) as Address1,iif(isnull(a.Address1),'',a.Address1) as Address2" &
                        ",iif(isnull(a.Address2),'',a.Address2) as Address3,iif(isnull(a.address3),'',a.address3) as City " &
                        " ,iif(isnull(a.StateCode),'',a.StateCode)  as State " &
                        ",iif(isnull(m.name),'',m.name) as Area,'' as Pincode" &
                        ",iif(isnull(a.ContactPerson1),'',a.ContactPerson1) as Keyperson  " &
                        ", iif(isnull(a.mobile),'',a.mobile) as Cell" &
                        ",iif(isnull(a.telephone),'',a.telephone) as Phone" &
                        ",iif(isnull(a.email),'',a.email) as Email" &
                        ",iif(isnull(a.DLNO),iif(isnull(a.DLNO1),'',a.DLNO1),a.DLNO) as DrugLic1 " &
                        " ,iif(isnull(a.DLNO1),'',a.DLNO1) as DrugLic2" &
                        ",'' as DrugLic3 ,'' as DrugLic4,'' as DrugLic5,'' as DrugLic6" &
                        ",a.GSTNo as GSTN,iif(a.status='*','TRUE',FALSE) as [Deleted]  " &
                        "into zzTmpAIOCDCust " &
                        "from ((acm a left join master m on (m.code=a.area and m.slcd='AR' )) " &
                        "left join acmextra ac on  (ac.code=a.code and ac.slcd='CL')) " &
                        " where a.slcd='CL' and a.code > 0 order by a.code  "
            End If
            ' Runs the whole statement text (the SELECT INTO and, on the server, the
            ' pipe-stripping UPDATE) in one call.
            gda.InsertUpdateDeleteRecord(mQry)

            BackgroundWorker1.ReportProgress(mRecordCount)
            For mCountBatch = 1 To mRecordCount
                ' Percent done after this page: with 3 pages, page 1 gives 100/3*1 = 33.3, which
                ' becomes 33 when passed as an Integer.
                BackgroundWorker1.ReportProgress((100 / mRecordCount) * mCountBatch)

                ' Every batch starts with its own header line, so each post is a self-contained
                ' table of 22 pipe-separated columns with CRLF line ends.
                mStrData = "Code|CompanionCode|Name|Address1|Address2|Address3|City|State|Area|Pincode|" &
                    "KeyPerson|Cell|Phone|Email|DrugLic1|DrugLic2|DrugLic3|DrugLic4|DrugLic5|DrugLic6|GSTN|Deleted" & vbCrLf
                ' Paging by key: each batch takes the next 3000 rows with code above the last code
                ' read. The server's Code is text, so it is converted to int for both the filter and
                ' the order.
                If gFromAccess = False Then
                    mQry = "select top " & mBatchSize & " * from zzTmpAIOCDCust where convert(int,code)>" & mFetchCode & " order by convert(int,code)"
                Else
                    mQry = "select top " & mBatchSize & " * from zzTmpAIOCDCust where code>" & mFetchCode & " order by code"
                End If

                cmdCustomer2 = gda.ExecuteDataReader(mQry)
                If cmdCustomer2.HasRows Then
                    While cmdCustomer2.Read()
                        ' Fields are written in header order; ToString turns DBNull into an empty
                        ' string, so missing values become empty fields.
                        mStrData = mStrData & cmdCustomer2("code").ToString() & "|" & cmdCustomer2("CompanionCode").ToString() & "|" & cmdCustomer2("Name").ToString() & "|" &
                            cmdCustomer2("Address1").ToString() & "|"
                        mStrData = mStrData & cmdCustomer2("Address2").ToString() & "|" & cmdCustomer2("Address3").ToString() & "|" & cmdCustomer2("City").ToString() & "|"
                        mStrData = mStrData & cmdCustomer2("State").ToString() & "|" & cmdCustomer2("Area").ToString() & "|" & cmdCustomer2("Pincode").ToString() & "|"
                        mStrData = mStrData & cmdCustomer2("Keyperson").ToString() & "|" & cmdCustomer2("Cell").ToString() & "|" & cmdCustomer2("Phone").ToString() & "|"
                        mStrData = mStrData & cmdCustomer2("Email").ToString() & "|" & cmdCustomer2("DrugLic1").ToString() & "|" & cmdCustomer2("DrugLic2").ToString() & "|"
                        mStrData = mStrData & cmdCustomer2("DrugLic3").ToString() & "|" & cmdCustomer2("DrugLic4").ToString() & "|" & cmdCustomer2("DrugLic5").ToString() & "|"
                        mStrData = mStrData & cmdCustomer2("DrugLic6").ToString() & "|" & cmdCustomer2("GSTN").ToString() & "|" & cmdCustomer2("Deleted").ToString() & vbCrLf
                        ' Rows arrive in ascending code order, so the last one read leaves
                        ' mFetchCode at the batch's highest code.
                        mFetchCode = Convert.ToInt32(cmdCustomer2("code").ToString().Trim())
                        mAllIDs = mAllIDs & "," & mFetchCode
                    End While
                End If
                cmdCustomer2.Close()

                mJsonData = mStrData
                If mJsonData <> "" Then
                    ' The reply is kept in mStrResponse for the error log below; when isErrAIOCD
                    ' is set, the batch body is also saved under a name that carries its batch
                    ' number, such as UploadCustomer_AIOCD2.txt.
                    mStrResponse = PostRequest(lUrlCustomer, mJsonData, "AIOCD")
                    If isErrAIOCD = True Then CreateTextFile(String.Format("UploadCustomer_{0}{1}.txt", "AIOCD", mCountBatch), mJsonData, False)
                    mJsonData = ""
                End If
                ' On a failed status the loop stops, leaving this batch and all later ones without
                ' the 'A' mark, so they are selected again on a later run.
                If CheckStatusErr() = True Then
                    CreateTextFile("Errlog_Cust3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    Exit For
                Else
                    If gFromAccess = False Then
                        ' Marks only the customers sent in this batch; the NOT LIKE guard keeps a
                        ' second 'A' from being appended.
                        mQry = "update acm set SyncMark =(isnull(SyncMark,'')+'A') where slcd='CL' and code in (" & mAllIDs.Substring(1) & ") and (SyncMark  NOT like '%A%' or SyncMark='' or SyncMark is null)"
                        gda.InsertUpdateDeleteRecord(mQry)
                    End If
                    ' Cleared for the next batch so each update names only its own codes.
                    mAllIDs = ""
                End If
            Next mCountBatch
            DropTable("zzTmpAIOCDCust")
            ' Runs however the loop ended, including after Exit For, storing today in Dt1 or
            ' inserting the 'AIOCDLastSyncDt' row when it does not exist yet.
            cmdCustomer1 = gda.ExecuteDataReader("Select isnull(Dt1,'01-01-2000') as dt from modulename where mcaption='AIOCDLastSyncDt'")
            If cmdCustomer1.HasRows Then
                cmdCustomer1.Read()
                gda.InsertUpdateDeleteRecord("Update modulename set dt1='" & Format(Date.Now, DateFormat) & "' where mcaption='AIOCDLastSyncDt'")
            Else
                gda.InsertUpdateDeleteRecord("Insert into modulename(Mcaption,dt1)values('AIOCDLastSyncDt','" & Format(Date.Now, DateFormat) & "')")
            End If
            cmdCustomer1.Close()
        Catch Ex As Exception
            ' Any database or conversion error ends the upload here without the date update, so it
            ' is retried on the next call; a scratch table left behind is dropped before the next
            ' SELECT INTO.
            CreateTextFile("Errlog_Cust4_" & mStatusCode.ToString() & ".txt", Ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads the item master at most once per day, judged by the Dt2 column of the same
    ''' 'AIOCDLastSyncDt' row. On SQL Server it sends only items whose clqty differs from
    ''' ItemAPISync.QtyAIOCD or has none stored, but it never writes QtyAIOCD itself. Only
    ''' UploadStock writes that column, so if UploadStock runs first for the same items, those items
    ''' drop out of this selection. Under Access every item with code above 0 is sent.
    ''' </summary>
    Private Sub UploadProducts(lUrlProduct As String)
        Dim cmdProduct1 As OleDb.OleDbDataReader
        Dim cmdProduct2 As OleDb.OleDbDataReader
        Dim mStrData As String
        Dim mJsonData As String
        Dim mRecordCount As Integer
        Dim mCountBatch As Integer
        Dim mBatchSize As Integer
        Dim mFetchCode As Long
        Dim mCount As Integer
        Dim mQry As String
        Dim mDtlastupdate As Date
        Dim lNolock As String

        mRecordCount = 0
        ' Product pages hold 1000 rows, a third of the customer page size.
        mBatchSize = 1000
        mFetchCode = 0
        TimerAPI.Interval = mInterval

        cmdProduct1 = gda.ExecuteDataReader("Select isnull(Dt2,'01-01-2000') as dt from modulename where mcaption='AIOCDLastSyncDt'")
        If cmdProduct1.HasRows Then
            cmdProduct1.Read()
            mDtlastupdate = CDate(cmdProduct1("dt"))
        Else
            mDtlastupdate = CDate("01-jan-2000")
        End If
        cmdProduct1.Close()

        If Format(mDtlastupdate, DateFormat) = Format(Date.Now, DateFormat) Then
            Exit Sub
        End If

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_Item2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                ' Adds the QtyAIOCD column on first use so the comparisons here and in UploadStock
                ' can refer to it.
                gda.InsertUpdateDeleteRecord("IF NOT EXISTS (SELECT 1 FROM SYS.COLUMNS WHERE OBJECT_ID = OBJECT_ID(N'[dbo].[ItemAPISync]') AND name = 'QtyAIOCD') " &
                                      " BEGIN ALTER TABLE [dbo].[ItemAPISync] ADD QtyAIOCD decimal(18,2) END ")
                lNolock = "with (nolock)"
                ' Gives each item a tracking row in ItemAPISync. The count and the SELECT INTO
                ' both inner-join to it, so an item without a row would never be sent. New rows
                ' have a null QtyAIOCD and so count as changed.
                gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select code from item with (nolock) where code > 0 and code not in(select itemc from ItemAPISync) ")
                mCount = gda.GetRecordsCount("Select count(*) from item i " & lNolock & " inner join ItemAPISync it on i.code = it.itemc where i.code > 0 and (i.clqty <> it.QtyAIOCD or it.QtyAIOCD is null)")
            Else
                mCount = gda.GetRecordsCount("Select count(*) from item " & lNolock & " where code > 0")
            End If

            If mCount = 0 Then Exit Sub

            ' Same round-up as for customers: 2500 items give 2.5, CInt gives 2, which is raised
            ' to 3 pages.
            mRecordCount = CInt(mCount / mBatchSize)
            If mRecordCount < mCount / mBatchSize Then
                mRecordCount = mRecordCount + 1
            End If
            DropTable("zzTmpAIOCDItem")

            If gFromAccess = False Then
                ' Content joins up to six salt names with commas, each added only when non-empty,
                ' so salts 'A', '' and 'C' give 'A,C'; a null s2–s6 name fails the <> '' test and
                ' adds nothing, while a null s1 name becomes '' through isnull.
                mQry = "select i.Code,i.Barcode as FavCode,i.Name,i.Pack,i.Box as BoxPack" &
                      ",i.ItCase as CasePack,c.name as Company,i.Division" &
                      ",isnull(m.name,'') as Category  " &
                      ",isnull(s1.Name,'') + case when s2.Name <>'' then  ','+ s2.Name else '' End " &
                      "+ case when s3.Name <>'' then  ','+ s3.Name else '' End " &
                      "+ case when s4.Name <>'' then  ','+ s4.Name else '' End " &
                      "+ case when s5.Name <>'' then  ','+ s5.Name else '' End " &
                      "+ case when s6.Name <>'' then  ','+ s6.Name else '' End as Content  " &
                      ",Mrp,UPCCode as UPC,Prate as PTS ,Srate as PTR " &
                      "into zzTmpAIOCDItem from item i with(nolock) " &
                      "inner join ItemAPISync it on i.code = it.itemc " &
                      "left join master m with(nolock) on (m.code=i.ItemCat and m.slcd='IC') " &
                      " left join Company c with(nolock) on c.code=i.Compcode " &
                      "left join Salt s1 with (nolock) on i.Saltcode=s1.code " &
                      "left join Salt s2  with (nolock) on i.saltcode1=s2.code  " &
                      "left join Salt s3 with (nolock)on i.saltcode2=s3.code " &
                      "left join Salt s4 with (nolock) on i.saltcode3=s4.code  " &
                      "left join Salt s5 with (nolock) on i.saltcode4=s5.code " &
                      "left join Salt s6 with (nolock) on i.saltcode5=s6.code  " &
                      "where i.code > 0 and (i.clqty <> it.QtyAIOCD or it.QtyAIOCD is null) " &
                      "order by i.code ;"
                ' Keeps the '|' separator out of the name, company, category and content text.
                mQry = mQry & " update zzTmpAIOCDItem set " &
                      " Name = REPLACE(Name,'|','')" &
                      ",Company = REPLACE(Company,'|','')" &
                      ",Category = REPLACE(Category,'|','')" &
                      ",Content = REPLACE(Content,'|','')"
            Else
                ' Access needs each join wrapped in its own parentheses, hence the nesting; UPC is
                ' left empty and no ItemAPISync filter applies, so all items with code above 0 are
                ' copied.
                mQry = "select i.Code,i.Barcode as FavCode,i.Name,i.Pack,i.Box as BoxPack" &
                  ",i.ItCase as CasePack,c.name as Company,i.Division" &
                  ",iif(isnull(m.name),'',m.name) as Category  " &
                  ",iif(isnull(s1.Name),'',s1.Name) + iif (s2.Name <>'', ','+ s2.Name, '') " &
                  "+ iif(s3.Name <>'', ','+ s3.Name ,'')+ iif (s4.Name <>'',','+ s4.Name,'')" &
                  " + iif (s5.Name <>'',','+ s5.Name,'') + iif( s6.Name <>'' , ','+ s6.Name, '') as Content  " &
                  ",Mrp,'' as UPC,Prate as PTS ,Srate as PTR " &
                  "into zzTmpAIOCDItem from " &
                  "(((((((( item i left join master m on (m.code=i.ItemCat" &
                  " and m.slcd='IC'))  left join Company c on c.code=i.Compcode)" &
                  " left join Salt s1 on i.Saltcode=s1.code) left join Salt s2  " &
                  "on i.saltcode1=s2.code )  left join Salt s3 on i.saltcode2=s3.code )" &
                  " left join Salt s4 on i.saltcode3=s4.code )  left join Salt s5" &
                  " on i.saltcode4=s5.code ) left join Salt s6 on i.saltcode5=s6.code  )" &
                  "  where i.code > 0 order by i.code "
            End If
            gda.InsertUpdateDeleteRecord(mQry)

            BackgroundWorker1.ReportProgress(mRecordCount)
            For mCountBatch = 1 To mRecordCount
                BackgroundWorker1.ReportProgress((100 / mRecordCount) * mCountBatch)

                ' Fourteen-column header, repeated at the top of every batch; row fields below
                ' follow the same order, with Mrp under MRP.
                mStrData = "Code|FavCode|Name|Pack|BoxPack|CasePack|Company|Division|Category|Content|UPC|MRP|PTS|PTR" & vbCrLf
                ' The code column is compared as stored, without the int conversion used for
                ' customer codes.
                mQry = "select top " & mBatchSize & " * from zzTmpAIOCDItem where code>" & mFetchCode & " order by code"

                cmdProduct2 = gda.ExecuteDataReader(mQry)
                If cmdProduct2.HasRows Then
                    While cmdProduct2.Read()
                        mStrData = mStrData & cmdProduct2("code").ToString() & "|" & cmdProduct2("FavCode").ToString() & "|" & cmdProduct2("Name").ToString() & "|" &
                                cmdProduct2("Pack").ToString() & "|"
                        mStrData = mStrData & cmdProduct2("BoxPack").ToString() & "|" & cmdProduct2("CasePack").ToString() & "|" & cmdProduct2("Company").ToString() & "|"
                        mStrData = mStrData & cmdProduct2("Division").ToString() & "|" & cmdProduct2("Category").ToString() & "|" & cmdProduct2("Content").ToString() & "|"
                        mStrData = mStrData & cmdProduct2("UPC").ToString() & "|" & cmdProduct2("Mrp").ToString() & "|" & cmdProduct2("PTS").ToString() & "|"
                        mStrData = mStrData & cmdProduct2("PTR").ToString() & vbCrLf
                        ' The last code read becomes the start of the next page.
                        mFetchCode = Convert.ToInt32(cmdProduct2("code").ToString().Trim())
                    End While
                End If
                cmdProduct2.Close()

                mJsonData = mStrData
                If mJsonData <> "" Then
                    ' Posts mStrData, which holds the same text as mJsonData.
                    mStrResponse = PostRequest(lUrlProduct, mStrData, "AIOCD")
                    If isErrAIOCD = True Then CreateTextFile(String.Format("UploadProduct_{0}{1}.txt", "AIOCD", mCountBatch), mJsonData, False)
                    mJsonData = ""
                End If
                ' A failed status stops the remaining pages; nothing is marked here, so the same
                ' items still qualify on a later run.
                If CheckStatusErr() = True Then
                    CreateTextFile("Errlog_Item3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    Exit For
                End If
            Next mCountBatch

            DropTable("zzTmpAIOCDItem")

            ' As with customers, today is saved, here in Dt2, even after an early Exit For.
            cmdProduct1 = gda.ExecuteDataReader("Select isnull(Dt2,'01-01-2000') as dt from modulename where mcaption='AIOCDLastSyncDt'")
            If cmdProduct1.HasRows Then
                cmdProduct1.Read()
                gda.InsertUpdateDeleteRecord("Update modulename set dt2='" & Format(Date.Now, DateFormat) & "' where mcaption='AIOCDLastSyncDt'")
            Else
                gda.InsertUpdateDeleteRecord("Insert into modulename(Mcaption,dt2)values('AIOCDLastSyncDt','" & Format(Date.Now, DateFormat) & "')")
            End If
            cmdProduct1.Close()

        Catch Ex As Exception
            ' Errors end the upload without the Dt2 update, so the next call tries again.
            CreateTextFile("Errlog_Item4_" & mStatusCode.ToString() & ".txt", Ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads closing quantities on every call, with no once-a-day check. On SQL Server it sends
    ''' items whose clqty differs from QtyAIOCD and, after each accepted batch, copies clqty into
    ''' QtyAIOCD for those items, so the next run sends only quantities changed since. Under Access
    ''' it sends every item with a positive closing quantity each time.
    ''' </summary>
    Private Sub UploadStock(lUrlStock As String)
        Dim cmdStock As OleDb.OleDbDataReader
        Dim mStrData As String
        Dim mJsonData As String
        Dim mRecordCount As Integer
        Dim mCountBatch As Integer
        Dim mBatchSize As Integer
        Dim mFetchItemC As Long
        Dim mCount As Integer
        Dim mQry As String
        Dim lNolock As String
        Dim mAllItemC As String

        mCount = 0
        mRecordCount = 0
        mBatchSize = 1000
        mFetchItemC = 0
        mAllItemC = ""
        Application.DoEvents()

        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog_Stock1.txt", "No Internet Connectivity !!! Try later !", False)
                Exit Sub
            End If
        Catch ex As Exception
            CreateTextFile("Errlog_Stock2.txt", ex.Message, False)
            Exit Sub
        End Try

        Try
            If gFromAccess = False Then
                lNolock = "with(nolock)"
                ' isnull(it.QtyAIOCD,0) makes a null compare as 0, so an item with clqty 0 and no
                ' stored quantity is caught by the separate IS NULL test.
                mCount = gda.GetRecordsCount("Select count(*) from item i " & lNolock & " inner join ItemAPISync it on i.code = it.itemc where i.code > 0 and (i.clqty <> isnull(it.QtyAIOCD,0) or it.QtyAIOCD is null)")
            Else
                mCount = gda.GetRecordsCount("Select count(*) from item " & lNolock & " where code > 0 and Clqty > 0 ")
            End If

            If mCount = 0 Then Exit Sub
            ' Same round-up as the other uploads: 1001 items give 1.001, CInt gives 1, which is
            ' raised to 2 pages.
            mRecordCount = CInt(mCount / mBatchSize)

            If mRecordCount < mCount / mBatchSize Then
                mRecordCount = mRecordCount + 1
            End If
            DropTable("zzTmpAIOCDStock")

            If gFromAccess = False Then
                ' Builds the scratch stock table from the same filter as the count, then strips
                ' '|' from the name and pack text.
                mQry = "select i.code as [ProductCode],i.name as [ProductName],i.Pack as [ProductPack],i.UPCCode as [UPC],i.Clqty as [Closing]  into zzTmpAIOCDStock from Item i " & lNolock & " inner join ItemAPISync it on i.code = it.itemc where i.code > 0 and (i.clqty <> isnull(it.QtyAIOCD,0) or it.QtyAIOCD is null) order by i.code;    update zzTmpAIOCDStock set  ProductName = REPLACE(ProductName,'|','') ,ProductPack = REPLACE(ProductPack,'|','') "
            Else
                ' The Access branch takes only items with stock above zero and leaves UPC empty.
                mQry = "select i.code as [ProductCode],i.name as [ProductName],i.Pack as [ProductPack],'' as [UPC],i.Clqty as [Closing] " & _
                    " into zzTmpAIOCDStock from Item i where i.code > 0 and i.Clqty > 0 order by i.code  "
            End If
            gda.InsertUpdateDeleteRecord(mQry)

            BackgroundWorker1.ReportProgress(mRecordCount)
            For mCountBatch = 1 To mRecordCount
                BackgroundWorker1.ReportProgress((100 / mRecordCount) * mCountBatch)

                ' Five-column header, repeated at the top of each batch.
                mStrData = "ProductCode|ProductName|ProductPack|UPC|Closing" & vbCrLf
                mQry = "select top " & mBatchSize & " * from zzTmpAIOCDStock where ProductCode > " & mFetchItemC & " order by ProductCode"

                cmdStock = gda.ExecuteDataReader(mQry)
                If cmdStock.HasRows Then
                    While cmdStock.Read()
                        mStrData = mStrData & cmdStock("ProductCode").ToString() & "|" & cmdStock("ProductName").ToString() & "|" & _
                            cmdStock("ProductPack").ToString() & "|" & cmdStock("UPC").ToString() & "|" & cmdStock("Closing").ToString() & vbCrLf
                        ' The last ProductCode read starts the next page and is added to mAllItemC
                        ' for the QtyAIOCD update.
                        mFetchItemC = Convert.ToInt32(cmdStock("ProductCode").ToString().Trim())
                        mAllItemC = mAllItemC & "," & mFetchItemC
                    End While
                End If
                cmdStock.Close()

                mJsonData = mStrData
                If mJsonData <> "" Then
                    mStrResponse = PostRequest(lUrlStock, mStrData, "AIOCD")
                    If isErrAIOCD = True Then CreateTextFile(String.Format("UploadStock_{0}{1}.txt", "AIOCD", mCountBatch), mJsonData, False)
                    mJsonData = ""
                End If
                ' A failed status stops the loop before this batch's items are marked, so their
                ' quantities still differ from QtyAIOCD and are sent on the next call.
                If CheckStatusErr() = True Then
                    CreateTextFile("Errlog_Stock3_" & mStatusCode.ToString() & ".txt", mStrResponse, False)
                    Exit For
                Else
                    ' Stores clqty, read again at update time, as the last uploaded quantity for
                    ' the items in this batch.
                    If gFromAccess = False Then gda.InsertUpdateDeleteRecord("update It set It.QtyAIOCD = i.clqty from ItemAPISync It inner join item i on It.itemc = i.code where It.itemc in (" & mAllItemC.Substring(1) & ")")
                End If

                ' Cleared after every batch, failed or not, so each update names only its own
                ' items.
                mAllItemC = ""
            Next mCountBatch

            ' The scratch table is dropped here only on this path; after an exception it stays
            ' until DropTable runs at the start of the next call.
            DropTable("zzTmpAIOCDStock")
        Catch Ex As Exception
            ' Errors are logged with the last status code in the file name.
            CreateTextFile("Errlog_Stock4_" & mStatusCode.ToString() & ".txt", Ex.Message, False)
        End Try
    End Sub

#End Region

End Class
