Imports System.Data.OleDb

''' <summary>
''' Runs the program's SQL on the shared connection db, opening it when a sync run has closed it.
''' Errors are thrown to the caller.
''' </summary>
Public Class DataAccess
    Private Function NewCommand(ByVal lSql As String, Optional ByVal lTrans As Object = Nothing) As OleDbCommand
        If db.State = ConnectionState.Closed Then Connect()
        Dim lCommand As New OleDbCommand(lSql, db)
        If TypeOf lTrans Is OleDbTransaction Then lCommand.Transaction = lTrans
        Return lCommand
    End Function

    Public Function GetRecords(ByVal lSql As String) As OleDbDataReader
        Return NewCommand(lSql).ExecuteReader()
    End Function

    Public Function ExecuteDataReader(ByVal lSql As String) As OleDbDataReader
        Return GetRecords(lSql)
    End Function

    Public Function ExecuteDataTable(ByVal lSql As String) As DataTable
        Dim lTable As New DataTable
        Dim lAdapter As New OleDbDataAdapter(NewCommand(lSql))
        lAdapter.Fill(lTable)
        Return lTable
    End Function

    Public Function GetRecordsCount(ByVal lSql As String) As Integer
        Return CInt(NewCommand(lSql).ExecuteScalar())
    End Function

    ''' <summary>
    ''' The second argument is the transaction to run in (Nothing or 0 for none); the third is
    ''' the command timeout in seconds, 0 for no limit.
    ''' </summary>
    Public Function InsertUpdateDeleteRecord(ByVal lSql As String, Optional ByVal lTrans As Object = Nothing, Optional ByVal lTimeOut As Integer = 0) As Integer
        Dim lCommand As OleDbCommand = NewCommand(lSql, lTrans)
        lCommand.CommandTimeout = lTimeOut
        Return lCommand.ExecuteNonQuery()
    End Function
End Class
