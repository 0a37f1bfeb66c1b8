' Picks which trading partner's settings panel to show, or starts background synchronisation when
' every configured partner already has settings rows, and supplies helpers used around that work:
' connectivity checks, HTTP status classification, DataTable-to-JSON conversion, error-file
' logging, tray notifications, a startup registry entry, a scheme refresh on item data and log
' cleanup. CheckTpSettings walks the comma-separated gUserType list, queries tpsettings for each
' partner and either lays out one panel and stops, or calls Switch and starts TimerAPI. Errors
' from several routines go through CreateTextFile into the ErrLog folder, which DeleteOldLogFiles
' later empties of files older than today.
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports System.Net
Imports System.Net.NetworkInformation

Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

#Region "PHR Setting"
    ''' <summary>
    ''' Each layout routine here follows one pattern: it shows a partner group box plus the shared
    ''' Save/Exit strip, sizes both to the same width, and places the strip just under the panel.
    ''' Here the panel spans y 0 to 151 and the strip starts at 148, so they overlap by 3 pixels.
    ''' CheckTpSettings hides every panel first, so only the one shown here stays visible.
    ''' </summary>
    Private Sub PHRSettings()
        Gb_PHR.Visible = True
        Gb_SettingCtrl.Visible = True
        Gb_PHR.Width = 424
        Gb_PHR.Height = 151
        Gb_SettingCtrl.Width = 424
        Gb_SettingCtrl.Height = 47
        Gb_PHR.Location = New Point(70, 0)
        Gb_SettingCtrl.Location = New Point(70, 148)
        btn_SaveSettings.Location = New Point(156, 11)
        btn_exitSettings.Location = New Point(213, 11)
    End Sub
#End Region

#Region "MEDIB Setting"
    ''' <summary>
    ''' Same geometry as the PHR layout: a 424-wide panel at x 70 with the strip at y 148.
    ''' </summary>
    Private Sub MEDIBSettings()
        Gb_MEDIB.Visible = True
        Gb_SettingCtrl.Visible = True
        Gb_MEDIB.Width = 424
        Gb_MEDIB.Height = 151
        Gb_SettingCtrl.Width = 424
        Gb_SettingCtrl.Height = 47
        Gb_MEDIB.Location = New Point(70, 0)
        Gb_SettingCtrl.Location = New Point(70, 148)
        btn_SaveSettings.Location = New Point(156, 11)
        btn_exitSettings.Location = New Point(213, 11)
    End Sub
#End Region

#Region "AIOCD Setting"
    ''' <summary>
    ''' Same 424 by 151 geometry and strip position as the PHR and MEDIB layouts.
    ''' </summary>
    Private Sub AIOCDSettings()

        Gb_SettingCtrl.Visible = True
        Gb_AIOCD.Visible = True
        Gb_AIOCD.Width = 424
        Gb_AIOCD.Height = 151
        Gb_SettingCtrl.Width = 424
        Gb_SettingCtrl.Height = 47
        Gb_AIOCD.Location = New Point(70, 0)
        Gb_SettingCtrl.Location = New Point(70, 148)
        btn_SaveSettings.Location = New Point(156, 11)
        btn_exitSettings.Location = New Point(213, 11)

    End Sub
#End Region

#Region "Retailio Setting"
    ''' <summary>
    ''' Same geometry as the AIOCD layout. CheckTpSettings sets the less-percent panel's visibility
    ''' before calling this.
    ''' </summary>
    Private Sub RetailioSettings()
        Gb_SettingCtrl.Visible = True
        Gb_Retailio.Visible = True
        Gb_Retailio.Width = 424
        Gb_Retailio.Height = 151
        Gb_SettingCtrl.Width = 424
        Gb_SettingCtrl.Height = 47
        Gb_Retailio.Location = New Point(70, 0)
        Gb_SettingCtrl.Location = New Point(70, 148)
        btn_SaveSettings.Location = New Point(156, 11)
        btn_exitSettings.Location = New Point(213, 11)
    End Sub
#End Region

#Region "OG Setting"
    ''' <summary>
    ''' Same 424 by 151 layout at x 70 as the other small partner panels.
    ''' </summary>
    Private Sub OGSettings()
        Gb_OG.Visible = True
        Gb_SettingCtrl.Visible = True
        Gb_OG.Width = 424
        Gb_OG.Height = 151
        Gb_SettingCtrl.Width = 424
        Gb_SettingCtrl.Height = 47
        Gb_OG.Location = New Point(70, 0)
        Gb_SettingCtrl.Location = New Point(70, 148)
        btn_SaveSettings.Location = New Point(156, 11)
        btn_exitSettings.Location = New Point(213, 11)
    End Sub
#End Region

#Region "Zomeds Setting"
    ''' <summary>
    ''' Wider than the others at 579 and placed near the left edge at x 4. The panel ends at y 156
    ''' and the strip starts at 152, so the buttons move right to 238 and 295 to stay centred in the
    ''' wider strip.
    ''' </summary>
    Private Sub ZomedsSettings()
        Gb_SettingCtrl.Visible = True
        Gb_ZOMEDS.Visible = True
        Gb_ZOMEDS.Width = 579
        Gb_ZOMEDS.Height = 153
        Gb_SettingCtrl.Width = 579
        Gb_SettingCtrl.Height = 47
        Gb_ZOMEDS.Location = New Point(4, 3)
        Gb_SettingCtrl.Location = New Point(4, 152)
        btn_SaveSettings.Location = New Point(238, 11)
        btn_exitSettings.Location = New Point(295, 11)
    End Sub
#End Region

#Region "WantedNote Setting"
    ''' <summary>
    ''' Taller panel of 178. The strip sits at y 176 and is 418 wide against the panel's 416.
    ''' </summary>
    Private Sub WantedNote()
        Gb_WantedNote.Visible = True
        Gb_SettingCtrl.Visible = True
        Gb_WantedNote.Width = 416
        Gb_WantedNote.Height = 178
        Gb_SettingCtrl.Width = 418
        Gb_SettingCtrl.Height = 47
        Gb_WantedNote.Location = New Point(70, 0)
        Gb_SettingCtrl.Location = New Point(70, 176)
        btn_SaveSettings.Location = New Point(156, 11)
        btn_exitSettings.Location = New Point(213, 11)
    End Sub
#End Region

#Region "MedsMart Setting"
    ''' <summary>
    ''' This is the only layout that also resizes the form itself, to 649 by 248, so that the
    ''' 442-wide panel at x 112 fits.
    ''' </summary>
    Private Sub MedsMartSettings()
        Gb_MedsMart.Visible = True
        Gb_SettingCtrl.Visible = True
        Me.Width = 649
        Me.Height = 248
        Gb_MedsMart.Width = 442
        Gb_MedsMart.Height = 161
        Gb_SettingCtrl.Width = 442
        Gb_SettingCtrl.Height = 48
        Gb_MedsMart.Location = New Point(112, 2)
        Gb_SettingCtrl.Location = New Point(112, 156)
        btn_SaveSettings.Location = New Point(169, 11)
        btn_exitSettings.Location = New Point(226, 11)
    End Sub
#End Region

#Region "PROMPT Setting"
    ''' <summary>
    ''' Same tall 178 layout as WantedNote, but the panel and strip share a width of 431.
    ''' </summary>
    Private Sub PROMPT()
        Gb_PROMPT.Visible = True
        Gb_SettingCtrl.Visible = True
        Gb_PROMPT.Width = 431
        Gb_PROMPT.Height = 178
        Gb_SettingCtrl.Width = 431
        Gb_SettingCtrl.Height = 47
        Gb_PROMPT.Location = New Point(70, 0)
        Gb_SettingCtrl.Location = New Point(70, 176)
        btn_SaveSettings.Location = New Point(156, 11)
        btn_exitSettings.Location = New Point(213, 11)
    End Sub
#End Region

#Region "KEIMED Setting"
    ''' <summary>
    ''' The panel runs from y 0 to 158 while the strip starts at 150, an 8 pixel overlap. Buttons
    ''' sit at 169 and 226, as in the MedsMart layout.
    ''' </summary>
    Private Sub KeimedSettings()

        Gb_SettingCtrl.Visible = True
        GB_Keimed.Visible = True
        GB_Keimed.Width = 445
        GB_Keimed.Height = 158
        Gb_SettingCtrl.Width = 445
        Gb_SettingCtrl.Height = 47
        GB_Keimed.Location = New Point(109, 0)
        Gb_SettingCtrl.Location = New Point(109, 150)
        btn_SaveSettings.Location = New Point(169, 11)
        btn_exitSettings.Location = New Point(226, 11)
    End Sub
#End Region

#Region "MEDLEY Setting"
    ''' <summary>
    ''' Identical geometry to the Keimed layout.
    ''' </summary>
    Private Sub MedleySettings()
        Gb_SettingCtrl.Visible = True
        Gb_Medley.Visible = True
        Gb_Medley.Width = 445
        Gb_Medley.Height = 158
        Gb_SettingCtrl.Width = 445
        Gb_SettingCtrl.Height = 47
        Gb_Medley.Location = New Point(109, 0)
        Gb_SettingCtrl.Location = New Point(109, 150)
        btn_SaveSettings.Location = New Point(169, 11)
        btn_exitSettings.Location = New Point(226, 11)
    End Sub
#End Region
    ''' <summary>
    ''' Hides every partner panel and disables Upload All first, so at most one panel ends up
    ''' visible. The first partner with no tpsettings rows wins: its panel is shown, the background
    ''' worker is asked to cancel and the loop stops. When every partner has rows, sync is started
    ''' instead.
    ''' </summary>
    Private Sub CheckTpSettings()
        Dim DR As OleDbDataReader
        Dim lCanSync As Boolean = False
        Dim IsCloudSaleUnit As Boolean = False
        Gb_SettingCtrl.Visible = False
        Gb_AIOCD.Visible = False
        Gb_Retailio.Visible = False
        Gb_ZOMEDS.Visible = False
        Gb_OG.Visible = False
        Gb_PHR.Visible = False
        Gb_MEDIB.Visible = False
        Gb_WantedNote.Visible = False
        Gb_MedsMart.Visible = False
        Gb_PROMPT.Visible = False
        GB_Keimed.Visible = False
        Gb_Medley.Visible = False
        btnUploadAll.Enabled = False


        ' The single value UPDSCM skips all tpsettings lookups and goes straight to sync. The
        ' comparison is on the whole string, so it only matches when UPDSCM is the sole entry.
        If gUserType.ToUpper = "UPDSCM" Then
            lCanSync = True
        Else
            For Each tp As String In gUserType.Split(",")
                Try
                    If tp.ToUpper = "FTP" Then
                        Continue For
                    End If
                    If tp.ToUpper = "ZOMEDS" Then
                        ' ZOMEDS needs three exact TPName rows. Every other partner uses a
                        ' substring LIKE match with single quotes doubled, so AIOCD matches any
                        ' TPName containing that text.
                        DR = gda.ExecuteDataReader("select * from tpsettings where TPName in ('ZOMEDSInventory','ZOMEDSCustomer','ZOMEDSDuelist') ")
                    Else
                        DR = gda.ExecuteDataReader("select * from tpsettings where TPName like '%" + tp.Replace("'", "''") + "%'")
                    End If
                    IsCloudSaleUnit = False
                    If DR.HasRows = False Then
                        DR.Close()
                        BackgroundWorker1.CancelAsync()
                        lCanSync = False
                        ' A non-empty mCentralSaleUnit marks a cloud sale unit. The flag only
                        ' affects the less-percent panels of Retailio and WN.
                        If mCentralSaleUnit <> "" Then
                            IsCloudSaleUnit = True
                        End If
                        If tp.ToUpper = "AIOCD" Then
                            AIOCDSettings()
                        ElseIf tp.ToUpper = "RETAILIO" Then
                            LessPerPanel_Retailio.Visible = IsCloudSaleUnit
                            RetailioSettings()
                        ElseIf tp.ToUpper = "ZOMEDS" Then
                            ZomedsSettings()
                        ElseIf tp.ToUpper = "OG" Then
                            OGSettings()
                        ElseIf tp.ToUpper = "PHR" Then
                            PHRSettings()
                        ElseIf tp.ToUpper = "MEDIB" Then
                            MEDIBSettings()
                        ElseIf tp.ToUpper = "WN" Then
                            lessPerPanel_WN.Visible = IsCloudSaleUnit
                            WantedNote()
                        ElseIf tp.ToUpper = "MEDSMART" Then
                            MedsMartSettings()
                        ElseIf tp.ToUpper = "PROMPT" Then
                            PROMPT()
                        ElseIf tp.ToUpper = "KEIMD" Then
                            KeimedSettings()

                        ElseIf tp.ToUpper = "MEDLEY" Then
                            MedleySettings()

                        End If
                        ' Lets pending window messages run before the form is shown, restored from
                        ' minimised and raised, so the user sees the settings panel.
                        Application.DoEvents()
                        Me.Show()
                        Me.WindowState = FormWindowState.Normal
                        Me.BringToFront()
                        Exit For
                    End If
                    ' lCanSync ends up reflecting the last partner processed. An exception leaves it
                    ' at its previous value, so an error on the first partner keeps sync from
                    ' starting.
                    DR.Close()
                    lCanSync = True

                Catch ex As Exception
                    CreateTextFile("Errlog_" + tp + ".txt", ex.Message)
                End Try
            Next
        End If


        ' When sync is allowed, the API timer first fires after 5000 ms. Setting
        ' CheckForIllegalCrossThreadCalls to False turns off the Windows Forms check that throws
        ' when controls are touched from another thread.
        If lCanSync Then
            Switch(True, "")
            ShowNotify("Connection Established for Synchronization ! ")
            TimerAPI.Interval = 5000
            TimerAPI.Start()
            CheckForIllegalCrossThreadCalls = False
        End If

    End Sub

    ''' <summary>
    ''' An HTTP read of the Google home page counts as online. Any exception, including DNS or proxy
    ''' failures, falls back to a ping rather than returning False directly.
    ''' </summary>
    Public Function CheckForInternetConnection() As Boolean
        Try
            Using client = New WebClient()
                Using stream = client.OpenRead("http://www.google.com")
                    Return True
                End Using
            End Using
        Catch
            Return CheckInternetPing()
        End Try
    End Function
    ''' <summary>
    ''' Sends one ping with a 32-byte buffer and a 1000 ms timeout. Only a Success status returns
    ''' True, and any exception, such as a failed name lookup, returns False.
    ''' </summary>
    Public Function CheckInternetPing() As Boolean
        Try
            Dim ping As New Ping
            Dim hostname As String = "google.com"
            Dim buffer As Byte() = New Byte(31) {}
            Dim timeout As Integer = 1000
            Dim pingoptions As New PingOptions
            Dim pingreply As PingReply = ping.Send(hostname, timeout, buffer, pingoptions)

            Return (pingreply.Status = IPStatus.Success)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Classifies mStatusCode as an error for any code of 400 or above. The explicit list covers
    ''' 400 itself, and the Is &gt; 400 case covers the rest. For example, 500 and 412 give True,
    ''' while 200 and 399 give False.
    ''' </summary>
    Function CheckStatusErr() As Boolean
        Select Case mStatusCode
            Case 400, 401, 403, 404, 405, 412
                Return True
            Case Is > 400
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Turns each row into a dictionary keyed by column name, then serializes the list as a JSON
    ''' array of objects. For example, columns Code and Qty with two rows give
    ''' [{"Code":…,"Qty":…},{…}], and an empty table gives [].
    ''' </summary>
    Function ConvertToJSON(ByVal dt As DataTable) As String
        Dim lRows As List(Of Dictionary(Of String, Object)) = dt.AsEnumerable.[Select](Function(dr) dt.Columns.Cast(Of DataColumn).[Select](Function(col) New With {.Column = col.ColumnName, .Value = dr(col)}).ToDictionary(Function(ex) ex.[Column], Function(ex) ex.Value)).ToList()
        Dim lSerializer As New System.Web.Script.Serialization.JavaScriptSerializer()
        Return lSerializer.Serialize(lRows)
    End Function

    ''' <summary>
    ''' lFileName may be a bare name, which is written under the ErrLog folder next to the
    ''' executable, or a path, which is written where it points. WriteAllText replaces any earlier
    ''' content rather than appending.
    ''' </summary>
    Sub CreateTextFile(ByVal lFileName As String, ByVal lErrMessage As String, Optional ByVal lWN_OS As Boolean = False)
        Dim lFolderPath As String = My.Application.Info.DirectoryPath + "\ErrLog\"
        ' For a bare name, GetDirectoryName returns an empty string, so the first branch just
        ' creates ErrLog. The second branch creates a path's own directory once ErrLog already
        ' exists.
        If Directory.Exists(lFolderPath) = False Then
            Directory.CreateDirectory(lFolderPath + Path.GetDirectoryName(lFileName))
        ElseIf Directory.Exists(Path.GetDirectoryName(lFileName)) = False And Path.GetDirectoryName(lFileName).Trim() <> "" Then
            Directory.CreateDirectory(Path.GetDirectoryName(lFileName))
        End If
        ' In this mode the message is not written. Instead, the counter in WNOutStanding.txt is
        ' advanced and wraps: a stored 3 becomes 4, and a stored 6 becomes 7, which is written
        ' back as 1.
        If lWN_OS Then
            If File.Exists(lFolderPath + "WNOutStanding.txt") = False Then
                File.WriteAllText(lFolderPath + lFileName, mOutStandingNo)
            End If
            mOutStandingNo = File.ReadAllText(lFolderPath + "WNOutStanding.txt")
            mOutStandingNo = mOutStandingNo + 1
            File.WriteAllText(lFolderPath + "WNOutStanding.txt", IIf(mOutStandingNo >= 7, 1, mOutStandingNo))
        ElseIf Path.GetDirectoryName(lFileName).ToLower() <> lFolderPath.ToLower() And Path.GetDirectoryName(lFileName).ToLower.Trim <> "" Then
            File.WriteAllText(lFileName, lErrMessage)
        Else
            File.WriteAllText(lFolderPath + lFileName, lErrMessage)
        End If
    End Sub

    ''' <summary>
    ''' The balloon is shown with a 25000 ms timeout. The tray icon's tooltip and the balloon title
    ''' both use gAppName.
    ''' </summary>
    Public Sub ShowNotify(Msg As String)
        NotifyIconAPI.Visible = True
        NotifyIconAPI.BalloonTipTitle = gAppName
        NotifyIconAPI.Text = gAppName
        NotifyIconAPI.BalloonTipText = Msg
        NotifyIconAPI.ShowBalloonTip(25000)
    End Sub

    ''' <summary>
    ''' Registers the executable under the current user's Run key so it starts at logon. The old
    ''' value is deleted first, and the False argument means a missing value does not throw. The
    ''' path is quoted so paths with spaces stay intact. CreateSubKey also creates a subkey named
    ''' gAppName under Run.
    ''' </summary>
    Public Sub AddRegistry()
        Dim ReadKey As RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)

        ReadKey.DeleteValue(gAppName, False)
        ReadKey.CreateSubKey(gAppName, RegistryKeyPermissionCheck.Default)
        ReadKey.SetValue(gAppName, """" & Application.ExecutablePath & """")
        ReadKey.Close()

    End Sub

    ''' <summary>
    ''' Only an exact, case-sensitive WN entry in gUserType adds the expiry column. It copies the
    ''' batch expiry into Strength5 as a date text: an expiry such as 08/26 gives
    ''' '20'+'26'+'-'+'08'+'-01' = 2026-08-01, and an empty or null expiry gives an empty string.
    ''' </summary>
    Private Sub UpdateFifoScmInItem()
        Dim lWN_Field As String = ""
        Dim lWNExpiryFld As String = ""
        For Each Apps As String In gUserType.Split(",")
            Select Case Apps
                Case "WN"
                    lWN_Field = ",i.Strength5 = case when (r.expiry = '' or r.expiry is null) then '' else '20'+right(r.expiry,2) + '-'+left(r.Expiry,2) + '-01' end"
                    lWNExpiryFld = ",f.expiry"
            End Select
        Next
        Dim db1Trans As OleDbTransaction = Nothing
        Try
            ' BeginTransaction needs an open connection, so a closed one is reopened first. Four
            ' statements follow, and because they share one transaction, a failure in any of them
            ' rolls back all four.
            If db.State = ConnectionState.Closed Then Connect()
            ' All four updates share one transaction, so a failure in any of them rolls back every
            ' one. The exception is not rethrown; it is logged to ErrlogUpdScm.txt.
            db1Trans = db.BeginTransaction
            ' For each item, the source is its lowest psrlno batch that has nonzero BQty, free
            ' quantity (BQty-HoldQty) covering scm1+scm2, no H hold and a ScmWR other than L.
            ' Missing scheme values become 0, and Add_sc defaults to Q.
            gda.InsertUpdateDeleteRecord("update i set i.ascm1 = isnull(r.ascm1,0),i.ascm2  = isnull(r.ascm2,0),i.bscm1=isnull(r.bscm1,0),i.bscm2=isnull(r.bscm2,0), i.sscm1 = isnull(r.scm1,0),i.sscm2 = isnull(r.scm2,0),i.Add_sc=isnull(r.ScmOnQP,'Q') " +
                                         lWN_Field + " from item i with(nolock) join (select f.ascm1, f.ascm2,f.bscm1,f.bscm2,f.scm1,f.scm2,f.ScmOnQP,f.itemc " +
                                         lWNExpiryFld + ", ROW_NUMBER() over (Order by f.itemc) rownumber from fifo f with(nolock) where f.psrlno in (select min(psrlno) from fifo with(nolock) where BQty <> 0 and (BQty-HoldQty) >= (isnull(scm1,0)+isnull(scm2,0)) and isnull(hold,'') <> 'H' and  isnull(ScmWR,'') <> 'L' group by itemc)) r on r.itemc = i.code", db1Trans, 0)


            ' Uses the same batch selection as the item update, applied to the itemextra scheme
            ' quantities and percentages.
            gda.InsertUpdateDeleteRecord("update ie set ie.HScmQty = isnull(r.HScmQty,0),ie.HScmPer = isnull(r.HScmPer,0),ie.QScmQty=isnull(r.QScmQty,0),ie.QScmPer=isnull(r.QScmPer,0) from itemextra ie with(nolock) join (select f.HScmQty, f.HScmPer,f.QScmQty,f.QScmPer,f.itemc, ROW_NUMBER() over (Order by f.itemc) rownumber from fifo f with(nolock) where f.psrlno in (select min(psrlno) from fifo with(nolock) where BQty <> 0 and (BQty-HoldQty) >= (isnull(scm1,0)+isnull(scm2,0)) and isnull(hold,'') <> 'H' and  isnull(ScmWR,'') <> 'L' group by itemc)) r on r.itemc = ie.itemc", db1Trans, 0)


            ' Runs after the copy steps, so it overrides them: items whose earliest eligible batch
            ' has a periodic scheme with today outside ScmFrom to ScmTo get their scheme fields
            ' zeroed. This selection drops the free-quantity condition used by the copy steps.
            gda.InsertUpdateDeleteRecord("update i set i.ascm1 = 0,i.ascm2 =0,i.bscm1=0,i.bscm2 =0,i.sscm1=0,i.sscm2=0 from item i join (select f.itemc,ROW_NUMBER() over (Order by f.itemc) rownumber from fifo f with(nolock) where f.psrlno in (select min(psrlno) from fifo f1 with(nolock) where f1.bqty <> 0 and isnull(f1.hold,'') <> 'H' and isnull(f1.ScmWR,'') <> 'L' and f1.Periodicscm = 'Y' and (f1.ScmFrom > getdate() or f1.ScmTo < getdate())  group by itemc)) r on r.itemc = i.code", db1Trans, 0)


            ' Applies the same periodic-scheme zeroing to the itemextra columns. It must also run
            ' after the itemextra copy.
            gda.InsertUpdateDeleteRecord("update ie set ie.HScmQty = 0,ie.HScmPer =0,ie.QScmQty=0,ie.QScmPer =0 from itemextra ie join (select f.itemc,ROW_NUMBER() over (Order by f.itemc) rownumber from fifo f with(nolock) where f.psrlno in (select min(psrlno) from fifo f1 with(nolock) where f1.bqty <> 0 and isnull(f1.hold,'') <> 'H' and isnull(f1.ScmWR,'') <> 'L' and f1.Periodicscm = 'Y' and (f1.ScmFrom > getdate() or f1.ScmTo < getdate())  group by itemc)) r on r.itemc = ie.itemc", db1Trans, 0)


            db1Trans.Commit()
        Catch ex As Exception
            If db1Trans IsNot Nothing Then
                db1Trans.Rollback()
            End If
            CreateTextFile("ErrlogUpdScm.txt", ex.Message, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes .json and .txt files anywhere under ErrLog when either the creation time or the last
    ''' write time falls before today. Because the test uses Or, a file created yesterday is removed
    ''' even if it was written today. A missing ErrLog folder makes GetFiles throw into the outer
    ''' Catch, so nothing is deleted.
    ''' </summary>
    Private Sub DeleteOldLogFiles()
        Try
            Dim path = My.Application.Info.DirectoryPath + "\ErrLog"
            Dim FileList As New List(Of String)
            Dim CreationDate As DateTime
            Dim LastWriteDate As DateTime
            ' Formatting to a day-only string and parsing it back drops the time of day, giving
            ' today's midnight as the cutoff.
            Dim ToDate As DateTime = Convert.ToDateTime(DateTime.Now.ToString("dd-MMM-yyyy"))
            Dim filters = New String() {"*.json", "*.txt"}
            For Each filter As String In filters
                FileList.AddRange(Directory.GetFiles(path, "*" + filter, SearchOption.AllDirectories).ToList())
            Next
            For Each logFile As String In FileList
                CreationDate = File.GetCreationTime(logFile)
                LastWriteDate = File.GetLastWriteTime(logFile)
                ' A file that cannot be deleted, for example because it is still open, is skipped
                ' without stopping the loop.
                Try
                    If (CreationDate < ToDate) Or (LastWriteDate < ToDate) Then
                        File.Delete(logFile)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub
End Class
