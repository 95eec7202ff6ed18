' Builds and reads document numbers that end in a branch marker "D<branch>-<serial>", and keeps
' serial counters in a SQL Server table that is created on first use. Reserve advances the counter
' row for a branch, sheet, scope and year key inside the caller's transaction and returns the
' value it had before; AllocateForSheet and AllocateForScope pass that value to FormatMarked.
' FamilyNumber chooses between a branch reservation and the caller's classic number. NoteArrived
' and MergeRows change counters only through Raise, which can only move them upward, and ReadRows
' exports the whole table for such merges.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Server-side source for branch-marked document numbers.
'''
''' Reserves the next serial for a branch from a counter row in the
''' database, so a number cannot repeat. The marked text keeps both the
''' branch number and the serial inside that branch, for example
''' IV-2024-D35-00034.
''' </summary>
Public NotInheritable Class SilaBranchNumbering
    ''' <summary>
    ''' The table name is joined into the SQL text and into the constraint names below, so it must
    ''' stay a plain identifier.
    ''' </summary>
    Public Const TableName As String = "TblSilaOfflineNumber"
    ''' <summary>
    ''' MarkedPattern needs at least five serial digits, so a smaller width would produce numbers
    ''' that IsMarked no longer recognises.
    ''' </summary>
    Public Const MinimumWidth As Integer = 5
    Public Const WorkOrderScope As String = "WO"
    ''' <summary>
    ''' Matches the nvarchar(40) Scope column; Cut shortens scopes to this length before binding.
    ''' </summary>
    Friend Const MaxScopeLength As Integer = 40

    ''' <summary>
    ''' The CATCH rethrows only when the table is still missing, so a failure caused by another
    ''' session creating the table first is ignored. The four-column primary key gives one counter
    ''' row per key; year 0 stands for a counter that is not yearly.
    ''' </summary>
    Private Const EnsureTableSql As String = "IF OBJECT_ID(N'dbo." & TableName & "',N'U') IS NULL " &
        "BEGIN TRY EXEC(N'CREATE TABLE dbo." & TableName & "(" &
        "BranchID bigint NOT NULL," &
        "SheetID bigint NOT NULL CONSTRAINT DF_" & TableName & "_Sheet DEFAULT(0)," &
        "Scope nvarchar(40) NOT NULL CONSTRAINT DF_" & TableName & "_Scope DEFAULT(N'''')," &
        "NumberYear int NOT NULL CONSTRAINT DF_" & TableName & "_Year DEFAULT(0)," &
        "NextNumber bigint NOT NULL CONSTRAINT DF_" & TableName & "_Next DEFAULT(1)," &
        "UpdatedUtc datetime2(0) NOT NULL CONSTRAINT DF_" & TableName & "_Upd DEFAULT(SYSUTCDATETIME())," &
        "CONSTRAINT PK_" & TableName & " PRIMARY KEY(BranchID,SheetID,Scope,NumberYear))')" &
        "; END TRY BEGIN CATCH IF OBJECT_ID(N'dbo." & TableName & "',N'U') IS NULL THROW; END CATCH; "

    Private Const ReserveSql As String = "SET NOCOUNT ON; " & EnsureTableSql &
        "DECLARE @r TABLE(N bigint); " &
        "MERGE dbo." & TableName & " WITH (HOLDLOCK) AS t " &
        "USING (SELECT @b AS BranchID, @s AS SheetID, @scope AS Scope, @y AS NumberYear) AS s " &
        "ON t.BranchID=s.BranchID AND t.SheetID=s.SheetID AND t.Scope=s.Scope AND t.NumberYear=s.NumberYear " &
        "WHEN MATCHED THEN UPDATE SET NextNumber=t.NextNumber+1, UpdatedUtc=SYSUTCDATETIME() " &
        "WHEN NOT MATCHED THEN INSERT(BranchID,SheetID,Scope,NumberYear,NextNumber) " &
        "VALUES(s.BranchID,s.SheetID,s.Scope,s.NumberYear,2) " &
        "OUTPUT CASE WHEN $action=N'INSERT' THEN CONVERT(bigint,1) ELSE deleted.NextNumber END INTO @r(N); " &
        "SELECT TOP(1) N FROM @r;"

    Private Const RaiseSql As String = "SET NOCOUNT ON; " & EnsureTableSql &
        "MERGE dbo." & TableName & " WITH (HOLDLOCK) AS t " &
        "USING (SELECT @b AS BranchID, @s AS SheetID, @scope AS Scope, @y AS NumberYear, @n AS NextNumber) AS s " &
        "ON t.BranchID=s.BranchID AND t.SheetID=s.SheetID AND t.Scope=s.Scope AND t.NumberYear=s.NumberYear " &
        "WHEN MATCHED AND t.NextNumber<s.NextNumber THEN UPDATE SET NextNumber=s.NextNumber, UpdatedUtc=SYSUTCDATETIME() " &
        "WHEN NOT MATCHED THEN INSERT(BranchID,SheetID,Scope,NumberYear,NextNumber) " &
        "VALUES(s.BranchID,s.SheetID,s.Scope,s.NumberYear,s.NextNumber);"

    ''' <summary>
    ''' When the table does not exist, no SELECT runs and ReadRows gets no rows.
    ''' </summary>
    Private Const ReadSql As String = "SET NOCOUNT ON; " &
        "IF OBJECT_ID(N'dbo." & TableName & "',N'U') IS NOT NULL " &
        "SELECT BranchID,SheetID,Scope,NumberYear,NextNumber FROM dbo." & TableName & " " &
        "ORDER BY BranchID,SheetID,Scope,NumberYear;"

    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    ''' <summary>
    ''' D, a branch of 1 to 9 digits, a hyphen and a serial of 5 to 15 digits, anchored at the end
    ''' by \z. The lookbehind rejects a D that follows a letter or digit, so "XD35-00034" is
    ''' unmarked while "-D35-00034" is marked. These digit limits keep both numbers within Long.
    ''' </summary>
    Private Shared ReadOnly MarkedPattern As New Regex(
        "(?<![\p{L}\p{N}])D(?<b>[0-9]{1,9})-(?<n>[0-9]{5,15})\z",
        RegexOptions.Compiled Or RegexOptions.CultureInvariant)

    ''' <summary>
    ''' Only shared members, so the class is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' "D1-00001" is the shortest text that can match, at 8 characters, so shorter or hyphen-free
    ''' text is rejected before the regex runs.
    ''' </summary>
    Public Shared Function IsMarked(documentNo As String) As Boolean
        If String.IsNullOrEmpty(documentNo) OrElse documentNo.Length < 8 OrElse documentNo.IndexOf("-"c) < 0 Then
            Return False
        End If

        Return MarkedPattern.IsMatch(documentNo.Trim())
    End Function

    Friend Shared Function TryParse(documentNo As String,
                                    ByRef branchId As Long,
                                    ByRef counter As Long,
                                    ByRef year As Integer) As Boolean
        ' The outputs are cleared first, so every False result leaves them at zero.
        branchId = 0 : counter = 0 : year = 0
        If Not IsMarked(documentNo) Then Return False

        Dim clean As String = documentNo.Trim()
        Dim m As Match = MarkedPattern.Match(clean)
        If Not m.Success Then Return False
        Dim b As Long : Dim n As Long
        If Not Long.TryParse(m.Groups("b").Value, NumberStyles.None, Inv, b) OrElse
                Not Long.TryParse(m.Groups("n").Value, NumberStyles.None, Inv, n) Then
            branchId = 0 : counter = 0
            Return False
        End If

        ' The year is taken only from four digits directly before "-D" that start the text or
        ' follow a character that is not a digit. IV-2024-D35-00034 gives year 2024, branch 35
        ' and counter 34. FL12-D35-00034 gives year 0.
        If m.Index >= 5 AndAlso clean(m.Index - 1) = "-"c Then
            ' For IV-2024-D35-00034 the match starts at index 8 and index 7 is "-", so the four
            ' characters at index 3 give "2024"; index 2 is "-", which is not a digit, so the year
            ' is accepted.
            Dim candidate As String = clean.Substring(m.Index - 5, 4)
            Dim yr As Integer
            If candidate.All(Function(ch As Char) ch >= "0"c AndAlso ch <= "9"c) AndAlso
                    Integer.TryParse(candidate, NumberStyles.None, Inv, yr) AndAlso
                    (m.Index = 5 OrElse Not Char.IsDigit(clean(m.Index - 6))) Then
                year = yr
            End If
        End If

        branchId = b : counter = n
        Return True
    End Function

    ''' <summary>
    ''' With prefix "IV-", yearly, 2024, branch 35, counter 34 and padding 0, head is "IV-2024-".
    ''' That already ends in a hyphen, so the result is IV-2024-D35-00034. Prefix "IV" gives
    ''' "IV2024-D35-00034", which TryParse still reads as year 2024.
    ''' </summary>
    Public Shared Function FormatMarked(prefix As String, yearly As Boolean,
                                        year As Integer, branchId As Long,
                                        counter As Long, padding As Integer) As String
        Dim head As String = If(prefix, "").Trim() & If(yearly, year.ToString("0000", Inv) & "-", "")
        ' Without yearly numbering, the branch marker must still separate
        ' a prefix that ends with a letter or digit, for example FL12-D35-00034.
        If head.Length > 0 AndAlso Char.IsLetterOrDigit(head(head.Length - 1)) Then head &= "-"
        ' Padding of zero or less means 5; other values are clamped to 5..12, so 3 becomes 5 and
        ' 20 becomes 12. PadLeft never shortens, so a counter with more digits than the width
        ' keeps them all, and a counter below 1 is shown as 1.
        Dim width As Integer = Math.Max(MinimumWidth, If(padding <= 0, MinimumWidth, Math.Min(padding, 12)))
        Return head & "D" & branchId.ToString(Inv) & "-" &
            Math.Max(counter, 1L).ToString(Inv).PadLeft(width, "0"c)
    End Function

    ''' <summary>
    ''' Returns 0 outside a branch database, for a missing or unopened connection, and for a branch
    ''' id that is not positive; callers treat 0 as having no branch.
    ''' </summary>
    Friend Shared Function BranchIdOf(connection As SqlConnection) As Long
        If Not SilaBranchMode.IsBranchDatabase Then Return 0
        If connection Is Nothing OrElse Not SilaBranchMode.IsOpenDatabase(connection) Then Return 0

        Dim id As Long = SilaBranchMode.BranchID
        Return If(id > 0, id, 0)
    End Function

    ''' <summary>
    ''' Scopes that agree in their first 40 characters after trimming share one counter row.
    ''' </summary>
    Private Shared Function Cut(scope As String) As String
        Dim s As String = If(scope, "").Trim()
        Return If(s.Length <= MaxScopeLength, s, s.Substring(0, MaxScopeLength))
    End Function

    ''' <summary>
    ''' The reserved value is the serial to use now. Because it runs in the caller's transaction, a
    ''' rollback also undoes the increment.
    ''' </summary>
    Friend Shared Function Reserve(connection As SqlConnection,
                                   transaction As SqlTransaction,
                                   branchId As Long,
                                   sheetId As Long,
                                   scope As String,
                                   year As Integer) As Long
        Using cmd As New SqlCommand(ReserveSql, connection, transaction)
            cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = branchId
            cmd.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
            cmd.Parameters.Add("@scope", SqlDbType.NVarChar, MaxScopeLength).Value = Cut(scope)
            cmd.Parameters.Add("@y", SqlDbType.Int).Value = year

            Dim value As Object = cmd.ExecuteScalar()
            ' An empty result is an error here rather than a silent serial of 0.
            If value Is Nothing OrElse IsDBNull(value) Then
                Throw New InvalidOperationException("OFFLINE_NUMBER_NOT_RESERVED")
            End If
            Return Convert.ToInt64(value, Inv)
        End Using
    End Function

    Friend Shared Function AllocateForSheet(connection As SqlConnection,
                                            transaction As SqlTransaction,
                                            branchId As Long,
                                            sheetId As Long,
                                            documentDate As Date?) As String
        Dim settings As VelratoDocumentNumbering.BookNumbering =
            VelratoDocumentNumbering.ReadSettings(connection, transaction, sheetId)
        ' Without a document date the current year is used. Non-yearly books store year 0 in the
        ' key, so their serials continue across years, while a yearly book starts a new key at 1
        ' each year.
        Dim year As Integer = If(documentDate.HasValue, documentDate.Value.Year, Date.Today.Year)
        Dim counter As Long = Reserve(connection, transaction, branchId, sheetId, "",
            If(settings.Yearly, year, 0))
        Return FormatMarked(settings.Prefix, settings.Yearly, year, branchId, counter, settings.Padding)
    End Function

    Friend Shared Function AllocateForScope(connection As SqlConnection,
                                            transaction As SqlTransaction,
                                            branchId As Long,
                                            scope As String) As String
        ' Sheet 0, year 0, no prefix and width 5, so branch 35 with counter 7 gives "D35-00007".
        Dim counter As Long = Reserve(connection, transaction, branchId, 0, scope, 0)
        Return FormatMarked("", False, 0, branchId, counter, MinimumWidth)
    End Function

    Friend Shared Function FamilyNumber(connection As SqlConnection,
                                        transaction As SqlTransaction,
                                        scope As String,
                                        classic As Func(Of String),
                                        recentSql As String,
                                        Optional exceptId As Long = 0) As String
        ' A branch database always takes the branch reservation and never calls classic.
        Dim branchId As Long = BranchIdOf(connection)
        If branchId > 0 Then Return AllocateForScope(connection, transaction, branchId, scope)

        Dim number As String = classic.Invoke()
        ' An unmarked classic number is returned unchanged. A marked one is replaced by the serial
        ' after the first unmarked value found in recentSql, so the row order of recentSql decides
        ' which value counts as most recent.
        If Not IsMarked(number) Then Return number

        Dim recentNumber As String = ""
        Using cmd As New SqlCommand(recentSql, connection, transaction)
            ' @x is bound only when the query text uses it; exceptId defaults to 0.
            If recentSql.IndexOf("@x", StringComparison.Ordinal) >= 0 Then
                cmd.Parameters.Add("@x", SqlDbType.BigInt).Value = exceptId
            End If
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    ' Null, blank and marked values are skipped, so branch numbers never feed the
                    ' classic sequence. If none remains, GetNextSerial receives an empty string.
                    If reader.IsDBNull(0) Then Continue While
                    Dim candidate As String = Convert.ToString(reader.GetValue(0), Inv).Trim()
                    If candidate <> "" AndAlso Not IsMarked(candidate) Then
                        recentNumber = candidate
                        Exit While
                    End If
                End While
            End Using
        End Using
        Return SilaTreeNumbering.GetNextSerial(recentNumber)
    End Function

    Friend Shared Sub NoteArrived(connection As SqlConnection,
                                  transaction As SqlTransaction,
                                  sheetId As Long,
                                  scope As String,
                                  documentNo As String)
        ' Unmarked numbers are ignored. The year goes into the key only when the sheet is positive
        ' and its book is yearly, which matches the year AllocateForSheet uses. The key matches
        ' AllocateForSheet only when scope is empty after trimming. For IV-2024-D35-00034 on a
        ' yearly sheet, the counter for branch 35 and year 2024 is raised to 35.
        Dim branchId As Long : Dim counter As Long : Dim year As Integer
        Try
            ' Storing counter + 1 makes later local reservations for this key start past the
            ' arrived number. SqlException is traced and then rethrown; all exceptions reach
            ' the caller.
            If Not TryParse(documentNo, branchId, counter, year) Then Return
            Dim nextYear As Integer = 0
            If sheetId > 0 AndAlso VelratoDocumentNumbering.ReadSettings(connection, transaction, sheetId).Yearly Then
                nextYear = year
            End If
            Raise(connection, transaction, branchId, sheetId, scope, nextYear, counter + 1)
        Catch ex As SqlException
            Trace.WriteLine("Offline number memory: " & ex.Number.ToString(Inv))
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Stores nextNumber only if it is above the current value, so arrivals and merges never lower
    ''' a counter.
    ''' </summary>
    Private Shared Sub Raise(connection As SqlConnection,
                             transaction As SqlTransaction,
                             branchId As Long,
                             sheetId As Long,
                             scope As String,
                             year As Integer,
                             nextNumber As Long)
        Using cmd As New SqlCommand(RaiseSql, connection, transaction)
            cmd.Parameters.Add("@b", SqlDbType.BigInt).Value = branchId
            cmd.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
            cmd.Parameters.Add("@scope", SqlDbType.NVarChar, MaxScopeLength).Value = Cut(scope)
            cmd.Parameters.Add("@y", SqlDbType.Int).Value = year
            cmd.Parameters.Add("@n", SqlDbType.BigInt).Value = nextNumber
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Opens its own connection with no transaction; a blank connection string gives an empty list.
    ''' Columns are read by position in the order ReadSql selects them.
    ''' </summary>
    Friend Shared Function ReadRows(connectionString As String) As List(Of OfflineNumberRow)
        Dim rows As New List(Of OfflineNumberRow)
        If String.IsNullOrWhiteSpace(connectionString) Then Return rows

        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using cmd As New SqlCommand(ReadSql, connection)
                Using reader As SqlDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        rows.Add(New OfflineNumberRow With {
                                 .BranchID = Convert.ToInt64(reader.GetValue(0), Inv),
                                 .SheetID = Convert.ToInt64(reader.GetValue(1), Inv),
                                 .Scope = Convert.ToString(reader.GetValue(2), Inv),
                                 .NumberYear = Convert.ToInt32(reader.GetValue(3), Inv),
                                 .NextNumber = Convert.ToInt64(reader.GetValue(4), Inv)})
                    End While
                End Using
            End Using
        End Using
        Return rows
    End Function

    ''' <summary>
    ''' Skips null rows, non-positive branches and NextNumber below 1. Since each row passes through
    ''' Raise, merging the same or older rows again leaves higher counters as they are.
    ''' </summary>
    Friend Shared Sub MergeRows(connection As SqlConnection,
                                transaction As SqlTransaction,
                                rows As IEnumerable(Of OfflineNumberRow))
        If rows Is Nothing Then Return
        For Each row As OfflineNumberRow In rows
            If row IsNot Nothing AndAlso row.BranchID > 0 AndAlso row.NextNumber >= 1 Then
                Raise(connection, transaction, row.BranchID, row.SheetID, row.Scope, row.NumberYear, row.NextNumber)
            End If
        Next
    End Sub

    ''' <summary>
    ''' One counter row; NextNumber is the next serial to hand out, not the last one used.
    ''' </summary>
    Public NotInheritable Class OfflineNumberRow
        Public Property BranchID As Long
        Public Property SheetID As Long
        Public Property Scope As String = ""
        Public Property NumberYear As Integer
        Public Property NextNumber As Long
    End Class
End Class
