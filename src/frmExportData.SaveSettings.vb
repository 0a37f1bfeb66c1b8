' Saves connection settings for one trading partner. The save handler reads whichever partner
' group box is visible and checks that its required text boxes are not blank. It then builds a
' single INSERT into tpsettings from their trimmed values, runs it through
' gda.InsertUpdateDeleteRecord and calls CheckTpSettings. The settings button does the reverse
' step: it deletes the tpsettings rows whose TPName contains the first entry of gUserType, then
' calls CheckTpSettings too. Because both paths end in CheckTpSettings, the form's state after a
' save or a delete comes from what that method reads back.
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

#Region "Save Settings"

    ''' <summary>
    ''' A blank required field shows a warning, puts focus on that box and leaves before the
    ''' database is touched, so the form stays open for correction. Any exception while building or
    ''' running the statement is shown in full and the form is closed.
    ''' </summary>
    Private Sub btn_SaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SaveSettings.Click
        ' Stays empty when none of the group boxes below is visible, and in that case the empty
        ' string is what reaches InsertUpdateDeleteRecord.
        Dim sqlstr As String = ""
        Try

            ' The ElseIf chain acts only on the first visible group box in this order, so if two
            ' were visible at once only the earlier one's values would be saved.
            If Gb_AIOCD.Visible = True Then

                ' Checks run in on-screen order and stop at the first blank field, so the user is
                ' sent to one field at a time.
                If txt_devIDAI.Text.Trim = "" Then
                    MessageBox.Show("Enter Developer ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_devIDAI.Focus()
                    Exit Sub
                End If

                If txt_UserIdAI.Text.Trim = "" Then
                    MessageBox.Show("Enter User ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_UserIdAI.Focus()
                    Exit Sub
                End If

                If txt_PassAI.Text.Trim = "" Then
                    MessageBox.Show("Enter Pasword.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_PassAI.Focus()
                    Exit Sub
                End If

                ' Each text value is trimmed and has its single quotes doubled before it goes
                ' inside a quoted SQL literal. For example, a password typed as O'k is written as
                ' 'O''k' in the statement, which the database stores as O'k.
                sqlstr = "insert into tpsettings(TPname,StoreId,UserId,Pword,MapBy) " & _
                        " values('AIOCD','" & txt_devIDAI.Text.Trim.Replace("'", "''") & "','" & txt_UserIdAI.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & txt_PassAI.Text.Trim.Replace("'", "''") & "','N')"

            ElseIf Gb_Retailio.Visible = True Then


                ' Only the token and the base URL are required here. The database name in
                ' txtDBname_Retailio and the percentage are saved as they stand, even when blank
                ' or zero.
                If txt_TokenRetailio.Text.Trim = "" Then
                    MessageBox.Show("Enter Token ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_TokenRetailio.Focus()
                    Exit Sub
                End If

                If txt_BaseUrlRetailio.Text.Trim = "" Then
                    MessageBox.Show("Enter Base URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_BaseUrlRetailio.Focus()
                    Exit Sub
                End If

                ' When the percentage panel is hidden the control is reset to 0, so a value typed
                ' earlier while the panel was shown is not stored with this row.
                If LessPerPanel_Retailio.Visible = False Then
                    txtLessPer_Retailio.Value = 0
                End If

                ' The statement is left open after the AdminDbName value, and the StockLessPer
                ' number and the closing parenthesis are appended next.
                sqlstr = "insert into tpsettings(TPName,Token,AuthToken,MapBy,AdminDbName,StockLessPer) " & _
                         " values('RETAILIO','" & txt_TokenRetailio.Text.Trim.Replace("'", "''") & "'," & _
                         "'" & txt_BaseUrlRetailio.Text.Trim.Replace("'", "''") & "','N','" & txtDBname_Retailio.Text.Trim.Replace("'", "''") & "',"


                ' StockLessPer is numeric, so the decimal is appended without quotes, written with
                ' a dot in any culture. A value of 2.5 closes the statement as ...,2.5).
                sqlstr &= txtLessPer_Retailio.Value.ToString(Globalization.CultureInfo.InvariantCulture) & ")"


            ElseIf Gb_ZOMEDS.Visible = True Then

                ' All seven fields are required because three rows are built from them.
                If txt_DistIDZO.Text.Trim = "" Then
                    MessageBox.Show("Enter Distributor ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_DistIDZO.Focus()
                    Exit Sub
                End If

                If txt_ItemUrlZO.Text.Trim = "" Then
                    MessageBox.Show("Enter Inventory URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_ItemUrlZO.Focus()
                    Exit Sub
                End If

                If txt_ItemTokenZO.Text.Trim = "" Then
                    MessageBox.Show("Enter Inventory Token.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_ItemTokenZO.Focus()
                    Exit Sub
                End If

                If txt_CustUrlZO.Text.Trim = "" Then
                    MessageBox.Show("Enter Customer URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_CustUrlZO.Focus()
                    Exit Sub
                End If

                If txt_CustTokenZO.Text.Trim = "" Then
                    MessageBox.Show("Enter Customer Token.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_CustTokenZO.Focus()
                    Exit Sub
                End If

                If txt_DueUrlZO.Text.Trim = "" Then
                    MessageBox.Show("Enter Duelist URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_DueUrlZO.Focus()
                    Exit Sub
                End If

                If txt_DueTokenZO.Text.Trim = "" Then
                    MessageBox.Show("Enter Duelist Token.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_DueTokenZO.Focus()
                    Exit Sub
                End If

                ' One INSERT with three value tuples writes three rows, ZOMEDSInventory,
                ' ZOMEDSCustomer and ZOMEDSDuelist, all sharing the distributor ID as StoreId. In
                ' each row the URL goes to AuthToken and the matching token to Token, and all
                ' three rows go to the database in this one statement.
                sqlstr = "insert into tpsettings(TPname,StoreId,AuthToken,Token,MapBy) " & _
                        " values('ZOMEDSInventory','" & txt_DistIDZO.Text.Trim.Replace("'", "''") & "','" & txt_ItemUrlZO.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & txt_ItemTokenZO.Text.Trim.Replace("'", "''") & "','N')" & _
                        " ,('ZOMEDSCustomer','" & txt_DistIDZO.Text.Trim.Replace("'", "''") & "','" & txt_CustUrlZO.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & txt_CustTokenZO.Text.Trim.Replace("'", "''") & "','N')" & _
                        " ,('ZOMEDSDuelist','" & txt_DistIDZO.Text.Trim.Replace("'", "''") & "','" & txt_DueUrlZO.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & txt_DueTokenZO.Text.Trim.Replace("'", "''") & "','N') "

            ElseIf Gb_OG.Visible = True Then

                If txt_OgURL.Text.Trim = "" Then
                    MessageBox.Show("Enter Domain Name URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_OgURL.Focus()
                    Exit Sub
                End If

                If txtOGUserId.Text.Trim = "" Then
                    MessageBox.Show("Enter User ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtOGUserId.Focus()
                    Exit Sub
                End If

                If txtOGPass.Text.Trim = "" Then
                    MessageBox.Show("Enter Password.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtOGPass.Focus()
                    Exit Sub
                End If

                ' The domain URL is stored in Token, and AuthToken is written as an empty literal
                ' for this partner.
                sqlstr = "insert into tpsettings(TPName,Token,UserID,Pword,AuthToken,MapBy) " & _
                        " values('OG','" & txt_OgURL.Text.Trim.Replace("'", "''") & "','" & txtOGUserId.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & txtOGPass.Text.Trim.Replace("'", "''") & "','','N')"


            ElseIf Gb_PHR.Visible = True Then

                If txt_PHRURL.Text.Trim = "" Then
                    MessageBox.Show("Enter Domain Name URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_PHRURL.Focus()
                    Exit Sub
                End If

                If txtPHRToken.Text.Trim = "" Then
                    MessageBox.Show("Enter Token ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPHRToken.Focus()
                    Exit Sub
                End If

                If txtPHRAPiKey.Text.Trim = "" Then
                    MessageBox.Show("Enter Distributor KEY.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPHRAPiKey.Focus()
                    Exit Sub
                End If

                ' The column mapping differs from the other partners: the distributor key goes
                ' into UserID, the domain URL into Token and the token into AuthToken.
                sqlstr = "insert into tpsettings(TPName,UserID,Token,AuthToken,MapBy) " & _
                        " values('PHR','" & txtPHRAPiKey.Text.Trim.Replace("'", "''") & "','" & txt_PHRURL.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & txtPHRToken.Text.Trim.Replace("'", "''") & "','N')"

            ElseIf Gb_MEDIB.Visible = True Then

                If txt_MEDIBURL.Text.Trim = "" Then
                    MessageBox.Show("Enter Domain Name URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_MEDIBURL.Focus()
                    Exit Sub
                End If

                If txtMEDIBAuthToken.Text.Trim = "" Then
                    MessageBox.Show("Enter Distributor KEY.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtMEDIBAuthToken.Focus()
                    Exit Sub
                End If

                ' UserID and storeid are fixed literals rather than form values, and the URL is
                ' saved in the WebSync column.
                sqlstr = "insert into tpsettings(TPName,UserID,storeid,Token,AuthToken,WebSync,MapBy) " & _
                        " values('MEDIB','Medibox','STOCKIST','" & txtMEDIBToken.Text.Trim.Replace("'", "''") & "','" & txtMEDIBAuthToken.Text.Trim.Replace("'", "''") & "','" & txt_MEDIBURL.Text.Trim.Replace("'", "''") & "','N')"

            ElseIf Gb_WantedNote.Visible = True Then

                If txt_WanNoteId.Text.Trim = "" Then
                    MessageBox.Show("Enter Domain Name URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_WanNoteId.Focus()
                    Exit Sub
                End If

                If txt_WanNoteSecret.Text.Trim = "" Then
                    MessageBox.Show("Enter Token ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_WanNoteSecret.Focus()
                    Exit Sub
                End If

                If txt_WanNoteUsername.Text.Trim = "" Then
                    MessageBox.Show("Enter Distributor KEY.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_WanNoteUsername.Focus()
                    Exit Sub
                End If

                ' As in the Retailio branch, a hidden lessPerPanel_WN forces StockLessPer to 0.
                If lessPerPanel_WN.Visible = False Then
                    txtLessPer_Wn.Value = 0
                End If


                ' Only the ID, secret and username are checked above. txt_WanNotePassword and
                ' txtDBName_Wn go in as they stand, so an empty box becomes an empty literal.
                sqlstr = "insert into tpsettings(TPName,Token,AuthToken,UserID,Pword,MapBy,AdminDbName,StockLessPer) " & _
                        " values('WN','" & txt_WanNoteId.Text.Trim.Replace("'", "''") & "','" & txt_WanNoteSecret.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & txt_WanNoteUsername.Text.Trim.Replace("'", "''") & "','" & txt_WanNotePassword.Text.Trim.Replace("'", "''") & "','N','" & txtDBName_Wn.Text.Trim.Replace("'", "''") & "',"

                sqlstr &= txtLessPer_Wn.Value.ToString(Globalization.CultureInfo.InvariantCulture) & ")"

            ElseIf Gb_MedsMart.Visible = True Then

                If txtStoreId_MedsMart.Text.Trim = "" Then
                    MessageBox.Show("Store ID can't be blank.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtStoreId_MedsMart.Focus()
                    Exit Sub
                End If

                If txtUrl_MedsMart.Text.Trim = "" Then
                    MessageBox.Show("Url can't be blank.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtUrl_MedsMart.Focus()
                    Exit Sub
                End If

                If txtUName_MedSmart.Text.Trim = "" Then
                    MessageBox.Show("User Name can't be blank.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtUName_MedSmart.Focus()
                    Exit Sub
                End If

                If txtPass_MedsMart.Text.Trim = "" Then
                    MessageBox.Show("Password can't be blank.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtPass_MedsMart.Focus()
                    Exit Sub
                End If


                ' Placeholders {0} to {4} sit inside quotes for the text columns. {5} to {7} are
                ' unquoted because BalQtyType, MinOrderAmt and LeastLevel receive the numeric
                ' control values.
                sqlstr = "insert into tpsettings(TPName,StoreId,Token,UserID,Pword,BalQtyType,MinOrderAmt,LeastLevel,MapBy) " & _
                      " values('{0}','{1}','{2}','{3}','{4}',{5},{6},{7},'N')"

                ' The invariant culture makes the three numeric values print with a dot, so a rate
                ' of 7.5 lands as 7.5 whatever the machine's regional settings. The vendor text
                ' box supplies TPName here instead of a fixed name.
                sqlstr = String.Format(Globalization.CultureInfo.InvariantCulture, sqlstr, txtVendor_Medsmart.Text.Trim.Replace("'", "''"), txtStoreId_MedsMart.Text.Trim.Replace("'", "''"), txtUrl_MedsMart.Text.Trim.Replace("'", "''"), txtUName_MedSmart.Text.Trim.Replace("'", "''"), txtPass_MedsMart.Text.Trim.Replace("'", "''"), txtDistRate_Medsmart.Value, txtInstitutionalRate_Medsmart.Value, txtTradeRate_MedsMart.Value)


            ElseIf Gb_PROMPT.Visible = True Then


                If Txt_PromptUrl.Text.Trim = "" Then
                    MessageBox.Show("Enter Domain Name URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Txt_PromptUrl.Focus()
                    Exit Sub
                End If

                If Txt_Prompt_Username.Text.Trim = "" Then
                    MessageBox.Show("Enter Username ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Txt_Prompt_Username.Focus()
                    Exit Sub
                End If

                If Txt_Prompt_UserKey.Text.Trim = "" Then
                    MessageBox.Show("Enter UserKEY.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Txt_Prompt_UserKey.Focus()
                    Exit Sub
                End If

                If Txt_DeveloperID.Text.Trim = "" Then
                    MessageBox.Show("Enter DeveloperID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Txt_DeveloperID.Focus()
                    Exit Sub
                End If

                If Txt_DeveloperKey.Text.Trim = "" Then
                    MessageBox.Show("Enter DeveloperKey.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Txt_DeveloperKey.Focus()
                    Exit Sub
                End If

                ' Mapping for this partner: the user key goes to Token, the developer key to
                ' AuthToken, the username to UserID, the developer ID to StoreID and the URL to
                ' Websync.
                sqlstr = "insert into tpsettings(TPName,Token,AuthToken,UserID,MapBy,StoreID,Websync) " & _
                        " values('PROMPT','" & Txt_Prompt_UserKey.Text.Trim.Replace("'", "''") & "','" & Txt_DeveloperKey.Text.Trim.Replace("'", "''") & "'," & _
                        "'" & Txt_Prompt_Username.Text.Trim.Replace("'", "''") & "','N','" & Txt_DeveloperID.Text.Trim.Replace("'", "''") & "','" & Txt_PromptUrl.Text.Trim.Replace("'", "''") & "')"

            ElseIf GB_Keimed.Visible = True Then

                If txtURL_KEI.Text.Trim = "" Then
                    MessageBox.Show("Enter Base URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtURL_KEI.Focus()
                    Exit Sub
                End If

                If txtTokenID_KEI.Text.Trim = "" Then
                    MessageBox.Show("Enter Token ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txtTokenID_KEI.Focus()
                    Exit Sub
                End If

                ' TPName comes from txtVendor_KEI, which is not among the checked fields, so
                ' whatever that box holds becomes the row's partner name.
                sqlstr = "insert into tpsettings(TPName,Token,AuthToken,MapBy) " & _
                         " values('" & txtVendor_KEI.Text.Trim.Replace("'", "''") & "','" & txtURL_KEI.Text.Trim.Replace("'", "''") & "'," & _
                         "'" & txtTokenID_KEI.Text.Trim.Replace("'", "''") & "','N')"

            ElseIf Gb_Medley.Visible = True Then

                If txt_MedleyUrl.Text.Trim = "" Then
                    MessageBox.Show("Enter Base URL.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_MedleyUrl.Focus()
                    Exit Sub
                End If

                If txt_MedleyId.Text.Trim = "" Then
                    MessageBox.Show("Enter Token ID.", "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    txt_MedleyId.Focus()
                    Exit Sub
                End If

                ' Every other branch writes MapBy as 'N', but this row is saved with 'Y'. The ID
                ' goes to Token and the URL to AuthToken.
                sqlstr = "insert into tpsettings(TPName,Token,AuthToken,MapBy) " & _
                         " values('MEDLEY','" & txt_MedleyId.Text.Trim.Replace("'", "''") & "','" & txt_MedleyUrl.Text.Trim.Replace("'", "''") & "','Y')"

            End If

            ' Executes the one statement built above. It is reached only when every checked field
            ' of the visible branch was filled.
            gda.InsertUpdateDeleteRecord(sqlstr, 0)

            ' Called after the insert so the form reflects the new tpsettings row. It is skipped
            ' if the insert throws, because control then jumps to the Catch.
            CheckTpSettings()
        Catch ex As Exception
            ' ex.ToString includes the exception type and stack trace, not just the message, and
            ' the user sees this before the form closes.
            MessageBox.Show(ex.ToString, "DorreTra", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Hides Gb_AIOCD and Gb_SettingCtrl, then closes the form; nothing typed in the panels is
    ''' saved.
    ''' </summary>
    Private Sub btn_exitSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_exitSettings.Click
        Gb_AIOCD.Visible = False
        Gb_SettingCtrl.Visible = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Shared by the listed text boxes. A typed space is marked as not handled, so the box still
    ''' receives it.
    ''' </summary>
    Private Sub txt_TokenRetailio_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_BaseUrlRetailio.KeyPress, txt_TokenRetailio.KeyPress, txt_ItemTokenZO.KeyPress, txt_CustUrlZO.KeyPress, txt_CustTokenZO.KeyPress, txt_DueUrlZO.KeyPress, txt_DueTokenZO.KeyPress, txt_ItemUrlZO.KeyPress, txt_DistIDZO.KeyPress, txtOGUserId.KeyPress, txtOGPass.KeyPress, txt_OgURL.KeyPress
        If e.KeyChar = Chr(32) Then
            e.Handled = False
        End If
    End Sub

    ''' <summary>
    ''' Shared by the listed text boxes, including the three on the AIOCD panel. Enter is turned
    ''' into a Tab keystroke, which moves focus to the next control in tab order.
    ''' </summary>
    Private Sub txt_TokenRetailio_KeyDown(sender As Object, e As KeyEventArgs) Handles txt_BaseUrlRetailio.KeyDown, txt_TokenRetailio.KeyDown, txt_ItemTokenZO.KeyDown, txt_CustUrlZO.KeyDown, txt_CustTokenZO.KeyDown, txt_DueUrlZO.KeyDown, txt_DueTokenZO.KeyDown, txt_ItemUrlZO.KeyDown, txt_DistIDZO.KeyDown, txtOGUserId.KeyDown, txtOGPass.KeyDown, txt_OgURL.KeyDown, txt_devIDAI.KeyDown, txt_UserIdAI.KeyDown, txt_PassAI.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{tab}")
        End If
    End Sub

    ''' <summary>
    ''' The panels are for a partner with no settings row, so the first partner in the user type loses
    ''' its rows (matched as CheckTpSettings matches them) and CheckTpSettings shows its panel.
    ''' </summary>
    Private Sub btn_Settings_Click(sender As System.Object, e As System.EventArgs) Handles btn_Settings.Click
        Try
            ' Opens the connection only when it is closed, so the command below is not run on a
            ' closed connection.
            If db.State = ConnectionState.Closed Then Connect()
            ' OleDb uses positional ? markers, so the parameter's name is ignored and only its
            ' order counts. The pattern is passed as a value, not spliced into the SQL text.
            Dim lCommand As New OleDb.OleDbCommand("delete from tpsettings where TPName like ?", db)
            ' Only the text before the first comma of gUserType is used, wrapped in % wildcards.
            ' With gUserType "WN,OG" the pattern is %WN%, which removes rows whose TPName contains
            ' WN; with no comma the whole value is used.
            lCommand.Parameters.AddWithValue("TPName", "%" & gUserType.Split(",")(0) & "%")
            lCommand.ExecuteNonQuery()
        Catch ex As Exception
            ' A failed delete is passed to CreateTextFile with ErrlogSettings.txt and the message,
            ' and no dialog is shown to the user.
            CreateTextFile("ErrlogSettings.txt", ex.Message)
        End Try
        ' Runs whether or not the delete succeeded, because it sits outside the Try block.
        CheckTpSettings()
    End Sub

#End Region

End Class
