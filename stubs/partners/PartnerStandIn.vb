' Stand-in for the partner web services (and the connectivity check's web site). The program
' reaches it as its HTTP proxy (http_proxy=http://127.0.0.1:PORT), so every partner host lands here.
' It checks each call against the account file it is given (Name=Value lines, see accounts.txt),
' decodes the body as the service would, stores every received record as a JSON line in
' <data>/<PARTNER>/<endpoint>.jsonl and answers what the program parses.
' Usage: mono PartnerStandIn.exe PORT ACCOUNTFILE DATAFOLDER
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module PartnerStandIn
    Private mAccounts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private mDataFolder As String
    Private ReadOnly mLock As New Object

    Sub Main(ByVal args As String())
        For Each lLine As String In File.ReadAllLines(args(1))
            If lLine.Contains("=") AndAlso Not lLine.StartsWith("#") Then mAccounts(lLine.Substring(0, lLine.IndexOf("="))) = lLine.Substring(lLine.IndexOf("=") + 1)
        Next
        mDataFolder = args(2)
        Dim lListener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        lListener.Start()
        Console.WriteLine("Partner stand-in listening on 127.0.0.1:" & args(0))
        While True
            Dim lClient As TcpClient = lListener.AcceptTcpClient()
            ThreadPool.QueueUserWorkItem(AddressOf Serve, lClient)
        End While
    End Sub

#Region "HTTP"
    Private Class Request
        Public Method As String
        Public Url As Uri
        Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Body As String = ""

        Public Function Query(ByVal lName As String) As String
            For Each lPart As String In Url.Query.TrimStart("?"c).Split("&"c)
                If lPart.StartsWith(lName & "=", StringComparison.OrdinalIgnoreCase) Then Return Uri.UnescapeDataString(lPart.Substring(lName.Length + 1))
            Next
            Return Nothing
        End Function

        Public Function Header(ByVal lName As String) As String
            Return If(Headers.ContainsKey(lName), Headers(lName), Nothing)
        End Function
    End Class

    Private Sub Serve(ByVal lState As Object)
        Using lClient As TcpClient = lState
            Dim lStream As NetworkStream = lClient.GetStream()
            Dim lRequest As New Request
            Dim lHead As String = ReadHead(lStream)
            Dim lLines As String() = lHead.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            lRequest.Method = lLines(0).Split(" "c)(0)
            For Each lLine As String In lLines.Skip(1)
                lRequest.Headers(lLine.Substring(0, lLine.IndexOf(":"))) = lLine.Substring(lLine.IndexOf(":") + 1).Trim
            Next
            Dim lTarget As String = lLines(0).Split(" "c)(1)
            lRequest.Url = New Uri(If(lTarget.StartsWith("/"), "http://" & lRequest.Header("Host") & lTarget, lTarget))
            If If(lRequest.Header("Expect"), "").ToLower = "100-continue" Then WriteText(lStream, "HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            Dim lLength As Integer = CInt(Val(If(lRequest.Header("Content-Length"), "0")))
            Dim lBody(lLength - 1) As Byte
            Dim lRead As Integer = 0
            While lRead < lLength
                lRead += lStream.Read(lBody, lRead, lLength - lRead)
            End While
            lRequest.Body = Encoding.UTF8.GetString(lBody)
            Dim lStatus As Integer = 200
            Dim lAnswer As String
            Try
                lAnswer = Handle(lRequest, lStatus)
            Catch ex As Exception
                lStatus = 400
                lAnswer = JsonConvert.SerializeObject(New With {.message = ex.Message})
            End Try
            Console.WriteLine("{0} {1} -> {2}", lRequest.Method, lRequest.Url, lStatus)
            Dim lBytes As Byte() = Encoding.UTF8.GetBytes(lAnswer)
            WriteText(lStream, String.Format("HTTP/1.1 {0} {1}{2}Content-Type: application/json{2}Content-Length: {3}{2}Connection: close{2}{2}", lStatus, If(lStatus < 400, "OK", "Error"), vbCrLf, lBytes.Length))
            lStream.Write(lBytes, 0, lBytes.Length)
        End Using
    End Sub

    Private Function ReadHead(ByVal lStream As NetworkStream) As String
        Dim lHead As New StringBuilder
        While Not lHead.ToString.EndsWith(vbCrLf & vbCrLf)
            Dim b As Integer = lStream.ReadByte()
            If b < 0 Then Exit While
            lHead.Append(ChrW(b))
        End While
        Return lHead.ToString
    End Function

    Private Sub WriteText(ByVal lStream As NetworkStream, ByVal lText As String)
        Dim lBytes As Byte() = Encoding.ASCII.GetBytes(lText)
        lStream.Write(lBytes, 0, lBytes.Length)
    End Sub
#End Region

#Region "Services"
    ''' <summary>Finds the service by host and path, checks the caller and stores what it sent.</summary>
    Private Function Handle(ByVal r As Request, ByRef lStatus As Integer) As String
        Dim lPath As String = r.Url.AbsolutePath
        If r.Url.Host = "www.google.com" Then Return "{}"
        If lPath.EndsWith("/api/integrations/distributor-integration/updateData") Then
            If r.Header("Authorization") <> "Bearer " & Account("RETAILIO.Token") Then Return Refuse(lStatus)
            Return Received("RETAILIO", r.Query("type"), Json(r.Body)("data"))
        End If
        If lPath.StartsWith("/api/SmartUploads/") Then
            If r.Query("DeveloperID") <> Account("AIOCD.DeveloperID") OrElse r.Query("UserID") <> Account("AIOCD.UserID") OrElse r.Query("Password") <> Account("AIOCD.Password") Then Return Refuse(lStatus)
            Return Received("AIOCD", lPath.Substring(18), Rows(Inflate(Convert.FromBase64String(Json(r.Body)("Content").ToString))))
        End If
        If lPath.EndsWith("/auth/local") Then
            Dim lLogin As JToken = Json(r.Body)
            If lLogin("email").ToString <> Account("OG.Email") OrElse lLogin("password").ToString <> Account("OG.Password") Then Return Refuse(lStatus)
            Return JsonConvert.SerializeObject(New With {.token = Issue("OG")})
        End If
        If lPath.Contains("/api/usermasters/me") OrElse lPath.Contains("/api/ERP_Services/") Then
            If r.Header("Authorization") <> "Bearer " & Issued("OG") Then Return Refuse(lStatus)
            If lPath.Contains("/api/usermasters/me") Then Return "{""ClientID"":" & Account("OG.ClientID") & "}"
            Return Received("OG", lPath.Substring(lPath.LastIndexOf("/") + 1), Records(Json(r.Body)))
        End If
        If r.Header("BILLINGSOFTWAREAPIKEY") IsNot Nothing Then
            If r.Header("BILLINGSOFTWAREAPIKEY") <> Account("PHR.Token") OrElse r.Header("DISTRIBUTORAPIKEY") <> Account("PHR.ApiKey") Then
                lStatus = 401
                Return "{""StatusCode"":401,""Message"":""Unauthorized""}"
            End If
            Dim lCount As Integer = Records(Json(r.Body)).Count
            Received("PHR", lPath.Substring(lPath.LastIndexOf("/") + 1), Records(Json(r.Body)))
            Return "{""StatusCode"":200,""Message"":""" & lCount & " records received""}"
        End If
        If lPath.EndsWith("/productInventory") Then
            If r.Header("x-auth-token") <> Account("MEDIB.AuthToken") Then Return Refuse(lStatus)
            Return Received("MEDIB", "productInventory", Records(Json(r.Body)))
        End If
        If lPath.EndsWith("/oauth/token") Then
            If r.Query("username") <> Account("WN.Username") OrElse r.Query("password") <> Account("WN.Password") OrElse r.Query("client_id") <> Account("WN.ClientId") OrElse r.Query("client_secret") <> Account("WN.ClientSecret") OrElse r.Query("grant_type") <> "password" Then
                lStatus = 401
                Return "{""error"":""invalid_grant""}"
            End If
            Return JsonConvert.SerializeObject(New With {.access_token = Issue("WN"), .token_type = "bearer"})
        End If
        If r.Url.Host = "pilsearch.com" AndAlso lPath.StartsWith("/InComing-API/api/") Then
            Dim lParts As String() = lPath.Split("/"c)
            If r.Query("access_token") <> Issued("WN") OrElse lParts(4) <> Account("WN.Username") Then Return Refuse(lStatus)
            Return Received("WN", lParts(3), Records(Json(r.Body)))
        End If
        If lPath.Contains("/api/v2/Sync/") Then
            If r.Query("Username") <> Account("PROMPT.Username") OrElse r.Query("Userkey") <> Account("PROMPT.UserKey") OrElse r.Header("Authorization") <> Account("PROMPT.UserKey") Then Return Refuse(lStatus)
            Return Received("PROMPT", lPath.Substring(lPath.LastIndexOf("/") + 1), Records(Json(r.Body)))
        End If
        If {"/SyncCustomer", "/SyncProduct", "/SyncSalesman", "/syncoutstandingDetails"}.Any(Function(e) lPath.EndsWith(e)) Then
            If r.Query("key") <> Account("KEIMD.Key") Then Return Refuse(lStatus)
            Return Received("KEIMD", lPath.Substring(lPath.LastIndexOf("/") + 1), Records(Json(r.Body)))
        End If
        If lPath.Contains("/order/integration/es/") Then
            Dim lBody As JToken = Json(r.Body)
            If lBody("MedleyId").ToString <> Account("MEDLEY.Id") Then Return Refuse(lStatus)
            Return Received("MEDLEY", lPath.TrimEnd("/"c).Substring(lPath.TrimEnd("/"c).LastIndexOf("/") + 1), Records(lBody))
        End If
        If r.Body.StartsWith("did=") Then
            Dim lForm As Dictionary(Of String, String) = Form(r.Body)
            Dim lField As String = lForm.Keys.First(Function(k) k <> "did")
            If lForm("did") <> Account("ZOMEDS.did") OrElse r.Header("Authorization") <> Account("ZOMEDS." & lField) Then Return Refuse(lStatus)
            Return Received("ZOMEDS", lField, CType(Json(lForm(lField)).First, JProperty).Value)
        End If
        lStatus = 404
        Return "{""message"":""Not found""}"
    End Function

    ''' <summary>Parses JSON keeping numbers and dates as they were sent.</summary>
    Private Function Json(ByVal lText As String) As JToken
        Return JsonConvert.DeserializeObject(Of JToken)(lText, New JsonSerializerSettings With {.FloatParseHandling = FloatParseHandling.Decimal, .DateParseHandling = DateParseHandling.None})
    End Function

    ''' <summary>A new token for the partner's account; only the latest one is honoured.</summary>
    Private Function Issue(ByVal lPartner As String) As String
        SyncLock mLock
            mAccounts(lPartner & ".IssuedToken") = lPartner.ToLower & "-" & Guid.NewGuid.ToString("N")
            Return mAccounts(lPartner & ".IssuedToken")
        End SyncLock
    End Function

    Private Function Issued(ByVal lPartner As String) As String
        SyncLock mLock
            Return Account(lPartner & ".IssuedToken")
        End SyncLock
    End Function

    ''' <summary>The records of a body: the array itself, or the object's first array.</summary>
    Private Function Records(ByVal lBody As JToken) As JToken
        If TypeOf lBody Is JArray Then Return lBody
        Return CType(lBody, JObject).Properties.First(Function(p) TypeOf p.Value Is JArray).Value
    End Function

    Private Function Account(ByVal lName As String) As String
        Return If(mAccounts.ContainsKey(lName), mAccounts(lName), ChrW(0))
    End Function

    Private Function Refuse(ByRef lStatus As Integer) As String
        lStatus = 401
        Return "{""message"":""Unauthorized""}"
    End Function

    ''' <summary>Raw deflate data, as AIOCD's bodies carry it, inflated to ASCII text.</summary>
    Private Function Inflate(ByVal lData As Byte()) As String
        Using lStream As New Compression.DeflateStream(New MemoryStream(lData), Compression.CompressionMode.Decompress), lText As New MemoryStream
            lStream.CopyTo(lText)
            Return Encoding.ASCII.GetString(lText.ToArray())
        End Using
    End Function

    ''' <summary>'|' separated lines under a header line, as records keyed by the header.</summary>
    Private Function Rows(ByVal lText As String) As JArray
        Dim lLines As String() = lText.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
        Dim lHeader As String() = lLines(0).Split("|"c)
        Dim lRows As New JArray
        For Each lLine As String In lLines.Skip(1)
            Dim lFields As String() = lLine.Split("|"c)
            lRows.Add(New JObject(lHeader.Select(Function(h, i) New JProperty(h, lFields(i)))))
        Next
        Return lRows
    End Function

    ''' <summary>An unencoded form body: fields split at '&', each at its first '='.</summary>
    Private Function Form(ByVal lBody As String) As Dictionary(Of String, String)
        Dim lFields As New Dictionary(Of String, String)
        For Each lPart As String In lBody.Split("&"c)
            lFields(lPart.Substring(0, lPart.IndexOf("="))) = lPart.Substring(lPart.IndexOf("=") + 1)
        Next
        Return lFields
    End Function

    ''' <summary>Appends each record to the partner's endpoint file and answers with the count.</summary>
    Private Function Received(ByVal lPartner As String, ByVal lEndpoint As String, ByVal lRecords As JToken) As String
        Dim lList As List(Of JToken) = If(TypeOf lRecords Is JArray, lRecords.ToList(), New List(Of JToken) From {lRecords})
        SyncLock mLock
            Directory.CreateDirectory(Path.Combine(mDataFolder, lPartner))
            File.AppendAllLines(Path.Combine(mDataFolder, lPartner, lEndpoint & ".jsonl"), lList.Select(Function(t) t.ToString(Formatting.None)))
        End SyncLock
        Return JsonConvert.SerializeObject(New With {.success = True, .received = lList.Count})
    End Function
#End Region
End Module
