Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Globalization

Friend NotInheritable Class VelratoDocumentLineOrder
    ''' <summary>
    ''' Cache keys are the server, the database and F (invoice lines) or Q (journal lines), matched
    ''' case-insensitively. Only a positive check is stored, so a column added later is found on the
    ''' next call.
    ''' </summary>
    Private Shared ReadOnly ReadyDatabases As New ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Sub New()
    End Sub

    Friend Shared Function IsReady(connection As SqlConnection, transaction As SqlTransaction, invoice As Boolean) As Boolean
        ' With no connection the key is empty and fails the length test below, so the cache is
        ' neither read nor written.
        Dim database As String = If(connection Is Nothing, "", connection.DataSource & "|" & connection.Database & "|" & If(invoice, "F", "Q"))
        Dim cached As Boolean
        If database.Length > 2 AndAlso ReadyDatabases.TryGetValue(database, cached) AndAlso cached Then Return True

        ' COL_LENGTH gives NULL when the table or the column is absent, so the query returns 1
        ' only when VelratoLineOrder exists on the chosen table.
        Using command As New SqlCommand("SELECT CASE WHEN COL_LENGTH(@table,N'VelratoLineOrder') IS NULL THEN 0 ELSE 1 END", connection, transaction)
            command.Parameters.Add("@table", SqlDbType.NVarChar, 128).Value = If(invoice, "dbo.TblFatoraHaraka", "dbo.TblQaid")
            Dim ready As Boolean = Convert.ToInt32(command.ExecuteScalar()) = 1
            If ready AndAlso database.Length > 2 Then ReadyDatabases(database) = True
            Return ready
        End Using
    End Function

    Friend Shared Function OrderSql(connection As SqlConnection, transaction As SqlTransaction, invoice As Boolean, aliasName As String) As String
        Return OrderSql(IsReady(connection, transaction, invoice), aliasName)
    End Function

    ''' <summary>
    ''' Builds an ORDER BY list for the given alias. The alias is restricted to four letters because
    ''' it is pasted into SQL text. When ready, lines with a positive VelratoLineOrder come first,
    ''' sorted by that value. Lines with zero or NULL come after them, sorted by IDNumber. For
    ''' example, ids 5 (order 2), 7 (order 1) and 3 (NULL) sort as 7, 5, 3. A NULL fails the &gt;0
    ''' test, so it falls into the second group.
    ''' </summary>
    Friend Shared Function OrderSql(ready As Boolean, aliasName As String) As String
        If aliasName <> "a" AndAlso aliasName <> "b" AndAlso aliasName <> "q" AndAlso aliasName <> "h" Then Throw New ArgumentException("Unsupported line alias.")
        Dim alias_ As String = aliasName & "."

        If Not ready Then Return alias_ & "IDNumber"
        Return "CASE WHEN " & alias_ & "VelratoLineOrder>0 THEN 0 ELSE 1 END," &
            "CASE WHEN " & alias_ & "VelratoLineOrder>0 THEN " & alias_ & "VelratoLineOrder ELSE 0 END," & alias_ & "IDNumber"
    End Function

    ''' <summary>
    ''' Opens its own short-lived connection with no transaction, only to resolve the ordering text.
    ''' </summary>
    Friend Shared Function ReadOrderSql(connectionString As String, invoice As Boolean, aliasName As String) As String
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return OrderSql(connection, Nothing, invoice, aliasName)
        End Using
    End Function

    ''' <summary>
    ''' Checks the journal-line table and always uses alias a. The fallback is an int constant, so
    ''' the selected column keeps the same type either way.
    ''' </summary>
    Friend Shared Function ValueSql(connection As SqlConnection, transaction As SqlTransaction) As String
        If Not IsReady(connection, transaction, False) Then Return "CONVERT(int,0)"
        Return "ISNULL(a.VelratoLineOrder,0)"
    End Function

    Friend Shared Function PlaceChildrenAfterParentSql(owner As Long, sheet As Long, parent As Long, childPredicate As String) As String
        If owner <= 0 OrElse sheet <= 0 OrElse parent <= 0 OrElse String.IsNullOrWhiteSpace(childPredicate) Then Throw New ArgumentException("A document, its parent line and a child rule are required.")
        ' UPDLOCK,HOLDLOCK keep the document's lines locked until the transaction ends, so the
        ' numbering is not based on a set that others are changing.
        Dim body As String = "SET NOCOUNT ON;" &
            "DECLARE @r TABLE(IDNumber bigint NOT NULL PRIMARY KEY,Rn bigint NOT NULL,Child bit NOT NULL);" &
            "INSERT @r(IDNumber,Rn,Child) SELECT b.IDNumber,ROW_NUMBER() OVER(ORDER BY " & OrderSql(True, "b") & "),CASE WHEN b.IDNumber<>@parent AND (" & childPredicate & ") THEN 1 ELSE 0 END FROM dbo.TblFatoraHaraka b WITH(UPDLOCK,HOLDLOCK) WHERE b.FatoraID=@owner AND b.DocumentType=@sheet;" &
            "DECLARE @p bigint=(SELECT Rn FROM @r WHERE IDNumber=@parent);IF @p IS NULL OR NOT EXISTS(SELECT 1 FROM @r WHERE Child=1) RETURN;" &
            "DECLARE @t TABLE(IDNumber bigint NOT NULL PRIMARY KEY,Rn bigint NOT NULL,Target bigint NOT NULL);" &
            "INSERT @t(IDNumber,Rn,Target) SELECT IDNumber,Rn,ROW_NUMBER() OVER(ORDER BY CASE WHEN Child=1 THEN @p*1000000+500000+Rn ELSE Rn*1000000 END) FROM @r;" &
            "IF NOT EXISTS(SELECT 1 FROM @t WHERE Target<>Rn) RETURN;" &
            "UPDATE b SET VelratoLineOrder=CONVERT(int,t.Target) FROM dbo.TblFatoraHaraka b JOIN @t t ON t.IDNumber=b.IDNumber WHERE b.FatoraID=@owner AND b.DocumentType=@sheet AND ISNULL(b.VelratoLineOrder,0)<>t.Target;"
        ' Invariant culture keeps ids free of group separators in the literal SQL.
        Dim invariant As Func(Of Long, String) = Function(value) value.ToString(CultureInfo.InvariantCulture)
        ' The body runs through sp_executesql behind a COL_LENGTH check, so the batch compiles and
        ' does nothing when the column is absent. Quotes are doubled because the body, including
        ' childPredicate, is embedded in an N'' literal.
        Return "IF COL_LENGTH(N'dbo.TblFatoraHaraka',N'VelratoLineOrder') IS NOT NULL EXEC sys.sp_executesql N'" & body.Replace("'", "''") & "',N'@owner bigint,@sheet bigint,@parent bigint',@owner=" & invariant(owner) & ",@sheet=" & invariant(sheet) & ",@parent=" & invariant(parent) & ";"
    End Function

    ''' <summary>
    ''' Writes a complete order (ordinals 1..n) inside the caller's transaction. It first validates
    ''' the list, then locks and compares the stored line set, then updates and reads back to
    ''' verify. Any mismatch throws, leaving rollback to the caller.
    ''' </summary>
    Friend Shared Sub ApplyWithin(connection As SqlConnection, transaction As SqlTransaction, invoice As Boolean, sheet As Long, owner As Long, orderedIds As IList(Of Long))
        If connection Is Nothing OrElse transaction Is Nothing OrElse transaction.Connection IsNot connection Then Throw New ArgumentException("An owned transaction is required.")
        If sheet <= 0 OrElse owner <= 0 OrElse orderedIds Is Nothing OrElse orderedIds.Count = 0 Then Throw New ArgumentException("A complete document line order is required.")
        If Not IsReady(connection, transaction, invoice) Then Throw New InvalidOperationException("LINE_ORDER_SCHEMA_REQUIRED")

        Dim requested As New HashSet(Of Long)()
        For Each lineId As Long In orderedIds
            ' Ids must be positive and unique; a duplicate would give one line two ordinals.
            If lineId <= 0 OrElse Not requested.Add(lineId) Then Throw New InvalidOperationException("LINE_ORDER_IDENTITY")
        Next

        Dim table As String = If(invoice, "TblFatoraHaraka", "TblQaid")
        Dim owner_column As String = If(invoice, "FatoraID", "QaidID")
        Dim current As New HashSet(Of Long)()
        ' Table and owner column come from two fixed literals. The range locks keep lines from
        ' being added or removed until commit, so the set check stays true through the updates.
        Using enumerate As New SqlCommand("SELECT IDNumber FROM dbo." & table & " WITH(UPDLOCK,HOLDLOCK) WHERE DocumentType=@sheet AND " & owner_column & "=@owner", connection, transaction)
            enumerate.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            enumerate.Parameters.Add("@owner", SqlDbType.BigInt).Value = owner
            Using reader As SqlDataReader = enumerate.ExecuteReader()
                While reader.Read()
                    current.Add(Convert.ToInt64(reader(0)))
                End While
            End Using
        End Using
        ' The list must name exactly every current line, no more and no fewer.
        If Not current.SetEquals(requested) Then Throw New InvalidOperationException("LINE_ORDER_CHANGED")

        Using update As New SqlCommand("UPDATE dbo." & table & " SET VelratoLineOrder=@ordinal WHERE IDNumber=@line AND DocumentType=@sheet AND " & owner_column & "=@owner", connection, transaction)
            update.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            update.Parameters.Add("@owner", SqlDbType.BigInt).Value = owner
            update.Parameters.Add("@line", SqlDbType.BigInt)
            update.Parameters.Add("@ordinal", SqlDbType.Int)
            For index As Integer = 0 To orderedIds.Count - 1
                update.Parameters("@line").Value = orderedIds(index)
                update.Parameters("@ordinal").Value = index + 1
                ' Each line must match exactly one row; otherwise it changed since the check.
                If update.ExecuteNonQuery() <> 1 Then Throw New InvalidOperationException("LINE_ORDER_CHANGED")
            Next
        End Using

        ' Reads lines back by ordinal. Each row must match the list at its position, with ordinal
        ' index+1 and no NULL.
        Using verify As New SqlCommand("SELECT IDNumber,VelratoLineOrder FROM dbo." & table & " WITH(HOLDLOCK) WHERE DocumentType=@sheet AND " & owner_column & "=@owner ORDER BY VelratoLineOrder,IDNumber", connection, transaction)
            verify.Parameters.Add("@sheet", SqlDbType.BigInt).Value = sheet
            verify.Parameters.Add("@owner", SqlDbType.BigInt).Value = owner
            Dim index As Integer = 0
            Using reader As SqlDataReader = verify.ExecuteReader()
                While reader.Read()
                    If index >= orderedIds.Count OrElse reader.IsDBNull(1) OrElse Convert.ToInt64(reader(0)) <> orderedIds(index) OrElse Convert.ToInt32(reader(1)) <> index + 1 Then
                        Throw New InvalidOperationException("LINE_ORDER_VERIFY")
                    End If
                    index += 1
                End While
            End Using
            ' Catches the case where fewer rows come back than were listed.
            If index <> orderedIds.Count Then Throw New InvalidOperationException("LINE_ORDER_VERIFY")
        End Using
    End Sub
End Class

''' <summary>
''' Holds no logic: six settable properties that stay False or Nothing until assigned.
''' </summary>
Friend NotInheritable Class VelratoInvoiceLineOrderResult
    Friend Property Saved As Boolean
    Friend Property ErrorCode As String
    Friend Property OpeningStamp As String
    Friend Property RequiresReload As Boolean
    Friend Property NativeBeforeSnapshot As String
    Friend Property NativeAfterSnapshot As String
End Class
