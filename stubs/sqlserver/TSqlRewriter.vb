' Part of the SQL Server stand-in (see OleDb.vb): parses the program's T-SQL with ScriptDom and
' writes each statement again as PostgreSQL SQL. What PostgreSQL can hold itself (isnull, len,
' getdate, + on text, sys.columns, object_id) lives in functions.sql instead.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.SqlServer.TransactSql.ScriptDom

Namespace Global.System.Data.OleDb

    ''' <summary>
    ''' One statement to run: plain SQL, or an IF whose condition query picks the statements to run.
    ''' Spellings maps the folded result column names back to the spelling SQL Server would return.
    ''' </summary>
    Friend Class PgStatement
        Public Sql As String
        Public Spellings As Dictionary(Of String, String)
        Public Condition As String
        Public ThenStatements As New List(Of PgStatement)
        Public ElseStatements As New List(Of PgStatement)
    End Class

    Friend Class TSqlRewriter
        Inherits TSqlFragmentVisitor

        Private Class Edit
            Public Start As Integer
            Public Length As Integer
            Public Producer As Func(Of String)
        End Class

        Private Shared ReadOnly mLock As New Object
        Private Shared ReadOnly mCache As New Dictionary(Of String, List(Of PgStatement))
        Private Shared mSchemaSpellings As Dictionary(Of String, String)
        ''' <summary>The column spellings of the schema's tables and of those made by SELECT ... INTO.</summary>
        Private Shared ReadOnly mTableSpellings As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Private ReadOnly mSql As String
        Private ReadOnly mEdits As New List(Of Edit)
        Private ReadOnly mAliases As New List(Of KeyValuePair(Of Integer, String))
        Private ReadOnly mColumns As New List(Of KeyValuePair(Of Integer, String()))
        Private ReadOnly mTables As New List(Of KeyValuePair(Of Integer, String()))

        Private Sub New(ByVal lSql As String)
            mSql = lSql
        End Sub

        Public Shared Function Translate(ByVal lSql As String) As List(Of PgStatement)
            SyncLock mLock
                If Not mCache.ContainsKey(lSql) Then
                    If mSchemaSpellings Is Nothing Then LoadSchemaSpellings()
                    Dim lErrors As IList(Of ParseError) = Nothing
                    Dim lScript As TSqlFragment = New TSql150Parser(True).Parse(New StringReader(lSql), lErrors)
                    If lErrors.Count > 0 Then Throw New InvalidOperationException(lErrors(0).Message & " (line " & lErrors(0).Line & ")")
                    Dim lRewriter As New TSqlRewriter(lSql)
                    lScript.Accept(lRewriter)
                    lRewriter.EditTokens(lScript.ScriptTokenStream)
                    Dim lStatements As New List(Of PgStatement)
                    For Each lBatch As TSqlBatch In CType(lScript, TSqlScript).Batches
                        For Each lStatement As TSqlStatement In lBatch.Statements
                            lStatements.Add(lRewriter.Statement(lStatement))
                        Next
                    Next
                    mCache(lSql) = lStatements
                End If
                Return mCache(lSql)
            End SyncLock
        End Function

        ''' <summary>
        ''' The declared spelling of each schema column, per table and (first declaration) overall.
        ''' </summary>
        Private Shared Sub LoadSchemaSpellings()
            mSchemaSpellings = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Using lStream As Stream = GetType(TSqlRewriter).Assembly.GetManifestResourceStream("schema.sql")
                For Each lTable As Match In Regex.Matches(New StreamReader(lStream).ReadToEnd(), "create table (\w+) \(([^;]*)\);", RegexOptions.IgnoreCase)
                    Dim lColumns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    For Each lMatch As Match In Regex.Matches(lTable.Groups(2).Value, "(?:^|,)\s*(\w+)\s")
                        lColumns(lMatch.Groups(1).Value) = lMatch.Groups(1).Value
                        If Not mSchemaSpellings.ContainsKey(lMatch.Groups(1).Value) Then mSchemaSpellings(lMatch.Groups(1).Value) = lMatch.Groups(1).Value
                    Next
                    mTableSpellings(lTable.Groups(1).Value) = lColumns
                Next
            End Using
        End Sub

#Region "Statements"
        Private Function Statement(ByVal lStatement As TSqlStatement) As PgStatement
            Dim lResult As New PgStatement
            If TypeOf lStatement Is IfStatement Then
                Dim lIf As IfStatement = lStatement
                lResult.Condition = "select case when " & Render(lIf.Predicate) & " then 1 else 0 end"
                lResult.ThenStatements = Block(lIf.ThenStatement)
                lResult.ElseStatements = Block(lIf.ElseStatement)
                Return lResult
            End If
            Dim lStart As Integer = lStatement.StartOffset
            Dim lEnd As Integer = lStart + lStatement.FragmentLength
            lResult.Sql = Render(lStart, lEnd).Trim.TrimEnd(";"c)
            lResult.Spellings = New Dictionary(Of String, String)(mSchemaSpellings, StringComparer.OrdinalIgnoreCase)
            Dim lAliasTables As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each lTable In mTables.Where(Function(t) t.Key >= lStart AndAlso t.Key < lEnd)
                lAliasTables(lTable.Value(1)) = lTable.Value(0)
                If mTableSpellings.ContainsKey(lTable.Value(0)) Then
                    For Each lPair In mTableSpellings(lTable.Value(0))
                        lResult.Spellings(lPair.Key) = lPair.Value
                    Next
                End If
            Next
            ' a.Name takes the spelling that a's table declares.
            For Each lColumn In mColumns.Where(Function(t) t.Key >= lStart AndAlso t.Key < lEnd)
                Dim lName As String = lColumn.Value(1)
                If lAliasTables.ContainsKey(lColumn.Value(0)) AndAlso mTableSpellings.ContainsKey(lAliasTables(lColumn.Value(0))) AndAlso mTableSpellings(lAliasTables(lColumn.Value(0))).ContainsKey(lName) Then
                    lResult.Spellings(lName) = mTableSpellings(lAliasTables(lColumn.Value(0)))(lName)
                ElseIf Not lResult.Spellings.ContainsKey(lName) Then
                    lResult.Spellings(lName) = lName
                End If
            Next
            For Each lAlias In mAliases.Where(Function(t) t.Key >= lStart AndAlso t.Key < lEnd).OrderByDescending(Function(t) t.Key)
                lResult.Spellings(lAlias.Value) = lAlias.Value
            Next
            If TypeOf lStatement Is SelectStatement AndAlso CType(lStatement, SelectStatement).Into IsNot Nothing Then
                mTableSpellings(CType(lStatement, SelectStatement).Into.BaseIdentifier.Value) = lResult.Spellings
            End If
            Return lResult
        End Function

        Private Function Block(ByVal lStatement As TSqlStatement) As List(Of PgStatement)
            Dim lList As New List(Of PgStatement)
            If lStatement Is Nothing Then Return lList
            If TypeOf lStatement Is BeginEndBlockStatement Then
                For Each lInner As TSqlStatement In CType(lStatement, BeginEndBlockStatement).StatementList.Statements
                    lList.Add(Statement(lInner))
                Next
            Else
                lList.Add(Statement(lStatement))
            End If
            Return lList
        End Function
#End Region

#Region "Rendering"
        Private Sub AddEdit(ByVal lStart As Integer, ByVal lLength As Integer, ByVal lProducer As Func(Of String))
            mEdits.Add(New Edit With {.Start = lStart, .Length = lLength, .Producer = lProducer})
        End Sub

        Private Sub AddEdit(ByVal lFragment As TSqlFragment, ByVal lProducer As Func(Of String))
            AddEdit(lFragment.StartOffset, lFragment.FragmentLength, lProducer)
        End Sub

        Private Function Render(ByVal lFragment As TSqlFragment) As String
            Return Render(lFragment.StartOffset, lFragment.StartOffset + lFragment.FragmentLength)
        End Function

        ''' <summary>
        ''' The text between two offsets with the outermost edits applied; an edit's producer
        ''' renders the parts it keeps, so edits nested inside it apply too.
        ''' </summary>
        Private Function Render(ByVal lStart As Integer, ByVal lEnd As Integer) As String
            Dim lText As New StringBuilder
            Dim lCursor As Integer = lStart
            For Each lEdit As Edit In mEdits.Where(Function(d) d.Start >= lStart AndAlso d.Start + d.Length <= lEnd).OrderBy(Function(d) d.Start).ThenBy(Function(d) If(d.Length = 0, 0, 1)).ThenByDescending(Function(d) d.Length).ToList()
                If lEdit.Start < lCursor Then Continue For
                lText.Append(mSql, lCursor, lEdit.Start - lCursor)
                lText.Append(lEdit.Producer())
                lCursor = lEdit.Start + lEdit.Length
            Next
            lText.Append(mSql, lCursor, lEnd - lCursor)
            Return lText.ToString()
        End Function

        ''' <summary>
        ''' [bracket] names lose their brackets, N'' literals their N, and with(nolock) hints go.
        ''' </summary>
        Private Sub EditTokens(ByVal lTokens As IList(Of TSqlParserToken))
            Dim lCode As List(Of Integer) = Enumerable.Range(0, lTokens.Count).Where(Function(i) lTokens(i).TokenType <> TSqlTokenType.WhiteSpace AndAlso lTokens(i).TokenType <> TSqlTokenType.SingleLineComment AndAlso lTokens(i).TokenType <> TSqlTokenType.MultilineComment).ToList()
            For n As Integer = 0 To lCode.Count - 1
                Dim lToken As TSqlParserToken = lTokens(lCode(n))
                If lToken.TokenType = TSqlTokenType.QuotedIdentifier AndAlso lToken.Text.StartsWith("[") Then
                    Dim lName As String = lToken.Text.Substring(1, lToken.Text.Length - 2)
                    ' as[Scheme] must not become asScheme.
                    If lToken.Offset > 0 AndAlso Char.IsLetterOrDigit(mSql(lToken.Offset - 1)) Then lName = " " & lName
                    AddEdit(lToken.Offset, lToken.Text.Length, Function() lName)
                ElseIf lToken.TokenType = TSqlTokenType.UnicodeStringLiteral Then
                    Dim lLiteral As String = lToken.Text.Substring(1)
                    AddEdit(lToken.Offset, lToken.Text.Length, Function() lLiteral)
                ElseIf lToken.TokenType = TSqlTokenType.LeftParenthesis AndAlso n + 2 < lCode.Count AndAlso lTokens(lCode(n + 1)).Text.ToLower = "nolock" AndAlso lTokens(lCode(n + 2)).TokenType = TSqlTokenType.RightParenthesis Then
                    Dim lFirst As TSqlParserToken = If(n > 0 AndAlso lTokens(lCode(n - 1)).TokenType = TSqlTokenType.With, lTokens(lCode(n - 1)), lToken)
                    Dim lLast As TSqlParserToken = lTokens(lCode(n + 2))
                    AddEdit(lFirst.Offset, lLast.Offset + 1 - lFirst.Offset, Function() " ")
                End If
            Next
        End Sub
#End Region

#Region "Fragments"
        Public Overrides Sub Visit(ByVal node As SelectScalarExpression)
            If node.ColumnName IsNot Nothing Then
                mAliases.Add(New KeyValuePair(Of Integer, String)(node.StartOffset, node.ColumnName.Value))
            ElseIf TypeOf node.Expression Is ColumnReferenceExpression AndAlso CType(node.Expression, ColumnReferenceExpression).MultiPartIdentifier IsNot Nothing Then
                Dim lParts As IList(Of Identifier) = CType(node.Expression, ColumnReferenceExpression).MultiPartIdentifier.Identifiers
                mColumns.Add(New KeyValuePair(Of Integer, String())(node.StartOffset, {If(lParts.Count > 1, lParts(lParts.Count - 2).Value, ""), lParts.Last.Value}))
            End If
        End Sub

        Public Overrides Sub Visit(ByVal node As NamedTableReference)
            mTables.Add(New KeyValuePair(Of Integer, String())(node.StartOffset, {node.SchemaObject.BaseIdentifier.Value, If(node.Alias IsNot Nothing, node.Alias.Value, node.SchemaObject.BaseIdentifier.Value)}))
        End Sub

        ''' <summary>[db].dbo.table and dbo.table name the one stand-in database's table.</summary>
        Public Overrides Sub Visit(ByVal node As SchemaObjectName)
            If node.DatabaseIdentifier IsNot Nothing OrElse (node.SchemaIdentifier IsNot Nothing AndAlso node.SchemaIdentifier.Value.ToLower = "dbo") Then
                AddEdit(node, Function() node.BaseIdentifier.Value)
            End If
        End Sub

        ''' <summary>top N becomes limit N after the query's order by; top N with ties becomes fetch first N rows with ties.</summary>
        Public Overrides Sub Visit(ByVal node As QuerySpecification)
            ' The Percent flag of the filter is never read, so top 10 percent becomes limit 10 (or
            ' fetch first 10 rows) and returns ten rows, where SQL Server returns ten percent of
            ' the query's rows.
            If node.TopRowFilter Is Nothing Then Return
            AddEdit(node.TopRowFilter, Function() "")
            Dim lEnd As Integer = node.StartOffset + node.FragmentLength
            If node.OrderByClause IsNot Nothing Then lEnd = Math.Max(lEnd, node.OrderByClause.StartOffset + node.OrderByClause.FragmentLength)
            If node.TopRowFilter.WithTies Then
                AddEdit(lEnd, 0, Function() " fetch first " & Render(node.TopRowFilter.Expression) & " rows with ties")
            Else
                AddEdit(lEnd, 0, Function() " limit " & Render(node.TopRowFilter.Expression))
            End If
        End Sub

        Public Overrides Sub Visit(ByVal node As ConvertCall)
            AddEdit(node, Function()
                              Dim lType As String = PgType(node.DataType)
                              If node.Style IsNot Nothing AndAlso lType.StartsWith("varchar") Then
                                  Return "to_char(" & Render(node.Parameter) & ", '" & DateStyle(node.Style) & "')"
                              ElseIf node.Style IsNot Nothing Then
                                  Return "to_timestamp(" & Render(node.Parameter) & ", '" & DateStyle(node.Style) & "')::" & lType
                              End If
                              Return "cast(" & Render(node.Parameter) & " as " & lType & ")"
                          End Function)
        End Sub

        Public Overrides Sub Visit(ByVal node As CastCall)
            AddEdit(node, Function() "cast(" & Render(node.Parameter) & " as " & PgType(node.DataType) & ")")
        End Sub

        Public Overrides Sub Visit(ByVal node As FunctionCall)
            ' isnull(x, 0) takes x's type, as in SQL Server, when the 0 is an untyped literal.
            If node.FunctionName.Value.ToLower = "isnull" AndAlso node.Parameters.Count = 2 AndAlso (TypeOf node.Parameters(1) Is IntegerLiteral OrElse TypeOf node.Parameters(1) Is NumericLiteral) Then
                AddEdit(node.Parameters(1), Function() "'" & CType(node.Parameters(1), Literal).Value & "'")
            ElseIf node.FunctionName.Value.ToLower = "isnull" AndAlso node.Parameters.Count = 2 AndAlso TypeOf node.Parameters(1) Is StringLiteral AndAlso CType(node.Parameters(1), StringLiteral).Value = "" Then
                AddEdit(node, Function() "isnull_blank(" & Render(node.Parameters(0)) & ")")
            End If
            If node.FunctionName.Value.ToLower = "datediff" AndAlso node.Parameters.Count = 3 Then
                ' The datepart in the first parameter is ignored and the result is always a day
                ' count, so datediff(month, '2026-01-31', '2026-02-01') gives 1 day here, where
                ' SQL Server counts the month boundaries crossed; for day the two agree.
                AddEdit(node, Function() "(cast(" & Render(node.Parameters(2)) & " as date) - cast(" & Render(node.Parameters(1)) & " as date))")
            End If
        End Sub

        ''' <summary>
        ''' LIKE ignores case, as SQL Server's default collation does; [..] patterns need SIMILAR TO.
        ''' </summary>
        Public Overrides Sub Visit(ByVal node As LikePredicate)
            ' Patterns holding a [ go to SIMILAR TO, which in PostgreSQL matches case-sensitively,
            ' so those comparisons do not ignore case as LIKE under SQL Server's default collation
            ' does.
            Dim lSimilar As Boolean = TypeOf node.SecondExpression Is StringLiteral AndAlso CType(node.SecondExpression, StringLiteral).Value.Contains("[")
            AddEdit(node, Function() Render(node.FirstExpression) & If(node.NotDefined, " not", "") & If(lSimilar, " similar to ", " ilike ") & Render(node.SecondExpression))
        End Sub

        Public Overrides Sub Visit(ByVal node As AssignmentSetClause)
            If node.Column IsNot Nothing AndAlso node.Column.MultiPartIdentifier.Count > 1 Then
                AddEdit(node.Column, Function() node.Column.MultiPartIdentifier.Identifiers.Last.Value)
            End If
        End Sub

        ''' <summary>
        ''' update a set ... from T a join ... becomes update T zz_upd set ... from T a join ...
        ''' where zz_upd.ctid = a.ctid, since PostgreSQL's FROM may not name the target again.
        ''' </summary>
        Public Overrides Sub Visit(ByVal node As UpdateSpecification)
            If node.FromClause Is Nothing OrElse Not TypeOf node.Target Is NamedTableReference Then Return
            Dim lTarget As String = CType(node.Target, NamedTableReference).SchemaObject.BaseIdentifier.Value
            Dim lFound As NamedTableReference = FindTable(node.FromClause.TableReferences, lTarget)
            If lFound Is Nothing Then Return
            AddEdit(node, Function()
                              Dim lName As String = If(lFound.Alias IsNot Nothing, lFound.Alias.Value, lFound.SchemaObject.BaseIdentifier.Value)
                              Dim lText As String = "update " & Render(lFound.SchemaObject) & " zz_upd set " & String.Join(", ", node.SetClauses.Select(Function(c) Render(c))) &
                                  " from " & String.Join(", ", node.FromClause.TableReferences.Select(Function(t) Render(t))) & " where zz_upd.ctid = " & lName & ".ctid"
                              If node.WhereClause IsNot Nothing Then lText &= " and (" & Render(node.WhereClause.SearchCondition) & ")"
                              Return lText
                          End Function)
        End Sub

        Public Overrides Sub Visit(ByVal node As IdentityOptions)
            AddEdit(node, Function() "generated by default as identity")
        End Sub

        Private Shared Function FindTable(ByVal lReferences As IEnumerable(Of TableReference), ByVal lName As String) As NamedTableReference
            For Each lReference As TableReference In lReferences
                If TypeOf lReference Is NamedTableReference Then
                    Dim lNamed As NamedTableReference = lReference
                    If String.Equals(If(lNamed.Alias IsNot Nothing, lNamed.Alias.Value, lNamed.SchemaObject.BaseIdentifier.Value), lName, StringComparison.OrdinalIgnoreCase) Then Return lNamed
                ElseIf TypeOf lReference Is JoinTableReference Then
                    Dim lJoin As JoinTableReference = lReference
                    Dim lFound As NamedTableReference = FindTable({lJoin.FirstTableReference, lJoin.SecondTableReference}, lName)
                    If lFound IsNot Nothing Then Return lFound
                End If
            Next
            Return Nothing
        End Function

        Private Function PgType(ByVal lType As DataTypeReference) As String
            If Not TypeOf lType Is SqlDataTypeReference Then Return Render(lType)
            Dim lSqlType As SqlDataTypeReference = lType
            Dim lParameters As String = If(lSqlType.Parameters.Count > 0 AndAlso lSqlType.Parameters(0).LiteralType <> LiteralType.Max, "(" & String.Join(",", lSqlType.Parameters.Select(Function(p) p.Value)) & ")", "")
            Select Case lSqlType.SqlDataTypeOption
                Case SqlDataTypeOption.Char, SqlDataTypeOption.VarChar, SqlDataTypeOption.NChar, SqlDataTypeOption.NVarChar, SqlDataTypeOption.Text, SqlDataTypeOption.NText
                    Return "varchar" & lParameters
                ' Tinyint and smallint widen to int, so cast(300 as tinyint) yields 300 here,
                ' where SQL Server raises an arithmetic overflow error; smallint values past 32767
                ' pass the same way.
                Case SqlDataTypeOption.Int, SqlDataTypeOption.SmallInt, SqlDataTypeOption.TinyInt
                    Return "int"
                Case SqlDataTypeOption.Decimal, SqlDataTypeOption.Numeric
                    Return "numeric" & lParameters
                Case SqlDataTypeOption.Money
                    Return "numeric(19,4)"
                Case SqlDataTypeOption.Float, SqlDataTypeOption.Real
                    Return "float8"
                Case SqlDataTypeOption.DateTime, SqlDataTypeOption.SmallDateTime, SqlDataTypeOption.DateTime2
                    Return "timestamp"
                Case Else
                    Return Render(lType)
            End Select
        End Function

        Private Function DateStyle(ByVal lStyle As ScalarExpression) As String
            Select Case Render(lStyle).Trim
                Case "101" : Return "MM/DD/YYYY"
                Case "102" : Return "YYYY.MM.DD"
                Case "103" : Return "DD/MM/YYYY"
                Case "105" : Return "DD-MM-YYYY"
                Case "106" : Return "DD Mon YYYY"
                Case "112" : Return "YYYYMMDD"
                ' Any other style, such as 104 or 111, falls back to this ISO-like layout, where
                ' SQL Server formats or parses each valid style its own way, for example 104 as
                ' dd.mm.yyyy.
                Case Else : Return "YYYY-MM-DD HH24:MI:SS"
            End Select
        End Function
#End Region
    End Class
End Namespace
