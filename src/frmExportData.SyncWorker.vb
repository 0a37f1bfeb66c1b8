' Runs the periodic upload of local data to external platforms on a background worker. A timer
' tick starts the worker when it is idle. DoWork turns the timer off, may refresh scheme data,
' then reads the tpsettings rows for each comma-separated entry in gUserType into shared
' module-level fields and calls that platform's upload routines in a fixed order. ProgressChanged
' clamps reported percentages onto the progress bar. RunWorkerCompleted turns the timer back on
' only when mError is False, so a run that sets mError stops further automatic runs.
Imports System.Data.OleDb
Imports System.IO

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Settings for each platform are loaded into module-level fields that the called sync routines
    ''' read. Those fields must be loaded before that platform's uploads start, and the next entry
    ''' in the list overwrites them.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' The timer stays off for the whole run. Only RunWorkerCompleted turns it back on, and
        ' only when mError is False.
        TimerAPI.Enabled = False
        Dim dr As OleDbDataReader
        If Not gFromAccess Then btnUploadAll.Enabled = True
        btnMinimize.Enabled = True
        btnSync.Enabled = True
        ' gUserType is a comma-separated list of platform names. For example, "AIOCD,PHR" gives
        ' two loop passes, AIOCD first. Entries are not trimmed, so spaces next to a comma become
        ' part of the name and must match it exactly.
        Dim arr() As String = gUserType.Split(","c)
        ' Old log files are removed once per run, before any settings are read or uploads made.
        DeleteOldLogFiles()
        ' The scheme refresh is skipped for the listed trade names, when mLaptopSettings contains
        ' "#LIT", or when mScmFromItMst is "Y". And does not short-circuit, so every part of the
        ' test is evaluated.
        If Strings.Left(mTradename, 7) <> "CYNODEX" And mTradename <> "CYNOREX" And mTradename <> "DORSANIX" And Not mLaptopSettings.Contains("#LIT") And mScmFromItMst <> "Y" Then
            ' The new interval takes effect only when RunWorkerCompleted re-enables the timer,
            ' because the timer was turned off above.
            If gUserType.ToUpper = "UPDSCM" Then TimerAPI.Interval = mInterval
            ' Within this sub, mAdminDbName is cleared only at the start of each loop pass. Here
            ' it can therefore still hold the value loaded for the last platform of the previous
            ' run.
            If mAdminDbName = "" Then UpdateFifoScmInItem()
        End If
        ' In UPDSCM mode no platform is contacted. The run consists of the scheme refresh above
        ' and the cleanup at the end.
        If gUserType.ToUpper = "UPDSCM" Then
        Else
            For Each strTP As String In arr
                ' Base URLs and per-platform values are reset on every pass so one platform's
                ' settings do not carry into the next. mUrlRetailio needs this most: the RETAILIO
                ' branch prepends AuthToken to it, and without the reset the prefix would pile up
                ' on each pass.
                mUrlAiocd = "http://api.smartstockist.in/api/SmartUploads/"
                mUrlRetailio = "/api/integrations/distributor-integration/updateData?type="
                mUrlWantedNote = "http://pilsearch.com/InComing-API"
                mAdminDbName = ""
                mStockLessPer = 0
                Try
                    ' FTP entries are skipped before any settings query, so they have no effect
                    ' here.
                    If strTP.ToUpper = "FTP" Then
                        Continue For
                    End If
                    ' ZOMEDS is matched with LIKE so that all of its rows (Inventory, Customer and
                    ' Duelist) come back; every other name needs an exact match. Single quotes are
                    ' doubled before the name is placed in the SQL text.
                    If strTP.ToUpper = "ZOMEDS" Then
                        dr = gda.ExecuteDataReader("select * from tpsettings where TPName like '%" & strTP.Replace("'", "''") & "%'")
                    Else
                        dr = gda.ExecuteDataReader("select * from tpsettings where TPName='" & strTP.Replace("'", "''") & "'")
                    End If
                    ' When no settings row exists, the platform is skipped silently, with no log
                    ' entry.
                    If dr.HasRows Then
                        ' If several rows match, each row overwrites the shared fields, so the
                        ' last row read supplies StoreId, UserId, Pword and the other values. The
                        ' three ZOMEDS URLs are the exception: each row sets only the URL that its
                        ' TPname selects.
                        While dr.Read()
                            mDeveloperID = dr("StoreId").ToString
                            mUserID = dr("UserId").ToString
                            mPassword = dr("Pword").ToString
                            mToken = dr("Token").ToString
                            ' murl and mToken both take the Token column. The OG and KEIMD
                            ' branches build their endpoints from murl.
                            murl = dr("Token").ToString
                            mAuth = dr("AuthToken").ToString
                            mAdminDbName = dr("AdminDbName").ToString
                            ' A null StockLessPer becomes "0"; otherwise the column text is
                            ' assigned. IIf evaluates both arguments, so the column is read in
                            ' either case.
                            mStockLessPer = IIf(IsDBNull(dr("StockLessPer")), "0", dr("StockLessPer").ToString)
                            ' MapBy is compared after trimming and upper-casing, so " y " also
                            ' sets the flag to True.
                            If strTP.ToUpper = "AIOCD" Then isErrAIOCD = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            If strTP.ToUpper = "OG" Then isErrOG = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            If strTP.ToUpper = "WN" Then isErrWN = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            If strTP.ToUpper = "RETAILIO" Then
                                ' The RETAILIO base becomes AuthToken followed by the fixed path.
                                ' The upload stages then add "retailer" or "product" after the
                                ' "type=" query key.
                                mUrlRetailio = dr("AuthToken").ToString & mUrlRetailio
                                isErrRetailio = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            End If
                            If strTP.ToUpper = "PHR" Then
                                ' PHR endpoints are built from the Token column; the stage paths
                                ' such as "/GetParty" are added later.
                                mUrlPHR = dr("Token").ToString
                                mAuth = dr("AuthToken").ToString
                                isErrPHR = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            End If
                            If strTP.ToUpper = "MEDIB" Then
                                ' MEDIB and PROMPT take their base address from the WebSync column
                                ' instead of Token.
                                mUrlMEDIB = dr("WebSync").ToString
                                mToken = dr("Token").ToString
                                mAuth = dr("AuthToken").ToString
                                isErrMedib = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            End If
                            If strTP.ToUpper = "ZOMEDS" Then
                                If dr("TPname") = "ZOMEDSInventory" Then mUrlZomedsItem = dr("AuthToken").ToString
                                If dr("TPname") = "ZOMEDSCustomer" Then mUrlZomedsCust = dr("AuthToken").ToString
                                If dr("TPname") = "ZOMEDSDuelist" Then mUrlZomedsDueList = dr("AuthToken").ToString
                                isErrZomed = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            End If
                            If strTP.ToUpper = "MEDSMART" Then
                                isErrMedSmart = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                                ' The three MEDSMART rate values come from BalQtyType, MinOrderAmt
                                ' and LeastLevel. CInt throws on empty or non-numeric text, which
                                ' lands in the Catch below and ends the run.
                                mDistributorRate = CInt(dr("BalQtyType").ToString)
                                mInstitutionRate = CInt(dr("MinOrderAmt").ToString)
                                mTradeRate = CInt(dr("LeastLevel").ToString)
                            End If
                            If strTP.ToUpper = "PROMPT" Then
                                mUrlPROMPT = dr("WebSync").ToString
                                isErrPrompt = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            End If
                            If strTP.ToUpper = "KEIMD" Then isErrKEI = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                            ' MEDLEY's MapBy sets isErrMedley, the flag its sync subs read.
                            If strTP.ToUpper = "MEDLEY" Then isErrMedley = (dr("MapBy").ToString.Trim.ToUpper = "Y")
                        End While
                        ' The reader is closed in both branches before any upload routine runs, so
                        ' the next settings query can use the connection.
                        dr.Close()
                    Else
                        dr.Close()
                        Continue For
                    End If
                Catch ex As Exception
                    ' Any failure while reading settings is logged and ends the whole run, so
                    ' platforms later in the list are not processed until the next run. The reader
                    ' and the shared connection are closed first.
                    CreateTextFile("Errlog.txt", ex.Message, False)
                    If dr IsNot Nothing Then dr.Close()
                    If db.State = ConnectionState.Open Then db.Close()
                    Exit Sub
                End Try
                ' Required settings are checked per platform: AIOCD needs StoreId, UserId and
                ' Pword; ZOMEDS needs StoreId; MEDSMART also needs Token. A failed check writes
                ' Errlog_<name>.txt under the name as typed, for example "aiocd" gives
                ' Errlog_aiocd.txt, and skips only that platform.
                If strTP.ToUpper = "AIOCD" AndAlso (mDeveloperID = "" Or mUserID = "" Or mPassword = "") Then
                    CreateTextFile("Errlog_" & strTP & ".txt", "UserId & Password Can't be blank.", False)
                ElseIf strTP.ToUpper = "ZOMEDS" AndAlso mDeveloperID = "" Then
                    CreateTextFile("Errlog_" & strTP & ".txt", "Distributor Id Can't be blank.", False)
                ElseIf strTP.ToUpper = "MEDSMART" And (mToken = "" Or mDeveloperID = "" Or mUserID = "" Or mPassword = "") Then
                    CreateTextFile("Errlog_" & strTP & ".txt", "Settings are Incomplete.", False)
                Else
                    ' The form caption shows which platform is being uploaded.
                    Me.Text = gAppName & " " & strTP.ToUpper
                    ' Each branch runs its stages in sequence, resetting the bar and label before
                    ' each one. Every stage receives a full endpoint made from the platform base
                    ' plus a resource path, for example the AIOCD base plus "Customers".
                    If strTP.ToUpper = "AIOCD" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customers..."
                        UploadCustomers(mUrlAiocd & "Customers")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        UploadProducts(mUrlAiocd & "Products")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Stock..."
                        UploadStock(mUrlAiocd & "Stock")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading SalesMan..."
                        UploadSalesMan(mUrlAiocd & "Salesmen")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading DueList..."
                        UploadOutstanding(mUrlAiocd & "Outstanding")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Scheme..."
                        UploadSchemeOffers(mUrlAiocd & "SchemeOffers")
                        lblUploadText.Text = ""
                        ProgressBar1.Value = 0
                    ElseIf strTP.ToUpper = "ZOMEDS" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customers..."
                        SyncCustZOMEDS(mUrlZomedsCust)
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncItemZomeds(mUrlZomedsItem)
                        ProgressBar1.Value = 0
                        ' For trade name CALRADOR, the due list, invoice and outstanding uploads
                        ' are skipped for every platform that has them.
                        If mTradename <> "CALRADOR" Then
                            lblUploadText.Text = "Please Wait Uploading DueList..."
                            SyncDuelistZomeds(mUrlZomedsDueList)
                        End If
                    ElseIf strTP.ToUpper = "RETAILIO" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customers..."
                        SyncCust_RETAILIO(mUrlRetailio & "retailer")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncItem_RETAILIO(mUrlRetailio & "product")
                        ProgressBar1.Value = 0
                    ElseIf strTP.ToUpper = "OG" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = ""
                        ' OG logs in and fetches client info first. Its uploads run only when
                        ' mStkID is non-empty after those two calls.
                        LoginApi_OG(murl & "/auth/local")
                        GETClientInfo_OG(murl & "/api/usermasters/me")
                        If mStkID <> "" Then
                            ProgressBar1.Value = 0
                            lblUploadText.Text = "Please Wait Uploading Customers..."
                            SyncCust_OG(murl & "/api/ERP_Services/CustomerSync")
                            ProgressBar1.Value = 0
                            lblUploadText.Text = "Please Wait Uploading Products..."
                            SyncProduct_OG(murl & "/api/ERP_Services/ProductSync")
                            ProgressBar1.Value = 0
                            lblUploadText.Text = "Please Wait Uploading SalesMan..."
                            SyncMaster_OG(murl & "/api/ERP_Services/SalesmanSync")
                            ProgressBar1.Value = 0
                            If mTradename <> "CALRADOR" Then
                                lblUploadText.Text = "Please Wait Uploading Invoices..."
                                AllInvOS_OG(murl & "/api/ERP_Services/UpdateOGInvoiceNo")
                                ProgressBar1.Value = 0
                            End If
                        End If
                    ElseIf strTP.ToUpper = "PHR" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customers..."
                        SyncCust_PHR(mUrlPHR & "/GetParty")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncProduct_PHR(mUrlPHR & "/GetProducts")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading SalesMan..."
                        SyncSalesman_PHR(mUrlPHR & "/GetSalesmans")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Scheme..."
                        SyncSchemes_PHR(mUrlPHR & "/GetSchemes")
                        ProgressBar1.Value = 0
                        If mTradename <> "CALRADOR" Then
                            lblUploadText.Text = "Please Wait Uploading DueList..."
                            SyncOutStanding_PHR(mUrlPHR & "/Outstanding")
                        End If
                    ElseIf strTP.ToUpper = "MEDIB" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncProduct_MEDIB(mUrlMEDIB & "/productInventory")
                        ProgressBar1.Value = 0
                    ElseIf strTP.ToUpper = "WN" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = ""
                        ' WN requests its token before uploading. Unlike OG, no result is checked
                        ' before the stages run.
                        GETClientInfo_WantedNote(mUrlWantedNote & "/oauth/token")
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncProduct_WN(mUrlWantedNote & "/api/stocks/")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customer..."
                        SyncCust_WN(mUrlWantedNote & "/api/customers/")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Salesman..."
                        SyncSalesman_WN(mUrlWantedNote & "/api/salesmans/")
                        ProgressBar1.Value = 0
                        If mTradename <> "CALRADOR" Then
                            lblUploadText.Text = "Please Wait Uploading Outstanding..."
                            SyncOutStanding_WN(mUrlWantedNote & "/api/invoice/")
                            ProgressBar1.Value = 0
                        End If
                    ElseIf strTP.ToUpper = "MEDSMART" Then
                        ' MEDSMART works through FTP rather than HTTP. The local MedSmartDir is
                        ' created if absent, and FTPUPDOWN takes its address from Token, its
                        ' password from Pword and its user name from UserId.
                        If Not Directory.Exists(MedSmartDir) Then Directory.CreateDirectory(MedSmartDir)
                        FTPUPDOWN.FTPUrl = mToken
                        FTPUPDOWN.FTPPassword = mPassword
                        FTPUPDOWN.FTPUsername = mUserID
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Product..."
                        SyncProduct_MEDSMART()
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customer..."
                        SyncCust_MEDSMART("/Member")
                    ElseIf strTP.ToUpper = "PROMPT" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customers..."
                        SyncCustomer_PROMPT(mUrlPROMPT & "/api/v2/Sync/Companions")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncProduct_PROMPT(mUrlPROMPT & "/api/v2/Sync/Products")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Stock..."
                        SyncStocks_PROMPT(mUrlPROMPT & "/api/v2/Sync/Stocks")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading SalesMan..."
                        SyncSalesman_PROMPT(mUrlPROMPT & "/api/v2/Sync/Salesmen")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading DueList..."
                        SyncOutStanding_PROMPT(mUrlPROMPT & "/api/v2/Sync/Outstanding")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Scheme..."
                        SyncSchemeOffers_PROMPT(mUrlPROMPT & "/api/v2/Sync/SchemeOffers")
                        lblUploadText.Text = ""
                        ProgressBar1.Value = 0
                    ElseIf strTP.ToUpper = "KEIMD" Then
                        ' KEIMD clears mToken and instead passes the AuthToken value as the "key"
                        ' query parameter on every endpoint.
                        mToken = ""
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customers..."
                        SyncCust_KEI(murl & "/SyncCustomer?key=" & mAuth)
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncProduct_KEI(murl & "/SyncProduct?key=" & mAuth)
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading SalesMan..."
                        SyncMaster_KEI(murl & "/SyncSalesman?key=" & mAuth)
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Outstanding..."
                        SyncOutStanding_KEIMD(murl & "/syncoutstandingDetails?key=" & mAuth)
                        ProgressBar1.Value = 0
                    ElseIf strTP.ToUpper = "MEDLEY" Then
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Customers..."
                        ' MEDLEY uses the AuthToken column as its base address.
                        SyncCustomer_MEDLEY(mAuth & "/order/integration/es/get-customer/")
                        ProgressBar1.Value = 0
                        lblUploadText.Text = "Please Wait Uploading Products..."
                        SyncProduct_MEDLEY(mAuth & "/order/integration/es/get-product/")
                        ProgressBar1.Value = 0
                    End If
                End If
            Next
        End If
        ' After all platforms, the UI is reset and the shared connection is closed if a routine
        ' left it open.
        ProgressBar1.Value = 0
        lblUploadText.Text = ""
        If db.State = ConnectionState.Open Then db.Close()
    End Sub

    ''' <summary>
    ''' The bar becomes visible at the first positive report and stays visible until
    ''' RunWorkerCompleted hides it.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        If e.ProgressPercentage > 0 Then
            ProgressBar1.Visible = True
        End If
        ' ProgressBar.Value throws when given a value outside Minimum..Maximum (0..100 by
        ' default). A report of 150 is therefore shown as full. A negative report would still throw.
        If e.ProgressPercentage > 100 Then
            ProgressBar1.Value = 100
        Else
            ProgressBar1.Value = e.ProgressPercentage
        End If
    End Sub

    Private Sub TimerAPI_Tick(sender As Object, e As EventArgs) Handles TimerAPI.Tick
        ' A tick that arrives while a run is still in progress does nothing, so runs never
        ' overlap.
        If BackgroundWorker1.IsBusy <> True Then
            ' Start the asynchronous operation.
            BackgroundWorker1.RunWorkerAsync()
        End If
    End Sub

    ''' <summary>
    ''' mError is cleared after it is checked, so the next run starts with it False. A run that set
    ''' it leaves the timer off, and no automatic run follows until TimerAPI is enabled again.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ProgressBar1.Visible = False
        If mError = False Then
            TimerAPI.Enabled = True
        End If
        mError = False
        lblUploadText.Text = ""
    End Sub

    ''' <summary>
    ''' Restores the window from the tray: Show makes it visible and Normal undoes the minimized
    ''' state.
    ''' </summary>
    Private Sub NotifyIconAPI_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIconAPI.DoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Same restore as the DoubleClick handler, bound to the mouse-specific event.
    ''' </summary>
    Private Sub NotifyIconAPI_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIconAPI.MouseDoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
    End Sub

End Class
