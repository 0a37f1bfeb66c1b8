''' <summary>The program's shared parts: server details, Connect, gda and the table conversions.</summary>
Public Class SharedClassTests
    <Fact>
    Public Sub ServerDetails_SaveWritesTheFileThatConnectReads()
        ResetDatabase("X")
        ' Deleting the file first means Connect can succeed only from what Save writes.
        File.Delete(Path.Combine(Application.StartupPath, "ServerDetail.txt"))
        Using lDialog As New ServerDetails
            lDialog.Show()
            lDialog.txtServer.Text = "localhost"
            lDialog.txtDatabase.Text = "miriviktest"
            lDialog.txtUser.Text = "mirivik"
            lDialog.txtPassword.Text = "mirivik"
            lDialog.txtUserType.Text = "retailio,wn"
            lDialog.txtInterval.Value = 3
            lDialog.btnSave.PerformClick()
        End Using
        Assert.True(SharedClass.Connect())
        ' The user type was typed in lower case and is read back upper-cased.
        Assert.Equal("RETAILIO,WN", SharedClass.gUserType)
        Assert.Equal(3, SharedClass.gInterval)
        ' gFromAccess is false after Connect with these details.
        Assert.False(SharedClass.gFromAccess)
        Assert.Equal(ConnectionState.Open, SharedClass.db.State)
    End Sub

    <Fact>
    Public Sub Gda_ThrowsOnSqlErrorsReopensTheConnectionAndDropTableIsSilent()
        ResetDatabase("RETAILIO")
        SharedClass.Connect()
        ' db is closed first, so the count succeeding shows the connection is opened again.
        SharedClass.db.Close()
        Assert.Equal(1, gda.GetRecordsCount("select count(*) from (select 1 as x) t"))
        ' A SQL error is thrown to the caller, not swallowed.
        Assert.ThrowsAny(Of Exception)(Sub() gda.InsertUpdateDeleteRecord("update nosuchtable set x = 1"))
        ' Dropping a table that does not exist raises nothing.
        SharedClass.DropTable("zzTmpNoSuchTable")
        gda.InsertUpdateDeleteRecord("select 1 as x into zzTmpDropMe")
        SharedClass.DropTable("zzTmpDropMe")
        ' PostgreSQL folds unquoted names to lower case, so the table is looked up as zztmpdropme.
        Assert.Equal(0, Query("select * from pg_tables where tablename = 'zztmpdropme'").Rows.Count)
    End Sub

    <Fact>
    Public Sub ConvertOfStringKeepsTheTextAndConvertNullToStringBlanksNulls()
        Dim lTable As New DataTable
        lTable.Columns.Add("Code", GetType(Integer))
        lTable.Columns.Add("Mrp", GetType(Decimal))
        lTable.Rows.Add(11, 20.5D)
        lTable.Rows.Add(12, DBNull.Value)
        ' The decimal 20.5 comes back as the text "20.5", and the null Mrp comes back blank.
        Dim lText As DataTable = SharedClass.ConvertNullToString(SharedClass.ConvertOfString(lTable))
        Assert.Equal("11|20.5|12|", String.Join("|", lText.AsEnumerable.SelectMany(Function(r) {r.Field(Of String)("Code"), r.Field(Of String)("Mrp")})))
        ' The source table keeps its Integer column, so ConvertOfString returns another table
        ' instead of retyping the source.
        Assert.Equal(GetType(Integer), lTable.Columns("Code").DataType)
    End Sub
End Class
