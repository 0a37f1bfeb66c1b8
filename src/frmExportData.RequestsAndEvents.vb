' Holds the export form's HTTP helpers, its compression helpers and its window and button event
' handlers. PostRequest, methodRequest and methodRequestGet each build an HttpWebRequest whose
' headers depend on a user-type code, then record the outcome in the shared fields mStatusCode,
' mStrResponse and mResError and return the response text. PostRequest uses Compress for the AIOCD
' body. Load reads the server file, the connection, the sync interval and the settings tables. The
' Upload All button clears per-type sync marks before starting BackgroundWorker1, and the Sync
' button starts BackgroundWorker1 without clearing them. Disposal drops the per-type temporary
' tables and closes the database connection.
Imports System.IO
Imports System.IO.Compression
Imports System.Net
Imports System.Text

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Updates the connection indicator from any thread: if a label belongs to another thread, the
    ''' call is re-sent through Invoke with the same arguments and this pass returns, so the visible
    ''' change only happens on the owning thread. For example, Switch(False, "Timeout") shows the
    ''' red label, hides the green one and puts "Timeout" in Label2, while Switch(True) ignores the
    ''' message and shows "Connected".
    ''' </summary>
    Protected Sub Switch(ByVal lConnected As Boolean, Optional ByVal lMessage As String = "")
        If lblGreen.InvokeRequired Then
            lblGreen.Invoke(New SwitchDelegate(AddressOf Switch), lConnected, lMessage)
            Return
        End If
        If lblRed.InvokeRequired Then
            lblRed.Invoke(New SwitchDelegate(AddressOf Switch), lConnected, lMessage)
            Return
        End If
        If Label2.InvokeRequired Then
            Label2.Invoke(New SwitchDelegate(AddressOf Switch), lConnected, lMessage)
            Return
        End If
        If lConnected = False Then
            lblRed.Visible = True
            lblGreen.Visible = False
            Label2.Text = lMessage
        Else
            lblRed.Visible = False
            lblGreen.Visible = True
            Label2.Text = "Connected"
        End If
    End Sub

    ''' <summary>
    ''' Reads the input from its current position to the end and returns a new MemoryStream holding
    ''' the raw Deflate data, rewound to position 0. The caller owns and disposes the returned
    ''' stream.
    ''' </summary>
    Shared Function Compress(inputStream As Stream) As Stream
        Dim target = New MemoryStream()

        ' The leaveOpen argument is True so that disposing the DeflateStream flushes the final
        ' compressed block into target without closing it. Target must still be readable after the
        ' Using block ends.
        Using compressionStream = New DeflateStream(target, CompressionMode.Compress, True)
            Dim n As Integer = 1
            ' VB array bounds make this buffer BufferSize + 1 bytes long, but each Read asks for
            ' at most BufferSize bytes.
            Dim buffer As Byte() = New Byte(BufferSize) {}

            ' The loop ends once Read returns 0 at end of input. That last Write passes a count of
            ' 0 and adds nothing.
            While n > 0
                n = inputStream.Read(buffer, 0, BufferSize)
                compressionStream.Write(buffer, 0, n)
            End While
        End Using

        target.Seek(0, SeekOrigin.Begin)

        Return target
    End Function

    ''' <summary>
    ''' Inflates raw Deflate data from the input's current position into a new MemoryStream rewound
    ''' to 0. The input stream is left open for the caller.
    ''' </summary>
    Shared Function Decompress(inputStream As Stream) As Stream
        Dim target = New MemoryStream()

        Using compressionStream = New DeflateStream(inputStream, CompressionMode.Decompress, True)
            Dim n As Integer = 1
            Dim buffer As Byte() = New Byte(BufferSize) {}

            While n > 0
                n = compressionStream.Read(buffer, 0, BufferSize)
                target.Write(buffer, 0, n)
            End While
        End Using

        target.Seek(0, SeekOrigin.Begin)

        Return target
    End Function

    ''' <summary>
    ''' Posts ReqString to ReqURL and returns the trimmed response body, or an error message when no
    ''' response arrives. mStatusCode is reset to 0 and then holds the HTTP status or
    ''' profileErrors.ConnectionError. Only the error path that has a response sets mResError, and
    ''' this method never clears it.
    ''' </summary>
    Function PostRequest(ReqURL As String, ReqString As String, Optional Utype As String = "AIOCD") As String
        mStatusCode = 0
        ' The credentials are escaped with EscapeDataString so that characters such as & or = in a
        ' password cannot split the query string. Only the AIOCD branch appends this query string
        ' to the URL.
        Dim lOptions As String = String.Format("?DeveloperID={0}&UserID={1}&Password={2}", Uri.EscapeDataString(mDeveloperID), Uri.EscapeDataString(mUserID), Uri.EscapeDataString(mPassword))
        Try
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            If Utype = "AIOCD" Then
                Dim byteArray As Byte()

                ' For AIOCD, the body is the ASCII bytes of ReqString, Deflate-compressed,
                ' Base64-encoded and wrapped as {"Content":"..."}. ASCII encoding turns any
                ' non-ASCII character into '?' before compression.
                Using lMemoryStream As New MemoryStream(System.Text.Encoding.ASCII.GetBytes(ReqString))
                    Using lReqStream As Stream = Compress(lMemoryStream)
                        ' ReDim takes an upper bound, so Length - 1 gives an array of exactly
                        ' Length bytes. The stream comes from Compress already rewound to 0, so a
                        ' single Read fills it.
                        ReDim byteArray(System.Convert.ToInt32(lReqStream.Length) - 1)
                        lReqStream.Read(byteArray, 0, byteArray.Length)
                    End Using
                End Using

                ReqString = "{""Content"":""" & Convert.ToBase64String(byteArray) & """}"
                ReqURL = ReqURL + lOptions
            End If
            Dim postReq As HttpWebRequest = DirectCast(WebRequest.Create(ReqURL), HttpWebRequest)
            postReq.Timeout = 500000
            postReq.KeepAlive = False
            postReq.ContentType = "application/json"
            postReq.Method = "POST"

            ' These comparisons for RETAILIO, OG, WN and MEDLEY are case-sensitive, while PHR and
            ' MEDIB are compared after ToUpper. Any other type, AIOCD included, falls to the Else
            ' branch, which sends mToken unprefixed only when it is non-empty.
            If Utype = "RETAILIO" Or Utype = "OG" Then
                postReq.Headers.Add("source", "api-client")
                postReq.Headers.Add("version", "1.0.0")
                postReq.Headers.Add("Authorization", "Bearer " & mToken)
            ElseIf Utype.ToUpper = "PHR" Then
                postReq.Headers.Add("BILLINGSOFTWAREAPIKEY", mAuth)
                postReq.Headers.Add("DISTRIBUTORAPIKEY", mUserID)
            ElseIf Utype.ToUpper = "MEDIB" Then
                postReq.Headers.Add("x-auth-token", mAuth)
            ElseIf Utype = "WN" Then
                postReq.ContentType = "application/json"
                postReq.Accept = "application/json"
            ElseIf Utype = "MEDLEY" Then
                postReq.ContentType = "application/json"
            Else
                If Not mToken = "" Then
                    postReq.Headers.Add("Authorization", mToken)
                End If
            End If

            ' The protocol setting is process-wide and is narrowed here to TLS 1.2 only. The
            ' connection is opened by GetRequestStream below, so the protocol set at that moment
            ' is the one it uses.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

            ' StreamWriter writes UTF-8 by default. Disposing it also closes the request stream,
            ' which has to happen before GetResponse is called.
            Using oWriter As StreamWriter = New StreamWriter(postReq.GetRequestStream())

                oWriter.Write(ReqString)
            End Using

            Using oResponse As HttpWebResponse = DirectCast(postReq.GetResponse(), HttpWebResponse)
                mStatusCode = oResponse.StatusCode
                Dim oReader As StreamReader = New StreamReader(oResponse.GetResponseStream())
                mStrResponse = oReader.ReadToEnd().Trim
                oReader.Close()
            End Using
        Catch webexc As WebException When webexc.Response IsNot Nothing
            mStatusCode = (TryCast(webexc.Response, HttpWebResponse)).StatusCode
            mResError = True
            Using stream = New StreamReader(webexc.Response.GetResponseStream())
                Try
                    mStrResponse = stream.ReadToEnd()
                Catch ex As Exception
                Finally
                    stream.Close()
                End Try
            End Using
        Catch ex As Exception
            mStrResponse = ex.Message
            ' Failures with no HTTP response, such as DNS, connection or time-out errors, store
            ' the exception message and the ConnectionError code instead of an HTTP status.
            mStatusCode = profileErrors.ConnectionError
        End Try
        Return mStrResponse.Trim
    End Function

    ''' <summary>
    ''' Sends reqString with the given verb and returns the untrimmed response body. The request is
    ''' created and the body is written before the Try, so any exception raised while connecting or
    ''' writing goes to the caller and is not recorded in mStatusCode.
    ''' </summary>
    Function methodRequest(url As String, reqString As String, Optional lReqMethod As String = "POST",
                           Optional lUtype As String = "") As String

        mStatusCode = 0
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12

        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        request.Method = lReqMethod

        ' OG and KEI get a Bearer token with a JSON content type, and WN gets a JSON content type
        ' and Accept header. Every other type is sent as form-urlencoded, with mToken unprefixed
        ' when it is present.
        If lUtype = "OG" Then
            request.ContentType = "application/json"
            request.Headers.Add("Authorization", "Bearer " & mToken)
        ElseIf lUtype = "KEI" Then 'Kemied
            request.ContentType = "application/json"
            request.Headers.Add("Authorization", "Bearer " & mToken)
        ElseIf lUtype = "WN" Then
            request.ContentType = "application/json"
            request.Accept = "application/json"
        Else
            request.ContentType = "application/x-www-form-urlencoded"
            If Not mToken = "" Then
                request.Headers.Add("Authorization", mToken)
            End If
        End If

        request.UserAgent =
            "Mozilla/5.0 (Windows NT 6.1; WOW64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/43.0.2357.134 Safari/537.36"
        request.KeepAlive = True
        Dim encoding As ASCIIEncoding = New ASCIIEncoding()
        Dim byteArray As Byte() = encoding.GetBytes(reqString)
        ' ContentLength is the ASCII byte count, which equals the character count because
        ' ASCIIEncoding writes one byte per character.
        request.ContentLength = byteArray.Length
        Using reqStream As System.IO.Stream = request.GetRequestStream()
            reqStream.Write(byteArray, 0, byteArray.Length)
        End Using

        If IsDBNull(request) Then
            Throw New ArgumentNullException("request")
        End If
        Try
            Using resp = request.GetResponse()
                mStatusCode = CType(resp, System.Net.HttpWebResponse).StatusCode
                Using sr As New StreamReader(resp.GetResponseStream())
                    Try
                        mStrResponse = sr.ReadToEnd()
                    Catch ex As Exception

                    Finally
                        sr.Close()
                    End Try
                End Using
            End Using
        Catch webexc As WebException When webexc.Response Is Nothing
            ' A time-out or a failed connection has no response; it is reported as in
            ' PostRequest.
            mStrResponse = webexc.Message
            mStatusCode = profileErrors.ConnectionError
        Catch webexc As WebException
            ' Only WebExceptions that carry a response reach this point, because the filtered
            ' Catch above takes the rest. Other exception types are not caught here and propagate.
            mStatusCode = (TryCast(webexc.Response, HttpWebResponse)).StatusCode
            mResError = True
            Using stream = New StreamReader(webexc.Response.GetResponseStream())
                Try
                    mStrResponse = stream.ReadToEnd()
                Catch ex As Exception
                Finally
                    stream.Close()
                End Try
            End Using
        End Try

        Return mStrResponse

    End Function

    ''' <summary>
    ''' Sends a request with the given verb, GET by default, and no body, with a JSON content type.
    ''' Types are compared after ToUpper, so "og" and "OG" both get the Bearer headers. It returns
    ''' the response body or an error message.
    ''' </summary>
    Function methodRequestGet(lurl As String, Optional reqString As String = "",
                              Optional Utype As String = "", Optional lReqMethod As String = "GET") As String
        mStatusCode = 0
        Try
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            Dim postreq As HttpWebRequest = CType(WebRequest.Create(lurl), HttpWebRequest)

            postreq.Method = lReqMethod
            postreq.ContentType = "application/json"
            If Utype.ToUpper = "RETAILIO" Or Utype.ToUpper = "OG" Then
                postreq.Headers.Add("source", "api-client")
                postreq.Headers.Add("version", "1.0.0")
                postreq.Headers.Add("Authorization", "Bearer " & mToken)
            ElseIf Utype.ToUpper = "WN" Then
                postreq.ContentType = "application/json"
                postreq.Accept = "application/json"
            Else
                If Not mToken = "" Then
                    postreq.Headers.Add("Authorization", mToken)
                End If
            End If

            Using resp As System.Net.WebResponse = postreq.GetResponse()
                mStatusCode = CType(resp, System.Net.HttpWebResponse).StatusCode
                Using sr As New StreamReader(resp.GetResponseStream())
                    Try
                        mStrResponse = sr.ReadToEnd()
                    Catch ex As Exception
                    Finally
                        sr.Close()
                    End Try
                End Using
            End Using
        Catch webexc As WebException When webexc.Response Is Nothing
            ' A time-out or a failed connection has no response; it is reported as in
            ' PostRequest.
            mStrResponse = webexc.Message
            mStatusCode = profileErrors.ConnectionError
        Catch webexc As WebException
            ' On an HTTP error, the error body is returned directly. If reading the body fails,
            ' the previous mStrResponse is returned with the status code and the read error
            ' appended, for example "... Message : Status Code (500)" followed by the exception
            ' text.
            Dim httpResponse = TryCast(webexc.Response, HttpWebResponse)
            mStatusCode = httpResponse.StatusCode
            mResError = True
            Using stream = New StreamReader(webexc.Response.GetResponseStream())
                Try
                    mStrResponse = stream.ReadToEnd()
                    Return mStrResponse
                Catch ex As Exception
                    Return mStrResponse & " Message : Status Code (" & mStatusCode & ")" & ex.Message
                Finally
                    stream.Close()
                End Try
            End Using
        End Try
        Return mStrResponse
    End Function

    ''' <summary>
    ''' Accepts a server certificate only when the TLS handshake reported no policy errors. Load
    ''' assigns this method as ServicePointManager's process-wide callback.
    ''' </summary>
    Public Shared Function ValidateRemoteCertificate(
                            ByVal sender As Object,
                            ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
                            ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
                            ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean

        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Uses the same rule as ValidateRemoteCertificate: the result is True only for
    ''' SslPolicyErrors.None.
    ''' </summary>
    Public Shared Function ServerCertificateValidationCallback(
                      ByVal sender As Object,
                      ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
                      ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
                      ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean

        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
#Region "Designer_Events"

    ''' <summary>
    ''' Minimizing sends the form to the notification area: a notice is shown and the window is
    ''' hidden, so it leaves the taskbar. Any other window state hides NotifyIconAPI.
    ''' </summary>
    Private Sub frmExportData_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            ShowNotify(gAppName & " Minimized")
            Me.Hide()
        Else
            NotifyIconAPI.Visible = False
        End If
    End Sub

    Private Sub frmExportData_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Me.Activated
        ' When none of the service group boxes is visible, the form minimizes itself. It then
        ' calls the Resize handler directly so that the hide step also runs.
        If Gb_AIOCD.Visible = False AndAlso Gb_Retailio.Visible = False AndAlso Gb_WantedNote.Visible = False AndAlso
           Gb_ZOMEDS.Visible = False AndAlso Gb_MedsMart.Visible = False AndAlso Gb_OG.Visible =
           False AndAlso Gb_PHR.Visible = False AndAlso Gb_MEDIB.Visible = False AndAlso GB_Keimed.Visible = False And Gb_PROMPT.Visible =
            False And Gb_Medley.Visible = False Then
            Me.WindowState = FormWindowState.Minimized
            Me.frmExportData_Resize(sender, e)
        ElseIf Gb_ZOMEDS.Visible Then
            Me.txt_DistIDZO.Focus()
        ElseIf Gb_AIOCD.Visible Then
            Me.txt_devIDAI.Focus()
        ElseIf Gb_Retailio.Visible Then
            Me.txt_TokenRetailio.Focus()
        ElseIf Gb_MedsMart.Visible Then
            Me.txtStoreId_MedsMart.Focus()
        ElseIf GB_Keimed.Visible Then
            Me.txtURL_KEI.Focus()
        ElseIf Gb_Medley.Visible Then
            Me.txt_MedleyUrl.Focus()
        End If
    End Sub

    Private Sub frmExportData_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        lblUploadText.Text = ""
        ' DoEvents lets the cleared label repaint before the slower start-up work below runs.
        Application.DoEvents()
        ' The callback is installed before any request is made, so every HTTPS call in the process
        ' uses the certificate check above.
        ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateRemoteCertificate
        Try
            gAppName = Process.GetCurrentProcess().ProcessName
            Me.Text = gAppName
            ' The current process is included in this list, so a count above 1 means another copy
            ' is already running. Close does not end this method, so the remaining start-up steps
            ' still run.
            Dim objShellProgs As Process() = Process.GetProcessesByName(gAppName)
            If objShellProgs.Length > 1 Then
                Me.Close()
            End If
        Catch ex As Exception
        End Try

        If Not File.Exists(Application.StartupPath & "\ServerDetail.txt") Then
            ' The dialog is shown again and again until ServerDetail.txt exists, so the form
            ' cannot continue without it.
            Do While Not File.Exists(Application.StartupPath & "\ServerDetail.txt")
                ServerDetails.ShowDialog()
            Loop
        End If
        If Connect() Then
            ' Contains matches substrings, so a combined type string containing any listed code
            ' uses gInterval. The interval is gInterval minutes in milliseconds; for example, 5
            ' gives 5 * 60000 = 300000. Other types use 3600000, which is one hour. If Connect
            ' fails, mInterval is not set here.
            If gUserType.Contains("UPDSCM") Or gUserType.Contains("RETAILIO") Or gUserType.Contains("OG") _
                Or gUserType.Contains("PHR") Or gUserType.Contains("WN") Or gUserType.Contains("MEDIB") _
                Or gUserType.Contains("AIOCD") Then
                mInterval = gInterval * 60000
            Else
                mInterval = 3600000
            End If
        End If
        If Not gFromAccess Then
            ' Only the first row of control is read. The isnull turns a missing SaleScmByPer into
            ' 'N', and every value is upper-cased.
            mdr = gda.GetRecords("select isnull(SaleScmByPer,'N') as SaleScmByPer,BranchCode,compname1,KeimedCode from control")
            If mdr.HasRows Then
                mdr.Read()
                mBranchCode = mdr("BranchCode").ToString.ToUpper
                mBranchName = mdr("compname1").ToString.ToUpper
                mPartnerCode = mdr("KeimedCode").ToString.ToUpper
                mSaleScmByPer = mdr("SaleScmByPer").ToString.ToUpper
            End If
            mdr.Close()
            mdr = gda.GetRecords("select isnull(ScmFromItMst,'N') as ScmFromItMst from Infodesk")
            If mdr.HasRows Then
                mdr.Read()
                mScmFromItMst = mdr("ScmFromItMst").ToString.ToUpper
            End If
            mdr.Close()
            ' Both captions come from one query. TRADENAME takes its value from mValue and
            ' CENTRALSALEUNIT takes it from Str1.
            mdr = gda.GetRecords("select * from modulename where mCaption in('TRADENAME','CENTRALSALEUNIT')")
            While mdr.Read()
                If mdr("mCaption").ToString.ToUpper = "TRADENAME" Then
                    mTradename = mdr("mValue").ToString.ToUpper
                End If
                If mdr("mCaption").ToString.ToUpper = "CENTRALSALEUNIT" Then
                    mCentralSaleUnit = mdr("Str1").ToString.ToUpper
                End If
            End While
            mdr.Close()
        End If
        'Get Laptop Sync details
        mdr = gda.GetRecords("select * from TPSettings where TPName = 'WEBSYNC'")
        If mdr.HasRows Then
            mdr.Read()
            mLaptopSettings = mdr("WebSync")
        End If
        mdr.Close()
        mdr = gda.GetRecords("select * from TPSettings where TPName = 'WN'")
        If mdr.HasRows Then
            mdr.Read()
            mAdminDbName = mdr("AdminDbName")
        End If
        mdr.Close()
        ' An empty user type closes the form, although the lines that follow still run before the
        ' close takes effect.
        If gUserType = "" Then
            MessageBox.Show("User Name Can't be blank.", "DorreTra", MessageBoxButtons.OK)
            Me.Close()
        End If
        Me.Size = New Drawing.Size(649, 248)
        If gFromAccess Then
            CreateTable()
        End If
        CheckTpSettings()
    End Sub

    ''' <summary>
    ''' Starts the background sync only when the worker is idle, because calling RunWorkerAsync on a
    ''' busy worker would throw.
    ''' </summary>
    Private Sub btnSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSync.Click
        If BackgroundWorker1.IsBusy <> True Then
            BackgroundWorker1.RunWorkerAsync()
        Else
            ShowNotify("Background Process is Running.")
        End If
    End Sub

    Private Sub btnUploadAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnUploadAll.Click
        If BackgroundWorker1.IsBusy <> True Then
            Try
                Dim lSql As String
                ' Each enabled type removes its own letter from SyncMark in customer rows (slcd
                ' CL), and for some types in Master rows (slcd SM). It then sets its quantity
                ' column in ItemAPISync to -1. For example, with PHR a SyncMark of 'PWO' becomes
                ' 'WO'.
                If gUserType.ToUpper.Contains("PHR") Then
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'P','') where SyncMark like '%P%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update Master set SyncMark=REPLACE(isnull(SyncMark,''),'P','') where SyncMark like '%P%' and slcd='SM'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update ItemAPISync set QtyPHR=-1"
                    gda.InsertUpdateDeleteRecord(lSql)
                End If
                If gUserType.ToUpper.Contains("WN") Then
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'W','') where SyncMark like '%W%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update Master set SyncMark=REPLACE(isnull(SyncMark,''),'W','') where SyncMark like '%W%' and slcd='SM'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update ItemAPISync set QtyWN=-1"
                    gda.InsertUpdateDeleteRecord(lSql)
                End If
                If gUserType.ToUpper.Contains("OG") Then
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'O','') where SyncMark like '%O%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update Master set SyncMark=REPLACE(isnull(SyncMark,''),'O','') where SyncMark like '%O%' and slcd='SM'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update ItemAPISync set QtyOG=-1"
                    gda.InsertUpdateDeleteRecord(lSql)
                End If
                If gUserType.ToUpper.Contains("RETAILIO") Then
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'R','') where SyncMark like '%R%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update ItemAPISync set QtyRetailio=-1"
                    gda.InsertUpdateDeleteRecord(lSql)

                End If
                If gUserType.ToUpper.Contains("AIOCD") Then
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'A','') where SyncMark like '%A%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update ItemAPISync set QtyAIOCD=-1"
                    gda.InsertUpdateDeleteRecord(lSql)
                End If
                If gUserType.ToUpper.Contains("ZOMEDS") Then
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'Z','') where SyncMark like '%Z%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update ItemAPISync set QtyZOMEDS=-1"
                    gda.InsertUpdateDeleteRecord(lSql)
                End If
                If gUserType.ToUpper.Contains("MEDSMART") Then
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'M','') where SyncMark like '%M%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    ' MEDSMART marks its quantity column with NULL, while the other types use -1.
                    lSql = "Update ItemAPISync set QtyMedSmart=null"
                    gda.InsertUpdateDeleteRecord(lSql)
                End If
                If gUserType.ToUpper.Contains("PROMPT") Then
                    ' PROMPT strips the same letter 'P' as PHR, so either type also clears the
                    ' other's mark. PROMPT additionally sets the customer outstanding amounts to
                    ' -999.
                    lSql = "Update acm set SyncMark=REPLACE(isnull(SyncMark,''),'P','') where SyncMark like '%P%' and slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update Master set SyncMark=REPLACE(isnull(SyncMark,''),'P','') where SyncMark like '%P%' and slcd='SM'"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "Update ItemAPISync set QtyPROMPT=-1"
                    gda.InsertUpdateDeleteRecord(lSql)
                    lSql = "update Billost set OsAmtPROMPT=-999 where Slcd='CL'"
                    gda.InsertUpdateDeleteRecord(lSql)
                End If
                ' The worker starts only after every update has succeeded. If an update throws,
                ' the remaining updates are skipped, the worker does not start, and the message is
                ' written to ErrLogUpdateAll.txt.
                BackgroundWorker1.RunWorkerAsync()
            Catch ex As Exception
                CreateTextFile("ErrLogUpdateAll.txt", ex.Message)
            End Try
        Else
            ShowNotify("Background Process is Running.")
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnMinimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMinimize.Click
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub frmExportData_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles Me.Disposed
        ' Only the temporary tables for the AIOCD, ZOMEDS and RETAILIO types are dropped here. The
        ' drops must run before db is closed below.
        If gUserType.Contains("AIOCD") Then
            DropTable("zzTmpAIOCDCust")
            DropTable("zzTmpAIOCDItem")
            DropTable("zzTmpAIOCDStock")
            DropTable("zzTmpAIOCDSman")
            DropTable("zzTmpAIOCDDue")
            DropTable("zzTmpAIOCDSch")
        End If
        If gUserType.Contains("ZOMEDS") Then
            DropTable("zzTmpZOMEDSItem")
            DropTable("zzTmpZOMEDSCust")
            DropTable("zzTmpZOMEDSDue")

        End If

        If gUserType.Contains("RETAILIO") Then
            DropTable("zzTmpRETAILIOCust")
            DropTable("zzTmpRETAILIOItem")
            DropTable("zzTmpRetailioDue")
        End If
        If db.State = ConnectionState.Open Then
            db.Close()
        End If
        ' The worker is asked to cancel and is then disposed while the form shuts down.
        BackgroundWorker1.CancelAsync()
        BackgroundWorker1.Dispose()
        Me.Close()
    End Sub

#End Region
End Class
