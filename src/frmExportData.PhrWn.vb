' Exports salesman, product, scheme and outstanding-bill rows from the local SQL Server database
' to an HTTP endpoint as JSON batches, and fetches an access token from a second endpoint. The
' four sync methods follow the same path. Each one checks connectivity, counts the matching rows
' and builds a zzTmp staging table with SELECT INTO. It then reads that table in pages, serializes
' each page, posts it through PostRequest and reads StatusCode from the reply. The request and
' reply text, the status and the branch and trade settings live in form fields such as mJsonStr,
' mStrResponse, mStatusCode, mBranchCode and mTradename, which every method shares. Progress goes
' to BackgroundWorker1, failures are written to text files through CreateTextFile, and each sync
' method drops its staging table in its Finally block.
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    Private Sub SyncSalesman_PHR(ByVal lUrl As String)
        Dim dt_SalesMan As New DataTable, obj_JToken As Newtonsoft.Json.Linq.JToken
        Dim sqlstr, SalesmanList As String, TotalLoop, RecordLimit, SalesmanBuff As Integer, MaxSalesmanCode As Long
        Dim TotalRecords As Integer = 0
        TotalLoop = 0
        RecordLimit = 8000
        MaxSalesmanCode = 0
        sqlstr = ""
        SalesmanList = ""
        Dim lTab As String, ztable As String
        lTab = "PHR"
        ztable = "zzTmp" + lTab + "Sman"
        ' The API timer is reset to the configured interval at the start of every sync, even when
        ' the method then exits early.
        TimerAPI.Interval = mInterval
        Try
            ' The connectivity check has its own Try, so an exception thrown by the check itself
            ' also ends the sync with a log entry instead of reaching the export code.
            If Not CheckForInternetConnection() Then
                CreateTextFile("Errlog" & lTab & "_Sman1.txt", "No Internet Connectivity !!! Try later !", False)
                Return
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & lTab & "_Sman1.txt", ex.Message, False)
            Return
        End Try
        Try
            If gFromAccess = False Then
                ' This count uses the same filter as the SELECT INTO below (slcd 'SM', code > 0),
                ' so the pass count matches the staged rows.
                sqlstr = "Select count(*) from master with (nolock) where code > 0 and slcd='SM' "
            End If
            TotalRecords = gda.GetRecordsCount(sqlstr)
            ' VB's / gives a Double and storing it in an Integer rounds to even, so the next line
            ' lifts it to a ceiling. For example, 10000/8000 = 1.25 rounds to 1, and since 1 <
            ' 1.25 it becomes 2. With 12000 rows, 1.5 rounds to 2 and stays 2.
            TotalLoop = TotalRecords / RecordLimit
            If TotalLoop < (TotalRecords / RecordLimit) Then TotalLoop = TotalLoop + 1
            ' SELECT INTO fails if the target table already exists, so any staging table left over
            ' from an earlier run is dropped first.
            DropTable(ztable)
            If TotalRecords = 0 Then
                Exit Sub
            Else
                If gFromAccess = False Then
                    ' The branch code is embedded as a literal with quotes doubled. The salesman
                    ' code is converted to nvarchar, so it reaches the JSON as a string, and the
                    ' paging query has to convert it back to int.
                    sqlstr = "select '" & Replace(mBranchCode, "'", "''") & "' as [FirmId],name as [SalesmanName],convert(nvarchar,code) as [SalesmanCode]  into " & ztable & "  from master where slcd='SM' and code>0 order by code ;"
                    ' Pipe characters are stripped from the names after the copy and before any
                    ' row is serialized.
                    sqlstr = sqlstr & "  update " & ztable & " set  SalesmanName = REPLACE(SalesmanName,'|','') "
                End If
                gda.InsertUpdateDeleteRecord(sqlstr, 0)
                ' The first report passes the raw batch count as the progress value; the per-pass
                ' reports below are percentages.
                BackgroundWorker1.ReportProgress(TotalLoop)
                For SalesmanBuff = 1 To TotalLoop
                    ' With 3 passes this reports 33, 67 and 100, because 33.33 and 66.67 are
                    ' rounded when passed as an Integer.
                    BackgroundWorker1.ReportProgress(100 / TotalLoop * SalesmanBuff)
                    ' Keyset paging: each pass takes up to RecordLimit rows after the highest code
                    ' already sent.
                    sqlstr = "select top " & RecordLimit & " * from " & ztable & " where convert(int,SalesmanCode) > " & MaxSalesmanCode & " order by convert(int,SalesmanCode)"
                    dt_SalesMan = gda.ExecuteDataTable(sqlstr)
                    If dt_SalesMan.Rows.Count > 0 Then
                        mJsonStr = Newtonsoft.Json.JsonConvert.SerializeObject(dt_SalesMan)
                        Dim lids As List(Of String) = dt_SalesMan.AsEnumerable().[Select](Function(r) r.[Field](Of String)("SalesmanCode")).ToList()
                        SalesmanList = String.Join(",", lids.ToArray())
                        ' Rows come back ordered by numeric code, so the last row holds the
                        ' highest code sent. The string converts implicitly to Long and becomes
                        ' the lower bound for the next page.
                        MaxSalesmanCode = dt_SalesMan.Rows.Item(dt_SalesMan.Rows.Count - 1).Item("SalesmanCode").ToString()
                        mStrResponse = PostRequest(lUrl, mJsonStr, "PHR")
                        ' When isErrPHR is set, each batch's reply and payload are saved to a JSON
                        ' file numbered by pass.
                        If isErrPHR Then CreateTextFile("Mst_PHR_" & SalesmanBuff & ".json", mStrResponse & vbNewLine & mJsonStr, False)
                        mJsonStr = ""
                        obj_JToken = Newtonsoft.Json.Linq.JToken.Parse(mStrResponse)
                        ' VB's And evaluates both sides. The reply's StatusCode is therefore read
                        ' even when CheckStatusErr returns False, so a reply without that field
                        ' throws and lands in the Catch below.
                        If CheckStatusErr() And Not CInt(obj_JToken("StatusCode").ToString().Trim()) = 200 Then
                            CreateTextFile("ErrlogPHR_Sman3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                            ' Return stops all remaining batches, and the Finally block still
                            ' drops the staging table.
                            Return
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogPHR_Sman4.txt", ex.Message & vbNewLine & mStrResponse, False)
        Finally
            DropTable(ztable)
        End Try
    End Sub
    Private Sub SyncProduct_PHR(ByVal lUrl As String)
        Dim dt_Item As New DataTable, obj_JToken As Newtonsoft.Json.Linq.JToken
        Dim sqlstr As String, TotalLoop, RecordLimit, iBuff As Integer, MaxItemCode As Long
        Dim TotalRecords As Integer = 0
        Dim where_2, packCol, Locked, CasePack As String
        TotalLoop = 0
        RecordLimit = 80000
        MaxItemCode = 0
        Dim lTab As String, ztable As String
        lTab = "PHR"
        ztable = "zzTmp" + lTab + "Item"
        CasePack = ""
        packCol = ""
        Locked = ""
        where_2 = ""
        Dim lst As List(Of String) = Nothing
        TimerAPI.Interval = mInterval
        Try
            If Not CheckForInternetConnection() Then
                CreateTextFile("ErrlogPHR_Item1.txt", "No Internet Connectivity !!! Try later !", False)
                Return
            End If
        Catch ex As Exception
            CreateTextFile("ErrlogPHR_Item2.txt", ex.Message, False)
            Return
        End Try
        Try
            ' Every item with a positive code that is missing from ItemAPISync is added first. The
            ' inner join on ItemAPISync in the staging query then covers all such items.
            gda.InsertUpdateDeleteRecord("insert into ItemAPISync (itemc) select code from item with (nolock) where code > 0 and code not in (select itemc from ItemAPISync)", 0)
            ' For ELNOREL, items locked by code or by company under slcd 'CC' are left out. The
            ' count below uses the same filter, so the batch count matches the rows inserted.
            If mTradename = "ELNOREL" Then
                Locked = " and i.code not in (select lockcode from custitemlock where slcd='CC' and LockType = 'IT') "
                CasePack = " and i.compcode not in (select lockcode from custitemlock where slcd='CC' and LockType = 'CO') " & Locked
            End If
            ' The count applies the same CasePack filter as the staging query, so for ELNOREL
            ' locked items are excluded from both.
            TotalRecords = gda.GetRecordsCount("Select count(*) from item i with (nolock)  where code > 0 " & CasePack)
            TotalLoop = TotalRecords / RecordLimit
            If TotalLoop < (TotalRecords / RecordLimit) Then TotalLoop = TotalLoop + 1
            DropTable(ztable)
            If TotalRecords = 0 Then
                Exit Sub
            Else
                ' A trade name beginning with CYNODEX adds a lock condition: an item whose
                ' DefSaleOnMrpLess is non-empty and does not contain the branch code is marked
                ' Locked = YES. CYNOREX and ELNOREL send Pic as Packing, and every other trade
                ' name sends Pack.
                If Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Then
                    where_2 = " or (i.DefSaleOnMrpLess is not null and i.DefSaleOnMrpLess<>'' and isnull(i.DefSaleOnMrpLess,'') not like '%" & Replace(mBranchCode, "'", "''") & "%') "
                    packCol = "isnull(i.Pic,'')"
                ElseIf Microsoft.VisualBasic.Left(mTradename, 7) = "CYNODEX" Or mTradename = "CYNOREX" Or mTradename = "ELNOREL" Then
                    packCol = "isnull(i.Pic,'')"
                Else
                    packCol = "isnull(i.Pack,'')"
                End If
                If gFromAccess = False Then
                    ' Packing is the column chosen above. Locked is YES for status '*' or '#BAN',
                    ' for a Flag of gift, or for the CYNODEX condition. Company, salt and category
                    ' ('IC' master rows) are left joins, so an item without them is still staged
                    ' with null names.
                    sqlstr = "select '" & Replace(mBranchCode, "'", "''") & "' as [FirmId],isnull(i.name,'') as [ProductName], " & _
                    " convert(nvarchar,isnull(i.code,'')) as [ProductCode]," & _
                    packCol & " as [Packing],i.Box as [BoxPacking],isnull(i.pack,'') as [CasePacking]," & _
                    " convert(decimal,isnull(i.mrp,0.00)) as [MRP],convert(decimal(18,2),isnull(i.Srate,0.00)) as [PTR], " & _
                    " convert(decimal(18,2),isnull(i.igst,0.00)) as [GSTPercentage], " & _
                    " '' as [VPTR],convert(decimal(18,2),isnull(i.Prate,0.00)) as [PTS], c.name as [ManufacturerName],c.code as [ManufacturerCode]," & _
                    " c.name as [CompanyName],c.code as [CompanyCode],s.name as [Contents],m.name as [Category]," & _
                    " i.MinQty as [MinOrderQty], i.MaxQty as [MaxOrderQty],case when i.status = '*' or i.status='#BAN'" & _
                    " or lower(isnull(i.Flag,''))='gift' or lower(isnull(i.Flag,''))='#HIDE' " & where_2 & " then 'YES' else 'NO' end as [Locked]," & _
                    "i.Hsncode as [HSNCode], " & _
                    " convert(float,isnull(i.Clqty,0)) as [TotalStock],i.Barcode as [DisplayProductCode] into " & ztable & _
                    " from item i with(nolock) inner join ItemAPISync it with(nolock) on i.code = it.itemc left join Company c with(nolock) on c.code=i.Compcode" & _
                    " left outer join Salt s  on i.Saltcode = s.Code" & _
                    " left join Master m with(nolock) on m.code=i.ItemCat and m.slcd='IC'" & _
                    " where i.code > 0 " & CasePack & _
                    "  order by i.code ;"
                    ' Double quotes and semicolons are removed from product and manufacturer
                    ' names, square brackets become parentheses and backslashes become forward
                    ' slashes. This happens in the staging table before any batch is serialized.
                    sqlstr = sqlstr & " update " & ztable & " set  ProductName = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(ProductName,'""',''),']',')'),'[','('),';',''),'\','/') ,manufacturerName = REPLACE(REPLACE(REPLACE(REPLACE(REPLACE(manufacturerName,'""',''),']',')'),'[','('),';',''),'\','/') "
                End If
                gda.InsertUpdateDeleteRecord(sqlstr, 0)
                BackgroundWorker1.ReportProgress(TotalLoop)
                For iBuff = 1 To TotalLoop
                    BackgroundWorker1.ReportProgress(100 / TotalLoop * iBuff)
                    If gFromAccess = False Then
                        sqlstr = "select top " & RecordLimit & " * from " & ztable & " where convert(int,ProductCode) > " & MaxItemCode & " order by convert(int,ProductCode)"
                    Else
                        ' The Access path pages with val() because convert(int, ...) is SQL Server
                        ' syntax.
                        sqlstr = "select top " & RecordLimit & " * from " & ztable & " where val(ProductCode)>" & MaxItemCode & " order by val(ProductCode)"
                    End If
                    dt_Item = gda.ExecuteDataTable(sqlstr)
                    If dt_Item.Rows.Count > 0 Then
                        mJsonStr = Newtonsoft.Json.JsonConvert.SerializeObject(dt_Item)
                        MaxItemCode = dt_Item.Rows.Item(dt_Item.Rows.Count - 1).Item("ProductCode").ToString()
                        ' The codes of the current batch are kept so that the check after the loop
                        ' can compare them with the rows of the last fetch.
                        lst = dt_Item.AsEnumerable().Select(Function(r) r.Field(Of String)("ProductCode")).ToList()
                        mStrResponse = PostRequest(lUrl, mJsonStr, "PHR")
                        If isErrPHR Then CreateTextFile("Item_PHR_" & iBuff & ".json", mStrResponse & vbNewLine & mJsonStr, False)
                        mJsonStr = ""
                        obj_JToken = Newtonsoft.Json.Linq.JToken.Parse(mStrResponse)
                        If CheckStatusErr() And Not CInt(obj_JToken("StatusCode").ToString().Trim()) = 200 Then
                            CreateTextFile("ErrlogPHR_Item3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                            ' Exit For is used instead of Return, so control reaches the QtyPHR
                            ' check below. That check requires mStatusCode to be 200, so a failed
                            ' batch skips the update.
                            Exit For
                        End If
                    End If
                Next
                ' After a run whose last status is 200, ItemAPISync.QtyPHR is set to each item's
                ' current clqty, but only for items present in the staging table. This records the
                ' stock figures that were sent.
                If mStatusCode = 200 And lst.Count = dt_Item.Rows.Count Then
                    gda.InsertUpdateDeleteRecord("update It set It.QtyPHR = i.clqty from ItemAPISync It inner join item i with(nolock) on It.itemc = i.code " & _
                                                 " inner join " & ztable & " zz on it.itemc=zz.productCode", 0)

                End If
            End If
        Catch ex As Exception
            ' The log file name includes the last status code, so failures after different replies
            ' go to separate files.
            CreateTextFile("ErrlogPHR_Item4_" & mStatusCode.ToString & ".txt", ex.Message, False)
        Finally
            DropTable(ztable)
        End Try
    End Sub
    Private Sub SyncSchemes_PHR(ByVal lUrl As String)
        Dim dt_Scheme As New DataTable, obj_JToken As Newtonsoft.Json.Linq.JToken
        Dim sqlstr, SchList As String, TotalLoop, RecordLimit, zBuff As Integer, MaxSchCode As Long, lNolock As String
        Dim TotalRecords As Integer = 0
        Dim where_1, where_2 As String
        TotalLoop = 0
        RecordLimit = 50000
        MaxSchCode = 0
        sqlstr = ""
        SchList = ""
        where_1 = ""
        where_2 = ""
        Dim lTab As String, ztable As String
        lTab = "PHR"
        ztable = "zzTmp" + lTab + "Scm"
        TimerAPI.Interval = mInterval
        Try
            If Not CheckForInternetConnection() Then
                CreateTextFile("Errlog" & lTab & "_Scheme.txt", "No Internet Connectivity !!! Try later !", False)
                Return
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & lTab & "_Scheme.txt", ex.Message, False)
            Return
        End Try
        Try
            If gFromAccess = False Then
                ' The nolock hint is spliced into both the count and the staging query. Access
                ' does not accept it, so it is only set for SQL Server.
                lNolock = " with(nolock) "
            End If
            ' For ELNOREL, items locked by code or by company under slcd 'CC' are excluded.
            ' where_1 carries both conditions and is used by the count and by the staging query.
            If mTradename = "ELNOREL" Then
                where_2 = " and i.code not in (select lockcode from custitemlock where slcd='CC' and LockType = 'IT')"
                where_1 = " and i.compcode not in (select lockcode from custitemlock where slcd='CC' and LockType = 'CO') " & where_2
            End If
            ' The count and the staging query both require sscm1 <> 0, so only items with a scheme
            ' are paged.
            TotalRecords = gda.GetRecordsCount("Select count(*) from item i " & lNolock & "  where code > 0 and  sscm1<>0 " & where_1)
            TotalLoop = TotalRecords / RecordLimit
            If TotalLoop < (TotalRecords / RecordLimit) Then TotalLoop = TotalLoop + 1
            DropTable(ztable)
            If TotalRecords = 0 Then
                Exit Sub
            Else
                If gFromAccess = False Then
                    ' Scheme holds "sscm1+sscm2" unless Add_sc is 'P'. PercentageScheme holds the
                    ' total quantity, then '+', then sscm2 as a percentage of sscm1 + sscm2. For
                    ' HsQty, when Hscm is 'Y' and mSaleScmByPer is 'Y', a positive HScmQty is
                    ' used, otherwise half of sscm1 + sscm2. When mSaleScmByPer is not 'Y', half
                    ' of sscm1 is used. Adding .99 before convert(int) truncates makes any
                    ' fractional result round up.
                    sqlstr = "select '" & Replace(mBranchCode, "'", "''") & "' as [FirmId],convert(nvarchar,i.code) as [ProductCode], " & _
                     " case when i.sscm1 <> 0 and isnull(Add_sc,'Q') <>'P' then convert(nvarchar,i.sscm1) + '+' + " & _
                     "convert(nvarchar,i.sscm2) else '' End as [Scheme] " & _
                     " ,'' as [SchemeFrom],'' as [SchemeUpto], " & _
                     " case when i.sscm1 <> 0 and isnull(Add_sc,'Q')='P' then convert(nvarchar,i.sscm1 +i.Sscm2) + '+' + " & _
                     "convert(nvarchar,convert(decimal(18,2),((i.sscm2/(i.sscm1 + i.sscm2))*100))) + '%' else '' End as [PercentageScheme] " & _
                     " ,isnull(Add_sc,'Q') as [Key], " & _
                    " convert(int,case when i.Hscm='Y' and i.Sscm1>0 then (case when '" & Replace(mSaleScmByPer, "'", "''") & "' = 'Y' then case when " & _
                    "ie.HScmQty>0 then ie.HScmQty else ((i.Sscm1+i.Sscm2)/2)+.99 end else ((i.Sscm1)/2)+.99 end) else 0 end) as [HsQty] " & _
                    " into " & ztable & "  from item i " & lNolock & " left join itemextra ie " & lNolock & " on (ie.itemc=i.code) " & _
                    " where i.sscm1<>0 " & where_1 & " order by convert(int,i.code) ;"
                End If
                gda.InsertUpdateDeleteRecord(sqlstr, 0)
                BackgroundWorker1.ReportProgress(TotalLoop)
                For zBuff = 1 To TotalLoop
                    BackgroundWorker1.ReportProgress(100 / TotalLoop * zBuff)
                    sqlstr = "select top " & RecordLimit & " * from " & ztable & " where convert(int,ProductCode) > " & MaxSchCode & " order by convert(int,ProductCode)"
                    dt_Scheme = gda.ExecuteDataTable(sqlstr)
                    If dt_Scheme.Rows.Count > 0 Then
                        mJsonStr = Newtonsoft.Json.JsonConvert.SerializeObject(dt_Scheme)
                        Dim lids As List(Of String) = dt_Scheme.AsEnumerable().[Select](Function(r) r.[Field](Of String)("ProductCode")).ToList()
                        SchList = String.Join(",", lids.ToArray())
                        ' The highest product code in this page becomes the lower bound for the
                        ' next page, as in the salesman sync.
                        MaxSchCode = dt_Scheme.Rows.Item(dt_Scheme.Rows.Count - 1).Item("ProductCode").ToString()
                        mStrResponse = PostRequest(lUrl, mJsonStr, "PHR")
                        If isErrPHR Then CreateTextFile("Scm_PHR_" & zBuff & ".json", mStrResponse & vbNewLine & mJsonStr, False)
                        mJsonStr = ""
                        obj_JToken = Newtonsoft.Json.Linq.JToken.Parse(mStrResponse)
                        If CheckStatusErr() And Not CInt(obj_JToken("StatusCode").ToString().Trim()) = 200 Then
                            CreateTextFile("ErrlogPHR_Scheme3_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                            Return
                        End If
                        ' SchList is cleared after each successful post; it is rebuilt from
                        ' scratch on the next page.
                        SchList = ""
                    End If
                Next
            End If
        Catch ex As Exception
            ' The log file name here differs from the other scheme logs, so exceptions land in
            ' ErrlogOG_Scheme.txt.
            CreateTextFile("ErrlogOG_Scheme.txt", ex.Message & vbNewLine & mStrResponse, False)
        Finally
            DropTable(ztable)
        End Try
    End Sub
    Private Sub SyncOutStanding_PHR(ByVal lUrl As String)
        Dim dt_Scheme As New DataTable, obj_JToken As Newtonsoft.Json.Linq.JToken
        Dim sqlstr, SchList As String, TotalLoop, RecordLimit, zBuff As Integer, MaxSchCode As Long
        Dim TotalRecords As Integer = 0
        TotalLoop = 0
        RecordLimit = 800000
        MaxSchCode = 0
        sqlstr = ""
        SchList = ""
        Dim lTab As String, ztable As String
        lTab = "PHR"
        ztable = "zzTmp" + lTab + "Outs"
        obj_JToken = Nothing
        TimerAPI.Interval = mInterval
        Try
            If Not CheckForInternetConnection() Then
                CreateTextFile("Errlog" & lTab & "_Outstan.txt", "No Internet Connectivity !!! Try later !", False)
                Return
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & lTab & "_Outstan.txt", ex.Message, False)
            Return
        End Try
        Try
            If gFromAccess = False Then
                ' Open sales bills (slcd 'CL', vtype 'SB', positive osAmt) are marked with
                ' OsAmtPHR = -999. The count and the staging query select by that marker rather
                ' than by osAmt.
                gda.InsertUpdateDeleteRecord("update Billost set OsAmtPHR = -999 where slcd = 'CL'  and vtype in ('SB') and osAmt>0", 0)
                TotalRecords = gda.GetRecordsCount("Select count(*) from billost with(nolock) where slcd = 'CL'  and vtype in ('SB') and [OsAmtPHR]=-999 ")
            End If
            TotalLoop = TotalRecords / RecordLimit
            If TotalLoop < (TotalRecords / RecordLimit) Then TotalLoop = TotalLoop + 1
            DropTable(ztable)
            If TotalRecords = 0 Then
                Exit Sub
            Else
                If gFromAccess = False Then
                    ' Style 106 gives "dd mon yyyy", and replacing spaces with hyphens makes it
                    ' "dd-mon-yyyy". The order number is filled only when the matching PorderCount
                    ' row has ordtype 'PHR'. ReceivedAmount is Acamt minus osamt, and
                    ' CreditNoteAmount is always sent as '0'.
                    sqlstr = "select '" & Replace(mBranchCode, "'", "''") & "' as [FirmId], " & _
                             " convert(nvarchar,b.Acno) as [PartyCode],b.Vno as [InvoiceNo], " & _
                             " Replace(CONVERT(nvarchar,b.vdt,106),' ','-') as [InvoiceDate] , " & _
                             " b.vtype as [InvoiceType],b.Acamt as [InvoiceAmount], " & _
                             " case when po.ordtype ='PHR' then po.ordno else '' end  as [PharmarackOrderNo]," & _
                             "'0' as [CreditNoteAmount], " & _
                             " (Acamt-osamt) as [ReceivedAmount],Osamt as [TotalBalance],isnull(m.name,'') as [Salesman]  into " & ztable & _
                             " from billost b with(nolock) left join PorderCount po with(nolock) on (po.PurVno=b.Vno and po.PurVdt=b.Vdt and po.PurVtype=b.Vtype) " & _
                             " left join master m with(nolock) on b.sman =m.code and m.slcd='SM'" & _
                             " where b.slcd='CL' and b.vtype in ('SB')  and b.OsAmtPHR = -999" & _
                             " order by b.duedate"
                End If
                gda.InsertUpdateDeleteRecord(sqlstr, 0)
                BackgroundWorker1.ReportProgress(TotalLoop)
                For zBuff = 1 To TotalLoop
                    BackgroundWorker1.ReportProgress(100 / TotalLoop * zBuff)
                    ' This query has no paging and reads the whole staging table on every pass.
                    ' RecordLimit only decides how many passes the loop makes.
                    sqlstr = "select * from " & ztable & " "
                    dt_Scheme = gda.ExecuteDataTable(sqlstr)
                    If dt_Scheme.Rows.Count > 0 Then
                        mJsonStr = Newtonsoft.Json.JsonConvert.SerializeObject(dt_Scheme)
                        mStrResponse = PostRequest(lUrl, mJsonStr, "PHR")
                        If isErrPHR Then CreateTextFile("OS_PHR_" & zBuff & ".json", mStrResponse & vbNewLine & mJsonStr, False)
                        mJsonStr = ""
                        obj_JToken = Newtonsoft.Json.Linq.JToken.Parse(mStrResponse)
                        If CheckStatusErr() And Not CInt(obj_JToken("StatusCode").ToString().Trim()) = 200 Then
                            CreateTextFile("Errlog" & lTab & "_Outstan_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                            ' A non-200 reply ends the loop, and the Finally block still drops the
                            ' staging table.
                            Exit For
                        End If
                        SchList = ""
                    End If
                Next
            End If
        Catch ex As Exception
            CreateTextFile("Errlog" & lTab & "_Outstan.txt", ex.Message & vbNewLine & mStrResponse, False)
        Finally
            DropTable(ztable)
        End Try
    End Sub
    ''' <summary>
    ''' Requests a password-grant token with a GET whose query string carries the credentials, and
    ''' stores the access_token from the JSON reply for later calls.
    ''' </summary>
    Private Sub GETClientInfo_WantedNote(ByVal lURl As String)
        Dim obj_JToken_wn As Newtonsoft.Json.Linq.JObject
        Dim rid As String = ""
        ' mToken goes out as client_id and mAuth as client_secret, with grant_type password.
        ' Values are escaped for the query string.
        Dim fields As String = "?username={0}&password={1}&client_id={2}&client_secret={3}&grant_type={4}"
        Dim querystring As String = String.Format(fields, Uri.EscapeDataString(mUserID), Uri.EscapeDataString(mPassword), Uri.EscapeDataString(mToken), Uri.EscapeDataString(mAuth), "password")
        Try
            If Not CheckForInternetConnection() Then
                CreateTextFile("Err_WN_Info.txt", "No Internet Connectivity !!! Try later !", False)
                Return
            End If
        Catch ex As Exception
            CreateTextFile("Err_WN_Info.txt", ex.Message, False)
            Return
        End Try
        Try
            ' An empty mToken means there is no client_id to send, so the request is skipped and
            ' the problem is logged.
            If mToken = "" Then
                CreateTextFile("Errlog_WN_Token.txt", "Login Token Not Found.", False)
                Return
            End If
            ' The GET goes to the base URL with the escaped query string appended; rid is passed
            ' as an empty string.
            mStrResponse = methodRequestGet(lURl & querystring, rid, "WN", "GET")
            ' A failed status is logged with the status code in the file name, and the reply is
            ' not parsed.
            If CheckStatusErr() Then
                CreateTextFile("Errlog_WN_Info_" & mStatusCode.ToString & ".txt", mStrResponse, False)
                Return
            Else
                obj_JToken_wn = Newtonsoft.Json.Linq.JObject.Parse(mStrResponse)
                ' The reply must hold access_token; without it ToString throws and the Catch logs
                ' the full exception. The token is kept in mWNAccessToken.
                mWNAccessToken = obj_JToken_wn("access_token").ToString
            End If
        Catch ex As Exception
            ' The full exception text, including the stack trace, is logged here, unlike the sync
            ' methods, which log only the message.
            CreateTextFile("Errlog_WN_Info3.txt", ex.ToString(), False)
        Finally
            ' mStrResponse is cleared on every exit path, so the credentials reply is not left in
            ' the shared field.
            mStrResponse = ""
        End Try
    End Sub

End Class
