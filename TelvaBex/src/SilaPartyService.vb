' Keeps party cards that can tie one name to a customer account and a supplier account in the
' account tree, together with the card's contacts, and reads balances and statements from the
' journal tables TblQaid and TblQaidNo. Save routes cards with no accounts to a serializable
' transaction path that checks permission twice, snapshots rows before and after writing, and
' rejects any difference it did not ask for. Cards with accounts go through ValidateLink and a
' uniqueness check, are written in one statement, and then have their link rows synced.
' ReadParties, FindByTreeID and LoadPartyStatement prefer current rows in TblPartyLink when that
' table is ready and fall back to the card's own CustomerTreeID and SupplierTreeID columns. The
' statement, credit and offset readers open their own connections and do no writes.
Imports System.Data.SqlClient

''' <summary>
''' طبقة خدمة بطاقة الجهة الحرة لحسابات العملاء والموردين.
''' لا تحوي واجهة مستخدم.
''' تُقرأ الأدوار العملية من dbo.TblSubLedgerControl لتظل الضوابط داخل النظام الفرعي.
''' </summary>
Public NotInheritable Class SilaPartyService
    ''' <summary>
    ''' Length cap shared by the card name, the email and contact names; Save, the free-card core
    ''' and the contact code all clip or reject against it, so changing it also changes what the
    ''' verification steps expect to find stored.
    ''' </summary>
    Public Const MaxNameLength As Integer = 200

    ''' <summary>
    ''' Private constructor: every member is Shared, so the class is only used through its type
    ''' name.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Checks that both dbo.TblParty and dbo.TblPartyContact exist.</summary>
    Public Shared Function SchemaReady(cs As String) As Boolean
        ' Any failure, including a bad connection string or an unreachable server, is swallowed
        ' and reported as False, so callers treat an unreachable database the same as missing
        ' tables.
        Try
            Using con As New System.Data.SqlClient.SqlConnection(cs), cmd As New System.Data.SqlClient.SqlCommand("SELECT CASE WHEN OBJECT_ID(N'dbo.TblParty',N'U') IS NULL OR OBJECT_ID(N'dbo.TblPartyContact',N'U') IS NULL THEN 0 ELSE 1 END", con)
                con.Open()
                ' The CASE yields 1 only when both tables exist; a missing table gives 0 and
                ' therefore False.
                Return System.Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 1
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>قائمة البطاقات مع أرصدة حسابي العميل والمورد وصافيهما.</summary>
    Public Shared Function ReadParties(cs As String) As System.Data.DataTable
        ' When the link schema is ready, the current link rows override the card's own account
        ' columns; otherwise the card columns are used as they stand.
        Dim linksReady = VelratoPartyLinkService.SchemaReady(cs)
        Dim customerTree = "p.CustomerTreeID"
        Dim supplierTree = "p.SupplierTreeID"
        Dim linkedUnion = ""
        If linksReady Then
            ' Correlated subquery used inside the CROSS APPLY: picks the newest current,
            ' non-deleted customer link whose tree row is not deleted, and ISNULL falls back to
            ' p.CustomerTreeID when no such link exists.
            customerTree = "ISNULL((SELECT TOP(1) l.TreeID FROM dbo.TblPartyLink l " &
                "JOIN dbo.TblTree lt ON lt.TreeID=l.TreeID AND ISNULL(lt.Del,0)<>1 " &
                "WHERE l.PartyID=p.PartyID AND l.PartyType=N'Customer' AND l.IsCurrent=1 AND l.Del=0 " &
                "ORDER BY l.LinkID DESC),p.CustomerTreeID)"
            ' Same selection for the supplier slot, falling back to p.SupplierTreeID.
            supplierTree = "ISNULL((SELECT TOP(1) l.TreeID FROM dbo.TblPartyLink l " &
                "JOIN dbo.TblTree lt ON lt.TreeID=l.TreeID AND ISNULL(lt.Del,0)<>1 " &
                "WHERE l.PartyID=p.PartyID AND l.PartyType=N'Supplier' AND l.IsCurrent=1 AND l.Del=0 " &
                "ORDER BY l.LinkID DESC),p.SupplierTreeID)"
            ' Adds current link tree IDs to the linked set, so balances are summed for accounts
            ' that appear only in TblPartyLink and not in the card columns.
            linkedUnion = " UNION SELECT TreeID FROM dbo.TblPartyLink WHERE Del=0 AND IsCurrent=1"
        End If
        ' The linked CTE narrows TblQaid to the accounts any live card could show, and bal sums ma
        ' minus da per account, leaving out waiting and deleted lines. The supplier figure is
        ' negated and the net adds both raw sums. Example: customer account net 500 and supplier
        ' account net -300 give CustomerBalance 500, SupplierBalance 300 and NetBalance 200. A
        ' card with no account in a slot gets 0 for that ID, an empty name and a zero balance.
        Dim sql = ";WITH linked AS (" &
            "SELECT CustomerTreeID AS TreeID FROM dbo.TblParty WHERE Del=0 AND CustomerTreeID IS NOT NULL" &
            " UNION SELECT SupplierTreeID FROM dbo.TblParty WHERE Del=0 AND SupplierTreeID IS NOT NULL" & linkedUnion & ")," &
            " bal AS (SELECT q.TreeID, SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS Net" &
            " FROM dbo.TblQaid q WHERE q.DocumentWait<>1 AND q.Del<>1" &
            " AND q.TreeID IN (SELECT TreeID FROM linked) GROUP BY q.TreeID)" &
            " SELECT p.PartyID, p.PartyName," &
            " ISNULL(e.CTree,0) AS CustomerTreeID, ISNULL(e.STree,0) AS SupplierTreeID," &
            " ISNULL(CONVERT(nvarchar(100),c.TreeNum)+N' - '+c.TreeName,N'') AS CustomerName," &
            " ISNULL(CONVERT(nvarchar(100),s.TreeNum)+N' - '+s.TreeName,N'') AS SupplierName," &
            " ISNULL(NULLIF(LTRIM(RTRIM(CONVERT(nvarchar(40),c.MobileNo))),N''),ISNULL(CONVERT(nvarchar(40),s.MobileNo),N'')) AS MobileNo," &
            " ISNULL(p.Email,N'') AS Email, ISNULL(p.TaxNo,N'') AS TaxNo," &
            " ISNULL(p.Phone2,N'') AS Phone2, ISNULL(p.Note,N'') AS Note," &
            " CONVERT(decimal(19,3),ISNULL(bc.Net,0)) AS CustomerBalance," &
            " CONVERT(decimal(19,3),-ISNULL(bs.Net,0)) AS SupplierBalance," &
            " CONVERT(decimal(19,3),ISNULL(bc.Net,0)+ISNULL(bs.Net,0)) AS NetBalance" &
            " FROM dbo.TblParty p CROSS APPLY (SELECT " & customerTree & " AS CTree, " & supplierTree & " AS STree) e" &
            " LEFT JOIN dbo.TblTree c ON c.TreeID=e.CTree LEFT JOIN dbo.TblTree s ON s.TreeID=e.STree" &
            " LEFT JOIN bal bc ON bc.TreeID=e.CTree LEFT JOIN bal bs ON bs.TreeID=e.STree" &
            " WHERE p.Del=0 ORDER BY p.PartyName, p.PartyID"
        ' Named table so bound grids and later lookups can refer to it as Parties.
        Dim dt As New DataTable("Parties")
        Using con As New SqlConnection(cs), da As New SqlDataAdapter(sql, con)
            ' Fill opens and closes the connection itself, so no explicit Open is needed here.
            da.Fill(dt)
        End Using
        Return dt
    End Function

    ''' <summary>
    ''' Resolves an account ID to the card that owns it: first through the card columns, then
    ''' through link rows. Returns 0 for a non-positive ID or when neither lookup finds a live card.
    ''' </summary>
    Public Shared Function FindByTreeID(cs As String, treeID As Long) As Long
        If treeID <= 0 Then Return 0
        Using con As New SqlConnection(cs)
            ' If several live cards point at the same account in either slot, the lowest PartyID
            ' wins.
            Using cmd As New SqlCommand("SELECT TOP(1) PartyID FROM dbo.TblParty WHERE Del=0 AND (CustomerTreeID=@id OR SupplierTreeID=@id) ORDER BY PartyID", con)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
                con.Open()
                Dim value = cmd.ExecuteScalar()
                ' The first connection is closed here before the fallback opens its own.
                If value IsNot Nothing AndAlso Not IsDBNull(value) Then Return System.Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
            End Using
        End Using
        ' Fallback only when the link schema exists. Both current and historical links are
        ' searched; current ones sort first (IsCurrent DESC), then the oldest LinkID, and the join
        ' keeps only links whose card is still live.
        If VelratoPartyLinkService.SchemaReady(cs) Then
            Using con As New SqlConnection(cs)
                Using cmd As New SqlCommand("SELECT TOP(1) l.PartyID FROM dbo.TblPartyLink l " &
                    "JOIN dbo.TblParty p ON p.PartyID=l.PartyID AND p.Del=0 " &
                    "WHERE l.TreeID=@id AND l.Del=0 ORDER BY l.IsCurrent DESC, l.LinkID", con)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
                    con.Open()
                    Dim value = cmd.ExecuteScalar()
                    If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                        Return System.Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
                    End If
                End Using
            End Using
        End If
        ' Reached when neither query returned a row.
        Return 0
    End Function

    ''' <summary>جدول قابل الربط لجهات الاتصال الجديدة.</summary>
    Public Shared Function EmptyContacts() As System.Data.DataTable
        ' Schema for contact grids; LoadContacts fills it, and SaveContacts and VerifyFreeContacts
        ' read these exact column names.
        Dim table As New System.Data.DataTable("PartyContacts")
        table.Columns.Add("IDNumber", GetType(Long))
        table.Columns.Add("ContactName", GetType(String))
        table.Columns.Add("ContactRole", GetType(String))
        table.Columns.Add("Phone", GetType(String))
        table.Columns.Add("WhatsApp", GetType(String))
        table.Columns.Add("Preferred", GetType(Boolean))
        table.Columns.Add("Note", GetType(String))
        ' A new row defaults to IDNumber 0, which sends it down the insert branch in SaveContacts;
        ' Preferred defaults to False so it is never DBNull on new rows.
        table.Columns("IDNumber").DefaultValue = 0L
        table.Columns("Preferred").DefaultValue = False
        Return table
    End Function

    Public Shared Function LoadContacts(cs As String, partyID As Long) As System.Data.DataTable
        Dim table = EmptyContacts()
        ' A new or invalid card returns the empty schema without touching the database.
        If partyID <= 0 Then Return table
        Using con As New SqlConnection(cs)
            ' Optional text columns come back as empty strings, not NULL, and Preferred is
            ' normalised to a bit. Preferred contacts sort first, then by IDNumber.
            Using cmd As New SqlCommand(
                "SELECT IDNumber, ContactName, ISNULL(ContactRole,N'') ContactRole, ISNULL(Phone,N'') Phone, ISNULL(WhatsApp,N'') WhatsApp, " &
                "CONVERT(bit,CASE WHEN Preferred<>0 THEN 1 ELSE 0 END) Preferred, ISNULL(Note,N'') Note " &
                "FROM dbo.TblPartyContact WHERE PartyID=@id AND Del=0 ORDER BY Preferred DESC, IDNumber", con)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = partyID
                con.Open()
                Using reader = cmd.ExecuteReader()
                    ' Load fills the pre-built typed columns by matching the column aliases in the
                    ' SELECT.
                    table.Load(reader)
                End Using
            End Using
        End Using
        ' Marks every loaded row Unchanged, so later edits in the grid show as Modified, Added or
        ' Deleted, and SaveContacts can skip rows whose RowState is Deleted.
        table.AcceptChanges()
        Return table
    End Function

    ''' <summary>
    ''' Returns an empty string when treeID may serve as the given role, otherwise a message for the
    ''' user. It runs on the caller's connection and transaction, so its reads share the caller's
    ''' locks.
    ''' </summary>
    Public Shared Function ValidateLink(
        connection As SqlConnection,
        tx As SqlTransaction,
        treeID As Long,
        partyType As String) As String
        ' Any partyType other than "Customer" is labelled as the supplier role in messages.
        Dim roleName = If(partyType = "Customer", "حساب العميل", "حساب المورد")
        ' The CASE branches are tested in order: a missing or deleted account gives 1, an account
        ' with children gives 2, an account listed as a control in TblSubLedgerControl gives 3,
        ' and otherwise 0. The control check runs only when that table exists.
        Using cmd As New SqlCommand(
            "SELECT CASE " &
            "WHEN NOT EXISTS(SELECT 1 FROM dbo.TblTree WHERE TreeID=@id AND ISNULL(Del,0)<>1) THEN 1 " &
            "WHEN EXISTS(SELECT 1 FROM dbo.TblTree WHERE TreeParentID=@id) THEN 2 " &
            "WHEN OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NOT NULL AND EXISTS(SELECT 1 FROM dbo.TblSubLedgerControl WHERE TreeID=@id AND ISNULL(Del,0)=0) THEN 3 " &
            "ELSE 0 END", connection, tx)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID

            ' Code 0 falls out of the Select Case and goes on to the root check below.
            Select Case System.Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture)
                Case 1 : Return roleName & " غير موجود في دليل الحسابات."
                Case 2 : Return roleName & " حساب له حسابات فرعية؛ اختر حسابًا تحليليًا لا أبناء له."
                Case 3 : Return roleName & " حساب إجمالي؛ اختر حسابًا تحليليًا تحته."
            End Select
        End Using

        ' الفصل مبدأ لا قاعدة إلزامية: إذا عُرِّفت حسابات جذرية لهذا الدور فلا ترتبط هويتان متباعدتان.
        Dim roots = AccountRoots(connection, tx, partyType)
        ' With no roots defined for the role, any leaf that passed the checks above is accepted.
        If roots.Count = 0 Then Return ""
        ' The recursive CTE climbs parents starting from treeID, stopping after depth 20, and
        ' counts ancestors other than the account itself that are in the root list. The list is
        ' inlined as Long values formatted with the invariant culture. Example: account 405 with
        ' parent 40, whose parent is 4; roots {4} give a count of 1 and the account is accepted,
        ' while roots {7} give 0 and the message is returned.
        Using cmd As New SqlCommand(
            ";WITH up AS (SELECT TreeID, TreeParentID, 0 AS Depth FROM dbo.TblTree WHERE TreeID=@id " &
            "UNION ALL SELECT t.TreeID, t.TreeParentID, u.Depth+1 FROM dbo.TblTree t JOIN up u ON t.TreeID=u.TreeParentID WHERE u.Depth<20) " &
            "SELECT COUNT(*) FROM up WHERE TreeID<>@id AND TreeID IN (" &
            String.Join(",", roots.Select(Function(r) r.ToString(System.Globalization.CultureInfo.InvariantCulture))) &
            ") OPTION(MAXRECURSION 100)", connection, tx)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
            If System.Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                Dim rootRole = If(partyType = "Customer", "العملاء", "الموردين")
                Return roleName & " ليس تحت حسابات " & rootRole & "؛ اختر من الحسابات التحليلية لنوعه."
            End If
        End Using
        Return ""
    End Function

    ''' <summary>
    ''' Gathers the root account IDs for a role from every source that exists and returns distinct
    ''' positive IDs in the order they were read.
    ''' </summary>
    Public Shared Function AccountRoots(connection As SqlConnection, tx As SqlTransaction, partyType As String) As List(Of Long)
        Dim roots As New List(Of Long)
        ' Up to two result sets come back: control rows from TblSubLedgerControl, and the distinct
        ' values of the TblTreeStatic column whose name is TreeID_ followed by the role, built
        ' with QUOTENAME and run only if COL_LENGTH finds that column. Either source may be
        ' absent, so the reader can hold zero, one or two sets.
        Using cmd As New SqlCommand(
            "IF OBJECT_ID(N'dbo.TblSubLedgerControl',N'U') IS NOT NULL " &
            "SELECT TreeID FROM dbo.TblSubLedgerControl WHERE ISNULL(Del,0)=0 AND PartyType=@type; " &
            "DECLARE @legacy sysname = N'TreeID_' + @type; " &
            "IF COL_LENGTH(N'dbo.TblTreeStatic',@legacy) IS NOT NULL " &
            "BEGIN DECLARE @legacySql nvarchar(max) = N'SELECT DISTINCT CONVERT(bigint,ISNULL(' + QUOTENAME(@legacy) + N',0)) FROM dbo.TblTreeStatic'; EXEC(@legacySql); END", connection, tx)
            cmd.Parameters.Add("@type", SqlDbType.NVarChar, 20).Value = partyType
            Using reader = cmd.ExecuteReader()
                ' The outer loop moves across result sets through NextResult; the inner loop reads
                ' the rows of each.
                Do
                    Do While reader.Read()
                        Dim id = System.Convert.ToInt64(reader(0), System.Globalization.CultureInfo.InvariantCulture)
                        ' The zeros produced by ISNULL in the TblTreeStatic query, and IDs already
                        ' seen in the other source, are dropped.
                        If id > 0 AndAlso Not roots.Contains(id) Then roots.Add(id)
                    Loop
                Loop While reader.NextResult
            End Using
        End Using
        Return roots
    End Function

    ''' <summary>
    ''' Save path for cards with no linked accounts. The user must be the one currently bound to the
    ''' workspace, and the write runs in a Serializable transaction through SaveIndependentWithin.
    ''' </summary>
    Private Shared Function SaveIndependent(cs As String, record As SilaPartyRecord, contacts As System.Data.DataTable, user As Long) As Long
        ' Copies the record and contacts so that changes the caller makes after this point cannot
        ' reach the authorize closure or the checks run inside the transaction.
        record = New SilaPartyRecord With {
            .PartyID = record.PartyID, .PartyName = record.PartyName,
            .CustomerTreeID = record.CustomerTreeID, .SupplierTreeID = record.SupplierTreeID,
            .Email = record.Email, .TaxNo = record.TaxNo, .Phone2 = record.Phone2, .Note = record.Note}
        contacts = If(contacts Is Nothing, Nothing, contacts.Copy())
        ' User number and permission identity are captured once here; the closure below compares
        ' later readings against these values.
        Dim bound = VelratoWorkspaceAuthorizationService.CurrentUserNumber()
        Dim expected = VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity()
        If bound < 0 OrElse user <> bound Then
            Throw New System.UnauthorizedAccessException("يلزم المستخدم المسجل لحفظ بطاقة الجهة الحرة.")
        End If
        ' The source binding is read on a separate connection built from
        ' ResolveConnectionString(Nothing), before the transaction starts, and becomes the
        ' baseline the closure checks against.
        Dim priorSource As String
        Using source As New SqlConnection(SilaPermissionV2SchemaService.ResolveConnectionString(Nothing))
            source.Open()
            priorSource = SilaPermissionPriorPolicyStore.ReadSourceBinding(source, Nothing)
        End Using
        Dim partnerID = 0L
        Dim outcomeUnknown = False
        Try
            Using con As New SqlConnection(cs)
                con.Open()
                ' Serializable, as SaveIndependentWithin requires; anything weaker is rejected
                ' there with an ArgumentException.
                Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                    ' Authorization callback that the core runs twice, before writing and again at
                    ' the end. It returns False if the bound user, the permission identity or the
                    ' source binding has changed, checking the binding both inside the transaction
                    ' and over a fresh connection. It then calls LockCompanyForRead and requires
                    ' module scope, the party access permission for the owner, and either a
                    ' pickable customer or supplier type or at least one eligible general control.
                    Dim authorize As System.Func(Of Long, Boolean) =
                        Function(owner As Long)
                            If VelratoWorkspaceAuthorizationService.CurrentUserNumber() <> bound OrElse
                               VelratoWorkspaceAuthorizationService.CurrentPermissionIdentity() <> expected OrElse
                               SilaPermissionPriorPolicyStore.ReadSourceBinding(con, tx) <> priorSource Then
                                Return False
                            End If
                            Using check As New SqlConnection(SilaPermissionV2SchemaService.ResolveConnectionString(Nothing))
                                check.Open()
                                If SilaPermissionPriorPolicyStore.ReadSourceBinding(check, Nothing) <> priorSource Then Return False
                            End Using
                            SilaPermissionPriorPolicyStore.LockCompanyForRead(con, tx)
                            If VelratoModuleAccessService.ScopeAvailable("AccountCards") AndAlso
                               SilaPermissionEvaluator.Evaluate("accountcards.party.access",
                                   New VelratoPermissionContext With {.ResourceKey = "accountcards.party", .OwnerUserNo = owner}, False).ExecuteAllowed AndAlso
                               (VelratoSubLedgerPickPolicy.CanPickType("BarCustomer") OrElse VelratoSubLedgerPickPolicy.CanPickType("BarSupplier") OrElse
                                VelratoPartyLinkService.EligibleControls(cs, VelratoSubLedgerPickRole.General, "", "").Count > 0) Then
                                ' Editing an existing card also needs the legacy field
                                ' ChEditHaraka; creating a card does not.
                                If record.PartyID <> 0 Then Return SilaPermissionEvaluator.CanExecuteLegacyField("ChEditHaraka", False)
                                Return True
                            End If
                            Return False
                        End Function
                    ' The core does all writes and checks; any exception it throws leaves
                    ' outcomeUnknown False, so the original error is rethrown and the transaction
                    ' rolls back on dispose.
                    Dim savedId = SaveIndependentWithin(con, tx, record, contacts, user, authorize)
                    ' Set just before Commit: an exception from Commit is wrapped in
                    ' SilaPartySaveUnknownException, because the commit may or may not have taken
                    ' effect on the server.
                    outcomeUnknown = True
                    tx.Commit()
                    ' Recorded only after Commit returns.
                    partnerID = savedId
                    Return savedId
                End Using
            End Using
        Catch ex As Exception
            ' A non-zero partnerID means Commit completed, so the saved ID is returned instead of
            ' the error.
            If partnerID > 0 Then Return partnerID
            If outcomeUnknown Then Throw New SilaPartySaveUnknownException(ex)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Snapshot of one live card. UPDLOCK,HOLDLOCK keep the row, or the empty key range for a
    ''' missing ID such as 0, locked until the transaction ends. SELECT * is used so that every
    ''' column can be compared later.
    ''' </summary>
    Private Shared Function PartyRow(
            con As SqlConnection, tx As SqlTransaction, id As Long) As System.Data.DataTable
        Dim table = New System.Data.DataTable()
        Using cmd As New SqlCommand("SELECT * FROM dbo.TblParty WITH(UPDLOCK,HOLDLOCK) WHERE PartyID=@id AND Del=0", con, tx),
            da As New SqlDataAdapter(cmd)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id
            da.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' All contact rows of the card, deleted ones included, in IDNumber order and locked the same
    ''' way. Used as the snapshot proving that contacts the request did not mention were left alone.
    ''' </summary>
    Private Shared Function FreeContactRows(
            con As SqlConnection, tx As SqlTransaction, id As Long) As System.Data.DataTable
        Dim table = New System.Data.DataTable()
        Using cmd As New SqlCommand(
                "SELECT * FROM dbo.TblPartyContact WITH(UPDLOCK,HOLDLOCK) WHERE PartyID=@id ORDER BY IDNumber",
                con, tx), da As New SqlDataAdapter(cmd)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id
            da.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' First settings row of group 0, held with HOLDLOCK so it cannot change before the transaction
    ''' ends; the core compares it again at the end.
    ''' </summary>
    Private Shared Function FreeSetting(
            con As SqlConnection, tx As SqlTransaction) As System.Data.DataTable
        Dim table = New System.Data.DataTable()
        Using cmd As New SqlCommand(
                "SELECT TOP(1) IDNumber,UseSubLedger FROM dbo.TblProgSetting WITH(HOLDLOCK) " &
                "WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber", con, tx),
            da As New SqlDataAdapter(cmd)
            da.Fill(table)
        End Using
        Return table
    End Function

    ''' <summary>
    ''' Compares two tables cell by cell in row order, skipping ignored column names. Both sides
    ''' come from the same query shape, so row order matches. StructuralEqualityComparer compares
    ''' arrays such as binary columns by content. Different row or column counts, or a column
    ''' missing on the right, give False.
    ''' </summary>
    Private Shared Function SamePartyTable(
            left As System.Data.DataTable,
            right As System.Data.DataTable,
            Optional ignore As System.Collections.Generic.HashSet(Of String) = Nothing) As Boolean
        If left.Rows.Count <> right.Rows.Count OrElse left.Columns.Count <> right.Columns.Count Then Return False
        For index = 0 To left.Rows.Count - 1
            For Each column As System.Data.DataColumn In left.Columns
                If ignore IsNot Nothing AndAlso ignore.Contains(column.ColumnName) Then Continue For
                If Not right.Columns.Contains(column.ColumnName) OrElse
                   Not System.Collections.StructuralComparisons.StructuralEqualityComparer.Equals(
                       left.Rows(index)(column), right.Rows(index)(column.ColumnName)) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Names of card columns whose system_type_id is 189 or that are computed. Their values can
    ''' differ between two reads of the same row, so they are left out of the before and after
    ''' comparisons. The name comparison ignores case, like SamePartyTable's ignore set.
    ''' </summary>
    Private Shared Function PartyGenerated(
            con As SqlConnection, tx As SqlTransaction) As System.Collections.Generic.HashSet(Of String)
        Dim generated As New System.Collections.Generic.HashSet(Of String)(
            System.StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand(
                "SELECT name FROM sys.columns WHERE object_id=OBJECT_ID(N'dbo.TblParty') " &
                "AND (system_type_id=189 OR is_computed=1)", con, tx), reader = cmd.ExecuteReader()
            Do While reader.Read()
                generated.Add(reader.GetString(0))
            Loop
        End Using
        Return generated
    End Function

    ''' <summary>
    ''' Confirms the stored card equals the request after the same normalisation used when writing:
    ''' no account in either slot, a trimmed name, and email, tax number and phone clipped to 200,
    ''' 50 and 40 characters. Convert.ToString turns a DBNull into an empty string, so a field
    ''' stored as NULL by NullIfEmpty matches an empty request value.
    ''' </summary>
    Private Shared Function FreePartyMatches(row As System.Data.DataRow, record As SilaPartyRecord) As Boolean
        Return row IsNot Nothing AndAlso
            (row.IsNull("CustomerTreeID") OrElse System.Convert.ToInt64(row("CustomerTreeID")) = 0) AndAlso
            (row.IsNull("SupplierTreeID") OrElse System.Convert.ToInt64(row("SupplierTreeID")) = 0) AndAlso
            System.Convert.ToString(row("PartyName")) = record.PartyName.Trim() AndAlso
            System.Convert.ToString(row("Email")) = Clip(record.Email, MaxNameLength) AndAlso
            System.Convert.ToString(row("TaxNo")) = Clip(record.TaxNo, 50) AndAlso
            System.Convert.ToString(row("Phone2")) = Clip(record.Phone2, 40) AndAlso
            System.Convert.ToString(row("Note")) = If(record.Note, "").Trim()
    End Function

    ''' <summary>
    ''' After contacts are saved, re-reads the live contacts and checks that they are exactly the
    ''' requested rows that are neither deleted nor blank-named. Counts must match, each requested
    ''' IDNumber must appear once, and every field must equal the clipped request value. It depends
    ''' on SaveContacts having written the new IDs back into the rows. Nothing is checked when
    ''' contacts is Nothing.
    ''' </summary>
    Private Shared Sub VerifyFreeContacts(
            con As SqlConnection, tx As SqlTransaction,
            id As Long, contacts As System.Data.DataTable)
        If contacts Is Nothing Then Return
        Dim db As New System.Data.DataTable()
        Using cmd As New SqlCommand(
                "SELECT IDNumber,ContactName,ContactRole,Phone,WhatsApp,Preferred,Note FROM dbo.TblPartyContact " &
                "WITH(HOLDLOCK) WHERE PartyID=@id AND Del=0 ORDER BY IDNumber", con, tx),
            da As New SqlDataAdapter(cmd)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id
            da.Fill(db)
        End Using
        ' The same filter SaveContacts uses to pick which rows to write: rows that are not deleted
        ' and whose clipped name is not blank.
        Dim expectedRows = contacts.Rows.Cast(Of System.Data.DataRow)().Where(Function(v)
            Return v.RowState <> DataRowState.Deleted AndAlso Clip(System.Convert.ToString(v("ContactName")), MaxNameLength) <> ""
        End Function).ToArray()
        ' An equal count also proves that the soft-delete pass left no extra live contacts behind.
        If db.Rows.Count <> expectedRows.Length Then Throw New System.Data.DBConcurrencyException("لم تُحفظ جهات الاتصال كاملة.")
        For Each row In expectedRows
            ' The row ID is formatted with the invariant culture so the filter expression parses
            ' the same way under every locale.
            Dim found = db.Select("IDNumber=" & System.Convert.ToInt64(row("IDNumber")).ToString(
                System.Globalization.CultureInfo.InvariantCulture))
            If found.Length <> 1 Then Throw New System.Data.DBConcurrencyException("تغيرت هوية جهة الاتصال.")
            Dim db_row = found(0)
            For Each c In {"ContactName", "ContactRole", "Phone", "WhatsApp", "Note"}
                ' Length caps mirror SaveContacts: 200 for the name, 100 for the role, and 40 for
                ' phone and WhatsApp; Note is only trimmed.
                Dim n = If(c = "ContactName", MaxNameLength, If(c = "ContactRole", 100, 40))
                Dim value = If(c = "Note", System.Convert.ToString(row(c)).Trim(), Clip(System.Convert.ToString(row(c)), n))
                If System.Convert.ToString(db_row(c)) <> value Then Throw New System.Data.DBConcurrencyException("تغيرت بيانات جهة الاتصال أثناء الحفظ.")
            Next
            ' Preferred is compared as a boolean, with a null request value counted as False,
            ' matching the 1 or 0 that SaveContacts writes.
            If (System.Convert.ToInt32(db_row("Preferred")) <> 0) <> (Not row.IsNull("Preferred") AndAlso
                System.Convert.ToBoolean(row("Preferred"))) Then Throw New System.Data.DBConcurrencyException("تغير اختيار جهة الاتصال.")
        Next
    End Sub

    Private Shared Function SaveIndependentWithin(
            con As SqlConnection, tx As SqlTransaction,
            record As SilaPartyRecord, contacts As System.Data.DataTable, user As Long,
            authorize As System.Func(Of Long, Boolean)) As Long
        ' Contacts are saved when supplied, and the transaction must be Serializable.
        Return SaveIndependentCoreWithin(con, tx, record, contacts, user, authorize, True)
    End Function

    ''' <summary>إنشاء بطاقة حرة مرة واحدة داخل معاملة ترحيل مقفلة مسبقًا.</summary>
    Friend Shared Function CreateGeneralCardWithin(
            con As SqlConnection, tx As SqlTransaction,
            record As SilaPartyRecord, user As Long,
            authorize As System.Func(Of Long, Boolean)) As Long
        ' Only new cards are accepted. Contacts are passed as Nothing, so the core snapshots the
        ' existing contact rows and proves they are unchanged, and Serializable is not demanded of
        ' the caller's transaction.
        If record Is Nothing OrElse record.PartyID <> 0 Then
            Throw New System.ArgumentException("إنشاء بطاقة جديدة فقط.")
        End If
        Return SaveIndependentCoreWithin(con, tx, record, Nothing, user, authorize, False)
    End Function

    ''' <summary>
    ''' Shared core for free cards. The steps run in this order: guard the arguments, check the
    ''' setting, take before snapshots and a server timestamp, authorize, write, re-read and
    ''' compare, save and verify contacts, then re-check the row, the setting and authorization. Any
    ''' mismatch throws, and the caller's transaction is never committed here.
    ''' </summary>
    Private Shared Function SaveIndependentCoreWithin(
            con As SqlConnection, tx As SqlTransaction,
            record As SilaPartyRecord, contacts As System.Data.DataTable,
            user As Long, authorize As System.Func(Of Long, Boolean),
            serializableRequired As Boolean) As Long
        ' The transaction must belong to this connection, and both account IDs must be exactly
        ' zero, so a linked card can never reach this path.
        If con Is Nothing OrElse tx Is Nothing OrElse tx.Connection IsNot con OrElse
           (serializableRequired AndAlso tx.IsolationLevel <> IsolationLevel.Serializable) OrElse
           record Is Nothing OrElse user < 0 OrElse record.PartyID < 0 OrElse
           record.CustomerTreeID <> 0 OrElse record.SupplierTreeID <> 0 OrElse authorize Is Nothing Then
            Throw New System.ArgumentException("سياق بطاقة الجهة الحرة غير مكتمل.")
        End If
        ' Free cards are allowed only when exactly one setting row exists and its UseSubLedger is
        ' non-zero.
        Dim setting = FreeSetting(con, tx)
        If setting.Rows.Count <> 1 OrElse setting.Rows(0).IsNull("UseSubLedger") OrElse System.Convert.ToInt32(setting.Rows(0)("UseSubLedger")) = 0 Then
            Throw New System.InvalidOperationException("حفظ بطاقة حرة متاح عند تفعيل الأستاذ المساعد فقط.")
        End If
        ' For a new card the snapshot is empty and the actor is the caller. For an existing card
        ' the actor becomes the stored SaveUser, so permission is judged against the card's owner
        ' rather than the editor.
        Dim before = PartyRow(con, tx, record.PartyID), actor = user
        ' Only when contacts are not part of the request is the contact history snapshot taken, to
        ' prove later that nothing touched it.
        Dim beforeContacts = If(contacts Is Nothing, FreeContactRows(con, tx, record.PartyID), Nothing)
        Dim stamp As System.DateTime
        ' A single server timestamp feeds both the date and the time parameters, so the stamp
        ' check after the write can demand exact equality.
        Using timeCmd As New SqlCommand("SELECT GETDATE()", con, tx)
            stamp = System.Convert.ToDateTime(timeCmd.ExecuteScalar())
        End Using
        If record.PartyID > 0 Then
            ' The card must still be live and must have an owner.
            If before.Rows.Count <> 1 OrElse before.Rows(0).IsNull("SaveUser") Then Throw New System.Data.DBConcurrencyException("بطاقة الجهة لم تعد متاحة.")
            ' A stored card that still has accounts cannot be saved as a free card, which would
            ' drop those links.
            If Not before.Rows(0).IsNull("CustomerTreeID") AndAlso System.Convert.ToInt64(before.Rows(0)("CustomerTreeID")) <> 0 OrElse
               Not before.Rows(0).IsNull("SupplierTreeID") AndAlso System.Convert.ToInt64(before.Rows(0)("SupplierTreeID")) <> 0 Then
                Throw New System.InvalidOperationException("لا تُفك الروابط المحاسبية القديمة بحفظ بطاقة حرة.")
            End If
            actor = System.Convert.ToInt64(before.Rows(0)("SaveUser"))
        End If
        ' The first authorization, taken after the card row is locked and before any write.
        If Not authorize(actor) Then Throw New System.UnauthorizedAccessException("لا تملك صلاحية حفظ بطاقة الجهة الحالية.")
        Dim name = If(record.PartyName, "").Trim()
        ' Re-checks the name length because CreateGeneralCardWithin reaches this point without
        ' passing through Save.
        If name.Length = 0 OrElse name.Length > MaxNameLength Then Throw New System.ArgumentException("أدخل اسم الجهة بحد أقصى 200 حرف.")
        ' A single batch either inserts with NULL accounts or updates the editable fields and the
        ' Edit audit columns, sending the card ID through OUTPUT into a table variable and
        ' selecting it under a fixed alias. An update that matches no live row selects nothing.
        Dim saveSql = "DECLARE @ids TABLE(ID bigint); " &
            "IF @id=0 BEGIN INSERT dbo.TblParty(PartyName,CustomerTreeID,SupplierTreeID,Email,TaxNo,Phone2,Note,SaveUser,SaveDate,SaveTime,Del) " &
            "OUTPUT INSERTED.PartyID INTO @ids VALUES(@name,NULL,NULL,@email,@tax,@phone2,@note,@user,@auditDate,@auditTime,0); END " &
            "ELSE BEGIN UPDATE dbo.TblParty SET PartyName=@name,Email=@email,TaxNo=@tax,Phone2=@phone2,Note=@note,EditUser=@user,EditDate=@auditDate,EditTime=@auditTime " &
            "OUTPUT INSERTED.PartyID INTO @ids WHERE PartyID=@id AND Del=0; END; SELECT ID AS __SilaIndependentPartyID FROM @ids;"
        Dim partner As Long
        Using cmd As New SqlCommand(saveSql, con, tx)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = record.PartyID
            cmd.Parameters.Add("@name", SqlDbType.NVarChar, MaxNameLength).Value = name
            cmd.Parameters.Add("@email", SqlDbType.NVarChar, MaxNameLength).Value = NullIfEmpty(Clip(record.Email, MaxNameLength))
            cmd.Parameters.Add("@tax", SqlDbType.NVarChar, 50).Value = NullIfEmpty(Clip(record.TaxNo, 50))
            cmd.Parameters.Add("@phone2", SqlDbType.NVarChar, 40).Value = NullIfEmpty(Clip(record.Phone2, 40))
            cmd.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = NullIfEmpty(If(record.Note, "").Trim())
            cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            cmd.Parameters.Add("@auditDate", SqlDbType.[Date]).Value = stamp.Date
            cmd.Parameters.Add("@auditTime", SqlDbType.Time).Value = stamp.TimeOfDay
            ' ReadOneIdentity reads the ID column under the alias chosen above.
            partner = SilaQaidDocumentCommandService.ReadOneIdentity(cmd, "__SilaIndependentPartyID")
        End Using
        ' After snapshot of the saved row, plus the generated columns to leave out of the
        ' comparisons.
        Dim after = PartyRow(con, tx, partner), generated = PartyGenerated(con, tx)
        If after.Rows.Count <> 1 OrElse Not FreePartyMatches(after.Rows(0), record) Then
            Throw New System.Data.DBConcurrencyException("لم تُحفظ بطاقة الجهة كما طُلبت.")
        End If
        ' Picks the audit column prefix; for PartyID 0 the checks read SaveUser, SaveDate and
        ' SaveTime, and for an edit they read the Edit columns.
        Dim op = If(record.PartyID = 0, "Save", "Edit")
        With after.Rows(0)
            ' The Then branch is empty; any null audit column, or a user, date or time that
            ' differs from the values just written, goes to Else and throws.
            If Not .IsNull(op & "User") AndAlso System.Convert.ToInt64(.Item(op & "User")) = user AndAlso
               Not .IsNull(op & "Date") AndAlso System.Convert.ToDateTime(.Item(op & "Date")).Date = stamp.Date AndAlso
               Not .IsNull(op & "Time") AndAlso DirectCast(.Item(op & "Time"), System.TimeSpan) = stamp.TimeOfDay Then
            Else
                Throw New System.Data.DBConcurrencyException("تغير ختم حفظ البطاقة.")
            End If
        End With
        ' A new card must be owned by the caller.
        If record.PartyID = 0 Then
            If after.Rows(0).IsNull("SaveUser") OrElse System.Convert.ToInt64(after.Rows(0)("SaveUser")) <> user Then Throw New System.Data.DBConcurrencyException("تغير مالك البطاقة.")
        Else
            ' For an edit, every column except the edited fields, the Edit audit columns and the
            ' generated columns must be the same as before the write.
            Dim ignored As New System.Collections.Generic.HashSet(Of String)(generated, System.StringComparer.OrdinalIgnoreCase)
            For Each column In {"PartyName", "Email", "TaxNo", "Phone2", "Note", "EditUser", "EditDate", "EditTime"}
                ignored.Add(column)
            Next
            If Not SamePartyTable(before, after, ignored) Then Throw New System.Data.DBConcurrencyException("تغيرت بيانات تاريخية خارج تعديل البطاقة.")
        End If
        ' A copy is saved so that the IDs written back by SaveContacts land in rows that belong to
        ' this call only.
        Dim requestedContacts = If(contacts Is Nothing, Nothing, contacts.Copy())
        ' exactIds True makes each row update exactly its own ID or insert, and records the
        ' resulting ID in the row.
        If requestedContacts IsNot Nothing Then SaveContacts(con, tx, partner, requestedContacts, user, True)
        ' Runs with Nothing when contacts were not requested and then returns at once.
        VerifyFreeContacts(con, tx, partner, requestedContacts)
        ' When contacts were not requested, the full contact history must still match the snapshot
        ' taken before the write.
        If beforeContacts IsNot Nothing AndAlso Not SamePartyTable(beforeContacts, FreeContactRows(con, tx, partner)) Then
            Throw New System.Data.DBConcurrencyException("تغيرت جهات الاتصال التاريخية خارج الطلب.")
        End If
        ' A final consistency pass: the card row must match its post-write snapshot apart from
        ' generated columns, the setting row must be unchanged, and the second authorization must
        ' still pass.
        If Not SamePartyTable(after, PartyRow(con, tx, partner), generated) OrElse
           Not SamePartyTable(setting, FreeSetting(con, tx)) OrElse Not authorize(actor) Then
            Throw New System.Data.DBConcurrencyException("تغيرت البطاقة أو الإعدادات أو الصلاحية قبل الحفظ.")
        End If
        Return partner
    End Function

    ''' <summary>
    ''' Public save entry. Returns the card ID. A card with no accounts goes to the free path;
    ''' otherwise it validates and writes a linked card in one Serializable transaction.
    ''' </summary>
    Public Shared Function Save(
            cs As String, record As SilaPartyRecord, contacts As System.Data.DataTable, user As Long) As Long
        If record Is Nothing Then Throw New System.ArgumentNullException(NameOf(record))

        Dim name = If(record.PartyName, "").Trim()
        If name.Length = 0 Then Throw New System.ArgumentException("أدخل اسم الجهة.")
        If name.Length > MaxNameLength Then Throw New System.ArgumentException("الاسم بحد أقصى " & MaxNameLength & " حرفًا.")
        ' Both slots non-positive sends the card to the free path; positive IDs stay here.
        If record.CustomerTreeID <= 0 AndAlso record.SupplierTreeID <= 0 Then Return SaveIndependent(cs, record, contacts, user)
        ' Rejects the same account used for both roles; the case where both are zero was handled
        ' above.
        If record.CustomerTreeID > 0 AndAlso record.CustomerTreeID = record.SupplierTreeID Then
            Throw New System.ArgumentException("حساب العميل وحساب المورد يجب أن يكونا حسابين مختلفين.")
        End If
        Dim eMail = Clip(record.Email, MaxNameLength)
        Dim taxNo = Clip(record.TaxNo, 50)
        Dim phone2 = Clip(record.Phone2, 40)
        Dim note = If(record.Note, "").Trim()
        Using con As New SqlConnection(cs)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                ' Each positive slot is validated with ValidateLink and then checked against other
                ' live cards. UPDLOCK,HOLDLOCK on that lookup keep a concurrent save from claiming
                ' the same account before this one commits. Example: another card already holding
                ' customer account 405 stops the save with its name in the message.
                For Each pair In New KeyValuePair(Of String, Long)() {
                    New KeyValuePair(Of String, Long)("Customer", record.CustomerTreeID),
                    New KeyValuePair(Of String, Long)("Supplier", record.SupplierTreeID)}
                    ' An empty slot needs neither validation nor a uniqueness check.
                    If pair.Value <= 0 Then Continue For
                    Dim linkError = ValidateLink(con, tx, pair.Value, pair.Key)
                    If linkError <> "" Then Throw New System.ArgumentException(linkError)
                    Using cmd As New SqlCommand(
                        "SELECT TOP(1) PartyName FROM dbo.TblParty WITH(UPDLOCK,HOLDLOCK) WHERE Del=0 AND PartyID<>@party AND " &
                        If(pair.Key = "Customer", "CustomerTreeID", "SupplierTreeID") & "=@id", con, tx)
                        cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = record.PartyID
                        cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = pair.Value
                        Dim value = cmd.ExecuteScalar()
                        If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                            Throw New System.ArgumentException(If(pair.Key = "Customer", "حساب العميل", "حساب المورد") & " مرتبط بالبطاقة «" & System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture) & "».")
                        End If
                    End Using
                Next

                ' The previous account IDs, read under lock, are passed to SyncSlotWithin. They
                ' stay 0 for a new card or a card that is no longer live.
                Dim previousCustomer = 0L, previousSupplier = 0L
                If record.PartyID > 0 Then
                    Using cmd As New SqlCommand("SELECT ISNULL(CustomerTreeID,0), ISNULL(SupplierTreeID,0) FROM dbo.TblParty WITH(UPDLOCK,HOLDLOCK) WHERE PartyID=@id AND Del=0", con, tx)
                        cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = record.PartyID
                        Using reader = cmd.ExecuteReader()
                            If reader.Read() Then
                                previousCustomer = System.Convert.ToInt64(reader(0), System.Globalization.CultureInfo.InvariantCulture)
                                previousSupplier = System.Convert.ToInt64(reader(1), System.Globalization.CultureInfo.InvariantCulture)
                            End If
                        End Using
                    End Using
                End If
                Dim savedId As Long
                ' Insert or update in one statement, returning the ID through OUTPUT. Non-positive
                ' account IDs are stored as NULL. An update of a card deleted in the meantime
                ' returns no row, which triggers the DBConcurrencyException below.
                Using cmd As New SqlCommand(
                    "IF @id=0 INSERT dbo.TblParty(PartyName,CustomerTreeID,SupplierTreeID,Email,TaxNo,Phone2,Note,SaveUser,SaveDate,SaveTime,Del) " &
                    "OUTPUT INSERTED.PartyID VALUES(@name,@customer,@supplier,@email,@tax,@phone2,@note,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); " &
                    "ELSE UPDATE dbo.TblParty SET PartyName=@name,CustomerTreeID=@customer,SupplierTreeID=@supplier,Email=@email,TaxNo=@tax,Phone2=@phone2,Note=@note,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) OUTPUT INSERTED.PartyID WHERE PartyID=@id AND Del=0", con, tx)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = record.PartyID
                    cmd.Parameters.Add("@name", SqlDbType.NVarChar, MaxNameLength).Value = name
                    cmd.Parameters.Add("@customer", SqlDbType.BigInt).Value = If(record.CustomerTreeID > 0, CType(record.CustomerTreeID, Object), DBNull.Value)
                    cmd.Parameters.Add("@supplier", SqlDbType.BigInt).Value = If(record.SupplierTreeID > 0, CType(record.SupplierTreeID, Object), DBNull.Value)
                    cmd.Parameters.Add("@email", SqlDbType.NVarChar, MaxNameLength).Value = NullIfEmpty(eMail)
                    cmd.Parameters.Add("@tax", SqlDbType.NVarChar, 50).Value = NullIfEmpty(taxNo)
                    cmd.Parameters.Add("@phone2", SqlDbType.NVarChar, 40).Value = NullIfEmpty(phone2)
                    cmd.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = NullIfEmpty(note)
                    cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    Dim value = cmd.ExecuteScalar()
                    If value Is Nothing OrElse IsDBNull(value) Then Throw New System.Data.DBConcurrencyException("البطاقة لم تعد متاحة؛ أعد تحميل القائمة.")
                    savedId = System.Convert.ToInt64(value, System.Globalization.CultureInfo.InvariantCulture)
                End Using
                ' Link rows are synced only when the link table exists, slot by slot with the old
                ' and new account; Math.Max turns a negative ID into 0.
                If VelratoPartyLinkService.LinkTableExists(con, tx) Then
                    VelratoPartyLinkService.SyncSlotWithin(con, tx, savedId, "Customer", previousCustomer, Math.Max(record.CustomerTreeID, 0), user)
                    VelratoPartyLinkService.SyncSlotWithin(con, tx, savedId, "Supplier", previousSupplier, Math.Max(record.SupplierTreeID, 0), user)
                End If

                ' Nothing leaves contacts untouched; a table replaces the live contact set using
                ' the looser matching mode.
                If contacts IsNot Nothing Then SaveContacts(con, tx, savedId, contacts, user)
                tx.Commit()
                Return savedId
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Upserts each kept contact row, then soft-deletes every other live contact of the card. Rows
    ''' marked Deleted, or whose clipped name is blank, are skipped, so existing contacts among them
    ''' end up soft-deleted. Example: live IDs 11, 12 and 13 with a table holding 11 edited, 12
    ''' renamed to blank and one new row keep 11 and the new ID, and soft-delete 12 and 13.
    ''' </summary>
    Private Shared Sub SaveContacts(connection As SqlConnection, tx As SqlTransaction,
                                    partyID As Long, contacts As System.Data.DataTable, user As Long,
                                    Optional exactIds As Boolean = False)
        Dim kept As New List(Of Long)
        For Each row As DataRow In contacts.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim contactName = Clip(System.Convert.ToString(row("ContactName"),
                                                          System.Globalization.CultureInfo.InvariantCulture), MaxNameLength)
            If contactName = "" Then
                Continue For
            End If
            ' A DBNull ID counts as 0, which means insert.
            Dim contactID = If(IsDBNull(row("IDNumber")), 0L,
                               System.Convert.ToInt64(row("IDNumber"), System.Globalization.CultureInfo.InvariantCulture))
            ' Default mode: updates only when the ID is a live contact of this card; any other ID,
            ' including one from another card, becomes a new insert.
            Using cmd As New SqlCommand(
                "IF @id>0 AND EXISTS(SELECT 1 FROM dbo.TblPartyContact WHERE IDNumber=@id AND PartyID=@party AND Del=0) " &
                "BEGIN UPDATE dbo.TblPartyContact SET ContactName=@name,ContactRole=@role,Phone=@phone,WhatsApp=@whatsapp,Preferred=@preferred,Note=@note,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) WHERE IDNumber=@id; SELECT @id; END " &
                "ELSE INSERT dbo.TblPartyContact(PartyID,ContactName,ContactRole,Phone,WhatsApp,Preferred,Note,SaveUser,SaveDate,SaveTime,Del) " &
                "OUTPUT INSERTED.IDNumber VALUES(@party,@name,@role,@phone,@whatsapp,@preferred,@note,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0);", connection, tx)
                cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = contactID
                cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
                cmd.Parameters.Add("@name", SqlDbType.NVarChar, MaxNameLength).Value = contactName
                cmd.Parameters.Add("@role", SqlDbType.NVarChar, 100).Value = NullIfEmpty(Clip(System.Convert.ToString(row("ContactRole"), System.Globalization.CultureInfo.InvariantCulture), 100))
                cmd.Parameters.Add("@phone", SqlDbType.NVarChar, 40).Value = NullIfEmpty(Clip(System.Convert.ToString(row("Phone"), System.Globalization.CultureInfo.InvariantCulture), 40))
                cmd.Parameters.Add("@whatsapp", SqlDbType.NVarChar, 40).Value = NullIfEmpty(Clip(System.Convert.ToString(row("WhatsApp"), System.Globalization.CultureInfo.InvariantCulture), 40))
                cmd.Parameters.Add("@preferred", SqlDbType.Int).Value = If(Not IsDBNull(row("Preferred")) AndAlso System.Convert.ToBoolean(row("Preferred"), System.Globalization.CultureInfo.InvariantCulture), 1, 0)
                cmd.Parameters.Add("@note", SqlDbType.NVarChar, -1).Value = NullIfEmpty(System.Convert.ToString(row("Note"), System.Globalization.CultureInfo.InvariantCulture).Trim())
                cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                ' Exact mode: a positive ID is only ever updated, never turned into an insert, and
                ' the single resulting ID is read through ReadOneIdentity. A repeated ID throws,
                ' and the ID is written back into the row for VerifyFreeContacts.
                If exactIds Then
                    cmd.CommandText =
                        "DECLARE @ids TABLE(ID bigint); " &
                        "IF @id>0 BEGIN UPDATE dbo.TblPartyContact SET ContactName=@name,ContactRole=@role,Phone=@phone,WhatsApp=@whatsapp,Preferred=@preferred,Note=@note,EditUser=@user,EditDate=CONVERT(date,GETDATE()),EditTime=CONVERT(time(7),GETDATE()) OUTPUT INSERTED.IDNumber INTO @ids WHERE IDNumber=@id AND PartyID=@party AND Del=0; END " &
                        "ELSE BEGIN INSERT dbo.TblPartyContact(PartyID,ContactName,ContactRole,Phone,WhatsApp,Preferred,Note,SaveUser,SaveDate,SaveTime,Del) OUTPUT INSERTED.IDNumber INTO @ids VALUES(@party,@name,@role,@phone,@whatsapp,@preferred,@note,@user,CONVERT(date,GETDATE()),CONVERT(time(7),GETDATE()),0); END; " &
                        "SELECT ID AS __SilaIndependentContactID FROM @ids;"
                    Dim completedId = SilaQaidDocumentCommandService.ReadOneIdentity(cmd, "__SilaIndependentContactID")
                    If kept.Contains(completedId) Then Throw New System.Data.DBConcurrencyException("تكررت هوية جهة الاتصال.")
                    kept.Add(completedId)
                    row("IDNumber") = completedId
                Else
                    ' Default mode keeps whatever ID the batch selected, either the updated ID or
                    ' the inserted one.
                    kept.Add(System.Convert.ToInt64(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture))
                End If
            End Using
        Next

        ' With an empty kept list every live contact of the card is soft-deleted; otherwise every
        ' live contact not kept is. The IN list is built from Long values formatted with the
        ' invariant culture.
        Dim sql = "UPDATE dbo.TblPartyContact SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE PartyID=@party AND Del=0"
        sql &= If(kept.Count = 0, "", " AND IDNumber NOT IN (" & String.Join(",", kept.Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture))) & ")")
        Using cmd As New SqlCommand(sql, connection, tx)
            cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
            cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Soft-deletes a card and everything attached to it in one Serializable transaction: the card
    ''' row, its links and its contacts, then the accounts collected for deletion.
    ''' </summary>
    Public Shared Sub Delete(cs As String, partyID As Long, user As Long)
        If partyID <= 0 Then Throw New System.ArgumentException("اختر بطاقة.")
        Using con As New SqlConnection(cs)
            con.Open()
            Using tx = con.BeginTransaction(IsolationLevel.Serializable)
                ' Called first, while the card is still live and its account columns are still
                ' set.
                Dim accounts = VelratoTreeDeletionService.PartyAccountsForDeletionWithin(con, tx, partyID)
                ' Appends the old account IDs, or a dash for an empty slot, to the note before
                ' clearing both columns, so the deleted card still records what it was linked to.
                Using cmd As New SqlCommand(
                    "UPDATE dbo.TblParty SET Note=LTRIM(ISNULL(Note,N'')+N' [حُذفت البطاقة؛ كانت مرتبطة بحساب العميل '+" &
                    "ISNULL(CONVERT(nvarchar(20),CustomerTreeID),N'-')+N' وحساب المورد '+ISNULL(CONVERT(nvarchar(20),SupplierTreeID),N'-')+N']')," &
                    "CustomerTreeID=NULL,SupplierTreeID=NULL,Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE PartyID=@id AND Del=0; " &
                    "SELECT @@ROWCOUNT;", con, tx)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = partyID
                    cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    ' A zero row count means the card was missing or already deleted, so nothing
                    ' else is touched.
                    If System.Convert.ToInt32(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) = 0 Then Throw New System.Data.DBConcurrencyException("البطاقة لم تعد متاحة؛ أعد تحميل القائمة.")
                End Using
                VelratoPartyLinkService.SoftDeleteLinksWithin(con, tx, partyID, user)
                Using cmd As New SqlCommand("UPDATE dbo.TblPartyContact SET Del=1,DeleteUser=@user,DeleteDate=CONVERT(date,GETDATE()),DeleteTime=CONVERT(time(7),GETDATE()) WHERE PartyID=@id AND Del=0", con, tx)
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = partyID
                    cmd.Parameters.Add("@user", SqlDbType.BigInt).Value = user
                    cmd.ExecuteNonQuery()
                End Using
                ' Uses the list captured at the start, since the card's account columns are NULL
                ' by this point.
                VelratoTreeDeletionService.DeletePartyAccountsWithin(con, tx, accounts)
                tx.Commit()
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' يقرأ حركة القيود لعدة حسابات مع رصيد جارٍ.
    '''  · يُدخل صف رصيد سابق قبل fromDate ليظل الكشف متوازنًا ذاتيًا.
    '''  · مع عدم تحديد حسابات يعيد جدولًا فارغًا.
    ''' </summary>
    Public Shared Function LoadStatement(cs As String, treeIds As IEnumerable(Of Long),
        fromDate As Date?, toDate As Date?) As DataTable

        ' The column set is fixed so callers get the same schema even when the method returns
        ' early.
        Dim dt As New DataTable("PartyStatement")
        dt.Columns.Add("QaidID", GetType(Long))
        dt.Columns.Add("DocumentDate", GetType(Date))
        dt.Columns.Add("DocumentNo", GetType(String))
        dt.Columns.Add("DocumentTypeName", GetType(String))
        dt.Columns.Add("TreeID", GetType(Long))
        dt.Columns.Add("TreeName", GetType(String))
        dt.Columns.Add("ma", GetType(Decimal))
        dt.Columns.Add("da", GetType(Decimal))
        dt.Columns.Add("Melsavel", GetType(Decimal))
        dt.Columns.Add("Note", GetType(String))
        dt.Columns.Add("DocumentType", GetType(Long))
        dt.Columns.Add("DocumentID", GetType(Long))

        ' Non-positive and duplicate IDs are removed; an empty list returns the empty table
        ' without opening a connection.
        Dim ids = (From id In treeIds
                   Where id > 0).Distinct().ToList()
        If ids.Count = 0 Then Return dt
        ' The IN list is built from Long values formatted with the invariant culture.
        Dim inList As String = String.Join(",", ids.Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture)))
        Dim opening As Decimal = 0

        Using con As New SqlConnection(cs)
            con.Open()

            ' The opening balance is ma minus da summed over every line dated before fromDate,
            ' across all the given accounts together.
            If fromDate.HasValue Then
                Using cmd As New SqlCommand(
                    "SELECT ISNULL(SUM(ISNULL(b.ma,0)-ISNULL(b.da,0)),0) " &
                    "FROM dbo.TblQaidNo a JOIN dbo.TblQaid b ON a.QaidID=b.QaidID " &
                    "WHERE b.Del<>1 AND b.DocumentWait<>1 AND b.TreeID IN (" & inList & ") " &
                    "AND a.DocumentDate<@from", con)
                    cmd.Parameters.Add("@from", SqlDbType.[Date]).Value = fromDate.Value.Date
                    opening = System.Convert.ToDecimal(cmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture)
                End Using
            End If

            ' Same filters as the opening query, limited to the date range; an unset bound is
            ' passed as NULL, which disables that side. Lines are ordered by date, save time,
            ' QaidID and line ID.
            Using cmd As New SqlCommand(
                "SELECT a.QaidID, a.DocumentDate, CONVERT(nvarchar(100),a.DocumentNo) AS DocumentNo, " &
                "ISNULL(s.SheetName,N'') AS DocumentTypeName, b.TreeID, " &
                "ISNULL(CONVERT(nvarchar(100),t.TreeNum)+N'-'+t.TreeName,N'#'+CONVERT(nvarchar(20),b.TreeID)) AS TreeName, " &
                "CONVERT(decimal(19,3),ISNULL(b.ma,0)) AS ma, CONVERT(decimal(19,3),ISNULL(b.da,0)) AS da, " &
                "ISNULL(b.Note,N'') AS Note, " &
                "CONVERT(bigint,ISNULL(a.DocumentType,0)) AS DocumentType, " &
                "CONVERT(bigint,ISNULL(a.DocumentID,0)) AS DocumentID " &
                "FROM dbo.TblQaidNo a JOIN dbo.TblQaid b ON a.QaidID=b.QaidID " &
                "LEFT JOIN dbo.TblTree t ON t.TreeID=b.TreeID " &
                "LEFT JOIN dbo.TblSheet s ON s.SheetID=a.DocumentType " &
                "WHERE b.Del<>1 AND b.DocumentWait<>1 AND b.TreeID IN (" & inList & ") " &
                "AND (@from IS NULL OR a.DocumentDate>=@from) AND (@to IS NULL OR a.DocumentDate<=@to) " &
                "ORDER BY CAST(a.DocumentDate AS date), CAST(a.SaveTime AS time(7)), a.QaidID, b.IDNumber", con)
                cmd.Parameters.Add("@from", SqlDbType.[Date]).Value = If(fromDate.HasValue, CType(fromDate.Value.Date, Object), DBNull.Value)
                cmd.Parameters.Add("@to", SqlDbType.[Date]).Value = If(toDate.HasValue, CType(toDate.Value.Date, Object), DBNull.Value)
                Using reader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim dr = dt.NewRow()
                        dr("QaidID") = reader("QaidID") : dr("DocumentDate") = reader("DocumentDate")
                        dr("DocumentNo") = reader("DocumentNo") : dr("DocumentTypeName") = reader("DocumentTypeName")
                        dr("TreeID") = reader("TreeID") : dr("TreeName") = reader("TreeName")
                        dr("ma") = reader("ma") : dr("da") = reader("da")
                        dr("Note") = reader("Note") : dr("DocumentType") = reader("DocumentType")
                        dr("DocumentID") = reader("DocumentID")
                        dt.Rows.Add(dr)
                    End While
                End Using
            End Using
        End Using

        ' The opening row is added only when fromDate is set and there is either a non-zero
        ' opening or at least one line in range.
        If fromDate.HasValue AndAlso (opening <> 0 OrElse dt.Rows.Count > 0) Then
            Dim ob = dt.NewRow()
            ob("QaidID") = 0L : ob("DocumentDate") = fromDate.Value.Date : ob("DocumentNo") = ""
            ob("DocumentTypeName") = "رصيد سابق" : ob("TreeID") = 0L : ob("TreeName") = ""
            ' The sign picks the side. For example, an opening of -150 becomes da 150, and a
            ' following line with ma 200 gives Melsavel 50.
            ob("ma") = Math.Max(opening, 0D) : ob("da") = Math.Max(-opening, 0D)
            ob("Note") = "" : ob("DocumentType") = 0L : ob("DocumentID") = 0L
            dt.Rows.InsertAt(ob, 0)
        End If

        ' The running total covers every row, the opening row included. Example: an opening of 100
        ' becomes ma 100 with Melsavel 100, a line with da 30 gives 70, and a line with ma 50
        ' gives 120.
        Dim running As Decimal = 0
        For Each r As DataRow In dt.Rows
            running += Convert.ToDecimal(r("ma"), System.Globalization.CultureInfo.InvariantCulture) - Convert.ToDecimal(r("da"), System.Globalization.CultureInfo.InvariantCulture)
            r("Melsavel") = Math.Round(running, 3)
        Next

        ' Leaves all rows Unchanged for the caller.
        dt.AcceptChanges()
        Return dt
    End Function


    ''' <summary>
    ''' Statement for one card that keeps a separate running balance for each party type and
    ''' currency key, such as Customer|1, with one opening row per key when fromDate is set.
    ''' </summary>
    Public Shared Function LoadPartyStatement(cs As String, partyID As Long, fromDate As Date?, toDate As Date?) As DataTable
        Dim dt As New DataTable("PartyStatement")
        dt.Columns.Add("QaidID", GetType(Long))
        dt.Columns.Add("DocumentDate", GetType(Date))
        dt.Columns.Add("DocumentNo", GetType(String))
        dt.Columns.Add("DocumentTypeName", GetType(String))
        dt.Columns.Add("TreeID", GetType(Long))
        dt.Columns.Add("TreeName", GetType(String))
        dt.Columns.Add("ma", GetType(Decimal))
        dt.Columns.Add("da", GetType(Decimal))
        dt.Columns.Add("Melsavel", GetType(Decimal))
        dt.Columns.Add("Note", GetType(String))
        dt.Columns.Add("DocumentType", GetType(Long))
        dt.Columns.Add("DocumentID", GetType(Long))
        dt.Columns.Add("PartyType", GetType(String))
        dt.Columns.Add("CurrID", GetType(Long))
        dt.Columns.Add("CurrName", GetType(String))
        If partyID <= 0 Then Return dt
        ' Maps each account to its role. Link rows are read first, and the card's own columns only
        ' fill accounts not already mapped.
        Dim partyTypeByTree As New Dictionary(Of Long, String)
        If VelratoPartyLinkService.SchemaReady(cs) Then
            For Each link In VelratoPartyLinkService.GetLinks(cs, partyID, True)
                If Not partyTypeByTree.ContainsKey(link.TreeID) Then partyTypeByTree(link.TreeID) = link.PartyType
            Next
        End If
        Using con As New SqlConnection(cs)
            con.Open()
            Dim ids As String
            Using cmd As New SqlCommand("SELECT ISNULL(CustomerTreeID,0), ISNULL(SupplierTreeID,0) FROM dbo.TblParty WHERE PartyID=@party AND Del=0", con)
                cmd.Parameters.Add("@party", SqlDbType.BigInt).Value = partyID
                Using reader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Dim customerID = System.Convert.ToInt64(reader(0), System.Globalization.CultureInfo.InvariantCulture)
                        Dim supplierID = System.Convert.ToInt64(reader(1), System.Globalization.CultureInfo.InvariantCulture)
                        If customerID > 0 AndAlso Not partyTypeByTree.ContainsKey(customerID) Then partyTypeByTree(customerID) = "Customer"
                        If supplierID > 0 AndAlso Not partyTypeByTree.ContainsKey(supplierID) Then partyTypeByTree(supplierID) = "Supplier"
                    End If
                End Using
            End Using
            ' A card with no accounts returns the empty schema.
            If partyTypeByTree.Count = 0 Then Return dt
            ids = String.Join(",", partyTypeByTree.Keys.Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture)))
            ' Both dictionaries are keyed by the party type and the currency ID joined with a
            ' pipe.
            Dim opening As New Dictionary(Of String, Decimal)(System.StringComparer.Ordinal)
            Dim currencyNames As New Dictionary(Of String, String)(System.StringComparer.Ordinal)
            If fromDate.HasValue Then
                ' The opening is grouped by account and currency; NULL currencies are grouped as
                ' 0.
                Using cmd As New SqlCommand("SELECT b.TreeID, ISNULL(b.CurrID,0) AS CurrID, ISNULL(MAX(cu.CurrName),N'') AS CurrName, SUM(ISNULL(b.ma,0)-ISNULL(b.da,0)) AS Net FROM dbo.TblQaidNo a JOIN dbo.TblQaid b ON a.QaidID=b.QaidID LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=b.CurrID WHERE b.Del<>1 AND b.DocumentWait<>1 AND b.TreeID IN (" & ids & ") AND a.DocumentDate<@from GROUP BY b.TreeID, ISNULL(b.CurrID,0)", con)
                    cmd.Parameters.Add("@from", SqlDbType.[Date]).Value = fromDate.Value.Date
                    Using reader = cmd.ExecuteReader()
                        Do While reader.Read()
                            ' Every TreeID in this result came from the dictionary's keys, so the
                            ' direct lookup finds a value.
                            Dim partyType As String = partyTypeByTree(System.Convert.ToInt64(reader("TreeID"), System.Globalization.CultureInfo.InvariantCulture))
                            Dim partyKey As String = partyType + "|" + System.Convert.ToInt64(reader("CurrID"), System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture)
                            Dim net = System.Convert.ToDecimal(reader("Net"), System.Globalization.CultureInfo.InvariantCulture)
                            ' Accounts that share a type and currency add into one opening figure.
                            opening(partyKey) = (If(opening.ContainsKey(partyKey), opening(partyKey), 0D)) + net
                            currencyNames(partyKey) = System.Convert.ToString(reader("CurrName"), System.Globalization.CultureInfo.InvariantCulture)
                        Loop
                    End Using
                End Using
            End If
            Using cmd As New SqlCommand("SELECT a.QaidID, a.DocumentDate, CONVERT(nvarchar(100),a.DocumentNo) AS DocumentNo, ISNULL(s.SheetName,N'') AS DocumentTypeName, b.TreeID, ISNULL(CONVERT(nvarchar(100),t.TreeNum)+N'-'+t.TreeName,N'#'+CONVERT(nvarchar(20),b.TreeID)) AS TreeName, CONVERT(decimal(19,3),ISNULL(b.ma,0)) AS ma, CONVERT(decimal(19,3),ISNULL(b.da,0)) AS da, ISNULL(b.Note,N'') AS Note, CONVERT(bigint,ISNULL(a.DocumentType,0)) AS DocumentType, CONVERT(bigint,ISNULL(a.DocumentID,0)) AS DocumentID, CONVERT(bigint,ISNULL(b.CurrID,0)) AS CurrID, ISNULL(cu.CurrName,N'') AS CurrName FROM dbo.TblQaidNo a JOIN dbo.TblQaid b ON a.QaidID=b.QaidID LEFT JOIN dbo.TblTree t ON t.TreeID=b.TreeID LEFT JOIN dbo.TblSheet s ON s.SheetID=a.DocumentType LEFT JOIN dbo.TblCurrency cu ON cu.CurrID=b.CurrID WHERE b.Del<>1 AND b.DocumentWait<>1 AND b.TreeID IN (" & ids & ") AND (@from IS NULL OR a.DocumentDate>=@from) AND (@to IS NULL OR a.DocumentDate<=@to) ORDER BY CAST(a.DocumentDate AS date), CAST(a.SaveTime AS time(7)), a.QaidID, b.IDNumber", con)
                cmd.Parameters.Add("@from", SqlDbType.[Date]).Value = If(fromDate.HasValue, CType(fromDate.Value.Date, Object), DBNull.Value)
                cmd.Parameters.Add("@to", SqlDbType.[Date]).Value = If(toDate.HasValue, CType(toDate.Value.Date, Object), DBNull.Value)
                Using reader = cmd.ExecuteReader()
                    Do While reader.Read()
                        Dim row = dt.NewRow()
                        Dim treeID = System.Convert.ToInt64(reader("TreeID"), System.Globalization.CultureInfo.InvariantCulture)
                        row("QaidID") = reader("QaidID") : row("DocumentDate") = reader("DocumentDate") : row("DocumentNo") = reader("DocumentNo") : row("DocumentTypeName") = reader("DocumentTypeName")
                        ' A line whose account is missing from the map gets an empty party type,
                        ' which still forms its own key.
                        row("TreeID") = treeID : row("TreeName") = reader("TreeName") : row("ma") = reader("ma") : row("da") = reader("da") : row("Note") = reader("Note") : row("DocumentType") = reader("DocumentType") : row("DocumentID") = reader("DocumentID") : row("PartyType") = If(partyTypeByTree.ContainsKey(treeID), partyTypeByTree(treeID), "") : row("CurrID") = reader("CurrID") : row("CurrName") = reader("CurrName")
                        dt.Rows.Add(row)
                    Loop
                End Using
            End Using
            ' تقسيم مجموعات الرصيد حسب العملة؛ تُسمّى المجموعة علنًا حين يشمل
            ' الحساب عملات مختلفة حتى لا يُقرأ المجموع مبلغًا بعملة مخفية.
            Dim splitKeys As New List(Of String)
            ' Keys are collected in the order of first appearance in the movements, and currency
            ' names are taken from the rows for keys the opening query did not name.
            For Each row As DataRow In dt.Rows
                Dim partyKey = System.Convert.ToString(row("PartyType"), System.Globalization.CultureInfo.InvariantCulture) + "|" +
                    System.Convert.ToInt64(row("CurrID"), System.Globalization.CultureInfo.InvariantCulture).ToString(
                    System.Globalization.CultureInfo.InvariantCulture)
                If Not splitKeys.Contains(partyKey) Then splitKeys.Add(partyKey)
                If Not currencyNames.ContainsKey(partyKey) Then currencyNames(partyKey) = System.Convert.ToString(row("CurrName"), System.Globalization.CultureInfo.InvariantCulture)
            Next
            ' Keys that have only a non-zero opening and no movement in range are added too.
            If fromDate.HasValue Then
                For Each entry In opening
                    If entry.Value <> 0 AndAlso Not splitKeys.Contains(entry.Key) Then splitKeys.Add(entry.Key)
                Next
            End If
            ' Counts distinct currency parts across the keys. Example: Customer|1 with Supplier|1
            ' is one currency and adds no suffix, while Customer|1 with Customer|2 is two
            ' currencies, so every row with a currency name gets it in parentheses after TreeName.
            If splitKeys.Select(Function(key) key.Substring(key.IndexOf("|"c) + 1)).Distinct().Count() > 1 Then
                For Each row As DataRow In dt.Rows
                    Dim currName = System.Convert.ToString(row("CurrName"), System.Globalization.CultureInfo.InvariantCulture)
                    If currName <> "" Then row("TreeName") = System.Convert.ToString(row("TreeName"), System.Globalization.CultureInfo.InvariantCulture) & " (" & currName & ")"
                Next
            End If
            Dim running As New Dictionary(Of String, Decimal)(System.StringComparer.Ordinal)
            Dim openingRows As New List(Of DataRow)
            ' One opening row per key that has a non-zero opening or any movement in range. Its
            ' Melsavel is preset and seeds that key's running balance.
            If fromDate.HasValue Then
                For Each splitKey In splitKeys
                    Dim openingAmount = If(opening.ContainsKey(splitKey), opening(splitKey), 0D)
                    ' Decides whether the key has any line in range; an opening of zero with no
                    ' movement produces no opening row.
                    Dim hasMovement = dt.Rows.Cast(Of DataRow).Any(Function(r)
                                                                       Return System.Convert.ToString(r("PartyType"), System.Globalization.CultureInfo.InvariantCulture) & "|" &
                                                                       System.Convert.ToInt64(r("CurrID"), System.Globalization.CultureInfo.InvariantCulture).ToString(
                                                                           System.Globalization.CultureInfo.InvariantCulture) = splitKey
                                                                   End Function)
                    If openingAmount <> 0 OrElse hasMovement Then
                        Dim partyType = splitKey.Substring(0, splitKey.IndexOf("|"c))
                        Dim ob = dt.NewRow()
                        ob("QaidID") = 0L
                        ob("DocumentDate") = fromDate.Value.Date
                        ob("DocumentNo") = ""
                        ob("DocumentTypeName") = "رصيد سابق"
                        ob("TreeID") = 0L
                        ' The caption comes from PartyTypeCaption, followed by a dash and the
                        ' currency name when one is known.
                        ob("TreeName") = SilaSubLedgerControlService.PartyTypeCaption(partyType) &
                            If(currencyNames.ContainsKey(splitKey) AndAlso
                               currencyNames(splitKey) <> "", " — " & currencyNames(splitKey), "")
                        ob("ma") = Math.Max(openingAmount, 0D)
                        ob("da") = Math.Max(-openingAmount, 0D)
                        ob("Note") = ""
                        ob("DocumentType") = 0L
                        ob("DocumentID") = 0L
                        ob("PartyType") = partyType
                        ob("CurrID") = System.Convert.ToInt64(splitKey.Substring(
                            splitKey.IndexOf("|"c) + 1), System.Globalization.CultureInfo.InvariantCulture)
                        ob("CurrName") = If(currencyNames.ContainsKey(splitKey), currencyNames(splitKey), "")
                        ' Seeds the key's running balance; the opening row's Melsavel is set
                        ' directly and skipped in the loop below.
                        running(splitKey) = openingAmount
                        ob("Melsavel") = Math.Round(openingAmount, 3)
                        openingRows.Add(ob)
                    End If
                Next
            End If
            ' Inserting in reverse at position 0 leaves the opening rows at the top in splitKeys
            ' order.
            For i As Integer = openingRows.Count - 1 To 0 Step -1
                dt.Rows.InsertAt(openingRows(i), 0)
            Next
            ' Each movement adds ma minus da to the balance of its own key. Example: Customer|1
            ' opening 200, then lines da 50 and ma 20 give 150 and 170, while Supplier|1 lines run
            ' on their own total.
            For Each row As DataRow In dt.Rows
                Dim partyKey = System.Convert.ToString(row("PartyType"), System.Globalization.CultureInfo.InvariantCulture) + "|" +
                    System.Convert.ToInt64(row("CurrID"), System.Globalization.CultureInfo.InvariantCulture).ToString(
                    System.Globalization.CultureInfo.InvariantCulture)
                If openingRows.Contains(row) Then Continue For
                ' A key without an opening row starts from 0.
                running(partyKey) = (If(running.ContainsKey(partyKey), running(partyKey), 0D)) +
                    System.Convert.ToDecimal(row("ma"), System.Globalization.CultureInfo.InvariantCulture) -
                    System.Convert.ToDecimal(row("da"), System.Globalization.CultureInfo.InvariantCulture)
                row("Melsavel") = Math.Round(running(partyKey), 3)
            Next
        End Using
        dt.AcceptChanges()
        Return dt
    End Function

    ''' <summary>نص ائتمان العميل: حد مجموعة العميل، ووجود ملف CRM إن وُجد.</summary>
    Public Shared Function CreditInfo(cs As String, customerTreeID As Long) As String
        ' Returns an empty string for a non-positive account; otherwise the parts joined with " |
        ' ".
        If customerTreeID <= 0 Then Return ""
        ' One batch with two result sets: the newest live customer group holding the account, with
        ' its name and limit, and then a flag for whether TblCrmParty exists.
        Using con As New SqlConnection(cs),
              cmd As New SqlCommand("SELECT TOP(1) ISNULL(g.CustomerGroupName,N'') AS GroupName, " &
                                    "ISNULL(g.CustomerMaxMelsavel,0) AS MaxMelsavel " &
                                    "FROM dbo.TblCustomerGroupTree gt " &
                                    "JOIN dbo.TblCustomerGroup g ON g.CustomerGroupID=gt.CustomerGroupID " &
                                    "WHERE gt.TreeID=@id AND ISNULL(g.Del,0)<>1 ORDER BY gt.CustomerGroupID DESC; " &
                                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblCrmParty',N'U') IS NULL THEN 0 ELSE 1 END;", con)
            Dim hasCrm As Boolean
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = customerTreeID
            con.Open()
            Dim parts As New List(Of String)
            Using r = cmd.ExecuteReader()
                If r.Read() Then
                    Dim maxMelsavel = Convert.ToDecimal(r("MaxMelsavel"), System.Globalization.CultureInfo.InvariantCulture)
                    Dim groupName = Convert.ToString(r("GroupName"), System.Globalization.CultureInfo.InvariantCulture).Trim()
                    ' A zero limit shows the no-limit text; other limits are formatted to three
                    ' decimals in the current culture, followed by the group name in parentheses
                    ' when one is set.
                    parts.Add((If(maxMelsavel = 0, "بلا حد", maxMelsavel.ToString("n3",
                        System.Globalization.CultureInfo.CurrentCulture))) & (If(groupName = "", "", " (" & groupName & ")")))
                Else
                    parts.Add("بلا مجموعة عملاء")
                End If
                ' The flag result set is always produced, so NextResult reaches it even when no
                ' group row was found.
                If r.NextResult() AndAlso r.Read() Then hasCrm = (Convert.ToInt32(r(0), System.Globalization.CultureInfo.InvariantCulture) = 1)
            End Using
            If hasCrm Then
                ' Runs on the same connection after the reader is closed, only when the table
                ' exists.
                Using crmCmd As New SqlCommand("SELECT COUNT(*) FROM dbo.TblCrmParty WHERE TreeID=@id", con)
                    crmCmd.Parameters.Add("@id", SqlDbType.BigInt).Value = customerTreeID
                    If Convert.ToInt32(crmCmd.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture) > 0 _
                        Then parts.Add("له ملف في CRM")
                End Using
            End If
            Return String.Join(" | ", parts)
        End Using
    End Function

    ''' <summary>
    ''' يقترح مقاصة بين الدين على العميل والدائن للمورد.
    ''' يستخرج ma-da لحركات الحسابين بالعملة الأساسية حصرًا،
    ''' فالحركة بعملة أخرى تُبلَّغ كعائق بدل دمج أرقام عملات مختلفة بلا أسعار صرف.
    ''' </summary>
    Public Shared Function ProposeOffset(cs As String, customerTreeID As Long,
        supplierTreeID As Long, asOf As Date, baseCurrencyID As Long) As SilaPartyOffsetProposal
        ' The result carries the balances and either a Reason or an Amount; an early return leaves
        ' Amount at its default.
        Dim result As New SilaPartyOffsetProposal()
        If customerTreeID <= 0 OrElse supplierTreeID <= 0 Then
            result.Reason = "اربط حساب العميل وحساب المورد أولًا."
            Return result
        End If
        ' One pass over both accounts up to asOf: each account's ma minus da, and a count of lines
        ' whose currency differs from @base. A @base of 0 or less turns that count off, and a NULL
        ' currency counts as the base.
        Using con As New SqlConnection(cs),
              cmd As New SqlCommand("SELECT ISNULL(SUM(CASE WHEN q.TreeID=@c THEN " &
                "ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END),0) AS CustomerNet, " &
                "ISNULL(SUM(CASE WHEN q.TreeID=@s THEN " &
                "ISNULL(q.ma,0)-ISNULL(q.da,0) ELSE 0 END),0) AS SupplierNet, " &
                "SUM(CASE WHEN @base>0 AND ISNULL(q.CurrID,@base)<>@base " &
                "THEN 1 ELSE 0 END) AS ForeignLines FROM dbo.TblQaid q " &
                "JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                "WHERE q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentDate<=@asOf " &
                "AND q.TreeID IN (@c,@s)", con)
            cmd.Parameters.Add("@c", SqlDbType.BigInt).Value = customerTreeID
            cmd.Parameters.Add("@s", SqlDbType.BigInt).Value = supplierTreeID
            cmd.Parameters.Add("@base", SqlDbType.BigInt).Value = baseCurrencyID
            cmd.Parameters.Add("@asOf", SqlDbType.[Date]).Value = asOf.Date
            con.Open()
            Using reader = cmd.ExecuteReader()
                ' An aggregate with no GROUP BY always returns one row; the nets are wrapped in
                ' ISNULL, but ForeignLines is NULL when no lines match, which the IsDBNull check
                ' handles.
                reader.Read()
                Dim customerNet = Convert.ToDecimal(reader("CustomerNet"), System.Globalization.CultureInfo.InvariantCulture)
                Dim supplierNet = Convert.ToDecimal(reader("SupplierNet"), System.Globalization.CultureInfo.InvariantCulture)
                Dim foreignLines = If(IsDBNull(reader("ForeignLines")), 0, Convert.ToInt32(reader("ForeignLines"), System.Globalization.CultureInfo.InvariantCulture))
                result.CustomerBalance = Math.Round(customerNet, 3)
                ' The supplier figure is negated. Example: customer net 800 and supplier net -500
                ' give balances of 800 and 500, and an Amount of 500.
                result.SupplierBalance = Math.Round(-supplierNet, 3)
                ' Any foreign line blocks the proposal, even if the balances are positive.
                If foreignLines > 0 Then
                    result.Reason = "على أحد الحسابين حركة بعملة غير العملة الأساسية؛ " &
                        "المقاصة الآلية بالعملة الأساسية فقط، فاستعمل قيدًا يدويًا."
                    Return result
                End If
                If result.CustomerBalance <= 0D Then
                    result.Reason = "لا رصيد مدين على حساب العميل للمقاصة."
                    Return result
                End If
                If result.SupplierBalance <= 0D Then
                    result.Reason = "لا رصيد دائن على حساب المورد للمقاصة."
                    Return result
                End If
                ' The smaller positive side caps the offset.
                result.Amount = Math.Min(result.CustomerBalance, result.SupplierBalance)
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' سطرا ترحيل المقاصة: مدين المورد ودائن العميل بالمبلغ نفسه.
    ''' </summary>
    Public Shared Function OffsetLines(customerTreeID As Long, supplierTreeID As Long,
        amount As Decimal, treeCostID As Long,
        note As String) As List(Of FendaTraedAssetJournalLine)
        ' Zero or negative amounts throw; the account IDs themselves are not checked here.
        If amount <= 0D Then
            Throw New System.ArgumentException("مبلغ المقاصة يجب أن يكون أكبر من صفر.")
        End If
        ' Both lines use the same rounded value, so they balance. Example: 123.4567 becomes
        ' 123.457 on the supplier debit and on the customer credit.
        Dim value = Math.Round(amount, 3)
        Return New List(Of FendaTraedAssetJournalLine) From {
            New FendaTraedAssetJournalLine With {.TreeID = supplierTreeID, .TreeCostID = treeCostID, .Debit = value, .Credit = 0D, .Note = note},
            New FendaTraedAssetJournalLine With {.TreeID = customerTreeID, .TreeCostID = treeCostID, .Debit = 0D, .Credit = value, .Note = note}
        }
    End Function

    ''' <summary>
    ''' Trims first and then truncates, so the limit applies to the trimmed text. Example: "  abcd "
    ''' with a limit of 3 gives "abc"; Nothing gives an empty string.
    ''' </summary>
    Private Shared Function Clip(value As String, maxLength As Integer) As String
        Dim v = If(value, "").Trim()
        Return If(v.Length <= maxLength, v, v.Substring(0, maxLength))
    End Function

    ''' <summary>
    ''' An empty string is stored as NULL; the readers and the verification steps turn it back into
    ''' an empty string through ISNULL or Convert.ToString.
    ''' </summary>
    Private Shared Function NullIfEmpty(value As String) As Object
        Return If(String.IsNullOrEmpty(value), DirectCast(DBNull.Value, Object), value)
    End Function
End Class
