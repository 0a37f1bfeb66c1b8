' Stand-in for the OLE DB provider and SQL Server, compiled into the program on non-Windows builds
' only. It declares the System.Data.OleDb members the program calls and hands them on to
' PostgreSQL through Npgsql, after TSqlRewriter has turned the program's T-SQL into PostgreSQL SQL.
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Npgsql

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend mConnection As NpgsqlConnection
        Public Property ConnectionString As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal lConnectionString As String)
            ConnectionString = lConnectionString
        End Sub

        Public ReadOnly Property State As ConnectionState
            Get
                If mConnection Is Nothing OrElse mConnection.State = ConnectionState.Closed Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        ''' <summary>
        ''' Data Source is the host, with an optional ",port"; Initial Catalog the database.
        ''' </summary>
        Public Sub Open()
            Dim lParts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each lPart As String In ConnectionString.Split(";"c)
                If lPart.Contains("=") Then lParts(lPart.Substring(0, lPart.IndexOf("=")).Trim) = lPart.Substring(lPart.IndexOf("=") + 1).Trim
            Next
            If Not lParts.ContainsKey("Initial Catalog") Then Throw New NotSupportedException("Only SQL Server databases are served by this stand-in.")
            Dim lBuilder As New NpgsqlConnectionStringBuilder()
            Dim lSource As String() = lParts("Data Source").Split(","c)
            ' Anything after a backslash in Data Source, a SQL Server instance name, is dropped,
            ' so "host\instance" reaches the default PostgreSQL port on that host rather than the
            ' named instance.
            lBuilder.Host = lSource(0).Split("\"c)(0)
            If lSource.Length > 1 Then lBuilder.Port = CInt(lSource(1))
            lBuilder.Database = lParts("Initial Catalog")
            lBuilder.Username = If(lParts.ContainsKey("User ID"), lParts("User ID"), "")
            lBuilder.Password = If(lParts.ContainsKey("Password"), lParts("Password"), "")
            lBuilder.Pooling = False
            mConnection = New NpgsqlConnection(lBuilder.ConnectionString)
            mConnection.Open()
            ' Date literals read month first, as SQL Server's default language (us_english) reads them.
            Using lCommand As New NpgsqlCommand("set datestyle = 'ISO, MDY'", mConnection)
                lCommand.ExecuteNonQuery()
            End Using
        End Sub

        Public Sub Close()
            If mConnection IsNot Nothing Then mConnection.Close()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(mConnection.BeginTransaction())
        End Function
    End Class

    Public Class OleDbTransaction
        Friend mTransaction As NpgsqlTransaction

        Friend Sub New(ByVal lTransaction As NpgsqlTransaction)
            mTransaction = lTransaction
        End Sub

        Public Sub Commit()
            mTransaction.Commit()
        End Sub

        Public Sub Rollback()
            mTransaction.Rollback()
        End Sub
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public Property CommandTimeout As Integer = 30
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(ByVal lSql As String, ByVal lConnection As OleDbConnection)
            CommandText = lSql
            Connection = lConnection
        End Sub

        ''' <summary>
        ''' Runs every statement of the batch; returns the first result set and the rows touched.
        ''' </summary>
        Friend Function Run(ByRef lAffected As Integer) As DataTable
            Dim lResult As DataTable = Nothing
            ' Each ? mark becomes @p0, @p1 ..., a variable to ScriptDom and a parameter to Npgsql.
            Dim lSql As String = CommandText
            For i As Integer = 0 To Parameters.mValues.Count - 1
                lSql = New Regex("\?").Replace(lSql, "@p" & i, 1)
            Next
            For Each lStatement As PgStatement In TSqlRewriter.Translate(lSql)
                RunStatement(lStatement, lResult, lAffected)
            Next
            Return lResult
        End Function

        Private Sub RunStatement(ByVal lStatement As PgStatement, ByRef lResult As DataTable, ByRef lAffected As Integer)
            If lStatement.Condition IsNot Nothing Then
                Dim lTable As DataTable = Query(lStatement.Condition, Nothing, 0)
                For Each lInner As PgStatement In If(Convert.ToInt32(lTable.Rows(0)(0)) = 1, lStatement.ThenStatements, lStatement.ElseStatements)
                    RunStatement(lInner, lResult, lAffected)
                Next
                Return
            End If
            Dim lCount As Integer = 0
            Dim lTableOut As DataTable = Query(lStatement.Sql, lStatement.Spellings, lCount)
            If lCount > 0 Then lAffected += lCount
            If lResult Is Nothing AndAlso lTableOut IsNot Nothing Then lResult = lTableOut
        End Sub

        Private Function Query(ByVal lSql As String, ByVal lSpellings As Dictionary(Of String, String), ByRef lCount As Integer) As DataTable
            Using lCommand As New NpgsqlCommand(lSql, Connection.mConnection)
                lCommand.CommandTimeout = CommandTimeout
                ' With no Transaction set, the command still runs inside any transaction pending
                ' on the connection; OLE DB instead throws InvalidOperationException when a
                ' command on a connection with a pending local transaction has no transaction
                ' assigned.
                If Transaction IsNot Nothing Then lCommand.Transaction = Transaction.mTransaction
                For i As Integer = 0 To Parameters.mValues.Count - 1
                    lCommand.Parameters.AddWithValue("p" & i, Parameters.mValues(i))
                Next
                Using lReader As NpgsqlDataReader = lCommand.ExecuteReader()
                    lCount = lReader.RecordsAffected
                    If lReader.FieldCount = 0 Then Return Nothing
                    Dim lTable As New DataTable
                    For i As Integer = 0 To lReader.FieldCount - 1
                        Dim lName As String = lReader.GetName(i)
                        If lSpellings IsNot Nothing AndAlso lSpellings.ContainsKey(lName) Then lName = lSpellings(lName)
                        Dim lUnique As String = lName
                        Dim n As Integer = 1
                        While lTable.Columns.Contains(lUnique) AndAlso lTable.Columns(lUnique).ColumnName = lUnique
                            lUnique = lName & n
                            n += 1
                        End While
                        lTable.Columns.Add(lUnique, lReader.GetFieldType(i))
                    Next
                    While lReader.Read()
                        Dim lValues(lReader.FieldCount - 1) As Object
                        lReader.GetValues(lValues)
                        For i As Integer = 0 To lValues.Length - 1
                            ' SQL Server keeps a decimal's declared scale, so 20.50 stays 20.50.
                            Dim lScale As Match = Regex.Match(lReader.GetDataTypeName(i), "^numeric\(\d+,(\d+)\)$")
                            If lScale.Success AndAlso TypeOf lValues(i) Is Decimal Then lValues(i) = Decimal.Parse(CDec(lValues(i)).ToString("F" & lScale.Groups(1).Value, Globalization.CultureInfo.InvariantCulture), Globalization.CultureInfo.InvariantCulture)
                        Next
                        lTable.Rows.Add(lValues)
                    End While
                    Return lTable
                End Using
            End Using
        End Function

        ''' <summary>
        ''' Every statement of the batch runs, but only the first result set is kept, and the reader
        ''' offers no way to move on to a later one.
        ''' </summary>
        Public Function ExecuteReader() As OleDbDataReader
            Dim lTable As DataTable = Run(0)
            Return New OleDbDataReader(If(lTable, New DataTable))
        End Function

        ''' <summary>
        ''' Only positive counts are added, so a batch that touches no rows gives 0, where OLE DB
        ''' gives -1 for statements other than UPDATE, INSERT and DELETE.
        ''' </summary>
        Public Function ExecuteNonQuery() As Integer
            Dim lAffected As Integer = 0
            Run(lAffected)
            Return lAffected
        End Function

        Public Function ExecuteScalar() As Object
            Dim lTable As DataTable = Run(0)
            If lTable Is Nothing OrElse lTable.Rows.Count = 0 Then Return Nothing
            Return lTable.Rows(0)(0)
        End Function
    End Class

    ''' <summary>The values of the command's ? marks, in order; their names are not used.</summary>
    Public Class OleDbParameterCollection
        Friend mValues As New List(Of Object)

        Public Sub AddWithValue(ByVal lName As String, ByVal lValue As Object)
            mValues.Add(lValue)
        End Sub
    End Class

    ''' <summary>
    ''' Holds its rows in memory, so other commands may run on the connection while it is open.
    ''' </summary>
    Public Class OleDbDataReader
        Private mTable As DataTable
        Private mRow As Integer = -1

        Friend Sub New(ByVal lTable As DataTable)
            mTable = lTable
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return mTable.Rows.Count > 0
            End Get
        End Property

        Public Function Read() As Boolean
            mRow += 1
            Return mRow < mTable.Rows.Count
        End Function

        Default Public ReadOnly Property Item(ByVal lName As String) As Object
            Get
                If Not mTable.Columns.Contains(lName) Then Throw New IndexOutOfRangeException(lName)
                Return mTable.Rows(mRow)(lName)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal lIndex As Integer) As Object
            Get
                Return mTable.Rows(mRow)(lIndex)
            End Get
        End Property

        ''' <summary>The rows are held in memory, so there is nothing to release.</summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private mCommand As OleDbCommand

        Public Sub New(ByVal lCommand As OleDbCommand)
            mCommand = lCommand
        End Sub

        Public Function Fill(ByVal lTable As DataTable) As Integer
            Dim lResult As DataTable = mCommand.Run(0)
            If lResult Is Nothing Then Return 0
            lTable.Load(lResult.CreateDataReader())
            Return lResult.Rows.Count
        End Function
    End Class
End Namespace
