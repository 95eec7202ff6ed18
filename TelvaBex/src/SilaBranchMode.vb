' Keeps one process-wide branch state, guarded by SyncRoot: the marker row and connection string
' loaded by ReadAtCompanyOpen and the sign-in readers, and the licence deadline given to
' SetLicenceDeadline. The refusal methods build a line from three tests in a fixed order: licence
' in force, key at or below a seeded watermark, and a frozen outbox row. They show the line in a
' message box and return True, while the Require methods throw it instead. ChangeAllowed runs the
' same tests for changes arriving from offline devices, using the caller's connection and
' transaction. IsBranchDatabase stays False until a row is read, and LicenceInForce stays False
' until a deadline is set, so the read and the deadline must both come first.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>
''' Whether the open company database is a branch server (a row in TblVelratoBranchServer), and
''' the branch rules built on it: cards and documents that came from the company (an ID at or
''' below the branch's watermark) are not changed in the branch, documents the company has already
''' answered (a frozen outbox row) are not changed either, and once the branch licence deadline has
''' passed, or no deadline is known, every change is refused.
''' </summary>
Public NotInheritable Class SilaBranchMode
    ''' <summary>
    ''' SqlException.Number that IsGuardError looks for at any depth of an exception's
    ''' InnerException chain.
    ''' </summary>
    Private Const GuardErrorNumber As Integer = 50741
    Private Const LicenceLine As String = "انتهت مهلة ترخيص خادم الفرع أو تعذر التحقق منها؛ لا تُحفظ تغييرات حتى يتجدد الترخيص من الشركة."
    Private Const CompanyOnlyLine As String = "هذا الإجراء يتم في الشركة، لا في خادم الفرع."
    Private Const SeededDocumentLine As String = "هذا المستند جاء من الشركة؛ يُعدَّل في الشركة ثم يصل إلى الفرع بالتحديث."
    Private Const SeededCardLine As String = "هذه البطاقة جاءت من الشركة، وتعديلها يكون في الشركة."
    Private Const NoticeCaption As String = "خادم الفرع"
    ''' <summary>
    ''' Guards _row, _connectionString and _deadline; readers copy a field under the lock and test
    ''' the copy outside it.
    ''' </summary>
    Private Shared ReadOnly SyncRoot As New Object()
    ''' <summary>
    ''' Nothing when the open database has no marker row, the read failed, or nothing has been read
    ''' yet.
    ''' </summary>
    Private Shared _row As VelratoBranchServerRow
    ''' <summary>
    ''' A blank value makes CurrentConnectionString fall back to the permission schema service's
    ''' resolved string.
    ''' </summary>
    Private Shared _connectionString As String = String.Empty
    ''' <summary>
    ''' Nothing means no grant, which LicenceInForce treats as an expired licence.
    ''' </summary>
    Private Shared _deadline As DateTime?

    ''' <summary>Invoice form types a branch's offline devices may open: sales and purchase invoices and returns.</summary>
    Public Shared ReadOnly OpenedInvoiceKinds As Integer() = {1, 2, 3, 4}

    ''' <summary>
    ''' Creates the table only when it is missing, so the statement can run before every write. The
    ''' primary key on (Family, HeaderKey) allows one touch row per header.
    ''' </summary>
    Public Const CreateTouchTableSql As String =
        "IF OBJECT_ID(N'dbo.TblSilaBranchSeedTouch', N'U') IS NULL " &
        "CREATE TABLE dbo.TblSilaBranchSeedTouch(Family char(1) NOT NULL, HeaderKey bigint NOT NULL, Action char(1) NOT NULL, " &
        "BeforePrint char(64) NOT NULL, CompanyKey bigint NULL, UserNo bigint NULL, SheetID bigint NULL, DocNumber nvarchar(60) NULL, " &
        "WasWaiting bit NULL, TouchedUtc datetime2 NOT NULL CONSTRAINT DF_TblSilaBranchSeedTouch_TouchedUtc DEFAULT (SYSUTCDATETIME()), " &
        "CONSTRAINT PK_TblSilaBranchSeedTouch PRIMARY KEY (Family, HeaderKey));"

    Private Sub New()
    End Sub

#Region "State"

    ''' <summary>
    ''' Callers copy this into a local before testing it, so a concurrent ReadAtCompanyOpen cannot
    ''' replace the row between the null test and its use.
    ''' </summary>
    Public Shared ReadOnly Property Row As VelratoBranchServerRow
        Get
            SyncLock SyncRoot
                Return _row
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' A row whose BranchID is 0 or less does not count as a branch here, although Row, BranchID
    ''' and MarkerText still report it.
    ''' </summary>
    Public Shared ReadOnly Property IsBranchDatabase As Boolean
        Get
            Dim current = Row
            Return current IsNot Nothing AndAlso current.BranchID > 0
        End Get
    End Property

    Public Shared ReadOnly Property BranchID As Long
        Get
            Dim current = Row
            Return If(current Is Nothing, 0L, current.BranchID)
        End Get
    End Property

    Public Shared ReadOnly Property MarkerText As String
        Get
            Dim current = Row
            If current Is Nothing Then Return String.Empty
            ' A blank or all-space branch name falls back to the ID in invariant digits. For
            ' example, a name of two spaces with BranchID 12 gives the prefix followed by 12.
            Return "خادم فرع: " & If(current.BranchName.Trim() = String.Empty, current.BranchID.ToString(CultureInfo.InvariantCulture), current.BranchName.Trim())
        End Get
    End Property

    ''' <summary>
    ''' Only a SqlException is absorbed and read as no row. Any other failure propagates before the
    ''' lock, which leaves the earlier row and connection string in place.
    ''' </summary>
    Public Shared Sub ReadAtCompanyOpen(progDt As DataTable, connectionString As String)
        Dim current As VelratoBranchServerRow = Nothing
        Try
            If Not String.IsNullOrWhiteSpace(connectionString) Then current = VelratoBranchServerStore.TryRead(connectionString)
        Catch ex As SqlException
            current = Nothing
        End Try
        ' A blank connection string still replaces the stored one, so CurrentConnectionString then
        ' takes its fallback path.
        SyncLock SyncRoot
            _row = current
            _connectionString = If(connectionString, String.Empty)
        End SyncLock
    End Sub

    ''' <summary>False while the branch server is being refreshed from the company.</summary>
    Public Shared Function ReadAtSignIn(serverTable As DataTable, connectionString As String) As Boolean
        ' The caller's table only signals whether the marker exists: its first cell must be
        ' non-null. When it is absent, the state is cleared without any query and the sign-in goes
        ' ahead.
        Dim hasTable = serverTable IsNot Nothing AndAlso serverTable.Rows.Count > 0 AndAlso Not IsDBNull(serverTable.Rows(0)(0))
        If Not hasTable Then
            SyncLock SyncRoot
                _row = Nothing
                _connectionString = If(connectionString, String.Empty)
            End SyncLock
            Return True
        End If
        ' The result is False only when a row was read and its IsActive is False; a failed read
        ' gives Nothing and lets the sign-in through.
        ReadAtCompanyOpen(Nothing, connectionString)
        Dim current = Row
        Return current Is Nothing OrElse current.IsActive
    End Function

    Public Shared Function RecheckAtSignIn(connectionString As String) As Boolean
        ' Only a database already cached as a branch is read again. When the cached state says not
        ' a branch, it returns True without a query.
        If Not IsBranchDatabase Then Return True
        ReadAtCompanyOpen(Nothing, connectionString)
        Dim current = Row
        Return current Is Nothing OrElse current.IsActive
    End Function

    Public Shared Function IsOpenDatabase(connection As SqlConnection) As Boolean
        If connection Is Nothing Then Return False
        ' Reads the marker over the given connection and leaves the cached state untouched.
        Dim current = VelratoBranchServerStore.TryRead(connection)
        Return current IsNot Nothing AndAlso current.BranchID > 0
    End Function

    Public Shared Sub Clear()
        SyncLock SyncRoot
            _row = Nothing
            _connectionString = String.Empty
            ' The deadline is cleared too, so a later branch database refuses every change until
            ' SetLicenceDeadline runs again.
            _deadline = Nothing
        End SyncLock
    End Sub

#End Region

#Region "Licence"

    ''' <summary>The moment the branch licence grace window closes; Nothing when there is no grant.</summary>
    Public Shared Sub SetLicenceDeadline(deadline As DateTime?)
        SyncLock SyncRoot
            ' LicenceInForce compares the value with DateTime.UtcNow and the notice shows it
            ' through ToLocalTime, so it is held as a UTC moment.
            _deadline = deadline
        End SyncLock
    End Sub

    ''' <summary>True only while a known deadline lies ahead; no deadline is no licence.</summary>
    Private Shared Function LicenceInForce() As Boolean
        Dim deadline As DateTime?
        SyncLock SyncRoot
            deadline = _deadline
        End SyncLock
        ' The comparison is strict: with a deadline of 10:00 UTC, 09:59 is in force and 10:00 is
        ' not.
        Return deadline.HasValue AndAlso DateTime.UtcNow < deadline.Value
    End Function

    Public Shared Function LicenceNoticeLine() As String
        If Not IsBranchDatabase Then Return String.Empty
        If Not LicenceInForce() Then Return LicenceLine
        ' Example: 7.5 days left gives no line. Exactly 7 or 6 days left gives the expiry date
        ' line, because TotalDays must exceed 7 to stay silent.
        Dim left = _deadline.Value - DateTime.UtcNow
        If left.TotalDays > 7 Then Return String.Empty
        Return "ترخيص خادم الفرع ينتهي في " & _deadline.Value.ToLocalTime().ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "؛ جدّده من الشركة."
    End Function

    ''' <summary>Shows the licence notice at sign-in when the deadline is near or gone.</summary>
    Public Shared Sub OfferUpdateAtSignIn(owner As IWin32Window, programVersion As String)
        Dim line = LicenceNoticeLine()
        ' An empty line means the deadline is far off or this is not a branch, so nothing is
        ' shown.
        If line.Length > 0 Then Notice(owner, line)
    End Sub

#End Region

#Region "Program version"

    ''' <summary>A branch seeded by a newer program is not opened by an older one.</summary>
    Public Shared Function RefuseOlderProgram(owner As IWin32Window, programVersion As String) As Boolean
        Dim current = Row
        ' A missing row or a blank stored version never refuses.
        If current Is Nothing OrElse String.IsNullOrWhiteSpace(current.ProgramVersion) Then Return False
        ' Only a positive comparison of the stored version against the running one refuses; an
        ' equal or lower stored version lets the program open.
        If VelratoBranchServerStore.CompareVersions(current.ProgramVersion, programVersion) <= 0 Then Return False
        Notice(owner, "خادم الفرع يعمل بإصدار أحدث (" & current.ProgramVersion & ")؛ حدّث البرنامج على هذا الجهاز ثم ادخل.")
        Return True
    End Function

    Public Shared Sub RecordProgramUpgrade(connectionString As String, programVersion As String)
        Dim current = Row
        ' The stored version only moves upward. With no row, a blank version, or a version not
        ' newer than the stored one, nothing is written.
        If current Is Nothing OrElse String.IsNullOrWhiteSpace(programVersion) OrElse
           VelratoBranchServerStore.CompareVersions(programVersion, current.ProgramVersion) <= 0 Then Return
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand("UPDATE " & VelratoBranchServerStore.TableName & " SET ProgramVersion=@version WHERE BranchID=@branch", connection)
                ' Cut keeps the value within the 40 characters of the NVarChar parameter.
                command.Parameters.Add("@version", SqlDbType.NVarChar, 40).Value = VelratoBranchServerStore.Cut(programVersion.Trim(), 40)
                command.Parameters.Add("@branch", SqlDbType.BigInt).Value = current.BranchID
                command.ExecuteNonQuery()
            End Using
        End Using
        ' The cached row changes only after the update has run, so a failed open or update leaves
        ' the cached version as it was.
        current.ProgramVersion = programVersion.Trim()
    End Sub

#End Region

#Region "Seeded and answered rows"

    Private Shared Function FamilyOf(header As SilaBranchHeader) As Char
        ' These letters are shared with the watermark columns and the outbox Family column. Every
        ' header other than invoice, receipt and journal falls under T, the financial-transaction
        ' watermark.
        Select Case header
            Case SilaBranchHeader.Invoice : Return "F"c
            Case SilaBranchHeader.Receipt : Return "E"c
            Case SilaBranchHeader.Journal : Return "Q"c
            Case Else : Return "T"c
        End Select
    End Function

    ''' <summary>The highest ID the company seeded into this branch for a family; -1 when none.</summary>
    Private Shared Function WatermarkOf(family As Char) As Long
        Dim current = Row
        If current Is Nothing Then Return -1L
        Select Case Char.ToUpperInvariant(family)
            Case "F"c : Return current.FatoraWatermark
            Case "E"c : Return current.EsalWatermark
            Case "Q"c : Return current.QaidWatermark
            Case "T"c : Return current.FinancialTxnWatermark
            Case "A"c : Return GuardWatermark(CurrentConnectionString(), "TreeWatermark")
            Case "I"c : Return GuardWatermark(CurrentConnectionString(), "ItemWatermark")
            Case "W"c : Return GuardWatermark(CurrentConnectionString(), "WorkOrderWatermark")
            Case Else : Return -1L
        End Select
    End Function

    Public Shared Function IsSeededKey(family As Char, key As Long) As Boolean
        If Not IsBranchDatabase OrElse key <= 0 Then Return False
        Dim mark = WatermarkOf(family)
        ' Example: with a watermark of 500, key 500 is seeded and 501 is not. A key of 0 or less,
        ' or a watermark of -1, is never seeded.
        Return mark >= 0 AndAlso key <= mark
    End Function

    Public Shared Function IsSeededDocument(header As SilaBranchHeader, id As Long, sheet As Long, Optional connection As SqlConnection = Nothing) As Boolean
        ' Only the header's family and the id decide the answer.
        Return IsSeededKey(FamilyOf(header), id)
    End Function

    Public Shared Function IsSeededCard(card As SilaBranchCard, id As Long) As Boolean
        ' Account cards use the tree watermark; every other card kind uses the item watermark.
        Return IsSeededKey(If(card = SilaBranchCard.Account, "A"c, "I"c), id)
    End Function

    Public Shared Function SeededNote(header As SilaBranchHeader, id As Long, sheet As Long) As String
        If Not IsBranchDatabase Then Return String.Empty
        ' The licence test comes first, so after the deadline every document gets the licence
        ' line, seeded or not, and ChangeRefusal never reaches its answered check.
        If Not LicenceInForce() Then Return LicenceLine
        Return If(IsSeededDocument(header, id, sheet), SeededDocumentLine, String.Empty)
    End Function

    Public Shared Function SeededLockNote(header As SilaBranchHeader, id As Long, sheet As Long) As String
        Return SeededNote(header, id, sheet)
    End Function

    ''' <summary>The company has answered a document once its outbox row (or its edit entry) is frozen.</summary>
    Public Shared Function AnsweredNote(header As SilaBranchHeader, id As Long, sheet As Long) As String
        If Not IsBranchDatabase OrElse id <= 0 Then Return String.Empty
        ' Opens its own connection on each call and makes no licence test; RefuseAnsweredDocument
        ' tests the licence before calling it.
        Using connection As New SqlConnection(CurrentConnectionString())
            connection.Open()
            Return If(IsAnswered(connection, Nothing, FamilyOf(header), id), SilaBranchOutbox.AnsweredLine, String.Empty)
        End Using
    End Function

    Private Shared Function IsAnswered(connection As SqlConnection, transaction As SqlTransaction, family As Char, key As Long) As Boolean
        ' A missing outbox table counts as not answered. Either a frozen row for the document
        ' itself or one for its edit entry (Family 'U' with the key from EditKeyOf) is enough.
        Using command As New SqlCommand("IF OBJECT_ID(N'dbo.TblSilaBranchOutbox', N'U') IS NULL SELECT 0 ELSE " &
                                        "SELECT COUNT(*) FROM dbo.TblSilaBranchOutbox WHERE Frozen = 1 AND ((Family = @f AND KeyId = @k) OR (Family = 'U' AND KeyId = @edit))",
                                        connection, transaction)
            command.Parameters.Add("@f", SqlDbType.Char, 1).Value = family.ToString()
            command.Parameters.Add("@k", SqlDbType.BigInt).Value = key
            command.Parameters.Add("@edit", SqlDbType.BigInt).Value = SilaBranchOutbox.EditKeyOf(family, key)
            Return Convert.ToInt32(command.ExecuteScalar(), CultureInfo.InvariantCulture) > 0
        End Using
    End Function

    ''' <summary>Whether a change of a document arriving from an offline device may be applied here.</summary>
    Public Shared Function ChangeAllowed(connection As SqlConnection, transaction As SqlTransaction, family As Char, key As Long,
                                         ByRef reason As String, kind As Char) As Boolean
        reason = String.Empty
        ' The branch test reads the marker over the passed connection, so a change into a
        ' non-branch database is always allowed.
        If Not IsOpenDatabase(connection, transaction) Then Return True
        ' Only the first failing test is reported, in the order closed, seeded, answered. Example:
        ' with the licence in force, key 300 and a watermark of 500 give "seeded" and skip the
        ' outbox query.
        If Not LicenceInForce() Then
            reason = "closed"
        ElseIf IsSeededKey(family, key) Then
            reason = "seeded"
        ElseIf key > 0 AndAlso IsAnswered(connection, transaction, family, key) Then
            reason = "answered"
        End If
        Return reason = String.Empty
    End Function

    Private Shared Function IsOpenDatabase(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        Dim current = VelratoBranchServerStore.TryRead(connection, transaction)
        Return current IsNot Nothing AndAlso current.BranchID > 0
    End Function

    ''' <summary>Whether the company, at the version it last reported, takes this kind of change from the branch.</summary>
    Public Shared Function CompanyAppliesKind(family As Char, form As Integer, kind As Char) As Boolean
        ' A non-branch database accepts every kind. A company below the minimum version accepts
        ' none, whatever the family.
        If Not IsBranchDatabase Then Return True
        Using connection As New SqlConnection(CurrentConnectionString())
            connection.Open()
            If SilaBranchOutbox.CompanyBelowMinimum(SilaBranchOutbox.KnownCompanyVersion(connection)) Then Return False
        End Using
        If Char.ToUpperInvariant(family) <> "F"c Then Return True
        ' Invoice forms 1 to 4 pass with any kind; form 14 passes only with kind 'D', compared
        ' case-sensitively. For example, form 14 with 'E' is False.
        Return Array.IndexOf(OpenedInvoiceKinds, form) >= 0 OrElse (form = 14 AndAlso kind = "D"c)
    End Function

    Public Shared Function WorkOrderWatermarkOf(connection As SqlConnection) As Long
        Return GuardWatermark(connection, "WorkOrderWatermark")
    End Function

    Public Shared Function CategoryWatermarkOf(connectionString As String) As Long
        Return GuardWatermark(connectionString, "CategoryWatermark")
    End Function

    Public Shared Function PartyWatermarksOf(connectionString As String) As Long()
        ' Returns two elements, the party watermark then the party-link watermark, each -1 when
        ' missing.
        Return {GuardWatermark(connectionString, "PartyWatermark"), GuardWatermark(connectionString, "PartyLinkWatermark")}
    End Function

    Private Shared Function GuardWatermark(connectionString As String, column As String) As Long
        ' A blank connection string gives -1 without connecting.
        If String.IsNullOrWhiteSpace(connectionString) Then Return -1L
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Return GuardWatermark(connection, column)
        End Using
    End Function

    ''' <summary>A watermark of TblSilaBranchGuard; -1 when the table, the column or the row is missing.</summary>
    Private Shared Function GuardWatermark(connection As SqlConnection, column As String) As Long
        ' COL_LENGTH is NULL when the table or the column is missing, and then -1 comes back. The
        ' SELECT naming the column is run through sp_executesql, so it is compiled only when the
        ' column exists.
        Using command As New SqlCommand("IF COL_LENGTH(N'dbo.TblSilaBranchGuard', @column) IS NULL SELECT CAST(-1 AS bigint) ELSE " &
                                        "EXEC sp_executesql N'SELECT TOP(1) ISNULL(" & column & ", -1) FROM dbo.TblSilaBranchGuard WHERE Id = 1'", connection)
            command.Parameters.Add("@column", SqlDbType.NVarChar, 128).Value = column
            Dim value = command.ExecuteScalar()
            ' A missing Id = 1 row gives Nothing and a NULL column gives -1 through ISNULL; both
            ' end as -1.
            Return If(value Is Nothing OrElse IsDBNull(value), -1L, Convert.ToInt64(value, CultureInfo.InvariantCulture))
        End Using
    End Function

#End Region

#Region "Refusals"

    ''' <summary>Shows why a change is refused; True when it is.</summary>
    Private Shared Function Refuse(owner As IWin32Window, line As String) As Boolean
        ' An empty line means no refusal, so no message is shown.
        If String.IsNullOrEmpty(line) Then Return False
        Notice(owner, line)
        Return True
    End Function

    Private Shared Function ChangeRefusal(header As SilaBranchHeader, id As Long, sheet As Long, checkAnswered As Boolean) As String
        If Not IsBranchDatabase Then Return String.Empty
        Dim line = SeededNote(header, id, sheet)
        ' The answered test, which needs a query, runs only when asked for and only when the
        ' licence and seeded tests found nothing.
        If line.Length = 0 AndAlso checkAnswered Then line = AnsweredNote(header, id, sheet)
        Return line
    End Function

    Public Shared Function RefuseSeededDocument(owner As IWin32Window, header As SilaBranchHeader, id As Long, sheet As Long, Optional deleting As Boolean = False) As Boolean
        ' Tests the licence and the seeded state only; the answered state is not checked here.
        Return Refuse(owner, ChangeRefusal(header, id, sheet, False))
    End Function

    Public Shared Function RefuseAnsweredDocument(owner As IWin32Window, header As SilaBranchHeader, id As Long, sheet As Long, Optional deleting As Boolean = False) As Boolean
        If Not IsBranchDatabase Then Return False
        ' With the licence in force, only the answered state is tested; a seeded but unanswered
        ' document passes here.
        Return Refuse(owner, If(LicenceInForce(), AnsweredNote(header, id, sheet), LicenceLine))
    End Function

    Public Shared Function RefuseSeededSuspend(owner As IWin32Window, header As SilaBranchHeader, id As Long, sheet As Long) As Boolean
        Return Refuse(owner, ChangeRefusal(header, id, sheet, False))
    End Function

    Public Shared Function RefuseSeededOrderCommand(owner As IWin32Window, sheet As Long, document As Long, Optional transaction As SqlTransaction = Nothing) As Boolean
        ' The order is judged as an invoice with the given document id, and both the seeded and
        ' the answered tests apply.
        Return Refuse(owner, ChangeRefusal(SilaBranchHeader.Invoice, document, sheet, True))
    End Function

    Public Shared Function RefuseSeededCard(owner As IWin32Window, card As SilaBranchCard, id As Long) As Boolean
        If Not IsBranchDatabase Then Return False
        ' The licence line takes precedence over the seeded-card line.
        If Not LicenceInForce() Then Return Refuse(owner, LicenceLine)
        Return Refuse(owner, If(IsSeededCard(card, id), SeededCardLine, String.Empty))
    End Function

    ''' <summary>Charge lines of a receipt the company seeded or answered are not changed here.</summary>
    Public Shared Function RefuseChargeLines(owner As IWin32Window, esalID As Long, sheet As Long, lineCount As Integer, Optional transaction As SqlTransaction = Nothing) As Boolean
        ' No charge lines means nothing to write, so nothing is refused.
        If lineCount <= 0 Then Return False
        Return Refuse(owner, ChangeRefusal(SilaBranchHeader.Receipt, esalID, sheet, True))
    End Function

    Public Shared Sub RequireChargeWrite(esalID As Long, sheetID As Long, lineCount As Integer, connectionString As String)
        If lineCount <= 0 Then Return
        Dim line = ChangeRefusal(SilaBranchHeader.Receipt, esalID, sheetID, True)
        ' Same rule as RefuseChargeLines, but the line is thrown as the exception message instead
        ' of being shown.
        If line.Length > 0 Then Throw New InvalidOperationException(line)
    End Sub

    ''' <summary>Writes beside a document (expenses, percentages) follow the document's own rule.</summary>
    Public Shared Sub RequireCompanionWrite(header As SilaBranchHeader, id As Long, sheet As Long)
        ' Needs no branch test of its own, because ChangeRefusal returns an empty line outside a
        ' branch.
        Dim line = ChangeRefusal(header, id, sheet, True)
        If line.Length > 0 Then Throw New InvalidOperationException(line)
    End Sub

    Public Shared Function RefuseAction(owner As IWin32Window) As Boolean
        If Not IsBranchDatabase Then Return False
        ' On a branch server the action is always refused, whatever the licence state.
        Return Refuse(owner, CompanyOnlyLine)
    End Function

    Public Shared Function RefuseNewItemGroup(owner As IWin32Window) As Boolean
        If Not IsBranchDatabase Then Return False
        Return Refuse(owner, "مجموعات الأصناف وتصنيفاتها الجديدة تُضاف في الشركة، لا في خادم الفرع.")
    End Function

    ''' <summary>Screens that set up branches belong to the company; after the licence deadline none opens.</summary>
    Public Shared Function RefuseScreen(screen As Form, owner As IWin32Window) As Boolean
        If Not IsBranchDatabase OrElse screen Is Nothing Then Return False
        ' After the deadline, every screen is refused. Before it, only the two setup screens are
        ' refused, matched by their exact class name.
        If Not LicenceInForce() Then Return Refuse(owner, LicenceLine)
        Dim name = screen.GetType().Name
        If name = "FrmBranch" OrElse name = "FrmBranchServerSetup" Then Return Refuse(owner, CompanyOnlyLine)
        Return False
    End Function

    Public Shared Function IsRefusedHomeModule(moduleKey As String) As Boolean
        ' A Nothing key becomes empty; the key is trimmed and compared case-insensitively, so "
        ' Branch " matches.
        Return IsBranchDatabase AndAlso String.Equals(If(moduleKey, String.Empty).Trim(), "branch", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Records the deletion of a work order the company seeded, so the branch guard lets it go and
    ''' the outbox carries it to the company. False, with the reason in note, when it is refused.
    ''' </summary>
    Public Shared Function BeginWorkOrderDelete(workOrderID As Long, ByRef note As String) As Boolean
        note = String.Empty
        ' Outside a branch, or for a work order above the watermark, nothing is recorded and the
        ' delete may go ahead.
        If Not IsBranchDatabase OrElse Not IsSeededKey("W"c, workOrderID) Then Return True
        If Not LicenceInForce() Then
            note = LicenceLine
            Return False
        End If
        Using connection As New SqlConnection(CurrentConnectionString())
            connection.Open()
            Using transaction = connection.BeginTransaction()
                ' The print is computed inside the same transaction as the touch row. A result
                ' that is not 64 characters refuses the delete. Returning inside the Using
                ' disposes the uncommitted transaction, which rolls it back.
                Dim print = SilaBranchDocPrint.ComputeWorkOrder(connection, transaction, workOrderID)
                If String.IsNullOrEmpty(print) OrElse print.Length <> 64 Then
                    note = SeededDocumentLine
                    Return False
                End If
                Using create As New SqlCommand(CreateTouchTableSql, connection, transaction)
                    create.ExecuteNonQuery()
                End Using
                ' The delete comes before the insert so that a repeated request replaces the
                ' earlier touch row instead of breaking the primary key.
                Using command As New SqlCommand("DELETE FROM dbo.TblSilaBranchSeedTouch WHERE Family = 'W' AND HeaderKey = @k; " &
                                                "INSERT dbo.TblSilaBranchSeedTouch(Family, HeaderKey, Action, BeforePrint, UserNo) VALUES('W', @k, 'D', @print, @user);",
                                                connection, transaction)
                    command.Parameters.Add("@k", SqlDbType.BigInt).Value = workOrderID
                    command.Parameters.Add("@print", SqlDbType.Char, 64).Value = print.ToLowerInvariant()
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
                    command.ExecuteNonQuery()
                End Using
                ' The commit makes the created table and the touch row visible together.
                transaction.Commit()
            End Using
        End Using
        Return True
    End Function

    Public Shared Sub ShowNote(owner As IWin32Window, note As String)
        ' A blank or all-space note shows nothing.
        If Not String.IsNullOrWhiteSpace(note) Then Notice(owner, note)
    End Sub

    ''' <summary>The line a report's summary gets on a branch server: data as of the last refresh.</summary>
    Public Shared Function ReportRemark(owner As Form) As String
        Dim current = Row
        If current Is Nothing Then Return String.Empty
        ' The last refresh time is used when present, else the seeding time; it is formatted in
        ' local time.
        Dim asOf = If(current.LastRefreshUtc, current.SeededUtc)
        Return " — " & MarkerText & "، بيانات الشركة حتى " & asOf.ToLocalTime().ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>A failure raised by a branch guard trigger (a refused change, not a fault).</summary>
    Public Shared Function IsGuardError(failure As Exception) As Boolean
        Dim current = failure
        ' The walk follows InnerException, so a guard failure wrapped by other layers is still
        ' recognised.
        While current IsNot Nothing
            Dim sql = TryCast(current, SqlException)
            If sql IsNot Nothing AndAlso sql.Number = GuardErrorNumber Then Return True
            current = current.InnerException
        End While
        Return False
    End Function

#End Region

    Private Shared Function CurrentConnectionString() As String
        SyncLock SyncRoot
            ' A blank or all-space stored string falls through to the resolver, which is called
            ' outside the lock.
            If Not String.IsNullOrWhiteSpace(_connectionString) Then Return _connectionString
        End SyncLock
        Return SilaPermissionV2SchemaService.ResolveConnectionString(Nothing)
    End Function

    Private Shared Sub Notice(owner As IWin32Window, line As String)
        ' Shows a modal message box with one OK button, so the caller waits until it is closed.
        DevExpress.XtraEditors.XtraMessageBox.Show(owner, line, NoticeCaption, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Class
