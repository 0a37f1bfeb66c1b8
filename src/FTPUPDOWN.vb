' Moves files between an FTP server and local folders with FtpWebRequest and WebClient, using the
' module-level URL, user name and password, which callers must set first. DownloadFTPFolder lists
' a remote folder and passes each .txt name to DownloadFile, then to deletefile to remove the
' remote copy. It then mirrors gFilePath into DestinationPath. Each upload routine builds its
' target URL by appending a folder and a file name to FTPUrl. Every SSL branch sets the
' process-wide ServicePointManager certificate callback, so that setting stays in place for all
' later requests.
Imports System.IO
Imports System.Net
Imports System.Net.Security

Module FTPUPDOWN
#Region "Download Ftp Folder"

    ''' <summary>
    ''' Base address read by every method here; URLs are built by joining strings onto it, and no
    ''' separator is added between it and the folder name.
    ''' </summary>
    Public FTPUrl = ""
    Public FTPUsername = ""
    Public FTPPassword As String = ""
    ''' <summary>
    ''' Local folder that downloads are written to and that IsInsideFolder checks names against; it
    ''' must be set before any download.
    ''' </summary>
    Public gDownFilePath As String = ""
    Public Filename As String = ""
    Public SourcePath = ""
    Public DestinationPath As String = Application.StartupPath & "\ErrLog\OrdDetails"
    ''' <summary>
    ''' Any exception from the listing or the local copy ends the whole run, and only its message is
    ''' logged to ErrLogDownFTPFolder.txt; files handled before the failure stay downloaded and
    ''' deleted.
    ''' </summary>
    Public Sub DownloadFTPFolder(RootFolder As String, Optional EnableSsl As Boolean = False)

        If Not Directory.Exists(DestinationPath) Then
            Directory.CreateDirectory(DestinationPath)
        End If

        Dim sourceFTP As FtpWebRequest = CType(FtpWebRequest.Create(FTPUrl + RootFolder & "/"), FtpWebRequest)
        Try
            Dim sourceCredential As New NetworkCredential()
            sourceCredential.UserName = FTPUsername
            sourceCredential.Password = FTPPassword
            sourceFTP.Credentials = sourceCredential
            ' NLST returns bare names, one per line, and the loop below treats each line as a file
            ' name relative to RootFolder.
            sourceFTP.Method = "NLST"
            If EnableSsl = True Then
                sourceFTP.EnableSsl = True
                ' The certificate is accepted only when there are no policy errors; the callback
                ' is global, so it stays active for later requests in the process.
                ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors)
                                                                                                                      Return errors = SslPolicyErrors.None
                                                                                                                  End Function)
            End If

            Dim directoryFtpResponse As FtpWebResponse = DirectCast(sourceFTP.GetResponse(), FtpWebResponse)
            Dim LstDirectoryStream As Stream = directoryFtpResponse.GetResponseStream()
            Dim subListReader As StreamReader = New System.IO.StreamReader(LstDirectoryStream)
            While Not (subListReader.EndOfStream)
                Dim subFilename As String = subListReader.ReadLine

                Dim extension As String
                extension = Path.GetExtension(gDownFilePath + "\" & subFilename)
                ' Only .txt names, in any letter case, are handled, and only if their local path
                ' resolves inside gDownFilePath; a listed name such as ..\x.txt resolves outside
                ' and is skipped.
                If extension.ToUpper = ".TXT" AndAlso IsInsideFolder(gDownFilePath, gDownFilePath + "\" & subFilename) Then
                    ' The remote file is removed only after a successful download; if that delete
                    ' fails, the local copy is removed too.
                    If DownloadFile(subFilename, RootFolder, EnableSsl) AndAlso deletefile(FTPUrl + RootFolder, subFilename, EnableSsl) = False Then
                        File.Delete(gDownFilePath + "\" & subFilename)
                    End If
                End If
            End While


            ' Each subfolder of gFilePath is recreated under DestinationPath by swapping the path
            ' prefix text; the files are then copied across, overwriting existing copies.
            For Each folder As String In Directory.GetDirectories(gFilePath, "*", SearchOption.AllDirectories)
                Directory.CreateDirectory(folder.Replace(gFilePath, DestinationPath))
            Next

            For Each file_new As String In Directory.GetFiles(gFilePath, "*.*", SearchOption.AllDirectories)
                File.Copy(file_new, file_new.Replace(gFilePath, DestinationPath), True)
            Next


        Catch ex As Exception
            CreateTextFile("ErrLogDownFTPFolder.txt", ex.Message)

        Finally
            sourceFTP.Abort()
            GC.Collect()
            GC.WaitForFullGCComplete()
            GC.Collect()
            GC.WaitForFullGCComplete()

        End Try
    End Sub


    ''' <summary>
    ''' Saves one remote file into gDownFilePath under the same name, replacing any local file with
    ''' that name; any exception, including a server error, returns False instead of propagating.
    ''' </summary>
    Public Function DownloadFile(ByVal CurrFilename As String, ByVal RootFolder As String, Optional EnableSsl As Boolean = False) As Boolean
        Dim targetFTP As FtpWebRequest
        targetFTP = CType(WebRequest.Create(FTPUrl + RootFolder & "/" & CurrFilename), FtpWebRequest)
        targetFTP.Method = WebRequestMethods.Ftp.DownloadFile

        Dim NetCrede As New NetworkCredential
        NetCrede.UserName = FTPUsername
        NetCrede.Password = FTPPassword
        targetFTP.Credentials = NetCrede

        Try
            If EnableSsl = True Then
                targetFTP.EnableSsl = True
                ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors)
                                                                                                                      Return errors = SslPolicyErrors.None
                                                                                                                  End Function)
            End If

            ' Checked again here because other callers can pass any name; if the path escapes the
            ' folder, no request is sent.
            If Not IsInsideFolder(gDownFilePath, gDownFilePath + "\" & CurrFilename) Then
                Return False
            End If

            Dim response As FtpWebResponse = CType(targetFTP.GetResponse(), FtpWebResponse)
            Using responseStream As Stream = response.GetResponseStream(), reader As FileStream = File.Create(gDownFilePath + "\" & CurrFilename)

                ' New Byte(32768) has an upper bound of 32768, so it holds 32769 bytes; the loop
                ' stops after a Read returns 0, and that last Write writes nothing.
                Dim buffer As Byte() = New Byte(32768) {}
                Dim bytesRead As Integer = 1
                While (bytesRead > 0)
                    bytesRead = responseStream.Read(buffer, 0, buffer.Length)
                    reader.Write(buffer, 0, bytesRead)

                End While
            End Using
            response.Close()

            targetFTP.Abort()
            Return True
        Catch ex As Exception
            Return False
        Finally
            targetFTP.Abort()
            GC.Collect()
            GC.WaitForFullGCComplete()
            GC.Collect()
            GC.WaitForFullGCComplete()

        End Try
    End Function
#End Region

    ''' <summary>
    ''' Sends the FTP DELE command for sourcefilepath/lFilename. It returns True when the server
    ''' accepts the command and False on a WebException such as a missing file; other exceptions
    ''' propagate after Finally runs.
    ''' </summary>
    Public Function deletefile(sourcefilepath As String, ByVal lFilename As String, Optional EnableSsl As Boolean = False) As Boolean
        Dim ftp As FtpWebRequest = DirectCast(FtpWebRequest.Create(sourcefilepath + "/" + lFilename), FtpWebRequest)
        Try
            'Delete implemetation with FTPWebRequest
            Dim ftpCredential As New NetworkCredential()
            ftpCredential.UserName = FTPUsername
            ftpCredential.Password = FTPPassword
            ftp.Credentials = ftpCredential
            If EnableSsl = True Then
                ftp.EnableSsl = True
                ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors)
                                                                                                                      Return errors = SslPolicyErrors.None
                                                                                                                  End Function)
            End If

            ftp.Method = "DELE"
            Dim response As FtpWebResponse = DirectCast(ftp.GetResponse(), FtpWebResponse)
            Return True
        Catch ex1 As WebException
            Return False
        Finally
            ftp.Abort()
            GC.Collect()
            GC.WaitForFullGCComplete()
            GC.Collect()
            GC.WaitForFullGCComplete()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the remote copy first and ignores the result, so a missing file does not stop the
    ''' upload. Then reads the whole local file into memory and sends it. There is no Try, so
    ''' failures reach the caller as exceptions.
    ''' </summary>
    Public Function UploadFileToFTP(ByVal sourcefilepath As String, ByVal RootFolder As String, Optional EnableSsl As Boolean = False) As Boolean
        Dim fileContent As Byte()
        Dim targetFTP As FtpWebRequest
        Dim filename As String
        filename = System.IO.Path.GetFileName(sourcefilepath)
        Dim targetPath As String = FTPUrl & RootFolder
        deletefile(targetPath, filename, EnableSsl)

        targetFTP = CType(WebRequest.Create(targetPath + "/" + filename), FtpWebRequest)
        targetFTP.Credentials = New NetworkCredential(FTPUsername, FTPPassword)
        targetFTP.Method = WebRequestMethods.Ftp.UploadFile
        If EnableSsl = True Then
            targetFTP.EnableSsl = True
            ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors)
                                                                                                                  Return errors = SslPolicyErrors.None
                                                                                                              End Function)
        End If

        Dim fileStream As FileStream = System.IO.File.OpenRead(sourcefilepath)
        ' An upper bound of Length - 1 gives exactly Length bytes: a 1000-byte file gives indexes
        ' 0 to 999.
        fileContent = New Byte(fileStream.Length - 1) {}
        fileStream.Read(fileContent, 0, fileContent.Length)
        fileStream.Close()

        Using requestStream As Stream = targetFTP.GetRequestStream()
            requestStream.Write(fileContent, 0, fileContent.Length)
        End Using
        Return True
    End Function

    ''' <summary>
    ''' folderName sits directly between FTPUrl and the bare file name, so it needs its own trailing
    ''' slash; New Uri throws if the joined text is not a valid address.
    ''' </summary>
    Public Function UploadFtpFile(ByVal folderName As String, ByVal fileName As String, Optional EnableSsl As Boolean = False) As Boolean
        Dim filefullname As String = FTPUrl & folderName & System.IO.Path.GetFileName(fileName)
        Dim request As FtpWebRequest = TryCast(FtpWebRequest.Create(New Uri(filefullname)), FtpWebRequest)
        request.Method = WebRequestMethods.Ftp.UploadFile

        If EnableSsl = True Then
            request.EnableSsl = True
            ServicePointManager.ServerCertificateValidationCallback = New RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors)
                                                                                                                  Return errors = SslPolicyErrors.None
                                                                                                              End Function)
        End If

        request.UseBinary = True
        request.UsePassive = True
        request.KeepAlive = True
        ' Timeout is in milliseconds: 6000000 ms is 6000 seconds, or 100 minutes.
        request.Timeout = 6000000

        request.Credentials = New NetworkCredential(FTPUsername, FTPPassword)

        Using reader As FileStream = System.IO.File.OpenRead(fileName)
            Dim buffer As Byte() = New Byte(reader.Length - 1) {}
            reader.Read(buffer, 0, buffer.Length)
            reader.Close()
            Dim requestStream As Stream = request.GetRequestStream()
            requestStream.Write(buffer, 0, buffer.Length)
            requestStream.Flush()
            requestStream.Close()
        End Using
        Return True
    End Function

    ''' <summary>
    ''' WebClient picks FTP from the URL scheme. The certificate callback is set even without SSL,
    ''' and failures surface as exceptions, so True means the upload completed.
    ''' </summary>
    Public Function UploadFile_FTPWebClient(ByVal folderName As String, ByVal fileName As String) As Boolean
        Dim file As String = System.IO.Path.GetFileName(fileName)
        Dim uploadFile As String = FTPUrl & folderName & file
        ServicePointManager.ServerCertificateValidationCallback =
    New System.Net.Security.RemoteCertificateValidationCallback(Function(sender, certificate, chain, errors)
                                                                    Return errors = SslPolicyErrors.None
                                                                End Function)

        Dim client As New WebClient()
        client.Credentials = New System.Net.NetworkCredential(FTPUsername, FTPPassword)
        client.UploadFile(uploadFile, fileName)
        Return True
    End Function

#Region "Common Functions"
    ''' <summary>
    ''' GetFullPath collapses .. segments before comparing. For example, base C:\Down becomes
    ''' C:\Down\, and candidate C:\Down\..\a.txt becomes C:\a.txt, which fails the prefix test. The
    ''' added backslash stops C:\Downloads from matching. The candidate must be longer than the
    ''' base, so the folder itself is rejected, and path errors return False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Try
            Dim basePath As String = Path.GetFullPath(baseFolder + "\")
            Dim fullPath As String = Path.GetFullPath(candidate)
            Return fullPath.Length > basePath.Length AndAlso fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Overwrites the target with lErrMessage. A bare file name has no directory part, so it is
    ''' written under the ErrLog folder beside the executable.
    ''' </summary>
    Private Sub CreateTextFile(ByVal lFileName As String, ByVal lErrMessage As String)
        Dim errPath As String
        errPath = My.Application.Info.DirectoryPath & "\ErrLog\"
        If Not Directory.Exists(errPath) Then
            Directory.CreateDirectory(errPath + Path.GetDirectoryName(lFileName))
        ElseIf Not Directory.Exists(Path.GetDirectoryName(lFileName)) And Not Path.GetDirectoryName(lFileName).Trim = "" Then
            Directory.CreateDirectory(Path.GetDirectoryName(lFileName))
        End If
        If Path.GetDirectoryName(lFileName).ToLower <> errPath.ToLower And Not Path.GetDirectoryName(lFileName).ToLower.Trim = "" Then
            Call File.WriteAllText(lFileName, lErrMessage)
        Else
            Call File.WriteAllText(errPath + lFileName, lErrMessage)
        End If
    End Sub

#End Region
End Module
