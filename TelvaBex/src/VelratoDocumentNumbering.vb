' Assigns document numbers to sheets. A sheet with a non-blank prefix draws numbers from a counter
' on its dbo.TblSheet row; any other sheet keeps the caller's classic number. Allocation tries
' three sources in turn: a number carried on the current thread, branch numbering through
' SilaBranchNumbering, then a counter UPDATE that refuses a lent book by throwing
' SilaBookOnLoanException. The collision, last-number and free-number helpers query the document
' table chosen by the sheet's type. Most SQL first checks that the optional columns exist, so
' older databases get Nothing, 0, -1 or defaults instead of errors.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions

''' <summary>
''' Holds only shared members, and the private constructor prevents instances.
''' </summary>
Public NotInheritable Class VelratoDocumentNumbering
    ''' <summary>
    ''' Holds one sheet's numbering columns as ReadSettings returns them. When the row or the
    ''' columns are missing, the defaults leave Prefix empty, so the book counts as disabled.
    ''' </summary>
    Public NotInheritable Class BookNumbering
        Public Property Prefix As String = ""
        ''' <summary>
        ''' Digit width of the counter. FormatNumber uses DefaultPadding for zero or less and caps
        ''' the width at 12.
        ''' </summary>
        Public Property Padding As Integer = 5
        Public Property Yearly As Boolean
        ''' <summary>
        ''' Year the counter last reset in. ReadSettings fills in today's year when the column is
        ''' null.
        ''' </summary>
        Public Property Year As Integer
        ''' <summary>
        ''' Counter value that the next allocation hands out, before any yearly reset.
        ''' </summary>
        Public Property NextNumber As Long = 1

        ''' <summary>
        ''' A book counts as prefixed only when Prefix has a non-blank character. This is the same
        ''' test the SQL makes with LEN(LTRIM(RTRIM(...)))&gt;0.
        ''' </summary>
        Public ReadOnly Property Enabled As Boolean
            Get
                Return Not String.IsNullOrWhiteSpace(Prefix)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' FormatNumber uses this when padding is zero or less. The SQL readers use the literal 5 for a
    ''' null padding instead.
    ''' </summary>
    Public Const DefaultPadding As Integer = 5
    ''' <summary>
    ''' ValidatePrefix enforces this limit. It matches the nvarchar(30) Prefix column of the table
    ''' variable in AllocateUpdate.
    ''' </summary>
    Public Const MaxPrefixLength As Integer = 30

    Private Const AllocateParameters As String = "N'@SheetID bigint, @Year int', @SheetID=@SheetID, @Year=@Year"
    Private Const AllocateUpdate As String =
        "DECLARE @r TABLE(Prefix nvarchar(30), Padding int, Yearly bit, YearNo int, Number bigint); " &
        "UPDATE dbo.TblSheet SET NumberYear = CASE WHEN ISNULL(NumberYearly,0)=1 AND ISNULL(NumberYear,0)<@Year THEN @Year ELSE NumberYear END, " &
        "NextNumber = CASE WHEN ISNULL(NumberYearly,0)=1 AND ISNULL(NumberYear,@Year)<@Year THEN 2 ELSE ISNULL(NextNumber,1)+1 END " &
        "OUTPUT inserted.NumberPrefix, inserted.NumberPadding, inserted.NumberYearly, inserted.NumberYear, " &
        "CASE WHEN ISNULL(deleted.NumberYearly,0)=1 AND ISNULL(deleted.NumberYear,@Year)<@Year THEN 1 ELSE ISNULL(deleted.NextNumber,1) END INTO @r " &
        "WHERE SheetID=@SheetID AND LEN(LTRIM(RTRIM(ISNULL(NumberPrefix,N''''))))>0"
    ''' <summary>
    ''' The three numbering columns are checked first, and the UPDATE runs through sp_executesql
    ''' because a statement naming a missing column would fail to compile. If a column is missing,
    ''' nothing is selected. Without LoanTo, five columns come back. With LoanTo, the UPDATE also
    ''' requires LoanTo to be empty and the result gains a sixth column. If nothing was updated and
    ''' the sheet is lent, one row of nulls plus the trimmed LoanTo comes back instead.
    ''' </summary>
    Private Const AllocateSql As String =
        "SET NOCOUNT ON; IF COL_LENGTH(N'dbo.TblSheet', N'NumberPrefix') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet', N'NextNumber') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet', N'NumberYear') IS NOT NULL BEGIN " &
        "IF COL_LENGTH(N'dbo.TblSheet', N'LoanTo') IS NULL EXEC sys.sp_executesql N'" & AllocateUpdate & "; SELECT Prefix, Padding, Yearly, YearNo, Number FROM @r;', " & AllocateParameters &
        " ELSE EXEC sys.sp_executesql N'" & AllocateUpdate & " AND LEN(LTRIM(RTRIM(ISNULL(LoanTo,N''''))))=0; SELECT Prefix, Padding, Yearly, YearNo, Number, CAST(NULL AS nvarchar(100)) AS LoanTo FROM @r UNION ALL " &
        "SELECT NULL, NULL, NULL, NULL, NULL, LTRIM(RTRIM(LoanTo)) FROM dbo.TblSheet WHERE SheetID=@SheetID AND LEN(LTRIM(RTRIM(ISNULL(LoanTo,N''''))))>0 AND NOT EXISTS(SELECT 1 FROM @r);', " & AllocateParameters & " END"
    ''' <summary>
    ''' Reads one sheet's five numbering columns through sp_executesql. On a database without these
    ''' columns no result set comes back, and ReadSettings keeps its defaults.
    ''' </summary>
    Private Const SettingsSql As String =
        "SET NOCOUNT ON; IF COL_LENGTH(N'dbo.TblSheet', N'NumberPrefix') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet', N'NextNumber') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet', N'NumberYear') IS NOT NULL EXEC sys.sp_executesql " &
        "N'SELECT NumberPrefix, NumberPadding, NumberYearly, NumberYear, NextNumber FROM dbo.TblSheet WHERE SheetID=@SheetID', N'@SheetID bigint', @SheetID=@SheetID;"

    ' --- carried number -------------------------------------------------------
    ' One-shot hand-off: the numbering dialog shows the next free number;
    ' saving carries it into the save so the operator keeps the same number.
    ' A per-thread slot, taken once by the next allocation for that sheet.
    <ThreadStatic>
    Private Shared _carriedNumber As String
    ''' <summary>
    ''' Pairs with _carriedNumber and means something only while that number is set. It is 0 once
    ''' cleared.
    ''' </summary>
    <ThreadStatic>
    Private Shared _carriedSheet As Long
    Public Const MaxCarriedLength As Integer = 60

    ''' <summary>How many saved records of the sheet already use a number.
    ''' {live} is the Del filter, {own:column} the filter that skips this
    ''' device's own requests; both are expanded by NumberUsedText.</summary>
    Private Const NumberUsedTemplate As String =
        "SET NOCOUNT ON; DECLARE @t bigint=(SELECT ISNULL(DocumentType,0) FROM dbo.TblSheet WHERE SheetID=@s); " &
        "IF @t IN(8,9,12,19,20,21) " &
        "SELECT COUNT(*) FROM dbo.TblEsal d WHERE d.DocumentType=@s AND d.DocumentNo=@n AND d.EsalID<>@x{live}{own:d.EsalID} " &
        "ELSE IF @t=11 SELECT COUNT(*) FROM dbo.TblQaidNo d WHERE d.DocumentType=@s AND d.DocumentNo=@n AND ISNULL(d.DocumentID,0)<>@x{live}{own:d.DocumentID} " &
        "ELSE IF @t=25 SELECT COUNT(*) FROM dbo.TblFinancialTxn d WHERE d.DocumentType=@s AND d.DocumentNo=@n AND d.FinancialTxnID<>@x{live}{own:d.FinancialTxnID} " &
        "ELSE IF @t IN(1,2,3,4,5,6,7,10,13,14,15,16,17,18,24) SELECT COUNT(*) FROM dbo.TblFatora d WHERE d.DocumentType=@s AND d.DocumentNo=@n AND d.FatoraID<>@x{live}{own:d.FatoraID} " &
        "ELSE SELECT CONVERT(int,-1);"

    ''' <summary>The newest number saved in the sheet.</summary>
    Private Const LastNumberSql As String =
        "SET NOCOUNT ON; DECLARE @t bigint=(SELECT ISNULL(DocumentType,0) FROM dbo.TblSheet WHERE SheetID=@s); " &
        "IF @t IN(8,9,12,19,20,21) SELECT TOP(1) DocumentNo FROM dbo.TblEsal WHERE DocumentType=@s AND EsalID<>@x ORDER BY EsalID DESC " &
        "ELSE IF @t=11 SELECT TOP(1) DocumentNo FROM dbo.TblQaidNo WHERE DocumentType=@s AND ISNULL(DocumentID,0)<>@x ORDER BY QaidID DESC " &
        "ELSE IF @t=25 SELECT TOP(1) DocumentNo FROM dbo.TblFinancialTxn WHERE DocumentType=@s AND FinancialTxnID<>@x ORDER BY FinancialTxnID DESC " &
        "ELSE SELECT TOP(1) DocumentNo FROM dbo.TblFatora WHERE DocumentType=@s AND FatoraID<>@x ORDER BY FatoraID DESC;"

    Private Const RecentNumbersSql As String =
        "SET NOCOUNT ON; DECLARE @t bigint=(SELECT ISNULL(DocumentType,0) FROM dbo.TblSheet WHERE SheetID=@s); " &
        "IF @t IN(8,9,12,19,20,21) SELECT TOP(300) DocumentNo FROM dbo.TblEsal WHERE DocumentType=@s AND EsalID<>@x ORDER BY EsalID DESC " &
        "ELSE IF @t=11 SELECT TOP(300) DocumentNo FROM dbo.TblQaidNo WHERE DocumentType=@s AND ISNULL(DocumentID,0)<>@x ORDER BY QaidID DESC " &
        "ELSE IF @t=25 SELECT TOP(300) DocumentNo FROM dbo.TblFinancialTxn WHERE DocumentType=@s AND FinancialTxnID<>@x ORDER BY FinancialTxnID DESC " &
        "ELSE SELECT TOP(300) DocumentNo FROM dbo.TblFatora WHERE DocumentType=@s AND FatoraID<>@x ORDER BY FatoraID DESC;"

    ' --- books lent to a branch -------------------------------------------------
    ''' <summary>Longest branch name stored in TblSheet.LoanTo (nvarchar(100)).</summary>
    Public Const MaxLoanNameLength As Integer = 100
    ''' <summary>Caption shown for a sheet that is with a branch.</summary>
    Public Const LoanCaption As String = "الدفتر مع الفرع"

    ''' <summary>
    ''' LoanSentence puts the trimmed branch name between these two parts, and LoanSentencePattern
    ''' searches for exactly this frame. Editing either text changes what LoanSentenceIn can find.
    ''' </summary>
    Private Const LoanSentenceStart As String = "هذا الدفتر مع فرع "
    Private Const LoanSentenceEnd As String = " الآن، استعمل دفترًا آخر حتى يرجع الفرع."

    ''' <summary>
    ''' Cached answer of CompanyUsesPrefixes. It is valid while _usesPrefixesAt is less than 60
    ''' seconds old.
    ''' </summary>
    Private Shared _usesPrefixes As Boolean

    ''' <summary>
    ''' The four variants of the used-number query are built once from NumberUsedTemplate. They
    ''' differ in whether this device's own requests are filtered out and whether deleted records
    ''' count. NumberUsed picks one from its arguments.
    ''' </summary>
    Private Shared ReadOnly NumberUsedSql As String = NumberUsedText(False, False)
    Private Shared ReadOnly NumberUsedByOthersSql As String = NumberUsedText(True, False)
    Private Shared ReadOnly NumberUsedWithDeletedSql As String = NumberUsedText(False, True)
    Private Shared ReadOnly NumberUsedByOthersWithDeletedSql As String = NumberUsedText(True, True)

    ''' <summary>Finds the loan sentence inside an error message.</summary>
    Private Shared ReadOnly LoanSentencePattern As New Regex(
        Regex.Escape(LoanSentenceStart) & ".{1," & MaxLoanNameLength.ToString(CultureInfo.InvariantCulture) & "}?" & Regex.Escape(LoanSentenceEnd),
        RegexOptions.Compiled)

    ''' <summary>The last run of digits in a number.</summary>
    Private Shared ReadOnly LastDigitsPattern As New Regex("(\d+)(?!.*\d)", RegexOptions.Compiled)

    ''' <summary>
    ''' Date.MinValue makes the first CompanyUsesPrefixes call go to the database.
    ''' </summary>
    Private Shared _usesPrefixesAt As Date = Date.MinValue

    ''' <summary>
    ''' Records the editors that ApplyNumberEditor made read-only. ConditionalWeakTable holds its
    ''' keys weakly, so an editor nothing else references drops out by itself. The stored value is
    ''' not read.
    ''' </summary>
    Private Shared ReadOnly LockedEditors As New ConditionalWeakTable(Of Control, Object)

    Private Sub New()
    End Sub

    ''' <summary>Allocates the next number of the prefixed book. Returns <c>Nothing</c>
    ''' when the sheet has no prefix or the columns do not exist; callers then use
    ''' their classic numbering.</summary>
    Public Shared Function TryAllocate(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                sheetId As Long, Optional documentDate As Date? = Nothing) As String
        ' Sources are tried in order: a carried number for this sheet, then branch numbering, then
        ' the TblSheet counter. A missing connection or a sheet id of zero or less gives Nothing,
        ' the same as an unprefixed sheet.
        If connection Is Nothing OrElse sheetId <= 0 Then Return Nothing
        ' A number carried from the numbering dialog is taken as it is.
        If _carriedNumber IsNot Nothing AndAlso _carriedSheet = sheetId Then
            ' A carried number wins even over branch numbering and skips the counter UPDATE;
            ' TakeCarried only moves the counter past it.
            Return TakeCarried(connection, transaction, sheetId)
        End If

        ' Branch-numbering mode: the branch allocates the number.
        Dim branchId = SilaBranchNumbering.BranchIdOf(connection)
        ' When SilaBranchNumbering reports a branch id above zero, its result is returned as is,
        ' even Nothing, and the local counter is not touched.
        If branchId > 0 Then
            Return SilaBranchNumbering.AllocateForSheet(connection, transaction, branchId, sheetId, documentDate)
        End If

        Using command As New SqlClient.SqlCommand(AllocateSql, connection, transaction)
            command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = sheetId
            ' The year comes from the document date, or today when none is given. The yearly
            ' reset fires only when it is later than the stored year.
            command.Parameters.Add("@Year", SqlDbType.Int).Value = If(documentDate.HasValue, documentDate.Value.Year, Date.Today.Year)
            ' No row means one of four things: the columns are missing, the sheet is missing, the
            ' prefix is blank, or the sheet was neither updated nor lent. Each case falls back to
            ' classic numbering.
            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                ' Only the LoanTo path has a sixth column, and it is non-null only on the row that
                ' reports a lent sheet. No number was allocated then, and the exception carries
                ' the branch name.
                If reader.FieldCount > 5 AndAlso Not reader.IsDBNull(5) Then
                    Throw New SilaBookOnLoanException(sheetId, Convert.ToString(reader.GetValue(5), CultureInfo.InvariantCulture))
                End If
                Dim prefix = If(reader.IsDBNull(0), "", Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture))
                If String.IsNullOrWhiteSpace(prefix) Then Return Nothing

                ' Null settings fall back to padding 5 and today's year, as in ReadSettings.
                ' Example: prefix "SI-", padding 5, not yearly and old NextNumber 42 give
                ' "SI-00042" and leave 43 in the row.
                Dim padding = If(reader.IsDBNull(1), 5, Convert.ToInt32(reader.GetValue(1), CultureInfo.InvariantCulture))
                Dim yearly = Not reader.IsDBNull(2) AndAlso Convert.ToBoolean(reader.GetValue(2), CultureInfo.InvariantCulture)
                Dim year = If(reader.IsDBNull(3), Date.Today.Year, Convert.ToInt32(reader.GetValue(3), CultureInfo.InvariantCulture))
                ' Column 4 holds the counter from before the update, or 1 after a yearly reset.
                Dim number = Convert.ToInt64(reader.GetValue(4), CultureInfo.InvariantCulture)
                Return FormatNumber(prefix, padding, yearly, year, number)
            End Using
        End Using
    End Function

    ''' <summary>Allocation with its own connection.</summary>
    Public Shared Function TryAllocate(connectionString As String, sheetId As Long,
                                Optional documentDate As Date? = Nothing) As String
        ' Opens and closes its own connection without a transaction, so the counter UPDATE commits
        ' on its own as soon as it runs.
        If String.IsNullOrWhiteSpace(connectionString) OrElse sheetId <= 0 Then Return Nothing
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Return TryAllocate(connection, Nothing, sheetId, documentDate)
        End Using
    End Function

    ''' <summary>The prefixed number if the sheet has one; otherwise the classic
    ''' number, where a branch marker is replaced by the serial after the last
    ''' real number.</summary>
    Public Shared Function NextOrClassic(sheetId As Long, classicNumber As String,
                                  Optional documentDate As Date? = Nothing) As String
        ' Uses the connection from CurrentConnectionString. An empty string there makes
        ' TryAllocate return Nothing, so the classic path applies.
        Dim allocated = TryAllocate(CurrentConnectionString(), sheetId, documentDate)
        ' If classic numbering applies but the caller's number is a branch marker, the next serial
        ' is built from the newest real number. LastSkippingMarked returns "" when the book has
        ' none.
        If allocated Is Nothing AndAlso SilaBranchNumbering.IsMarked(classicNumber) Then
            Return SilaTreeNumbering.GetNextSerial(LastSkippingMarked(sheetId, classicNumber))
        End If
        Return If(allocated, classicNumber)
    End Function

    ''' <summary><see cref="NextOrClassic(Long, String, Date?)"/> on an open connection and transaction.</summary>
    Public Shared Function NextOrClassic(connection As SqlClient.SqlConnection,
                                  transaction As SqlClient.SqlTransaction,
                                  sheetId As Long,
                                  classicNumber As String,
                                  Optional documentDate As Date? = Nothing) As String
        ' Checked here before TryAllocate so that the carried number is taken inside the caller's
        ' transaction.
        If _carriedNumber IsNot Nothing AndAlso _carriedSheet = sheetId Then
            Return TakeCarried(connection, transaction, sheetId)
        End If
        Dim counter = TryAllocate(connection, transaction, sheetId, documentDate)
        If counter Is Nothing AndAlso SilaBranchNumbering.IsMarked(classicNumber) Then
            ' Passing 0 as the excluded document keeps every saved record of the sheet in the
            ' search.
            Return SilaTreeNumbering.GetNextSerial(LastSkippingMarked(connection, transaction, sheetId, classicNumber, 0))
        End If
        Return If(counter, classicNumber)
    End Function

    ''' <summary>Carries the number shown in the dialog into the next save of the sheet.
    ''' An empty number or sheet clears the slot.</summary>
    Friend Shared Sub Carry(sheetId As Long, documentNo As String)
        ' Trimming comes before the empty test, so a blank number also clears the slot. A later
        ' Carry replaces an earlier one, because each thread has a single slot.
        Dim number = If(documentNo, "").Trim()
        If sheetId <= 0 OrElse number = "" Then
            _carriedNumber = Nothing
            _carriedSheet = 0
            Return
        End If
        _carriedNumber = number
        _carriedSheet = sheetId
    End Sub

    ''' <summary>Clears a carried number.</summary>
    Friend Shared Sub ClearCarried()
        ' Both fields are reset so that CarriedSheet and TryAllocate see no pending number.
        _carriedNumber = Nothing
        _carriedSheet = 0
    End Sub

    ''' <summary>The carried number that has not been taken yet.</summary>
    Friend Shared ReadOnly Property CarriedPending As String
        Get
            ' Nothing when no number is waiting on this thread.
            Return _carriedNumber
        End Get
    End Property

    ''' <summary>The sheet of the carried number, if there is one.</summary>
    Friend Shared ReadOnly Property CarriedSheet As Long
        Get
            ' Stops a stale sheet id from being reported after the number was cleared.
            If _carriedNumber IsNot Nothing Then Return _carriedSheet
            Return 0
        End Get
    End Property

    Private Shared Function TakeCarried(connection As SqlClient.SqlConnection,
                                  transaction As SqlClient.SqlTransaction,
                                  sheetId As Long) As String
        ' Cleared before any database call, so the number is used once even if a later step
        ' throws.
        Dim number = _carriedNumber
        ClearCarried()
        ' Only moves the counter forward. A number below the stored counter, or from an older
        ' year, leaves it alone.
        MoveCounterPast(connection, transaction, sheetId, number)
        SilaBranchNumbering.NoteArrived(connection, transaction, sheetId, "", number)
        ' Returns the carried number unchanged, without a NumberUsed check.
        Return number
    End Function

    ''' <summary>Moves the sheet's <c>NextNumber</c> past a taken prefixed number.</summary>
    Private Shared Sub MoveCounterPast(connection As SqlClient.SqlConnection,
                                transaction As SqlClient.SqlTransaction,
                                sheetId As Long, documentNo As String)
        ' Branch markers and sheets without a prefix leave the counter untouched.
        If SilaBranchNumbering.IsMarked(documentNo) Then Return
        Dim settings = ReadSettings(connection, transaction, sheetId)
        If Not settings.Enabled Then Return

        Dim number = If(documentNo, "").Trim()
        ' The prefix comparison ignores case. A number with a different prefix is not parsed at
        ' all.
        If Not number.StartsWith(settings.Prefix, StringComparison.OrdinalIgnoreCase) Then Return
        Dim tail = number.Substring(settings.Prefix.Length)

        Dim yearNo = 0
        If settings.Yearly Then
            ' Yearly books carry a YYYY- part before the counter.
            If tail.Length < 6 OrElse tail(4) <> "-"c OrElse
               Not Integer.TryParse(tail.Substring(0, 4), NumberStyles.None, CultureInfo.InvariantCulture, yearNo) Then Return
            ' Example with prefix "SI-": the tail "YYYY-00042" passes the length and hyphen tests.
            ' yearNo takes the four digits, and the tail becomes "00042".
            tail = tail.Substring(5)
        End If
        Dim value As Long
        ' The 15-digit limit keeps the value inside Long. NumberStyles.None rejects signs, spaces
        ' and separators, and zero is not a counter value.
        If tail.Length = 0 OrElse tail.Length > 15 OrElse
           Not Long.TryParse(tail, NumberStyles.None, CultureInfo.InvariantCulture, value) OrElse value < 1 Then Return

        ' Both statements only raise the counter. The plain one needs NextNumber below @n. The
        ' yearly one needs an older stored year, or the same year with a lower counter. With value
        ' 42, @n is 43, so a row already at 50 stays at 50. The NumberYearly test stops either
        ' statement from acting on a book that has changed mode.
        Dim sql = If(settings.Yearly,
                     "UPDATE dbo.TblSheet SET NumberYear=@y, NextNumber=@n WHERE SheetID=@s " &
                     "AND ISNULL(NumberYearly,0)=1 AND (ISNULL(NumberYear,0)<@y OR (NumberYear=@y AND ISNULL(NextNumber,1)<@n))",
                     "UPDATE dbo.TblSheet SET NextNumber=@n WHERE SheetID=@s " &
                     "AND ISNULL(NumberYearly,0)=0 AND ISNULL(NextNumber,1)<@n")
        Using command As New SqlClient.SqlCommand(sql, connection, transaction)
            command.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
            command.Parameters.Add("@n", SqlDbType.BigInt).Value = value + 1
            ' Also sent to the non-yearly statement, where it is 0 and not referenced.
            command.Parameters.Add("@y", SqlDbType.Int).Value = yearNo
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Expands the placeholders in NumberUsedTemplate. {live} becomes the Del filter unless deleted
    ''' records count. Each {own:column} either disappears or becomes a NOT EXISTS on
    ''' sila_web.Request. In that clause, $1 puts the column back as the document id, skipping this
    ''' device's desktop requests that are done or awaiting approval.
    ''' </summary>
    Private Shared Function NumberUsedText(byOthers As Boolean, countDeleted As Boolean) As String
        Dim text = NumberUsedTemplate.Replace("{live}", If(countDeleted, "", " AND ISNULL(d.Del,0)<>1"))
        If Not byOthers Then
            ' The pattern stops at the first closing brace, so a column name inside {own:...}
            ' cannot contain one.
            Return Regex.Replace(text, "\{own:[^}]+\}", "")
        End If
        Return Regex.Replace(text, "\{own:([^}]+)\}", " AND NOT EXISTS(SELECT 1 FROM sila_web.Request r WHERE r.Origin='desktop' AND r.OfflineDevice=@dev AND r.Kind NOT LIKE 'branch.doc.%' AND r.SheetID=@s AND r.DocumentID=$1 AND r.State IN('done','awaiting_approval'))")
    End Function

    ''' <summary>Whether the number is already used in the sheet: 1 = used, 0 = free,
    ''' -1 = unknown document type. <paramref name="ownDevice"/> skips records this
    ''' device sent itself; <paramref name="countDeleted"/> also counts deleted records.</summary>
    Friend Shared Function NumberUsed(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                               sheetId As Long, documentNo As String, Optional exceptDocumentId As Long = 0,
                               Optional ownDevice As String = Nothing,
                               Optional countDeleted As Boolean = False) As Integer
        ' A blank device means no device filter. Otherwise the device text is trimmed and sent as
        ' varchar(10).
        Dim byOthers = Not String.IsNullOrWhiteSpace(ownDevice)
        Using command As New SqlClient.SqlCommand(
            If(byOthers, If(countDeleted, NumberUsedByOthersWithDeletedSql, NumberUsedByOthersSql),
               If(countDeleted, NumberUsedWithDeletedSql, NumberUsedSql)), connection, transaction)
            If byOthers Then command.Parameters.Add("@dev", SqlDbType.VarChar, 10).Value = ownDevice.Trim()
            ' @s is both the TblSheet key and the value stored in each document's DocumentType
            ' column.
            command.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
            ' Trimmed so that surrounding spaces cannot hide a match; null becomes an empty
            ' string.
            command.Parameters.Add("@n", SqlDbType.NVarChar, 200).Value = If(documentNo, "").Trim()
            ' Id of the record whose own number must not count as a collision.
            command.Parameters.Add("@x", SqlDbType.BigInt).Value = exceptDocumentId
            Dim value = command.ExecuteScalar()
            ' The template's ELSE branch returns -1 for a sheet whose type has no table. A null or
            ' missing scalar also maps to -1.
            If value Is Nothing OrElse IsDBNull(value) Then Return -1
            Dim count = Convert.ToInt32(value, CultureInfo.InvariantCulture)
            ' Any positive count becomes 1, so callers cannot tell one clash from several.
            Return If(count < 0, -1, If(count > 0, 1, 0))
        End Using
    End Function

    ''' <summary>If <paramref name="lastNumber"/> is the branch marker, the newest
    ''' saved number of the sheet that is not a marker; otherwise the number itself.</summary>
    Friend Shared Function LastSkippingMarked(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                       sheetId As Long, lastNumber As String,
                                       Optional exceptDocumentId As Long = 0) As String
        ' Returns a real number as given, without touching the database.
        If Not SilaBranchNumbering.IsMarked(lastNumber) Then Return lastNumber
        ' Scans only the 300 newest records by identity. If all of them are markers or blank, the
        ' result is "".
        Using command As New SqlClient.SqlCommand(RecentNumbersSql, connection, transaction)
            command.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
            command.Parameters.Add("@x", SqlDbType.BigInt).Value = exceptDocumentId
            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    If reader.IsDBNull(0) Then Continue Do
                    Dim number = Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture).Trim()
                    If number <> "" AndAlso Not SilaBranchNumbering.IsMarked(number) Then Return number
                Loop
            End Using
        End Using
        Return ""
    End Function

    ''' <summary>The same with its own connection; empty when there is no connection.</summary>
    Public Shared Function LastSkippingMarked(sheetId As Long, lastNumber As String) As String
        ' The marker test comes before the connection check, so a real number comes back even
        ' without a database.
        If Not SilaBranchNumbering.IsMarked(lastNumber) Then Return lastNumber
        Dim connectionString = CurrentConnectionString()
        ' A missing connection string or a bad sheet id gives "", the same as finding no real
        ' number.
        If String.IsNullOrWhiteSpace(connectionString) OrElse sheetId <= 0 Then Return ""
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Return LastSkippingMarked(connection, Nothing, sheetId, lastNumber, 0)
        End Using
    End Function

    ''' <summary>The next number that no record of the sheet uses, deleted ones
    ''' included; tries at most 500 numbers.</summary>
    Friend Shared Function IssueNextFree(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                  sheetId As Long, documentId As Long) As String
        ' Can also take a carried number for this sheet, because TryAllocate checks that slot
        ' first.
        Dim first = TryAllocate(connection, transaction, sheetId)
        Dim dbNumbering = first IsNot Nothing
        ' In classic mode, starts from the serial after the newest saved number, skipping markers.
        If Not dbNumbering Then
            Using command As New SqlClient.SqlCommand(LastNumberSql, connection, transaction)
                command.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
                command.Parameters.Add("@x", SqlDbType.BigInt).Value = documentId
                Dim value = command.ExecuteScalar()
                Dim last As String = If(value Is Nothing OrElse IsDBNull(value), "",
                                        Convert.ToString(value, CultureInfo.InvariantCulture))
                ' Excludes documentId here too, so a record being renumbered does not count as its
                ' own predecessor.
                If SilaBranchNumbering.IsMarked(last) Then last = LastSkippingMarked(connection, transaction, sheetId, last, documentId)
                first = SilaTreeNumbering.GetNextSerial(last)
            End Using
            ' A blank result from GetNextSerial starts the book at 1.
            If String.IsNullOrWhiteSpace(first) Then first = "1"
        End If

        Dim number = first
        ' Checks up to 500 candidates. Deleted records count as used here, and a -1 result
        ' (unknown type) is accepted as free. In counter mode each retry calls TryAllocate again,
        ' so every rejected candidate still uses up a counter value. In classic mode the serial
        ' only advances in memory.
        For attempt = 1 To 500
            If NumberUsed(connection, transaction, sheetId, number, documentId, Nothing, True) <> 1 Then Return number
            number = If(dbNumbering, TryAllocate(connection, transaction, sheetId), SilaTreeNumbering.GetNextSerial(number))
            ' A blank candidate ends the search early and leads to the exception below.
            If String.IsNullOrWhiteSpace(number) Then Exit For
        Next
        ' Reached after 500 used candidates or a blank candidate. The message goes to the operator
        ' as is.
        Throw New InvalidOperationException("تعذر إيجاد رقم حر في الدفتر.")
    End Function

    ''' <summary>The sentence that tells the operator the book is with a branch.</summary>
    Public Shared Function LoanSentence(branchName As String) As String
        ' Trims null or padded names, so the result matches LoanSentencePattern for names of 1 to
        ' 100 characters.
        Return LoanSentenceStart & If(branchName, "").Trim() & LoanSentenceEnd
    End Function

    ''' <summary>The loan sentence carried by an exception chain or a diagnostic text, or "".</summary>
    Friend Shared Function LoanSentenceIn(failure As Exception, Optional diagnostic As String = Nothing) As String
        ' First looks for a SilaBookOnLoanException anywhere in the inner-exception chain. The
        ' guard stops after 16 links.
        Dim current As Exception = failure, guard As Integer = 0
        Do While current IsNot Nothing AndAlso guard <= 15
            If TypeOf current Is SilaBookOnLoanException Then Return current.Message
            current = current.InnerException
            guard += 1
        Loop

        ' Next searches the innermost exception's message and then the diagnostic text. The cheap
        ' IndexOf runs before the regex, and the lazy match returns only the sentence, without the
        ' text around it.
        For Each line In {If(failure IsNot Nothing, If(failure.GetBaseException().Message, ""), ""), If(diagnostic, "")}
            If line.Length <> 0 AndAlso line.IndexOf(LoanSentenceStart, StringComparison.Ordinal) >= 0 Then
                Dim match = LoanSentencePattern.Match(line)
                If match.Success Then Return match.Value
            End If
        Next
        ' Empty when neither place holds a loan sentence.
        Return ""
    End Function

    ''' <summary>
    ''' Keeps each positive id once and writes it with invariant digits. LendBooks and ReturnBooks
    ''' paste the result into their SQL as an IN list, so it holds only digits and commas. A null
    ''' list, or one with no valid ids, gives "".
    ''' </summary>
    Private Shared Function LoanIdList(sheetIds As IEnumerable(Of Long)) As String
        If sheetIds Is Nothing Then Return ""
        Return String.Join(",", sheetIds.Where(Function(id) id > 0).Distinct().Select(Function(id) id.ToString(CultureInfo.InvariantCulture)))
    End Function

    ''' <summary>Lends the free books to a branch; returns how many are now with it,
    ''' or -1 when the database has no loan column.</summary>
    Friend Shared Function LendBooks(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                              sheetIds As IEnumerable(Of Long), branchName As String) As Integer
        Dim name = If(branchName, "").Trim()
        ' Checks the trimmed name against the nvarchar(100) width of LoanTo.
        If name = "" OrElse name.Length > MaxLoanNameLength Then Throw New ArgumentException("branchName")
        Dim ids = LoanIdList(sheetIds)
        ' No valid ids means nothing to lend and no database call.
        If ids = "" Then Return 0
        ' Sets LoanTo only on books whose LoanTo is empty, so a book already with another branch
        ' stays there. The count covers every listed book whose LoanTo equals the name, including
        ' books lent to this branch earlier. Example: ids 3, 5 and 7, with 5 at another branch and
        ' 7 already here, lends 3 and returns 2.
        Using command As New SqlClient.SqlCommand(
            "SET NOCOUNT ON; IF COL_LENGTH(N'dbo.TblSheet', N'LoanTo') IS NULL SELECT CONVERT(int,-1) ELSE EXEC sys.sp_executesql N'UPDATE dbo.TblSheet SET LoanTo=@name, LoanUtc=SYSUTCDATETIME() WHERE SheetID IN(" & ids & ") AND LEN(LTRIM(RTRIM(ISNULL(LoanTo,N''''))))=0; " &
            "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetID IN(" & ids & ") AND LTRIM(RTRIM(ISNULL(LoanTo,N'''')))=@name;', N'@name nvarchar(100)', @name=@name;", connection, transaction)
            command.Parameters.Add("@name", SqlDbType.NVarChar, MaxLoanNameLength).Value = name
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>Returns the books of a branch (all of them, or only the given ones);
    ''' returns how many came back, or -1 when the database has no loan column.</summary>
    Friend Shared Function ReturnBooks(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                branchName As String, Optional sheetIds As IEnumerable(Of Long) = Nothing) As Integer
        Dim name = If(branchName, "").Trim()
        If name = "" OrElse name.Length > MaxLoanNameLength Then Throw New ArgumentException("branchName")
        Dim ids = LoanIdList(sheetIds)
        ' A list with no valid ids returns 0 without touching the database. Only a null list means
        ' every book of the branch.
        If sheetIds IsNot Nothing AndAlso ids = "" Then Return 0
        ' Clears the loan wherever the trimmed LoanTo equals the name, limited to the listed
        ' sheets if a list was given. @@ROWCOUNT, read straight after the UPDATE, is the number
        ' returned.
        Using command As New SqlClient.SqlCommand(
            "SET NOCOUNT ON; IF COL_LENGTH(N'dbo.TblSheet', N'LoanTo') IS NULL SELECT CONVERT(int,-1) ELSE EXEC sys.sp_executesql N'UPDATE dbo.TblSheet SET LoanTo=NULL, LoanUtc=NULL WHERE LTRIM(RTRIM(ISNULL(LoanTo,N'''')))=@name" &
            If(ids = "", "", " AND SheetID IN(" & ids & ")") &
            "; SELECT @@ROWCOUNT;', N'@name nvarchar(100)', @name=@name;", connection, transaction)
            command.Parameters.Add("@name", SqlDbType.NVarChar, MaxLoanNameLength).Value = name
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture)
        End Using
    End Function

    ''' <summary>The branch that has the book, or "".</summary>
    Friend Shared Function LoanOf(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sheetId As Long) As String
        ' The scalar subquery gives NULL for a missing sheet and ISNULL turns it into an empty
        ' string, so a row always comes back. A database without LoanTo also gives "".
        Using command As New SqlClient.SqlCommand(
            "SET NOCOUNT ON; IF COL_LENGTH(N'dbo.TblSheet', N'LoanTo') IS NULL SELECT CONVERT(nvarchar(100),N'') ELSE EXEC sys.sp_executesql N'SELECT LTRIM(RTRIM(ISNULL((SELECT LoanTo FROM dbo.TblSheet WHERE SheetID=@s),N'''')))', N'@s bigint', @s=@s;", connection, transaction)
            command.Parameters.Add("@s", SqlDbType.BigInt).Value = sheetId
            Dim value = command.ExecuteScalar()
            Return If(value Is Nothing OrElse IsDBNull(value), "", Convert.ToString(value, CultureInfo.InvariantCulture))
        End Using
    End Function

    ''' <summary>Reads the numbering settings of the sheet.</summary>
    Public Shared Function ReadSettings(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction, sheetId As Long) As BookNumbering
        ' Every early exit returns a fresh BookNumbering with defaults rather than Nothing, so
        ' callers can read Enabled directly.
        Dim settings = New BookNumbering()
        If connection Is Nothing OrElse sheetId <= 0 Then Return settings

        Using command As New SqlClient.SqlCommand(SettingsSql, connection, transaction)
            command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = sheetId
            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                ' No row means a missing sheet or missing columns. The defaults then mark the book
                ' as not prefixed.
                If Not reader.Read() Then Return settings
                ' The prefix is trimmed here. TryAllocate reads it untrimmed and leaves trimming
                ' to FormatNumber.
                settings.Prefix = If(reader.IsDBNull(0), "", Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture)).Trim()
                settings.Padding = If(reader.IsDBNull(1), 5, Convert.ToInt32(reader.GetValue(1), CultureInfo.InvariantCulture))
                settings.Yearly = Not reader.IsDBNull(2) AndAlso Convert.ToBoolean(reader.GetValue(2), CultureInfo.InvariantCulture)
                settings.Year = If(reader.IsDBNull(3), Date.Today.Year, Convert.ToInt32(reader.GetValue(3), CultureInfo.InvariantCulture))
                settings.NextNumber = If(reader.IsDBNull(4), 1L, Convert.ToInt64(reader.GetValue(4), CultureInfo.InvariantCulture))
            End Using
        End Using
        Return settings
    End Function

    ''' <summary>Reads the settings with its own connection.</summary>
    Public Shared Function ReadSettings(sheetId As Long) As BookNumbering
        ' Returns defaults when there is no connection string or the id is not positive.
        Dim connectionString = CurrentConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) OrElse sheetId <= 0 Then Return New BookNumbering()
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Return ReadSettings(connection, Nothing, sheetId)
        End Using
    End Function

    ''' <summary>Whether the sheet numbers with a prefix; False on a database error.</summary>
    Public Shared Function UsesPrefix(sheetId As Long) As Boolean
        Try
            ' Only a SqlException becomes False; other exception types propagate.
            Return ReadSettings(sheetId).Enabled
        Catch ex As SqlClient.SqlException
            Return False
        End Try
    End Function

    ''' <summary>Prefix, optional YYYY- and the zero-padded counter.</summary>
    Public Shared Function FormatNumber(prefix As String, padding As Integer, yearly As Boolean, year As Integer, number As Long) As String
        ' The width is DefaultPadding for zero or negative padding, and at most 12. PadLeft never
        ' cuts digits, so padding 3 with number 12345 gives "12345".
        Dim width = If(padding <= 0, DefaultPadding, Math.Min(padding, 12))
        ' Numbers below 1 are shown as 1. Example: prefix " SI- ", yearly False, padding 5 and
        ' number 42 give "SI-00042". A yearly book puts the four-digit year and a hyphen before
        ' the digits.
        Return If(prefix, "").Trim() &
               If(yearly, year.ToString("0000", CultureInfo.InvariantCulture) & "-", "") &
               Math.Max(number, 1).ToString(CultureInfo.InvariantCulture).PadLeft(width, "0"c)
    End Function

    ''' <summary>The number the next allocation would give.</summary>
    Public Shared Function Preview(settings As BookNumbering) As String
        If settings Is Nothing OrElse Not settings.Enabled Then Return ""
        ' Mirrors the allocation SQL for today's date. A yearly book whose stored year is older
        ' restarts at 1; otherwise NextNumber is shown, never below 1. Carried numbers and branch
        ' numbering are not considered.
        Dim year = Date.Today.Year, nextValue = If(settings.Yearly AndAlso settings.Year < year, 1L, Math.Max(settings.NextNumber, 1L))
        Return FormatNumber(settings.Prefix, settings.Padding, settings.Yearly, year, nextValue)
    End Function

    ''' <summary>The document number, or the identity when there is no number.</summary>
    Public Shared Function DisplayNumber(documentNo As Object, identity As Object) As String
        ' A number that is blank after trimming falls back to the identity, also trimmed. Both
        ' null give "".
        Dim number = If(documentNo Is Nothing OrElse IsDBNull(documentNo), "", Convert.ToString(documentNo, CultureInfo.InvariantCulture)).Trim()
        If number <> "" Then Return number
        Return If(identity Is Nothing OrElse IsDBNull(identity), "", Convert.ToString(identity, CultureInfo.InvariantCulture)).Trim()
    End Function

    ''' <summary>Table and identity column of the document type; <c>Nothing</c> for unknown types.</summary>
    Public Shared Function DocumentTable(documentType As Integer, ByRef identityColumn As String) As String
        ' Cleared first so that an unknown type leaves identityColumn as Nothing. These type lists
        ' must agree with the lists in the SQL templates above.
        identityColumn = Nothing
        Select Case documentType
            Case 1, 2, 3, 4, 5, 6, 7, 10, 13, 14, 15, 16, 17, 18, 24
                identityColumn = "FatoraID" : Return "dbo.TblFatora"
            Case 8, 9, 12, 19, 20, 21
                identityColumn = "EsalID" : Return "dbo.TblEsal"
            Case 11
                identityColumn = "QaidID" : Return "dbo.TblQaidNo"
            Case 25
                identityColumn = "FinancialTxnID" : Return "dbo.TblFinancialTxn"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>Whether numbering is supported for the document type.</summary>
    Public Shared Function SupportsPrefix(documentType As Integer) As Boolean
        Dim table As String = Nothing
        ' Only the return value matters; the identity column is thrown away.
        Return DocumentTable(documentType, table) IsNot Nothing
    End Function

    ''' <summary>Default code of the document type; "" for unknown types.</summary>
    Public Shared Function DefaultCode(documentType As Integer) As String
        ' Two-letter codes used by SuggestPrefix. Types 22 and 23, and any value not listed, have
        ' no code.
        Select Case documentType
            Case 1 : Return "SI"
            Case 2 : Return "PI"
            Case 3 : Return "SR"
            Case 4 : Return "PR"
            Case 5 : Return "SQ"
            Case 6 : Return "OB"
            Case 7 : Return "IC"
            Case 8 : Return "RV"
            Case 9 : Return "PV"
            Case 10 : Return "SM"
            Case 11 : Return "JV"
            Case 12 : Return "ST"
            Case 13 : Return "PQ"
            Case 14 : Return "MO"
            Case 15 : Return "MI"
            Case 16 : Return "MR"
            Case 17 : Return "SO"
            Case 18 : Return "PO"
            Case 19 : Return "CB"
            Case 20 : Return "CS"
            Case 21 : Return "BK"
            Case 24 : Return "CM"
            Case 25 : Return "FV"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>Suggested prefix <c>[branch-]CODE[book]-</c>; "" for unknown types.</summary>
    Public Shared Function SuggestPrefix(documentType As Integer, Optional branchCode As String = "", Optional bookOrdinal As Integer = 1) As String
        ' Example: type 1, branch "B1" and book 2 give "B1-SI2-". Book 1 omits the ordinal, so
        ' type 1 without a branch gives "SI-".
        Dim code = DefaultCode(documentType)
        If code = "" Then Return ""
        Dim branch = If(branchCode, "").Trim()
        Return (If(branch = "", "", branch & "-")) &
               code &
               If(bookOrdinal > 1, bookOrdinal.ToString(CultureInfo.InvariantCulture), "") &
               "-"
    End Function

    ''' <summary>One more than the largest trailing number among the last 500 numbers
    ''' of the sheet, skipping branch markers; 1 when there is none.</summary>
    Public Shared Function SuggestNextNumber(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                      sheetId As Long, documentType As Integer) As Long
        Dim identity As String = Nothing, table = DocumentTable(documentType, identity)
        ' An unknown type or a non-positive sheet id starts at 1.
        If table Is Nothing OrElse sheetId <= 0 Then Return 1

        Dim best As Long = 0
        ' Only the fixed names from DocumentTable go into the SQL text; the sheet id stays a
        ' parameter. The rows are the 500 newest by identity, not the 500 highest numbers.
        Dim query = "SELECT TOP(500) DocumentNo FROM " & table &
                    " WHERE DocumentType=@SheetID AND DocumentNo IS NOT NULL ORDER BY " & identity & " DESC"
        Using command As New SqlClient.SqlCommand(query, connection, transaction)
            command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = sheetId
            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    Dim number = Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture)
                    If SilaBranchNumbering.IsMarked(number) Then Continue Do
                    ' LastDigitsPattern takes the final run of digits, so "SI2-00041" yields
                    ' "00041", not "2". Runs longer than 15 digits, or runs that fail to parse,
                    ' are ignored.
                    Dim tail = LastDigitsPattern.Match(If(number, ""))
                    Dim value As Long
                    If tail.Success AndAlso tail.Value.Length <= 15 AndAlso
                       Long.TryParse(tail.Value, NumberStyles.None, CultureInfo.InvariantCulture, value) AndAlso value > best Then best = value
                Loop
            End Using
        End Using
        ' Example: newest numbers "SI-00041" and "SI2-00007" give 42. A book with no usable number
        ' gives 1.
        Return best + 1
    End Function

    ''' <summary>The same with its own connection.</summary>
    Public Shared Function SuggestNextNumber(sheetId As Long, documentType As Integer) As Long
        Dim connectionString = CurrentConnectionString()
        ' Without a connection string the suggestion is 1.
        If String.IsNullOrWhiteSpace(connectionString) Then Return 1
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Return SuggestNextNumber(connection, Nothing, sheetId, documentType)
        End Using
    End Function

    ''' <summary>Checks length and characters of a prefix. An empty prefix is valid.
    ''' Returns the error message, or "" when valid.</summary>
    Public Shared Function ValidatePrefix(prefix As String) As String
        ' Validates the trimmed value, which is the form ReadSettings and FormatNumber use.
        Dim value = If(prefix, "").Trim()
        If value = "" Then Return ""
        If value.Length > MaxPrefixLength Then
            Return "البادئة أطول من " & CStr(MaxPrefixLength) & " حرفًا."
        End If
        ' Rejects single and double quotes, the semicolon, the percent sign and square brackets.
        ' The messages are returned for display.
        If value.IndexOfAny({"'"c, """"c, ";"c, "%"c, "["c, "]"c}) >= 0 Then
            Return "البادئة تحتوي رمزًا غير مسموح."
        End If
        Return ""
    End Function

    ''' <summary>Whether any live sheet of the company uses a prefix; cached for a minute.</summary>
    Public Shared Function CompanyUsesPrefixes() As Boolean
        ' Returns the cached value for 60 seconds after the last query. The age is measured in
        ' UTC, so changes to local time do not affect it.
        If (Date.UtcNow - _usesPrefixesAt).TotalSeconds < 60 Then Return _usesPrefixes
        Dim value = False
        Try
            Dim connectionString = CurrentConnectionString()
            If Not String.IsNullOrWhiteSpace(connectionString) Then
                Using connection As New SqlClient.SqlConnection(connectionString)
                    connection.Open()
                    ' The column test runs before sp_executesql, so a database without
                    ' NumberPrefix answers 0. Only live sheets with a non-blank prefix count.
                    Using command As New SqlClient.SqlCommand(
                        "IF COL_LENGTH(N'dbo.TblSheet', N'NumberPrefix') IS NOT NULL EXEC sys.sp_executesql " &
                        "N'SELECT CASE WHEN EXISTS(SELECT 1 FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND LEN(LTRIM(RTRIM(ISNULL(NumberPrefix,N''''))))>0) THEN 1 ELSE 0 END' " &
                        "ELSE SELECT 0", connection)
                        value = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
                    End Using
                End Using
            End If
        Catch ex As SqlClient.SqlException
            ' A database error counts as no prefixes, and that answer is cached for the same
            ' minute.
            value = False
        End Try
        ' The cache time is set even when there was no connection string.
        _usesPrefixes = value
        _usesPrefixesAt = Date.UtcNow
        Return value
    End Function

    ''' <summary>Makes the number editor read-only for prefixed sheets, where the
    ''' number is given on save, and releases it otherwise.</summary>
    Public Shared Sub ApplyNumberEditor(editor As DevExpress.XtraEditors.TextEdit, sheetRow As DataRow)
        ' Locks the editor when the sheet row has a non-blank NumberPrefix column. A null row, or
        ' a table without that column, unlocks it.
        If editor Is Nothing Then Return
        Dim prefix = ""
        If sheetRow IsNot Nothing AndAlso sheetRow.Table.Columns.Contains("NumberPrefix") AndAlso Not sheetRow.IsNull("NumberPrefix") Then
            prefix = Convert.ToString(sheetRow("NumberPrefix"), CultureInfo.InvariantCulture).Trim()
        End If
        Dim locked = prefix <> ""
        Dim dummy As Object = Nothing
        ' The table records which editors this method locked, and only those are released. An
        ' editor that is read-only for another reason stays read-only when the sheet has no
        ' prefix.
        Dim wasLocked = LockedEditors.TryGetValue(editor, dummy)
        If locked Then
            ' ConditionalWeakTable.Add throws for a key that is already present, hence the check.
            If Not wasLocked Then LockedEditors.Add(editor, True)
            editor.Properties.ReadOnly = True
        ElseIf wasLocked Then
            LockedEditors.Remove(editor)
            editor.Properties.ReadOnly = False
        End If

        ' The prompt also shows for an empty string value, telling the operator the number is
        ' given on save. Unlocked editors get no prompt.
        editor.Properties.NullValuePrompt = If(locked, "يُعطى عند الحفظ", "")
        editor.Properties.NullValuePromptShowForEmptyValue = locked
    End Sub

    ''' <summary>
    ''' True only for editors that ApplyNumberEditor has locked and not yet released.
    ''' </summary>
    Public Shared Function IsNumberLocked(editor As Control) As Boolean
        If editor Is Nothing Then Return False
        Dim dummy As Object = Nothing
        Return LockedEditors.TryGetValue(editor, dummy)
    End Function

    ''' <summary>
    ''' One proposed change from PlanDefaultPrefixes: the sheet, the prefix to write and the counter
    ''' start. ApplyDefaultPrefixes writes Prefix and NextNumber together with padding 5.
    ''' </summary>
    Public NotInheritable Class DefaultPrefixPlan
        Public Property SheetID As Long
        Public Property SheetName As String = ""
        Public Property DocumentType As Integer
        Public Property Prefix As String = ""
        Public Property NextNumber As Long = 1
        ''' <summary>The first number the plan will give.</summary>
        Public ReadOnly Property Preview As String
            Get
                ' Padding 5 and non-yearly match what ApplyDefaultPrefixes writes, so the year
                ' argument has no effect.
                Return FormatNumber(Prefix, 5, False, Date.Today.Year, NextNumber)
            End Get
        End Property
    End Class

    ''' <summary>Plans default prefixes for the live sheets without a prefix, with a
    ''' distinct prefix for each book and the next number from its saved documents.</summary>
    Public Shared Function PlanDefaultPrefixes(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction) As List(Of DefaultPrefixPlan)
        Dim plan As New List(Of DefaultPrefixPlan)
        ' Returns an empty list, not Nothing, whenever there is nothing to plan.
        If connection Is Nothing Then Return plan

        Dim hasTable As Boolean
        Using command As New SqlClient.SqlCommand(
            "SET NOCOUNT ON; SELECT CASE WHEN COL_LENGTH(N'dbo.TblSheet', N'NumberPrefix') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet', N'NextNumber') IS NOT NULL THEN 1 ELSE 0 END", connection, transaction)
            ' Without both the NumberPrefix and NextNumber columns there is nothing to plan.
            If Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) <> 1 Then Return plan
        End Using
        ' The branch table does not exist in every database.
        Using command As New SqlClient.SqlCommand(
            "SET NOCOUNT ON; SELECT CASE WHEN OBJECT_ID(N'dbo.TblBranch', N'U') IS NULL THEN 0 ELSE 1 END", connection, transaction)
            hasTable = Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) = 1
        End Using
        ' Reads the branch number through a subquery only when TblBranch exists. Otherwise an
        ' empty string under the same name keeps the reader's column positions.
        Dim branchField = If(hasTable,
                             "(SELECT TOP(1) b.BranchNo FROM dbo.TblBranch b WHERE b.BranchID=a.BranchID) AS BranchNo",
                             "CAST(N'' AS nvarchar(50)) AS BranchNo")

        ' Ordering by type, then sheet id, gives the lower sheet id the lower ordinal within a
        ' type and branch.
        Dim query =
            "SELECT a.SheetID, a.SheetName, a.DocumentType, " & branchField & " " &
            "FROM dbo.TblSheet a WHERE ISNULL(a.Del,0)<>1 AND LEN(LTRIM(RTRIM(ISNULL(a.NumberPrefix,N''))))=0 " &
            "ORDER BY a.DocumentType, a.SheetID"

        ' Prefixes already in use must not be suggested again.
        Dim takenPrefixes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Taken prefixes are compared ignoring case, like the prefix test in MoveCounterPast.
        Using command As New SqlClient.SqlCommand("SELECT NumberPrefix FROM dbo.TblSheet WHERE ISNULL(Del,0)<>1 AND LEN(LTRIM(RTRIM(ISNULL(NumberPrefix,N''))))>0", connection, transaction)
            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    takenPrefixes.Add(Convert.ToString(reader.GetValue(0), CultureInfo.InvariantCulture).Trim())
                Loop
            End Using
        End Using

        Using command As New SqlClient.SqlCommand(query, connection, transaction)
            Using reader As SqlClient.SqlDataReader = command.ExecuteReader()
                Do While reader.Read()
                    Dim documentType = If(reader.IsDBNull(2), 0, Convert.ToInt32(reader.GetValue(2), CultureInfo.InvariantCulture))
                    ' Sheets whose type has no document table are left out of the plan.
                    If Not SupportsPrefix(documentType) Then Continue Do

                    Dim branchNo = If(reader.IsDBNull(3), "", Convert.ToString(reader.GetValue(3), CultureInfo.InvariantCulture)).Trim()
                    ' A branch number longer than 8 characters, or one containing a character
                    ' ValidatePrefix rejects, is dropped. The prefix is then built without it.
                    If branchNo.Length > 8 OrElse ValidatePrefix(branchNo) <> "" Then branchNo = ""

                    ' Further books of the same type get an ordinal: 2, 3, ...
                    Dim book = 1, prefix = SuggestPrefix(documentType, branchNo, book)
                    ' Example: with "SI-" taken, the next type-1 sheet without a branch gets
                    ' "SI2-" and the one after it "SI3-".
                    Do While takenPrefixes.Contains(prefix)
                        book += 1
                        prefix = SuggestPrefix(documentType, branchNo, book)
                    Loop
                    ' Added at once so that two sheets in the same plan never get the same prefix.
                    takenPrefixes.Add(prefix)

                    Dim sheetNo = Convert.ToInt64(reader.GetValue(0), CultureInfo.InvariantCulture)
                    plan.Add(New DefaultPrefixPlan With {
                             .SheetID = sheetNo,
                             .SheetName = If(reader.IsDBNull(1), "", Convert.ToString(reader.GetValue(1), CultureInfo.InvariantCulture)).Trim(),
                             .DocumentType = documentType,
                             .Prefix = prefix})
                Loop
            End Using
        End Using

        ' Counters are computed after the sheet reader closes. The same connection cannot run
        ' another command while a reader is open unless multiple active result sets are enabled.
        For Each item In plan
            item.NextNumber = SuggestNextNumber(connection, transaction, item.SheetID, item.DocumentType)
        Next
        Return plan
    End Function

    Public Shared Function PlanDefaultPrefixes(connectionString As String) As List(Of DefaultPrefixPlan)
        If String.IsNullOrWhiteSpace(connectionString) Then Return New List(Of DefaultPrefixPlan)()
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            Return PlanDefaultPrefixes(connection, Nothing)
        End Using
    End Function

    ''' <summary>Writes the plan to the sheets that still have no prefix.</summary>
    ''' <returns>The plan items that were applied.</returns>
    Public Shared Function ApplyDefaultPrefixes(connection As SqlClient.SqlConnection, transaction As SqlClient.SqlTransaction,
                                         plan As List(Of DefaultPrefixPlan), actor As Long) As List(Of DefaultPrefixPlan)
        Dim applied As New List(Of DefaultPrefixPlan)()
        If connection Is Nothing OrElse plan Is Nothing Then Return applied

        ' One local timestamp for the whole batch, split into the date and time columns.
        Dim now = DateTime.Now
        For Each item In plan
            ' The empty-prefix condition skips sheets that received a prefix after planning. They
            ' are not overwritten and are left out of the result.
            Using command As New SqlClient.SqlCommand(
                "UPDATE dbo.TblSheet SET NumberPrefix=@Prefix, NumberPadding=@Padding, NextNumber=@Next, " &
                "EditUser=@Actor, EditDate=@EditDate, EditTime=@EditTime WHERE SheetID=@SheetID AND LEN(LTRIM(RTRIM(ISNULL(NumberPrefix,N''))))=0", connection, transaction)
                command.Parameters.Add("@Prefix", SqlDbType.NVarChar, MaxLoanNameLength).Value = item.Prefix
                command.Parameters.Add("@Padding", SqlDbType.Int).Value = 5
                command.Parameters.Add("@Next", SqlDbType.BigInt).Value = item.NextNumber
                command.Parameters.Add("@Actor", SqlDbType.BigInt).Value = actor
                command.Parameters.Add("@EditDate", SqlDbType.Date).Value = now.Date
                command.Parameters.Add("@EditTime", SqlDbType.Time).Value = now.TimeOfDay
                command.Parameters.Add("@SheetID", SqlDbType.BigInt).Value = item.SheetID
                ' Returns only the items whose row actually changed.
                If command.ExecuteNonQuery() > 0 Then applied.Add(item)
            End Using
        Next
        Return applied
    End Function

    Public Shared Function ApplyDefaultPrefixes(connectionString As String, actor As Long) As List(Of DefaultPrefixPlan)
        If String.IsNullOrWhiteSpace(connectionString) Then Return New List(Of DefaultPrefixPlan)()
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()
            ' Plans and applies on the same connection without a transaction, so each UPDATE
            ' commits on its own.
            Return ApplyDefaultPrefixes(connection, Nothing, PlanDefaultPrefixes(connection, Nothing), actor)
        End Using
    End Function

    Private Shared Function CurrentConnectionString() As String
        Try
            ' Returns an empty string when OBJ or its SQLconn is missing, or when reading them
            ' throws. Callers treat "" as having no database.
            Return If(OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing, "", OBJ.SQLconn.ConnectionString)
        Catch ex As Exception
            Return ""
        End Try
    End Function
End Class
