Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' Globals shared by the form and the FTP module: the connection db, its data-access object gda and
''' the settings read from ServerDetail.txt.
''' </summary>
Public Module SharedClass
    Public db As New OleDbConnection
    Public gda As New DataAccess
    Public gUserType As String = ""
    Public gInterval As Integer = 1
    Public gFromAccess As Boolean = False
    Public gAppName As String = ""
    Public gFilePath As String = ""

    Public Enum profileErrors
        ConnectionError = 599
    End Enum

#Region "Connection"
    ''' <summary>
    ''' Reads ServerDetail.txt (Name=Value lines written by ServerDetails) and opens db on it. An
    ''' Access file as Database selects the Jet provider and sets gFromAccess.
    ''' </summary>
    Public Function Connect() As Boolean
        Try
            Dim lDetail As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each lLine As String In File.ReadAllLines(Application.StartupPath & "\ServerDetail.txt")
                If lLine.Contains("=") Then lDetail(lLine.Substring(0, lLine.IndexOf("=")).Trim) = lLine.Substring(lLine.IndexOf("=") + 1).Trim
            Next
            gUserType = If(lDetail.ContainsKey("UserType"), lDetail("UserType"), "")
            gInterval = If(lDetail.ContainsKey("Interval") AndAlso Val(lDetail("Interval")) >= 1, CInt(Val(lDetail("Interval"))), 1)
            Dim lDatabase As String = If(lDetail.ContainsKey("Database"), lDetail("Database"), "")
            gFromAccess = lDatabase.ToLower.EndsWith(".mdb") Or lDatabase.ToLower.EndsWith(".accdb")
            If db.State <> ConnectionState.Closed Then db.Close()
            If gFromAccess Then
                db.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lDatabase & ";Jet OLEDB:Database Password=" & lDetail("Password")
            Else
                db.ConnectionString = String.Format("Provider=SQLOLEDB;Data Source={0};Initial Catalog={1};User ID={2};Password={3}", lDetail("Server"), lDatabase, lDetail("User"), lDetail("Password"))
            End If
            db.Open()
            Return True
        Catch ex As Exception
            CreateTextFile("ErrLogConnect.txt", ex.Message)
            Return False
        End Try
    End Function
#End Region

#Region "Tables"
    ''' <summary>
    ''' Drops the table; a table that does not exist is passed over silently.
    ''' </summary>
    Public Sub DropTable(ByVal lTableName As String)
        Try
            gda.InsertUpdateDeleteRecord("drop table " & lTableName)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Creates the program's own tables in an Access database when they are missing.
    ''' </summary>
    Public Sub CreateTable()
        Try
            gda.InsertUpdateDeleteRecord("create table TPSettings (TPName varchar(50), StoreId varchar(255), UserId varchar(255), Pword varchar(255), Token memo, AuthToken memo, WebSync varchar(200), AdminDbName varchar(50), MapBy varchar(1), StockLessPer double, BalQtyType double, MinOrderAmt double, LeastLevel double)")
        Catch ex As Exception
        End Try
        Try
            gda.InsertUpdateDeleteRecord("create table ItemAPISync (itemc int, QtyOG double, QtyMEDIB double, QtyPHR double, QtyWN double, QtyRetailio double, QtyPROMPT double, QtyMEDLEY double, QtyKeimed double, QtyMedSmart double, QtyAIOCD double, QtyZOMEDS double)")
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "DataTable"
    ''' <summary>
    ''' A copy of the table with every column typed String; values keep their text.
    ''' </summary>
    Public Function ConvertOfString(ByVal dt As DataTable) As DataTable
        Dim lTable As DataTable = dt.Clone()
        For Each lColumn As DataColumn In lTable.Columns
            lColumn.DataType = GetType(String)
        Next
        For Each lRow As DataRow In dt.Rows
            lTable.ImportRow(lRow)
        Next
        Return lTable
    End Function

    Public Function ConvertNullToString(ByVal dt As DataTable) As DataTable
        For Each lRow As DataRow In dt.Rows
            For Each lColumn As DataColumn In dt.Columns
                If IsDBNull(lRow(lColumn)) Then lRow(lColumn) = ""
            Next
        Next
        Return dt
    End Function
#End Region

    Private Sub CreateTextFile(ByVal lFileName As String, ByVal lErrMessage As String)
        Try
            Directory.CreateDirectory(Application.StartupPath & "\ErrLog")
            File.WriteAllText(Application.StartupPath & "\ErrLog\" & lFileName, lErrMessage)
        Catch ex As Exception
        End Try
    End Sub
End Module
