' Pushes local data to two outside services in batches. Outstanding customer bills are posted as
' JSON to a web endpoint, while product stock, prices and customer records are written as JSON
' files and uploaded over FTP. Each routine checks connectivity and counts what needs sending. It
' then drops and rebuilds a scratch table of the qualifying rows and reads it in batches ordered
' by a numeric code, resuming after the last code sent. Source rows are marked as sent only after
' their batch goes out without error. The routines share form-level state: the gda data helper,
' mJsonStr, mStatusCode, TimerAPI and BackgroundWorker1 progress reporting.
Imports Newtonsoft.Json
Imports System.Data.OleDb

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sends outstanding bills of customer accounts (slcd CL) to lUrl followed by mUserID, with the
    ''' access token as a query parameter. The first update flags each qualifying bill by setting
    ''' OsAmtWN to -999, so every run resends the full set. Each batch that posts without a status
    ''' error then overwrites the flag with the bill's current OsAmt.
    ''' </summary>
    Private Sub SyncOutStanding_WN(ByVal lUrl As String)
        Dim tr As OleDbTransaction
        Dim mDT As New DataTable
        Dim lNolock As String
        Dim intLastRecCount As Integer
        Dim mRowsCount As Integer
        Dim mLastAcNo As Long
        Dim mStrCustCode As String
        Dim numberOfLoops As Integer = 0
        mRowsCount = 0
        ' Rows fetched per batch, and the divisor used to work out how many batches to run.
        intLastRecCount = 2000
        mLastAcNo = 0
        mStrCustCode = ""
        Dim mCustIds As String = ""
        lNolock = ""

        'Build URL parameters with access token
        Dim urlParameters As String = String.Format("{0}?access_token={1}", mUserID, mWNAccessToken)

        TimerAPI.Interval = mInterval

        ' Logs the current mOutStandingNo before the threshold check below, so the value is
        ' recorded even when the sync is skipped.
        CreateTextFile("WNOutStanding.txt", mOutStandingNo, True)

        ' The sync runs only once mOutStandingNo reaches 7; below that the routine returns before
        ' touching the database.
        If mOutStandingNo < 7 Then
            Return
        End If

        'Check internet connectivity
        Try
            ' A failed connectivity check, or an exception while checking, is logged and ends the
            ' run before any bill is flagged.
            If CheckForInternetConnection() = False Then
                CreateTextFile("ErrlogWN_outstand.txt", "No Internet Connectivity !!! Try later !")
                Return
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogWN_outstand.txt", ex.Message)
            Return
        End Try

        Try
            ' The NOLOCK hint is added to the count query only on SQL Server; on Access it stays
            ' empty.
            If gFromAccess = False Then
                lNolock = "with (nolock)"
            End If

            ' The connection must be open here because the transaction below is begun directly on
            ' it.
            If db.State = ConnectionState.Closed Then
                Connect()
            End If

            Try
                tr = db.BeginTransaction
                ' Flags with -999 the bills of vtypes SB, SR, CN, DN, BC and RQ whose account name
                ' does not start with '~'. The count, scratch-table and final update queries all
                ' select on -999. If this fails it is rolled back, and the run continues with
                ' whatever rows already carry -999.
                gda.InsertUpdateDeleteRecord("update b set OsAmtWN =-999 from Billost  b with(nolock) left join acm a with(nolock) on b.acno=a.code and b.Slcd=a.slcd where SUBSTRING(name,1,1) <> '~' and a.Slcd = 'CL' and b.vtype in ('SB','SR','CN','DN','BC','RQ')", tr)
                tr.Commit()
            Catch ex As Exception
                tr.Rollback()
            End Try

            'Get transaction count
            mRowsCount = gda.GetRecordsCount("Select count(*) from billost " & lNolock & " where [slcd]='" & "CL" & "' and [OSAmtWN]=convert(decimal(18,2),-999) ")
            'Get number of iterations
            numberOfLoops = mRowsCount / intLastRecCount
            ' Integer assignment rounds the quotient to the nearest even integer, and this bump
            ' turns that into a ceiling. For example, 4500 rows give 2.25, which rounds to 2 and
            ' is raised to 3. 7000 rows give 3.5, which rounds to 4 and stays 4.
            If numberOfLoops < mRowsCount / intLastRecCount Then numberOfLoops += 1

            'Drop unwanted table
            DropTable("zzTmpWNDue")

            'If transaction is not available
            If mRowsCount = 0 Then
                Return
            End If

            'Create temp table zzTmpWNDue
            If gFromAccess = False Then
                ' SQL Server copy: style 102 renders dates as yyyy.mm.dd, the dots become dashes
                ' and a midnight time is appended, giving an ISO-style string. Single quotes in
                ' the user ID and branch name are doubled before they are inlined.
                mStrCustCode = "select '" & Replace(mUserID, "'", "''") & "' as [distributorId],Acno as [code],  convert(varchar,Vno) as [billNumber],replace(convert(nvarchar(10),vdt,102),'.','-') + 'T00:00:00' as [billDate],  Acamt as [amount],Osamt as [pAmt],0 as [aAmt],  replace(convert(nvarchar(10),duedate,102),'.','-') + 'T00:00:00' as [dueDate],  '" & Replace(mBranchName, "'", "''") & "' as distributorname into  zzTmpWNDue from billost  where slcd='CL' and OSAmtWN = -999 "
            Else
                ' Access copy with the same columns, using Format to build the yyyy-mm-dd part of
                ' each date.
                mStrCustCode = "select '" & Replace(mUserID, "'", "''") & "' as [distributorId],Acno as [code],Vno as [billNumber],format(vdt,'yyyy-mm-dd') & 'T00:00:00' as [billDate],Acamt as [amount],Osamt as [pAmt],0 as [aAmt],format(duedate,'yyyy-mm-dd') & 'T00:00:00' as [dueDate],'" & Replace(mBranchName, "'", "''") & "' as distributorname into zzTmpWNDue from billost where slcd='CL' and OSAmtWN = -999 "
            End If
            gda.InsertUpdateDeleteRecord(mStrCustCode)

            ' The first report carries the loop count itself; the loop below reports percentages.
            BackgroundWorker1.ReportProgress(numberOfLoops)

            'Loop is used to insert OS No into json, inserted into main table and send updated OS No to WestNext
            For i = 1 To numberOfLoops
                ' Percent done after batch i: with 3 batches this reports 33, 67 and 100 once
                ' converted to Integer.
                BackgroundWorker1.ReportProgress(100 / numberOfLoops * i)

                'ZzTmpWNDue is loop through by intLastRecCount records one by one (Passing json data into WN) 
                mStrCustCode = "select top " & intLastRecCount & " with ties * from zzTmpWNDue where convert(int,code) > " & mLastAcNo & " order by convert(int,code)"
                ' WITH TIES pulls every bill of the boundary account into this batch. Without it,
                ' an account's bills could be split across batches, and because the next batch
                ' starts at codes above mLastAcNo the remainder would be skipped. A batch can
                ' therefore exceed 2000 rows.
                mDT = gda.ExecuteDataTable(mStrCustCode)

                'If records are available in zzTmpWNDue
                If mDT.Rows.Count > 0 Then

                    mJsonStr = JsonConvert.SerializeObject(mDT)

                    'Get all table record one by one in mCustIds  
                    Dim mList As List(Of Integer) = mDT.AsEnumerable().[Select](Function(r) r.Field(Of Integer)("code")).ToList()
                    ' Comma-separated account codes of this batch, used after the post to mark
                    ' their bills. An account appears once per bill, which the IN list tolerates.
                    mCustIds = String.Join(",", mList.[Select](Function(n) n.ToString()).ToArray())

                    'Get last ID
                    mLastAcNo = CType(mDT.Rows(mDT.Rows.Count - 1).Item("code").ToString(), Long)

                    'Get Response from Westnext WN
                    mStrResponse = PostRequest(lUrl & urlParameters, mJsonStr, "WN")
                    ' When isErrWN is set, the response and the JSON that was sent are saved per
                    ' batch.
                    If isErrWN Then CreateTextFile("OS_WN_" & i & ".json", mStrResponse & vbNewLine & mJsonStr)

                    mJsonStr = ""
                End If

                'After data is pass into Westnext then Code information for errorLog
                If CheckStatusErr() Then
                    ' A status error stops the loop before the marking update, so this batch's
                    ' bills keep -999.
                    CreateTextFile("ErrlogWN_OutStand3_" & mStatusCode.ToString & ".txt", mStrResponse)
                    Exit For
                End If

                'Update main table osamtWN and update in Billost
                mStrCustCode = "update Billost set OSAmtWN = osAmt where OSAmtWN = -999 and acno in (" & mCustIds & ")"
                ' Only bills still at -999 are overwritten, and only for accounts in this batch.
                ' The list is then cleared so an empty later batch cannot reuse it.
                If mCustIds <> "" Then gda.InsertUpdateDeleteRecord(mStrCustCode)
                mCustIds = ""
            Next
        Catch ex As Exception
            CreateTextFile("ErrlogWN_OutStand4_" & mStatusCode.ToString & ".txt", ex.Message)
        Finally
            DropTable("zzTmpWNCust")
        End Try
    End Sub

    ''' <summary>
    ''' Exports products that have a OneMG code, a positive MRP and an MRP above the sale rate to
    ''' MedSmart, as JSON files uploaded over FTP. Modulename's MedsMartItem value holds the last
    ''' day a full export finished. The first run of a new day resends every item with stock, price
    ''' and item files. Later runs that day send only stock, and only for items whose closing
    ''' quantity differs from ItemAPISync.QtyMedSmart.
    ''' </summary>
    Private Sub SyncProduct_MEDSMART()
        Dim mDT As New DataTable
        Dim mLastAcNo As Long
        Dim mStrItemCode As String
        Dim mStatus As Boolean = True
        Dim numberOfLoops As Integer
        Dim outputList As List(Of String) = Nothing
        Dim mCustIds As String
        Dim lColumnName As String

        Dim mStrItemRateMedSmart As String

        numberOfLoops = 0
        Dim j As Integer = 0
        mLastAcNo = 0
        Dim intLastRecCount As Integer
        intLastRecCount = 1000

        'Get outletName in local variable
        Dim mOutlet As String = "MEDSMART"
        Dim mLastEditDate As DateTime

        'Set Table name in local variable for DeleteTableRows function
        Dim mTableName As String = "zzTmp" & mOutlet & "Item"


        Dim strFilePath As String = ""
        Dim strFilePathItem As String = ""
        Dim strFilePathPrice As String = ""
        mCustIds = ""

        Dim mOptionalItemcode As String = ""
        Dim mUploadStatus As Boolean = False

        mStatus = True
        outputList = Nothing
        TimerAPI.Interval = mInterval


        Try
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & mOutlet & "_Item1.txt", "No Internet Connectivity !!! Try later !")
                Return
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & mOutlet & "_Item2.txt", ex.Message)
            Return
        End Try

        Try
            ' A null value falls back to a fixed old date, so the comparison below treats the run
            ' as a new day.
            Dim recordsRead As OleDbDataReader = gda.GetRecords("select isnull(mValue,'01-jan-2000') as [mValue] from Modulename where mCaption='MedsMartItem'")
            If recordsRead.HasRows Then
                recordsRead.Read()
                mLastEditDate = CType(recordsRead("mValue").ToString(), DateTime)
            Else
                ' With no MedsMartItem row, yesterday is both stored and used, so this first run
                ' counts as a full daily run.
                mLastEditDate = Now.AddDays(-1).ToString("dd-MMM-yyyy")
                gda.InsertUpdateDeleteRecord(String.Format("insert into Modulename(mCaption,mValue) values('MedsMartItem','{0}')", Now.AddDays(-1).ToString("dd-MMM-yyyy")))
            End If
            recordsRead.Close()

            ' The string is converted to today at midnight, so the condition holds only when the
            ' stored day is before today. Clearing QtyMedSmart then makes every synced item count
            ' as changed.
            If mLastEditDate < Now.ToString("dd-MMM-yyyy") Then
                gda.InsertUpdateDeleteRecord("update ItemAPISync set QtyMedSmart=null")
            End If



            ' Registers newly qualifying items in ItemAPISync. Their QtyMedSmart starts null, so
            ' the count below picks them up.
            gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select code from item with (nolock) where code > 0  and code not in (select itemc from ItemAPISync) and isnull(OneMGCode,'') <>'' and mrp>0 and Mrp>Srate ")
            ' Counts items whose stock changed since it was last sent, or was never sent. The
            ' scratch-table query repeats these filters so both sets match.
            numberOfLoops = gda.GetRecordsCount("Select count(*) from item i with (nolock) inner join ItemAPISync it on i.code = it.itemc where (i.clqty <> it.QtyMedSmart or it.QtyMedSmart is null)  and isnull(i.OneMGCode,'') <>'' and i.mrp>0 and i.Mrp>i.Srate ")

            If mTradename = "ELNOREL" Then
                mStrItemRateMedSmart = " and i.compcode not in (select lockcode from custitemlock where slcd='CC' and LockType = 'CO') " & mOptionalItemcode
            End If

            j = numberOfLoops / intLastRecCount
            ' Ceiling of items / 1000, as in the outstanding sync: 2300 items give 2.3, which
            ' rounds to 2 and is raised to 3 batches.
            If j < numberOfLoops / intLastRecCount Then j += 1
            DropTable(mTableName)

            If numberOfLoops = 0 Then Exit Sub

            'Pack column depends on trade name
            If Strings.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Or mTradename = "ELNOREL" Then
                ' Pack data comes from Pic for trade names starting with CYNODEX, and for CYNOREX
                ' and ELNOREL; otherwise it comes from Pack.
                lColumnName = "isnull(i.Pic,'')"
            Else
                lColumnName = "isnull(i.Pack,'')"
            End If


            'Created Item table to temp table
            If gFromAccess = False Then

                ' The three extra prices add a percentage markup to the sale rate: Srate 50 with
                ' mDistributorRate 10 gives 50 × 110 / 100 = 55.00. Negative closing stock is sent
                ' as 0. Scheme reads [10+1] when Sscm1 is 10 and Sscm2 is 1, and is null when
                ' there is no scheme.
                mStrItemCode = "select '" & Replace(mDeveloperID, "'", "''") & "' as [Store_ID],convert(varchar,i.Code) as [Code],convert(nvarchar,i.OneMGCode) as [MLPL_Code],m.Name as [Category]," & lColumnName & " as [Pack],s.Name as [Generic],i.Name as [Product],C.Name as [Manufacturer],md.Name as [Division],convert(decimal(18,2),isnull(i.Mrp,0.00)) as [MRP],convert(decimal(18,2),isnull(i.Srate,0.00)) as [Base_Sale_Price],convert(decimal(18,2),isnull(i.Srate,0.00)*(100+ " & mDistributorRate & ")/100) as [Distributor_Sale_Price],convert(decimal(18,2),isnull(i.Srate,0.00)*(100+ " & mInstitutionRate & ")/100) as [Institutional_Sale_Price],convert(decimal(18,2),isnull(i.Srate,0.00)*(100+ " & mTradeRate & ")/100) as [Trade_Sale_Price],i.Unit as [UOM],i.Box as [Box_Qty],i.ItCase as [Case_Qty],i.RopCode as [Apollo_Code],case when i.ClQty<0 then 0 else convert(int,i.ClQty) end as [Closing_Stock],'' as BatchNo,'' as [ExpiryDt],'' as PromoCode,case when isnull(i.Sscm1,0)>0 then '[' + convert(varchar, i.Sscm1) + '+' + convert(varchar,i.Sscm2) + ']' else null end as [Scheme]  into " & mTableName & " from Item i with(nolock) inner join ItemAPISync it with(nolock) on i.code = it.itemc  left join Company c with(nolock) on c.code=i.Compcode left join Master m with(nolock) on m.code=i.ItemCat and m.slcd='IC' left join Master md with(nolock) on md.Code=i.SBU and md.SLCD='C1'  left outer join Salt s on i.Saltcode = s.Code  where convert(int,i.Code) > 0 and isnull(i.OneMGCode,'') <>'' and (i.clqty <> it.QtyMedSmart or it.QtyMedSmart is null)  and i.mrp>0 and i.Mrp>i.Srate order by convert(int,i.code) "
                ' Runs in the same batch as the select. In the text columns bound for the JSON it
                ' strips double quotes and semicolons, turns square brackets into parentheses and
                ' turns backslashes into slashes.
                mStrItemCode = mStrItemCode & " update " & mTableName & " set  Product = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Product,'""',''),']',')'),'[','('),';',''),'\','/') ," &
                                                "manufacturer = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(manufacturer,'""',''),']',')'),'[','('),';',''),'\','/') ," &
                                                "Division = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Division,'""',''),']',')'),'[','('),';',''),'\','/') ," &
                                                "Generic = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Generic,'""',''),']',')'),'[','('),';',''),'\','/') "


            End If

            gda.InsertUpdateDeleteRecord(mStrItemCode)

            BackgroundWorker1.ReportProgress(j)

            'Loop is used to insert items into json, inserted into main table and send updated stocks to MedSmart
            For i = 1 To j
                BackgroundWorker1.ReportProgress(100 / j * i)

                'Itemrate is loop through by intLastRecCount records one by one (Passing json data into medSmart) 
                mStrItemCode = "select top " & intLastRecCount & " * from " & mTableName & " where convert(int,Code) > " & mLastAcNo & " order by convert(int,Code)"
                ' No WITH TIES here: each batch takes the next 1000 items by numeric code after
                ' the last one sent.
                mDT = gda.ExecuteDataTable(mStrItemCode)

                'If records are available in itemrate
                If mDT.Rows.Count > 0 Then
                    mCustIds = ""

                    ' mLastAcNo moves to the highest code in this batch. outputList keeps the
                    ' batch's codes before the table is reshaped below, for the post-upload
                    ' update.
                    mLastAcNo = CType(mDT.Rows(mDT.Rows.Count - 1).Item("Code").ToString(), Long)
                    outputList = mDT.AsEnumerable().[Select](Function(r) r.Field(Of String)("Code")).ToList()


                    'Below query to Convert DateTime to string data 
                    mDT = ConvertOfString(mDT)

                    'Once the conversions are done, any nulls that are left can be turned into empty strings. The following will modify the original table, and set all null values (of type string) to an empty string
                    ConvertNullToString(mDT)


                    '*********************************very important code
                    'This will select only stock column data to pass into json
                    Dim mItemstock =
                        From row In mDT.AsEnumerable()
                        Select New With {.Store_ID = row.Field(Of String)("Store_ID"), .Code = row.Field(Of String)("Code"), .Closing_Stock = row.Field(Of String)("Closing_Stock")}

                    ' The stock file is written on every run. The Field(Of String) reads above
                    ' need ConvertOfString to have made those columns strings, since Field(Of
                    ' String) fails on other types. File names carry a millisecond timestamp so
                    ' batch files do not overwrite each other.
                    mJsonStr = "{ ""Product"":" & JsonConvert.SerializeObject(mItemstock) & "}"
                    strFilePathItem = MedSmartDir & String.Format("Medsmart_Stock_{0}_{1}.json", mDeveloperID, Now.ToString("yyyyMMddHHmmssfff"))
                    CreateTextFile(strFilePathItem, mJsonStr)


                    ' Price and item files are built only on the first run of a new day.
                    If mLastEditDate < Now.ToString("dd-MMM-yyyy") Then
                        Dim mItemPrice =
                            From row In mDT.AsEnumerable()
                            Select New With {.Store_ID = row.Field(Of String)("Store_ID"), .Code = row.Field(Of String)("Code"), .Product = row.Field(Of String)("Product"), .MLPL_Code = row.Field(Of String)("MLPL_Code"), .MRP = row.Field(Of String)("MRP"), .Base_Sale_Price = row.Field(Of String)("Base_Sale_Price"), .Distributor_Sale_Price = row.Field(Of String)("Distributor_Sale_Price")}

                        mJsonStr = "{ ""Price"":" & JsonConvert.SerializeObject(mItemPrice) & "}"

                        strFilePathPrice = MedSmartDir & String.Format("Medsmart_Price_{0}_{1}.json", mDeveloperID, Now.ToString("yyyyMMddHHmmssfff"))

                        '*********************************very important code

                        CreateTextFile(strFilePathPrice, mJsonStr)


                        '*********PATCH*FOR*MEDSMART 
                        mDT.Columns.Remove("Code")
                        ' With the price file written, the stock and price columns are removed, so
                        ' the item file carries only descriptive columns such as Product, Pack,
                        ' Category and MLPL_Code.
                        mDT.Columns.Remove("Closing_Stock")
                        mDT.Columns.Remove("Institutional_Sale_Price")
                        mDT.Columns.Remove("Trade_Sale_Price")
                        mDT.Columns.Remove("Distributor_Sale_Price")
                        mDT.Columns.Remove("MRP")
                        mDT.Columns.Remove("Base_Sale_Price")

                        mJsonStr = "{ ""Product"":" & JsonConvert.SerializeObject(mDT) & "}"

                        strFilePath = MedSmartDir & String.Format("Medsmart_Item_{0}_{1}.json", mDeveloperID, Now.ToString("yyyyMMddHHmmssfff"))
                        CreateTextFile(strFilePath, mJsonStr)
                    End If

                    Try
                        mStatus = True

                        ' Each upload overwrites mUploadStatus. On a daily run only the Price
                        ' upload's result decides whether files are deleted and items marked; on
                        ' other runs the Stock upload's result decides.
                        mUploadStatus = FTPUPDOWN.UploadFileToFTP(strFilePathItem, "/Stock", False)


                        If mLastEditDate < Now.ToString("dd-MMM-yyyy") Then
                            mUploadStatus = FTPUPDOWN.UploadFileToFTP(strFilePath, "/Item", False)
                            mUploadStatus = FTPUPDOWN.UploadFileToFTP(strFilePathPrice, "/Price", False)
                        End If

                        ' Local files are removed only while isErrMedSmart is off. On non-daily
                        ' runs the item and price paths are empty, so File.Exists skips them.
                        If mUploadStatus = True Then
                            If isErrMedSmart = False And System.IO.File.Exists(strFilePath) Then System.IO.File.Delete(strFilePath)
                            If isErrMedSmart = False And System.IO.File.Exists(strFilePathItem) Then System.IO.File.Delete(strFilePathItem)
                            If isErrMedSmart = False And System.IO.File.Exists(strFilePathPrice) Then System.IO.File.Delete(strFilePathPrice)

                            ' Records the stock just sent by re-reading clqty at update time, so
                            ' these items drop out of the change count until their quantity moves.
                            mCustIds = String.Join(",", outputList.ToArray())
                            gda.InsertUpdateDeleteRecord("update It set It.QtyMedSmart = i.clqty from ItemAPISync It inner join item i with(nolock) on It.itemc = i.code  where i.code in(" & mCustIds & ")")
                        End If

                    Catch ex As Exception
                        ' An upload exception stops further batches and sets mStatus False. This
                        ' keeps the daily date from advancing, so the next run is again a full
                        ' one.
                        mStatus = False
                        CreateTextFile("Errlog" & mOutlet & "_Item3.txt", ex.Message)
                        Exit For
                    End Try
                End If
            Next i
            ' The day is marked done only if no upload threw; a False upload result alone does not
            ' block this.
            If mStatus = True And mLastEditDate < Now.ToString("dd-MMM-yyyy") Then gda.InsertUpdateDeleteRecord(String.Format("update Modulename set mValue='{0}' where mCaption='MedsMartItem'", Now.ToString("dd-MMM-yyyy")))
        Catch ex As Exception
            CreateTextFile("Errlog" & mOutlet & "_Item4_" & mStatusCode.ToString & ".txt", ex.Message)
        Finally
            ' The scratch table is dropped whether the export finished, stopped early or threw.
            DropTable(mTableName)
        End Try
    End Sub

    ''' <summary>
    ''' Uploads customer accounts (slcd CL) not yet marked with M in SyncMark that have a OneMG
    ''' code, mobile, email, PIN and city. They go out as JSON files sent over FTP to the folder
    ''' lUrl. After each successful upload, the batch's accounts get M appended to SyncMark, which
    ''' excludes them from later runs.
    ''' </summary>
    Private Sub SyncCust_MEDSMART(ByVal lUrl As String)
        Dim mDT As New DataTable
        Dim mCsvPath As String
        Dim mLastAcNo As Long
        Dim mStrCustCode As String
        Dim mRowsCount As Integer = 0
        Dim numberOfLoops As Integer = 0
        Dim intLastRecCount As Integer
        intLastRecCount = 2000
        mLastAcNo = 0
        mStrCustCode = ""
        Dim mCustIds As String = ""

        'Get outletName in local variable
        Dim mOutlet As String = "MEDSMART"
        'Set Table name in local variable for DeleteTableRows function
        Dim mTableName As String = "zzTmpCust" & mOutlet

        Dim mOptionalParam As String = ""
        mCsvPath = ""

        Dim mStatus As Boolean = False
        TimerAPI.Interval = mInterval

        Try
            'Check internet connectivity
            If CheckForInternetConnection() = False Then
                CreateTextFile("Errlog" & mOutlet & "_Cust1.txt", "No Internet Connectivity !!! Try later !")
                Return
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & mOutlet & "_Cust2.txt", ex.Message)
            Return
        End Try

        Try
            ' Shared filter for the count and the scratch table. The SyncMark tests also admit
            ' empty and null marks.
            mOptionalParam = " and a.slcd='CL' and isnull(a.OneMGCode,'')<>'' and (a.SyncMark  NOT like '%" & "M" & "%' or a.SyncMark ='' or a.SyncMark is null )  and isnull(a.OneMGCode,'') <>'' and isnull(a.Mobile,'')<>'' and isnull(a.Email,'')<>'' and isnull(ae.Pin,0)<>0 and isnull(ae.City,'')<>'' "

            'Get record count from customer.
            If gFromAccess = False Then
                mRowsCount = gda.GetRecordsCount("Select count(*) as [Cnt] from acm a with(nolock) left join AcmExtra ae with(nolock) on ae.Code=a.Code and ae.slcd='CL' where a.code >0 " & mOptionalParam)
            Else
                mRowsCount = gda.GetRecordsCount("Select count(*) as [Cnt] from acm a left join AcmExtra ae on ae.Code=a.Code and ae.slcd='CL' where a.code >0 " & mOptionalParam)
            End If

            'Get number of iterations 
            numberOfLoops = mRowsCount / intLastRecCount
            ' Ceiling of rows / 2000: 2000 rows give exactly 1, while 2001 give 1.0005, which
            ' rounds to 1 and is raised to 2.
            If numberOfLoops < mRowsCount / intLastRecCount Then numberOfLoops += 1

            'Drop unwanted table
            DropTable(mTableName)

            If mRowsCount = 0 Then Exit Sub

            If gFromAccess = False Then
                ' ID carries the account code and is the batch key, while Code carries the OneMG
                ' code. DL_No takes DLNO, else DLNO1, else empty. Panel is the upper-cased first
                ' letter of the customer category name.
                mStrCustCode = "select '" & Replace(mDeveloperID, "'", "''") & "' as [Store_ID],convert(varchar,a.Code) as [ID],convert(varchar,a.OneMGCode) as [Code],isnull(m.name,'') as [Category],a.Name,ae.City,a.StateCode as [State],'IN' as [Country],a.Address,a.Address1 ,a.Address2,a.Mobile,a.Email,case when isnull(a.DLNO,'')<>'' then a.DLNO when isnull(a.DLNO1,'')<>'' then a.DLNO1 else '' end as [DL_No],a.Gstno as [GST_no],UPPER(LEFT(isnull(m.name,''),1)) as [Panel],convert(varchar,ae.PIN) as [Pincode] into " & mTableName & " from Acm a with(nolock) left join AcmExtra ae with(nolock) on ae.Code=a.Code and ae.slcd='CL'  left join master m with(nolock) on m.code=ae.CustCat and m.slcd='CC' where a.code>0 " & mOptionalParam & "  order by a.code ; "
                mStrCustCode = mStrCustCode & " update " & mTableName & " set "

                ' Same character cleanup as for items, applied to the name, address lines, email
                ' and licence number.
                mStrCustCode = mStrCustCode & "Name = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Name,'""',''),']',')'),'[','('),';',''),'\','/') "
                mStrCustCode = mStrCustCode & ",Address = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address,'""',''),']',')'),'[','('),';',''),'\','/') "
                mStrCustCode = mStrCustCode & ",Address1 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address1,'""',''),']',')'),'[','('),';',''),'\','/') "
                mStrCustCode = mStrCustCode & ",Address2 = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Address2,'""',''),']',')'),'[','('),';',''),'\','/') "
                mStrCustCode = mStrCustCode & ",Email = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(Email,'""',''),']',')'),'[','('),';',''),'\','/') "
                mStrCustCode = mStrCustCode & ",DL_No = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(DL_No,'""',''),']',')'),'[','('),';',''),'\','/') "

            End If

            gda.InsertUpdateDeleteRecord(mStrCustCode)

            BackgroundWorker1.ReportProgress(numberOfLoops)

            'Loop is used to insert customer into json, inserted into main table and send updated stocks to MedSmart
            For i = 1 To numberOfLoops
                BackgroundWorker1.ReportProgress(100 / numberOfLoops * i)

                'Main table is loop through by intLastRecCount records one by one (Passing json data into medSmart) 
                mStrCustCode = "select top " & intLastRecCount & " * from {0} where convert(int,ID) > " & mLastAcNo & " order by convert(int,ID)"
                ' The table name fills the {0} placeholder; batches advance by numeric ID after
                ' the last one sent.
                mDT = gda.ExecuteDataTable(String.Format(mStrCustCode, mTableName))

                'If records are available in main table
                If mDT.Rows.Count > 0 Then

                    ' IDs are captured before the ID column is removed, because they are needed to
                    ' mark the accounts after upload.
                    Dim outputList As List(Of String) = mDT.AsEnumerable().[Select](Function(r) r.Field(Of String)("ID")).ToList()

                    mCustIds = ""
                    mLastAcNo = CType(mDT.Rows(mDT.Rows.Count - 1).Item("ID").ToString(), Long)

                    ' ID is dropped so the uploaded JSON carries only the OneMG Code as the
                    ' customer's key.
                    mDT.Columns.Remove("ID")
                    mDT = ConvertNullToString(mDT)
                    mJsonStr = JsonConvert.SerializeObject(mDT)

                    'Added Customer tag to serialized customer data for customer upload
                    mJsonStr = "{  ""Customer"" :" & mJsonStr & "}"

                    'Add file details
                    mCsvPath = MedSmartDir & String.Format("Medsmart_Member_{0}_{1}.json", mDeveloperID, Now.ToString("yyyyMMddHHmmssfff"))
                    CreateTextFile(mCsvPath, mJsonStr)


                    Try
                        ' A False result leaves the batch unmarked and the loop moves on, so those
                        ' customers are offered again next run; only an exception stops the loop.
                        mStatus = FTPUPDOWN.UploadFileToFTP(mCsvPath, lUrl)

                        If mStatus = True Then
                            If isErrMedSmart = False Then System.IO.File.Delete(mCsvPath)

                            mCustIds = String.Join(",", outputList.ToArray())

                            ' The NOT LIKE guard stops M from being appended twice to an account
                            ' that is already marked.
                            mStrCustCode = "update acm set SyncMark =(isnull(SyncMark,'')+'" & "M" & "') where slcd='CL' and code in (" & mCustIds & ") and (SyncMark  NOT like '%" & "M" & "%' or SyncMark='' or SyncMark is null) "
                            gda.InsertUpdateDeleteRecord(mStrCustCode)
                        End If
                    Catch ex As Exception
                        CreateTextFile("Errlog" & mOutlet & "_Cust3.txt", ex.Message)
                        Exit For
                    End Try

                    mJsonStr = ""
                End If
            Next

        Catch ex As Exception
            CreateTextFile("Errlog" & mOutlet & "_Cust4.txt", ex.Message)
        Finally
            DropTable(mTableName)
        End Try
    End Sub
End Class
