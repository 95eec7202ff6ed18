' Helpers for rewriting view SQL and for removing the legacy ItemGroup and ItemAltasnef storage
' columns. The text helpers scan T-SQL while passing over string literals, quoted identifiers and
' comments. They split select lists at top-level commas, resolve the table behind a wildcard
' qualifier, and build regexes for qualified column references. Column metadata read from
' sys.columns drives CONVERT and COLLATE wrappers, and snapshots taken before and after a rewrite
' are compared to detect drift. Every database call runs on the connection and transaction the
' caller passes in, and the dependency check is meant to precede the column drops.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Partial Public NotInheritable Class SilaItemMasterMigrationService

    ''' <summary>
    ''' Maps the qualifier of a "q.*" projection to the table it names in a FROM or JOIN clause. For
    ''' example, body "FROM dbo.TblItem i JOIN TblX x ON ..." with qualifier "i" returns "TblItem",
    ''' while qualifier "TblItem" finds nothing because that source has an alias.
    ''' </summary>
    Private Shared Function ResolveSimpleWildcardSourceName(body As String, qualifier As String) As String
        ' Only a plain identifier can be a qualifier, so bracketed or dotted qualifiers are
        ' rejected before any matching.
        If String.IsNullOrWhiteSpace(qualifier) OrElse Not Text.RegularExpressions.Regex.IsMatch(qualifier, "^[A-Za-z_][A-Za-z0-9_]*$") Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_WILDCARD_SOURCE")
        End If

        ' Captures an optional schema, the source name and an optional alias, each bracketed or
        ' plain. After a bare table, the alias group can swallow the next keyword, as in "FROM
        ' TblItem WHERE", so keyword aliases are cleared below.
        Dim sourcePattern =
            "(?is)\b(?:FROM|JOIN)\s+(?:(?<schema>\[[^\]]+\]|[A-Za-z_][A-Za-z0-9_]*)\s*\.\s*)?" &
            "(?<source>\[[^\]]+\]|[A-Za-z_][A-Za-z0-9_]*)(?:\s+(?:AS\s+)?(?<alias>\[[^\]]+\]|[A-Za-z_][A-Za-z0-9_]*))?"
        Dim sourceName = ""

        For Each clause As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(body, sourcePattern)
            Dim schemaName = StripIdentifierBrackets(clause.Groups("schema").Value)
            ' Sources in any schema other than dbo are skipped, while unqualified sources count as
            ' dbo.
            If schemaName <> "" AndAlso Not String.Equals(schemaName, "dbo", StringComparison.OrdinalIgnoreCase) Then Continue For

            Dim rawSource = StripIdentifierBrackets(clause.Groups("source").Value)
            Dim aliasName = StripIdentifierBrackets(clause.Groups("alias").Value)
            If IsSqlClauseKeyword(aliasName) Then aliasName = ""

            ' An alias, when present, is the only name that can match, and the table's own name
            ' stands as the qualifier only when there is no alias.
            If (aliasName <> "" AndAlso String.Equals(aliasName, qualifier, StringComparison.OrdinalIgnoreCase)) _
                OrElse (aliasName = "" AndAlso String.Equals(rawSource, qualifier, StringComparison.OrdinalIgnoreCase)) Then
                ' After brackets are stripped, the matched table must still be a plain identifier,
                ' so a name such as [Item Table] is rejected.
                If String.IsNullOrWhiteSpace(rawSource) OrElse Not Text.RegularExpressions.Regex.IsMatch(rawSource, "^[A-Za-z_][A-Za-z0-9_]*$") Then
                    Throw New InvalidOperationException("VIEWFATORA_REWRITE_UNSUPPORTED_WILDCARD_SOURCE")
                End If

                ' Several matches naming the same table are accepted, for example from a subquery,
                ' but the same qualifier bound to two different tables throws.
                If sourceName <> "" AndAlso Not String.Equals(sourceName, rawSource, StringComparison.OrdinalIgnoreCase) Then
                    Throw New InvalidOperationException("VIEWFATORA_REWRITE_AMBIGUOUS_WILDCARD_ALIAS: " & qualifier)
                End If
                sourceName = rawSource
            End If
        Next

        If sourceName = "" Then
            Throw New InvalidOperationException("VIEWFATORA_REWRITE_WILDCARD_SOURCE_NOT_FOUND: " & qualifier)
        End If
        Return sourceName
    End Function

    ''' <summary>
    ''' Searches only the code outside literals and comments, using case-sensitive ordinal Contains
    ''' on each segment. The callback returns each segment unchanged and only records a hit, so a
    ''' pattern that straddles a literal or comment is not found.
    ''' </summary>
    Private Shared Function ContainsSqlCodePattern(sql As String, pattern As String) As Boolean
        Dim found = False
        TransformSqlCodeSpans(sql, Function(codeSegment)
                                       If codeSegment.Contains(pattern) Then found = True
                                       Return codeSegment
                                   End Function)
        Return found
    End Function

    ''' <summary>
    ''' Does a literal, case-sensitive replacement in code segments, while literals and comments are
    ''' copied through untouched.
    ''' </summary>
    Private Shared Function ReplaceSqlCodePattern(sql As String, pattern As String, replacement As String) As String
        Return TransformSqlCodeSpans(sql, Function(codeSegment)
                                              Return codeSegment.Replace(pattern, replacement)
                                          End Function)
    End Function

    ''' <summary>
    ''' Walks the text one character at a time and asks SqlExcludedSegmentEnd whether a literal or
    ''' comment starts there. Any code gathered since segmentStart goes through transform, and the
    ''' excluded span is appended as it is. For "a='x'--c" followed by a newline and "b", transform
    ''' gets "a=", then "'x'" and "--c" are copied, then transform gets the newline plus "b".
    ''' </summary>
    Private Shared Function TransformSqlCodeSpans(sql As String, transform As Func(Of String, String)) As String
        ' The extra 128 characters of capacity leave room for replacements that lengthen the text.
        Dim result As New Text.StringBuilder(sql.Length + 128)
        Dim segmentStart = 0
        Dim index = 0
        Do While index < sql.Length
            Dim segmentEnd = SqlExcludedSegmentEnd(sql, index)
            If segmentEnd < 0 Then
                index += 1
            Else
                ' The check on segmentStart means two excluded spans that touch never cause
                ' transform to be called with an empty string.
                If index > segmentStart Then result.Append(transform(sql.Substring(segmentStart, index - segmentStart)))
                result.Append(sql.Substring(index, segmentEnd - index))
                index = segmentEnd
                segmentStart = index
            End If
        Loop
        ' Trailing code after the last excluded span, or the whole text when there is none, is
        ' transformed here.
        If segmentStart < sql.Length Then result.Append(transform(sql.Substring(segmentStart)))
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Returns the exclusive end of a string literal, double-quoted identifier, line comment or
    ''' block comment that starts at startIndex, or -1 when none starts there.
    ''' </summary>
    Private Shared Function SqlExcludedSegmentEnd(sql As String, startIndex As Integer) As Integer
        Dim current = sql(startIndex)
        Dim [next] = If(startIndex + 1 < sql.Length, sql(startIndex + 1), ControlChars.NullChar)

        ' A doubled quote inside the literal is an escape and does not close it. An unterminated
        ' literal runs to the end of the text.
        If current = "'"c OrElse current = """"c Then
            Dim quote = current
            Dim index = startIndex + 1
            Do While index < sql.Length
                If sql(index) = quote Then
                    If index + 1 < sql.Length AndAlso sql(index + 1) = quote Then
                        index += 2
                        Continue Do
                    End If
                    Return index + 1
                End If
                index += 1
            Loop
            Return sql.Length
        End If

        ' The span stops before the line break, so the newline stays in the following code
        ' segment.
        If current = "-"c AndAlso [next] = "-"c Then
            Dim index = startIndex + 2
            Do While index < sql.Length AndAlso sql(index) <> ControlChars.Lf AndAlso sql(index) <> ControlChars.Cr
                index += 1
            Loop
            Return index
        End If

        If current = "/"c AndAlso [next] = "*"c Then
            Dim depth = 1
            Dim index = startIndex + 2
            Do While index < sql.Length
                Dim local = If(index + 1 < sql.Length, sql(index + 1), ControlChars.NullChar)
                If sql(index) = "/"c AndAlso local = "*"c Then
                    depth += 1
                    index += 2
                ElseIf sql(index) = "*"c AndAlso local = "/"c Then
                    depth -= 1
                    index += 2
                    If depth = 0 Then Return index
                Else
                    index += 1
                End If
            Loop
            Return sql.Length
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Splits a select list at commas that sit outside parentheses, single-quoted strings and
    ''' bracketed names. For example, "a, ISNULL(b,0) AS c, [x,y]" gives "a", " ISNULL(b,0) AS c"
    ''' and " [x,y]". Pieces are not trimmed, and there is always at least one piece.
    ''' </summary>
    Private Shared Function SplitTopLevelProjection(projection As String) As List(Of String)
        Dim result As New List(Of String)
        Dim parenDepth = 0
        Dim start = 0
        Dim inString = False
        Dim inBracket = False
        Dim index = 0
        Do While index < projection.Length
            Dim ch = projection(index)
            If inString Then
                If ch = "'"c Then
                    ' A doubled quote is skipped as a pair so it does not end the string, and the
                    ' same handling applies to "]]" in brackets below.
                    If index + 1 < projection.Length AndAlso projection(index + 1) = "'"c Then
                        index += 1
                    Else
                        inString = False
                    End If
                End If
            ElseIf inBracket Then
                If ch = "]"c Then
                    If index + 1 < projection.Length AndAlso projection(index + 1) = "]"c Then
                        index += 1
                    Else
                        inBracket = False
                    End If
                End If
            Else
                Select Case ch
                    Case "'"c
                        inString = True
                    Case "["c
                        inBracket = True
                    Case "("c
                        parenDepth += 1
                    Case ")"c
                        parenDepth -= 1
                    Case ","c
                        If parenDepth = 0 Then
                            result.Add(projection.Substring(start, index - start))
                            start = index + 1
                        End If
                End Select
            End If
            index += 1
        Loop
        ' The text after the last top-level comma becomes the final piece, so N such commas give
        ' N+1 pieces.
        result.Add(projection.Substring(start))
        Return result
    End Function

    ''' <summary>
    ''' Finds the output column name of one projection item, trying a trailing "AS name" first and
    ''' then the last identifier, either on its own or after a dot. "ISNULL(i.Nm,'') AS Name" gives
    ''' "Name" and "i.[Item Code]" gives "Item Code". "COUNT(*)" and an alias without AS, such as
    ''' "i.Code c", both give "".
    ''' </summary>
    Private Shared Function ProjectionOutputName(expression As String) As String
        Dim aliasMatch = Text.RegularExpressions.Regex.Match(
            expression, "(?is)\bAS\s+(?<name>\[[^\]]+\]|[A-Za-z_][A-Za-z0-9_]*)\s*$")
        If aliasMatch.Success Then Return StripIdentifierBrackets(aliasMatch.Groups("name").Value)
        Dim columnMatch = Text.RegularExpressions.Regex.Match(
            expression, "(?is)(?:^|\.)\s*(?<name>\[[^\]]+\]|[A-Za-z_][A-Za-z0-9_]*)\s*$")
        If columnMatch.Success Then Return StripIdentifierBrackets(columnMatch.Groups("name").Value)
        Return ""
    End Function

    ''' <summary>
    ''' Returns one row per column of the dbo view in column_id order. A null collation becomes an
    ''' empty string so the before and after snapshots compare as equal values. A view that does not
    ''' exist gives an empty table.
    ''' </summary>
    Private Shared Function LoadViewColumnMetadata(connection As SqlConnection, transaction As SqlTransaction, viewName As String) As DataTable
        Return ExecuteDataTable(connection, transaction,
            "SELECT c.column_id,c.name,t.name AS TypeName,c.max_length,c.precision,c.scale,c.is_nullable," & vbLf &
            "       ISNULL(c.collation_name,N'') AS CollationName" & vbLf &
            "FROM sys.columns c" & vbLf &
            "JOIN sys.types t ON t.user_type_id=c.user_type_id" & vbLf &
            "WHERE c.object_id=OBJECT_ID(N'dbo." & SqlLiteral(viewName) & "')" & vbLf &
            "ORDER BY c.column_id;")
    End Function

    ''' <summary>
    ''' Wraps a base expression in CONVERT to the column's current character type and length, plus
    ''' its collation, so the rewritten column keeps the same declared shape. A column missing from
    ''' the metadata returns the expression unchanged.
    ''' </summary>
    Private Shared Function MetadataPreservingViewTextExpression(metadata As DataTable, columnName As String, baseExpression As String) As String
        ' The column name is embedded in a DataTable.Select filter, so its single quotes are
        ' doubled there.
        Dim rows = metadata.Select("name='" & columnName.Replace("'", "''") & "'")
        If rows.Length = 0 Then Return baseExpression
        If rows.Length <> 1 Then
            Throw New InvalidOperationException("VIEWFATORA_DUPLICATE_OUTPUT_COLUMN: " & columnName)
        End If

        Dim row = rows(0)
        Dim typeName = SafeString(row("TypeName")).ToLowerInvariant()
        Dim maxLength = Convert.ToInt32(row("max_length"), CultureInfo.InvariantCulture)
        Dim targetType As String
        Select Case typeName
            Case "nvarchar", "nchar"
                ' sys.columns stores max_length in bytes and -1 for max. Unicode types use two
                ' bytes per character, so 100 becomes nvarchar(50).
                targetType = typeName & "(" & If(maxLength < 0, "max", (maxLength \ 2).ToString(CultureInfo.InvariantCulture)) & ")"
            Case "varchar", "char"
                targetType = typeName & "(" & If(maxLength < 0, "max", maxLength.ToString(CultureInfo.InvariantCulture)) & ")"
            ' Only the four character types have a conversion here, and any other type throws.
            Case Else
                Throw New InvalidOperationException("VIEWFATORA_UNSUPPORTED_COMPATIBILITY_TYPE: " & columnName & " " & typeName)
        End Select

        Dim expression = "CONVERT(" & targetType & "," & baseExpression & ")"
        Dim collationName = SafeString(row("CollationName"))
        If collationName <> "" Then
            ' The collation name is spliced in unquoted, so only letters, digits and underscores
            ' are accepted.
            If Not Text.RegularExpressions.Regex.IsMatch(collationName, "^[A-Za-z0-9_]+$") Then
                Throw New InvalidOperationException("VIEWFATORA_UNSUPPORTED_COLLATION: " & collationName)
            End If
            expression &= " COLLATE " & collationName
        End If
        Return expression
    End Function

    ''' <summary>
    ''' Compares each column row with the row at the same position in the later snapshot across
    ''' eight catalog fields. Extra trailing columns in the later snapshot are allowed, but every
    ''' existing position must match exactly. For example, max_length going from 100 to 200 on Name
    ''' throws "VIEWFATORA_METADATA_DRIFT: Name.max_length".
    ''' </summary>
    Private Shared Sub ValidatePreservedViewMetadata(beforeColumns As DataTable, afterColumns As DataTable)
        If afterColumns.Rows.Count < beforeColumns.Rows.Count Then
            Throw New InvalidOperationException("VIEWFATORA_METADATA_COLUMN_COUNT_NARROWED")
        End If
        Dim comparedFields = New String() {
            "column_id", "name", "TypeName", "max_length", "precision", "scale", "is_nullable", "CollationName"}
        For rowIndex = 0 To beforeColumns.Rows.Count - 1
            For Each fieldName In comparedFields
                If Not Object.Equals(beforeColumns.Rows(rowIndex)(fieldName), afterColumns.Rows(rowIndex)(fieldName)) Then
                    Throw New InvalidOperationException(
                        "VIEWFATORA_METADATA_DRIFT: " &
                        SafeString(beforeColumns.Rows(rowIndex)("name")) & "." & fieldName)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Keeps the name list and the expression list aligned by index. A name already in the set is
    ''' ignored, so the first expression added for it wins. Name comparison follows the set's own
    ''' comparer.
    ''' </summary>
    Private Shared Sub AddRequiredViewOutput(outputNames As List(Of String),
                                            outputSet As HashSet(Of String),
                                            expressions As List(Of String),
                                            outputName As String,
                                            expression As String)
        If outputSet.Contains(outputName) Then Return
        outputNames.Add(outputName)
        outputSet.Add(outputName)
        expressions.Add(expression)
    End Sub

    ''' <summary>
    ''' Builds a case-insensitive regex for alias.column in which brackets are optional on both
    ''' parts and whitespace is allowed around the dot. The lookarounds stop matches inside longer
    ''' identifiers. With alias "i" and column "ItemGroup", it matches "[i] . itemgroup" but not
    ''' "xi.ItemGroup" or "i.ItemGroupId".
    ''' </summary>
    Private Shared Function QualifiedColumnPattern(tableAlias As String, columnName As String) As String
        Dim aliasPattern = Text.RegularExpressions.Regex.Escape(tableAlias)
        Dim columnPattern = Text.RegularExpressions.Regex.Escape(columnName)
        Dim qualifierPattern = "(?:\[" & aliasPattern & "\]|" & aliasPattern & ")"
        ' A reference through the table name itself may also carry a dbo schema prefix, bracketed
        ' or not.
        If String.Equals(tableAlias, "TblItem", StringComparison.OrdinalIgnoreCase) Then
            qualifierPattern = "(?:(?:\[dbo\]|dbo)\s*\.\s*)?" & qualifierPattern
        End If
        Return "(?i)(?<![A-Za-z0-9_])" & qualifierPattern & "\s*\.\s*(?:\[" & columnPattern & "\]|" & columnPattern & ")(?![A-Za-z0-9_])"
    End Function

    ''' <summary>
    ''' Trims the value, turns null into an empty string, and removes one outer pair of brackets
    ''' while unescaping "]]". For example, "[a]]b]" becomes "a]b".
    ''' </summary>
    Private Shared Function StripIdentifierBrackets(value As String) As String
        Dim result = If(value, "").Trim()
        If result.Length >= 2 AndAlso result(0) = "["c AndAlso result(result.Length - 1) = "]"c Then
            result = result.Substring(1, result.Length - 2).Replace("]]", "]")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Lets the source parser tell a real alias from the next clause keyword, ignoring case.
    ''' </summary>
    Private Shared Function IsSqlClauseKeyword(value As String) As Boolean
        Select Case If(value, "").Trim().ToUpperInvariant()
            Case "WHERE", "JOIN", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "ON",
                 "WITH", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns the index of the first whole-word, case-insensitive match of the keyword that is
    ''' outside parentheses, strings, brackets and comments, or -1. In "SELECT (SELECT 1 FROM a) x
    ''' FROM b", FROM finds the second occurrence. Block comments do not nest here, unlike in
    ''' SqlExcludedSegmentEnd.
    ''' </summary>
    Private Shared Function FindTopLevelKeyword(sql As String, keyword As String, startIndex As Integer) As Integer
        Dim parenDepth = 0
        Dim inString = False
        Dim inBracket = False
        Dim inLineComment = False
        Dim inBlockComment = False
        Dim index = Math.Max(0, startIndex)
        ' Scanning ends once fewer characters than the keyword's length remain.
        Do While index <= sql.Length - keyword.Length
            Dim ch = sql(index)
            Dim [next] = If(index + 1 < sql.Length, sql(index + 1), ControlChars.NullChar)
            If inLineComment Then
                If ch = ControlChars.Lf OrElse ch = ControlChars.Cr Then inLineComment = False
            ElseIf inBlockComment Then
                If ch = "*"c AndAlso [next] = "/"c Then
                    inBlockComment = False
                    index += 1
                End If
            ElseIf inString Then
                If ch = "'"c Then
                    If [next] = "'"c Then
                        index += 1
                    Else
                        inString = False
                    End If
                End If
            ElseIf inBracket Then
                If ch = "]"c Then
                    If [next] = "]"c Then
                        index += 1
                    Else
                        inBracket = False
                    End If
                End If
            ElseIf ch = "-"c AndAlso [next] = "-"c Then
                inLineComment = True
                index += 1
            ElseIf ch = "/"c AndAlso [next] = "*"c Then
                inBlockComment = True
                index += 1
            ElseIf ch = "'"c Then
                inString = True
            ElseIf ch = "["c Then
                inBracket = True
            ElseIf ch = "("c Then
                parenDepth += 1
            ElseIf ch = ")"c Then
                ' Depth never drops below zero, so a stray ")" cannot hide later top-level
                ' keywords.
                If parenDepth > 0 Then parenDepth -= 1
            ElseIf parenDepth = 0 AndAlso String.Compare(sql, index, keyword, 0, keyword.Length, StringComparison.OrdinalIgnoreCase) = 0 Then
                ' A letter, digit or underscore next to the match means it is part of a longer
                ' word, as in "FROMDATE" or "X_FROM".
                Dim leftBoundary = index = 0 OrElse (Not Char.IsLetterOrDigit(sql(index - 1)) AndAlso sql(index - 1) <> "_"c)
                Dim rightIndex = index + keyword.Length
                Dim rightBoundary = rightIndex >= sql.Length OrElse (Not Char.IsLetterOrDigit(sql(rightIndex)) AndAlso sql(rightIndex) <> "_"c)
                If leftBoundary AndAlso rightBoundary Then Return index
            End If
            index += 1
        Loop
        Return -1
    End Function

    Private Shared Sub EnsureNoRemainingColumnDependencies(connection As SqlConnection, transaction As SqlTransaction)
        ' Any object that still references either column is reported by name before the drop,
        ' instead of being left pointing at a missing column. Only the first one found is
        ' reported. The catalog keeps column ids for schema-bound references only, so the columns
        ' of a non-schema-bound reference are read from sys.dm_sql_referenced_entities.
        Dim remaining = ExecuteScalar(connection, transaction,
            "SELECT TOP(1) QUOTENAME(OBJECT_SCHEMA_NAME(d.referencing_id))+N'.'+QUOTENAME(OBJECT_NAME(d.referencing_id))" & vbLf &
            "FROM sys.sql_expression_dependencies d" & vbLf &
            "WHERE d.referenced_id=OBJECT_ID(N'dbo.TblItem')" & vbLf &
            "  AND (d.referenced_minor_id IN(" & vbLf &
            "      COLUMNPROPERTY(OBJECT_ID(N'dbo.TblItem'),N'ItemGroup','ColumnId')," & vbLf &
            "      COLUMNPROPERTY(OBJECT_ID(N'dbo.TblItem'),N'ItemAltasnef','ColumnId'))" & vbLf &
            "    OR (d.is_schema_bound_reference=0 AND EXISTS(" & vbLf &
            "      SELECT 1 FROM sys.dm_sql_referenced_entities(QUOTENAME(OBJECT_SCHEMA_NAME(d.referencing_id))+N'.'+QUOTENAME(OBJECT_NAME(d.referencing_id)),N'OBJECT') r" & vbLf &
            "      WHERE r.referenced_id=d.referenced_id AND r.referenced_minor_name IN(N'ItemGroup',N'ItemAltasnef'))));")
        ' An empty result means no referencing object was found and the columns can be dropped.
        If SafeString(remaining) <> "" Then
            Throw New InvalidOperationException("LEGACY_COLUMN_DEPENDENCY_REMAINS: " & SafeString(remaining))
        End If
    End Sub

    ''' <summary>
    ''' Each default constraint is dropped before its column, because SQL Server refuses to drop a
    ''' column that still has one. The two TblItem columns are dropped in one statement, so both
    ''' must exist. The other tables are checked first, which lets those drops be skipped when a
    ''' table or column is already gone.
    ''' </summary>
    Private Shared Sub DropLegacyStorageColumns(connection As SqlConnection, transaction As SqlTransaction, hasGroupSheetLegacyText As Boolean)
        DropDefaultConstraint(connection, transaction, "TblItem", "ItemGroup")
        DropDefaultConstraint(connection, transaction, "TblItem", "ItemAltasnef")
        ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItem DROP COLUMN ItemGroup,ItemAltasnef;")
        ' The group-sheet column is dropped only when the caller reports legacy text there and the
        ' column still exists.
        If hasGroupSheetLegacyText AndAlso ColumnExists(connection, transaction, "TblItemGroupAndSheet", "ItemGroup") Then
            DropDefaultConstraint(connection, transaction, "TblItemGroupAndSheet", "ItemGroup")
            ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItemGroupAndSheet DROP COLUMN ItemGroup;")
        End If
        If TableExists(connection, transaction, "TblItemJardMemoLine") Then
            If ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemGroup") Then
                DropDefaultConstraint(connection, transaction, "TblItemJardMemoLine", "ItemGroup")
                ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine DROP COLUMN ItemGroup;")
            End If
            If ColumnExists(connection, transaction, "TblItemJardMemoLine", "ItemAltasnef") Then
                DropDefaultConstraint(connection, transaction, "TblItemJardMemoLine", "ItemAltasnef")
                ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo.TblItemJardMemoLine DROP COLUMN ItemAltasnef;")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the default constraint on one column through sys.default_constraints and drops it by
    ''' its quoted name. SQL Server allows at most one default per column, so a single scalar is
    ''' enough. When no constraint exists, nothing is executed.
    ''' </summary>
    Private Shared Sub DropDefaultConstraint(connection As SqlConnection, transaction As SqlTransaction, tableName As String, columnName As String)
        Dim constraintName = SafeString(ExecuteScalar(connection, transaction,
            "SELECT dc.name" & vbLf &
            "FROM sys.default_constraints dc" & vbLf &
            "JOIN sys.columns c ON c.object_id=dc.parent_object_id AND c.column_id=dc.parent_column_id" & vbLf &
            "WHERE dc.parent_object_id=OBJECT_ID(N'dbo." & SqlLiteral(tableName) & "')" & vbLf &
            "  AND c.name=N'" & SqlLiteral(columnName) & "';"))
        If constraintName <> "" Then
            ExecuteNonQuery(connection, transaction, "ALTER TABLE dbo." & QuoteIdentifier(tableName) &
                " DROP CONSTRAINT " & QuoteIdentifier(constraintName) & ";")
        End If
    End Sub

End Class
