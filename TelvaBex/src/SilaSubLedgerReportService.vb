' Builds sub-ledger report tables for a set of control accounts: a per-party ledger cut from the
' trial balance, a reconciliation summary, data-quality checks, trial-balance rows collapsed under
' their controls (optionally split by party card), and an aging table. LoadPartyIds turns a
' control into the set of party TreeIDs matched by the scope predicate from
' SilaSubLedgerControlService, and the ledger and collapse paths rely on that set. The aging path
' applies the same predicate inside its own SQL. Collapsing sums the columns in AmountColumns and
' writes a caption fragment into TreeName, which IsCollapsedRow later looks for. AgeLines is a
' pure routine that LoadAging feeds with journal lines read per party.
Imports System.Data.SqlClient

Public NotInheritable Class SilaSubLedgerReportService

    ''' <summary>
    ''' Values for the basis argument of AgeLines and LoadAging: 0 ages open lines from their
    ''' document date, 1 from their due date.
    ''' </summary>
    Public Const AgingByDocumentDate As Integer = 0
    Public Const AgingByDueDate As Integer = 1

    ''' <summary>
    ''' Money columns that CollapseRows and CollapsePartyRows zero on a new group row and then add
    ''' into. Each one is touched only if the table has it, so a trial balance missing some of them
    ''' still collapses.
    ''' </summary>
    Private Shared ReadOnly AmountColumns() As String = {"ma1", "da1", "ma", "da", "ma2", "da2", "melsavel"}

#Region "الأستاذ المساعد"

    ''' <summary>
    ''' Filters one trial balance to each control's party accounts and appends those rows with the
    ''' control's ID, display name, party-type caption, OpeningNet (melsavel) and ClosingNet. An
    ''' account in the scope of two controls appears once under each. If no control qualifies, the
    ''' result is EmptyLedger. If controls qualify but nothing matches, the result has the full
    ''' schema and no rows.
    ''' </summary>
    Public Shared Function LoadLedger(
        ByVal connectionString As String,
        ByVal controls As IEnumerable(Of SilaSubLedgerControl),
        ByVal chartMode As Integer,
        ByVal fromDate As Date,
        ByVal toDate As Date,
        ByVal treeCostID As Long) As DataTable

        Dim table As DataTable = Nothing
        Dim trial As DataTable = Nothing

        For Each c As SilaSubLedgerControl In controls
            ' Controls with TreeLevel above 8 are skipped here, in LoadPartyIds, LoadSummary and
            ' LoadAging.
            If c.TreeLevel > 8 Then Continue For
            ' The trial balance is loaded lazily, at most once, and shared by all controls. If
            ' every control is skipped, no load happens.
            If trial Is Nothing Then
                trial = SilaTrialBalanceDataService.Load(connectionString, fromDate, toDate, 0L, 0, treeCostID)
            End If

            Dim ids As HashSet(Of Long) = LoadPartyIds(connectionString, c, chartMode)
            ' Clone copies only the schema. ImportRow then copies the rows whose TreeID is in the
            ' control's party set.
            Dim rows As DataTable = trial.Clone()
            For Each r As DataRow In trial.Rows
                If ids.Contains(Convert.ToInt64(r("TreeID"), System.Globalization.CultureInfo.InvariantCulture)) Then rows.ImportRow(r)
            Next

            ' The output schema is the trial balance's own columns plus six extra ones, taken from
            ' the first qualifying control. It therefore follows whatever columns
            ' SilaTrialBalanceDataService returns.
            If table Is Nothing Then
                table = rows.Clone()
                table.TableName = "SubLedger"
                table.Columns.Add("ControlID", GetType(Long))
                table.Columns.Add("ControlName", GetType(String))
                table.Columns.Add("PartyType", GetType(String))
                table.Columns.Add("MobileNo", GetType(String))
                table.Columns.Add("OpeningNet", GetType(Decimal))
                table.Columns.Add("ClosingNet", GetType(Decimal))
            End If

            For Each row As DataRow In rows.Rows
                Dim v As DataRow = table.NewRow()
                ' Copies by column name. This works because the output table was cloned from the
                ' same trial-balance schema.
                For Each col As DataColumn In rows.Columns : v(col.ColumnName) = row(col.ColumnName) : Next
                v("ControlID") = c.TreeID
                v("ControlName") = c.DisplayName
                v("PartyType") = SilaSubLedgerControlService.PartyTypeCaption(c.PartyType)
                ' melsavel, ma and da must hold numbers, because Convert.ToDecimal throws on
                ' DBNull.
                Dim opening As Decimal = Convert.ToDecimal(row("melsavel"), System.Globalization.CultureInfo.InvariantCulture)
                v("OpeningNet") = opening
                ' Example: a melsavel of 500, ma of 200 and da of 50 give a ClosingNet of 650.
                v("ClosingNet") = opening + Convert.ToDecimal(row("ma"), System.Globalization.CultureInfo.InvariantCulture) - Convert.ToDecimal(row("da"), System.Globalization.CultureInfo.InvariantCulture)
                table.Rows.Add(v)
            Next
        Next

        ' EmptyLedger gives callers the same named columns even when no control qualified.
        If table Is Nothing Then Return EmptyLedger()
        ' Mobile numbers are filled once, after every control has been processed, so each account
        ' is looked up only once.
        FillMobileNumbers(connectionString, table)
        Return table
    End Function

    ''' <summary>
    ''' Hand-built schema for the no-control case. It carries the trial-balance column names
    ''' LoadLedger reads or groups by, plus the six ledger columns, and has no rows.
    ''' </summary>
    Private Shared Function EmptyLedger() As DataTable
        Dim t As New DataTable("SubLedger")
        For Each name As String In {"ma1", "da1", "ma2", "da2"} : t.Columns.Add(name, GetType(Decimal)) : Next
        t.Columns.Add("TreeID", GetType(Long)) : t.Columns.Add("TreeName", GetType(String))
        t.Columns.Add("TreeID_3", GetType(Long)) : t.Columns.Add("TreeName_3", GetType(String))
        For Each name As String In {"ma", "da", "melsavel"} : t.Columns.Add(name, GetType(Decimal)) : Next
        t.Columns.Add("TreeNum_3", GetType(String)) : t.Columns.Add("TreeNum", GetType(String))
        t.Columns.Add("ControlID", GetType(Long)) : t.Columns.Add("ControlName", GetType(String))
        t.Columns.Add("PartyType", GetType(String)) : t.Columns.Add("MobileNo", GetType(String))
        t.Columns.Add("OpeningNet", GetType(Decimal)) : t.Columns.Add("ClosingNet", GetType(Decimal))
        Return t
    End Function

    ''' <summary>
    ''' Returns the distinct TreeIDs that the control's scope predicate selects from ViewTree joined
    ''' to TblTree. Each call opens its own connection. The HashSet drops duplicates the join may
    ''' produce.
    ''' </summary>
    Public Shared Function LoadPartyIds(
        ByVal connectionString As String,
        ByVal control As SilaSubLedgerControl,
        ByVal chartMode As Integer) As HashSet(Of Long)

        Dim ids As New HashSet(Of Long)
        ' Too-deep controls yield an empty set, so the collapse paths leave their rows unowned.
        If control.TreeLevel > 8 Then Return ids
        Dim scope As String = SilaSubLedgerControlService.PartyScopePredicate(control, chartMode, "v", "t")

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The predicate is built for aliases "v" and "t", so the FROM clause must keep exactly
            ' those aliases.
            Using cmd As New SqlCommand("SELECT v.TreeID FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & scope, cn)
                Using r As SqlDataReader = cmd.ExecuteReader()
                    While r.Read()
                        ids.Add(Convert.ToInt64(r(0), System.Globalization.CultureInfo.InvariantCulture))
                    End While
                End Using
            End Using
        End Using

        Return ids
    End Function

    ''' <summary>
    ''' Reads TblTree.MobileNo for every distinct TreeID in the table and writes it into each row
    ''' with that TreeID. A NULL mobile becomes an empty string. A TreeID with no TblTree row leaves
    ''' MobileNo as it was.
    ''' </summary>
    Private Shared Sub FillMobileNumbers(ByVal connectionString As String, ByVal table As DataTable)
        If table.Rows.Count = 0 Then Return
        Dim ids As List(Of Long) = (From r As DataRow In table.AsEnumerable() Select Convert.ToInt64(r("TreeID"), System.Globalization.CultureInfo.InvariantCulture)).Distinct().ToList()
        Dim values As New Dictionary(Of Long, String)
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' Batches of 500 keep each IN list bounded. For example, 1,201 IDs run as three
            ' queries of 500, 500 and 201, all on one connection.
            For Each part In Chunks(ids, 500)
                ' The IDs are Long values formatted with the invariant culture, so the IN list
                ' holds only numerals and commas.
                Using cmd As New SqlCommand("SELECT TreeID, ISNULL(CONVERT(nvarchar(40),MobileNo),N'') FROM dbo.TblTree WHERE TreeID IN (" & String.Join(",", part.Select(Function(id) id.ToString(System.Globalization.CultureInfo.InvariantCulture))) & ")", cn)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        While r.Read() : values(Convert.ToInt64(r(0), System.Globalization.CultureInfo.InvariantCulture)) = Convert.ToString(r(1), System.Globalization.CultureInfo.InvariantCulture) : End While
                    End Using
                End Using
            Next
        End Using
        For Each row As DataRow In table.Rows
            Dim m As String = Nothing
            If values.TryGetValue(Convert.ToInt64(row("TreeID"), System.Globalization.CultureInfo.InvariantCulture), m) Then row("MobileNo") = m
        Next
    End Sub

    ''' <summary>
    ''' Yields consecutive slices of size items: i runs 0, size, 2×size and so on, and the last
    ''' slice may be shorter. An empty list yields nothing.
    ''' </summary>
    Private Shared Iterator Function Chunks(ByVal ids As IList(Of Long), ByVal size As Integer) As IEnumerable(Of IList(Of Long))
        For i As Integer = 0 To ids.Count - 1 Step size
            Yield ids.Skip(i).Take(size).ToList()
        Next
    End Function

#End Region

#Region "التدقيق"

    ''' <summary>
    ''' Runs one query per qualifying control and returns three figures: the number of party
    ''' accounts, the control balance, and the parties balance. The control balance is the sum of ma
    ''' minus da over the control and all its descendants. The parties balance is the same sum over
    ''' the scope set. Both count only lines not awaiting posting, not deleted, and dated on or
    ''' before toDate. Difference is control minus parties, and Status is the match text only when
    ''' it is exactly zero.
    ''' </summary>
    Public Shared Function LoadSummary(
        ByVal connectionString As String,
        ByVal controls As IEnumerable(Of SilaSubLedgerControl),
        ByVal chartMode As Integer,
        ByVal toDate As Date) As DataTable

        Dim t As New DataTable("SubLedgerSummary")
        t.Columns.Add("ControlID", GetType(Long)) : t.Columns.Add("ControlName", GetType(String))
        t.Columns.Add("PartyType", GetType(String)) : t.Columns.Add("PartyCount", GetType(Integer))
        t.Columns.Add("ControlBalance", GetType(Decimal)) : t.Columns.Add("PartiesBalance", GetType(Decimal))
        t.Columns.Add("Difference", GetType(Decimal)) : t.Columns.Add("Status", GetType(String))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            For Each c As SilaSubLedgerControl In controls
                If c.TreeLevel > 8 Then Continue For
                Dim scope As String = SilaSubLedgerControlService.PartyScopePredicate(c, chartMode, "v", "t")
                ' Ends at "FROM " so the caller appends a CTE name and two closing brackets. One
                ' closes the IN subquery and the other the scalar subquery opened in sql.
                Const balanceSql As String = "SELECT ISNULL(SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)),0) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID WHERE q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentDate<=@to AND q.TreeID IN (SELECT TreeID FROM "
                ' subtree is anchored at the control itself (TreeID=@id) and then walks
                ' TreeParentID downward. MAXRECURSION 100 caps the depth, and a deeper tree makes
                ' the query fail rather than truncate.
                Dim sql As String = ";WITH subtree AS (SELECT TreeID FROM dbo.TblTree WHERE TreeID=@id UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN subtree s ON t.TreeParentID=s.TreeID), parties AS (SELECT v.TreeID FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & scope & ") SELECT (SELECT COUNT(*) FROM parties) AS PartyCount, (" & balanceSql & "subtree)) AS ControlBalance, (" & balanceSql & "parties)) AS PartiesBalance OPTION(MAXRECURSION 100)"
                Using cmd As New SqlCommand(sql, cn)
                    ' toDate.Date drops the time part before it is bound as a SQL date.
                    cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = c.TreeID : cmd.Parameters.Add("@to", SqlDbType.Date).Value = toDate.Date
                    Using scopeReadAccess = SilaClassifiedCostReadScope.Enter(cn, Nothing, False)
                        Using r As SqlDataReader = cmd.ExecuteReader()
                            ' Each subquery is an aggregate, so one row is expected. The Read
                            ' check only guards against an empty reader.
                            If r.Read() Then
                                Dim controlBalance As Decimal = Convert.ToDecimal(r("ControlBalance"), System.Globalization.CultureInfo.InvariantCulture)
                                Dim partiesBalance As Decimal = Convert.ToDecimal(r("PartiesBalance"), System.Globalization.CultureInfo.InvariantCulture)
                                Dim diff As Decimal = controlBalance - partiesBalance
                                ' Example: a control balance of 10,000 and a parties balance of
                                ' 9,750 give a Difference of 250 and the "difference exists"
                                ' status. Values are added in column order.
                                t.Rows.Add(c.TreeID, c.TreeNum & " - " & c.TreeName, SilaSubLedgerControlService.PartyTypeCaption(c.PartyType), Convert.ToInt32(r("PartyCount"), System.Globalization.CultureInfo.InvariantCulture), controlBalance, partiesBalance, diff, If(diff = 0D, "مطابق", "يوجد فرق"))
                            End If
                        End Using
                    End Using
                End Using
            Next
        End Using
        Return t
    End Function

    ''' <summary>
    ''' Runs four checks per control and two global checks, all into one table. Each row carries the
    ''' check name, the control name (empty for the global checks), an account, a line count, an
    ''' amount and a fixed note. Unlike the other loaders, this one does not skip controls by
    ''' TreeLevel.
    ''' </summary>
    Public Shared Function LoadChecks(
        ByVal connectionString As String,
        ByVal controls As IList(Of SilaSubLedgerControl),
        ByVal chartMode As Integer,
        ByVal toDate As Date) As DataTable

        ' Padded with spaces on both sides because it is spliced between "AND" and "GROUP BY" in
        ' the queries below.
        Const dateWhere As String = " q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentDate<=@to "
        Dim t As New DataTable("SubLedgerChecks")
        t.Columns.Add("CheckName", GetType(String)) : t.Columns.Add("ControlName", GetType(String))
        t.Columns.Add("TreeID", GetType(Long)) : t.Columns.Add("TreeNum", GetType(String))
        t.Columns.Add("TreeName", GetType(String)) : t.Columns.Add("Lines", GetType(Integer))
        t.Columns.Add("Amount", GetType(Decimal)) : t.Columns.Add("Note", GetType(String))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            For Each c As SilaSubLedgerControl In controls
                Dim controlName As String = c.TreeNum & " - " & c.TreeName
                ' Check 1: journal lines posted directly to the control account itself, with their
                ' count and net of ma minus da.
                AddRows(cn, t, "قيود مباشرة على الحساب الإجمالي", controlName, "SELECT t.TreeID, CONVERT(nvarchar(100),t.TreeNum), t.TreeName, COUNT(*), SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID JOIN dbo.TblTree t ON t.TreeID=q.TreeID WHERE q.TreeID=@id AND" & dateWhere & "GROUP BY t.TreeID, t.TreeNum, t.TreeName", c.TreeID, toDate, "تُنقل إلى الحساب التحليلي الصحيح بقيد تسوية يعتمده المحاسب.")
                ' Check 2: starts from the control's children and walks downward. It lists
                ' descendants that have children of their own yet carry journal lines.
                AddRows(cn, t, "قيود على مجموعة فرعية تحت الحساب الإجمالي", controlName, ";WITH subtree AS (SELECT TreeID FROM dbo.TblTree WHERE TreeParentID=@id UNION ALL SELECT t.TreeID FROM dbo.TblTree t JOIN subtree s ON t.TreeParentID=s.TreeID) SELECT t.TreeID, CONVERT(nvarchar(100),t.TreeNum), t.TreeName, COUNT(*), SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID JOIN dbo.TblTree t ON t.TreeID=q.TreeID WHERE q.TreeID IN (SELECT TreeID FROM subtree) AND EXISTS(SELECT 1 FROM dbo.TblTree c WHERE c.TreeParentID=q.TreeID) AND" & dateWhere & "GROUP BY t.TreeID, t.TreeNum, t.TreeName OPTION(MAXRECURSION 100)", c.TreeID, toDate, "حساب له أبناء وعليه قيود من بيانات قديمة.")
                ' Check 3: party accounts whose trimmed names repeat. MIN gives one representative
                ' ID and number per group, and the amount is fixed at 0. @to is bound but unused.
                AddRows(cn, t, "حسابات تحليلية مكررة بالاسم", controlName, "SELECT MIN(t.TreeID), MIN(CONVERT(nvarchar(100),t.TreeNum)), LTRIM(RTRIM(t.TreeName)), COUNT(*), CAST(0 AS money) FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & SilaSubLedgerControlService.PartyScopePredicate(c, chartMode, "v", "t") & " GROUP BY LTRIM(RTRIM(t.TreeName)) HAVING COUNT(*)>1", c.TreeID, toDate, "راجع البطاقات قبل الدمج؛ الدمج ليس تلقائيًا.")
                ' Check 4: party accounts sharing a trimmed mobile number longer than 5
                ' characters. Empty or shorter numbers never form a group.
                AddRows(cn, t, "حسابات تحليلية مكررة بالهاتف", controlName, "SELECT MIN(t.TreeID), MIN(CONVERT(nvarchar(100),t.TreeNum)), N'هاتف: ' + LTRIM(RTRIM(CONVERT(nvarchar(40),t.MobileNo))), COUNT(*), CAST(0 AS money) FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & SilaSubLedgerControlService.PartyScopePredicate(c, chartMode, "v", "t") & " AND LEN(LTRIM(RTRIM(CONVERT(nvarchar(40),ISNULL(t.MobileNo,N'')))))>5 GROUP BY LTRIM(RTRIM(CONVERT(nvarchar(40),t.MobileNo))) HAVING COUNT(*)>1", c.TreeID, toDate, "قد يكون الحساب نفسه مسجلًا مرتين.")
            Next
            ' Global check: journal lines whose TreeID has no TblTree row, grouped by that ID. 0L
            ' is passed only to fill @id, which this query does not use.
            AddRows(cn, t, "قيود على حساب غير موجود في الدليل", "", "SELECT q.TreeID, N'#' + CONVERT(nvarchar(20),q.TreeID), N'حساب غير موجود في دليل الحسابات', COUNT(*), SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID LEFT JOIN dbo.TblTree t ON t.TreeID=q.TreeID WHERE t.TreeID IS NULL AND q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentDate<=@to GROUP BY q.TreeID", 0L, toDate, "لا ينتمي لأي حساب إجمالي؛ يظهر في ميزان المراجعة بالمعرف نفسه.")
            ' "0" keeps the NOT IN list non-empty when there are no controls, because an empty
            ' list is a SQL syntax error.
            Dim controlIds As String = If(controls.Count = 0, "0", String.Join(",", controls.Select(Function(c) c.TreeID.ToString(System.Globalization.CultureInfo.InvariantCulture))))
            ' Global check: gathers the four account references on each non-deleted TblSheet row.
            ' It lists referenced accounts that are not among the given controls, naming one sheet
            ' per account via MIN(SheetName). NULL or zero references are dropped.
            AddRows(cn, t, "دفتر مستندات يشير إلى حساب غير مسجل حسابًا إجماليًا", "", "SELECT x.TreeID, CONVERT(nvarchar(100),t.TreeNum), t.TreeName + N' ← ' + MIN(x.SheetName), COUNT(*), CAST(0 AS money) FROM (SELECT TreeID_Customer AS TreeID, SheetName FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 UNION ALL SELECT TreeID_Supplier, SheetName FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 UNION ALL SELECT TreeID_FatoraTree, SheetName FROM dbo.TblSheet WHERE ISNULL(Del,0)=0 UNION ALL SELECT TreeID_FatoraTree2, SheetName FROM dbo.TblSheet WHERE ISNULL(Del,0)=0) x JOIN dbo.TblTree t ON t.TreeID=x.TreeID WHERE ISNULL(x.TreeID,0)>0 AND x.TreeID NOT IN (" & controlIds & ") GROUP BY x.TreeID, t.TreeNum, t.TreeName", 0L, toDate, "الحسابات التحليلية لهذا الدفتر لا تظهر في الأستاذ المساعد حتى يُسجل حسابها حسابًا إجماليًا.")
        End Using
        Return t
    End Function

    Private Shared Sub AddRows(
        ByVal connection As SqlConnection,
        ByVal table As DataTable,
        ByVal checkName As String,
        ByVal controlName As String,
        ByVal sql As String,
        ByVal id As Long,
        ByVal toDate As Date,
        ByVal note As String)

        Using cmd As New SqlCommand(sql, connection)
            cmd.Parameters.Add("@id", SqlDbType.BigInt).Value = id : cmd.Parameters.Add("@to", SqlDbType.Date).Value = toDate.Date
            ' The reader runs inside the classified-cost read scope opened on the same connection.
            Using scopeReadAccess = SilaClassifiedCostReadScope.Enter(connection, Nothing, False)
                Using r As SqlDataReader = cmd.ExecuteReader()
                    While r.Read()
                        table.Rows.Add(checkName, controlName, Convert.ToInt64(r(0), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(r(1), System.Globalization.CultureInfo.InvariantCulture), Convert.ToString(r(2), System.Globalization.CultureInfo.InvariantCulture), Convert.ToInt32(r(3), System.Globalization.CultureInfo.InvariantCulture), If(r.IsDBNull(4), 0D, Convert.ToDecimal(r(4), System.Globalization.CultureInfo.InvariantCulture)), note)
                    End While
                End Using
            End Using
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Maps each party TreeID to its control and passes the rows to CollapseRows. LoadPartyIds runs
    ''' once per control, each time on a new connection.
    ''' </summary>
    Public Shared Function CollapseTrialBalance(
        ByVal rows As DataTable,
        ByVal connectionString As String,
        ByVal controls As IEnumerable(Of SilaSubLedgerControl),
        ByVal chartMode As Integer) As DataTable

        If rows Is Nothing Then Throw New ArgumentNullException("rows")
        Dim ownerByTree As New Dictionary(Of Long, SilaSubLedgerControl)
        For Each c As SilaSubLedgerControl In controls
            For Each treeId As Long In LoadPartyIds(connectionString, c, chartMode)
                ' The first control in enumeration order wins. An account in the scopes of
                ' controls A and B is summed only under A.
                If Not ownerByTree.ContainsKey(treeId) Then ownerByTree(treeId) = c
            Next
        Next
        Return CollapseRows(rows, ownerByTree)
    End Function

    ' توسيم كل صف ببطاقة الحساب (PartyID/PartyName) عبر حسابه الورقي من map
    ' (VelratoPartyLinkService.LeafOwnerMap). صف بلا حساب مرتبط يظهر بـ
    ' PartyID=0 / "بلا بطاقة".
    Public Shared Sub AttachPartyColumns(
        ByVal rows As DataTable,
        ByVal map As DataTable)

        If rows Is Nothing Then Return
        ' Columns are added only when missing, and every row's values are overwritten below, so
        ' calling this twice gives the same result.
        If Not rows.Columns.Contains("PartyID") Then rows.Columns.Add("PartyID", GetType(Long))
        If Not rows.Columns.Contains("PartyName") Then rows.Columns.Add("PartyName", GetType(String))

        Dim toParty As New Dictionary(Of Long, DataRow)
        If map IsNot Nothing Then
            For Each m As DataRow In map.Rows
                ' If the map lists a TreeID twice, the later map row wins.
                toParty(Convert.ToInt64(m("TreeID"), System.Globalization.CultureInfo.InvariantCulture)) = m
            Next
        End If

        For Each r As DataRow In rows.Rows
            Dim info As DataRow = Nothing
            Dim leaf As Long = Convert.ToInt64(r("TreeID"), System.Globalization.CultureInfo.InvariantCulture)
            ' Defaults are written first, so a row whose TreeID is absent from the map ends with
            ' PartyID 0 and the "no card" caption.
            r("PartyID") = 0L
            r("PartyName") = "بلا بطاقة"
            If toParty.TryGetValue(leaf, info) Then
                r("PartyID") = info("PartyID")
                r("PartyName") = info("PartyName")
            End If
        Next
    End Sub

    ' «قيود على بطاقة الحساب» — صفوف مجمّعة بالبطاقة تحت كل حساب إجمالي؛ الربط
    ' من SilaPartyLinkService.LeafOwnerMap. صف بلا حساب مرتبط يبقى بـ PartyID=0.
    Public Shared Function CollapseByParty(
        ByVal rows As DataTable,
        ByVal connectionString As String,
        ByVal controls As IEnumerable(Of SilaSubLedgerControl),
        ByVal chartMode As Integer) As DataTable

        ' Uses the same first-control-wins ownership mapping as CollapseTrialBalance.
        Dim ownerByTree As New Dictionary(Of Long, SilaSubLedgerControl)
        For Each c As SilaSubLedgerControl In controls
            For Each treeId As Long In LoadPartyIds(connectionString, c, chartMode)
                If Not ownerByTree.ContainsKey(treeId) Then ownerByTree(treeId) = c
            Next
        Next
        ' The party map comes from VelratoPartyLinkService.LeafOwnerMap, fetched once per call.
        Return CollapsePartyRows(rows, ownerByTree, VelratoPartyLinkService.LeafOwnerMap(connectionString))
    End Function

    ' تجميع الصفوف بمفتاح (رقم الحساب الإجمالي، رقم البطاقة PartyID). البطاقة
    ' المربوطة بأكثر من حساب إجمالي تظهر مرة لكل حساب. الصف الذي لا يتبع حسابًا
    ' إجماليًا يُنسخ كما هو.
    Public Shared Function CollapsePartyRows(
        ByVal rows As DataTable,
        ByVal owner As IDictionary(Of Long, SilaSubLedgerControl),
        ByVal map As DataTable) As DataTable

        Dim table As DataTable = rows.Clone()
        ' Works on a copy so the caller's table does not gain PartyID and PartyName. The output is
        ' cloned from the original schema, so those two columns do not appear in the result.
        Dim work As DataTable = rows.Copy()
        AttachPartyColumns(work, map)
        Dim groups As New Dictionary(Of String, DataRow)(StringComparer.Ordinal)

        For Each row As DataRow In work.Rows
            Dim c As SilaSubLedgerControl = Nothing
            If Not owner.TryGetValue(Convert.ToInt64(row("TreeID"), System.Globalization.CultureInfo.InvariantCulture), c) Then
                Dim raw As DataRow = table.NewRow()
                ' A row whose account has no control is copied column by column from the working
                ' copy, unchanged.
                For Each col As DataColumn In table.Columns : raw(col.ColumnName) = row(col.ColumnName) : Next
                table.Rows.Add(raw) : Continue For
            End If

            Dim partyId As Long = Convert.ToInt64(row("PartyID"), System.Globalization.CultureInfo.InvariantCulture)
            ' Example: key "15|0" groups every cardless account under control 15 into one row,
            ' while "15|7" holds card 7's accounts.
            Dim key As String = c.TreeID.ToString(System.Globalization.CultureInfo.InvariantCulture) & "|" & partyId.ToString(System.Globalization.CultureInfo.InvariantCulture)
            Dim target As DataRow = Nothing
            If Not groups.TryGetValue(key, target) Then
                target = table.NewRow()
                ' Non-amount columns come from the first row of each group, and the identity
                ' columns are then replaced by the control's.
                For Each col As DataColumn In table.Columns : target(col.ColumnName) = row(col.ColumnName) : Next
                target("TreeID") = c.TreeID : target("TreeNum") = c.TreeNum
                ' اسم مجمع: اسم البطاقة مع اسم الحساب الإجمالي المضمَّن.
                target("TreeName") = (If(partyId > 0, Convert.ToString(row("PartyName"), System.Globalization.CultureInfo.InvariantCulture), "بلا بطاقة") & " — أستاذ مساعد (" & c.TreeName & ")")
                For Each n As String In AmountColumns
                    ' Zeroed here so the addition loop below can start from a number.
                    If table.Columns.Contains(n) Then target(n) = 0D
                Next
                groups.Add(key, target) : table.Rows.Add(target)
            End If
            For Each n As String In AmountColumns
                ' Adds each row's amounts into its group. A DBNull amount in a source row would
                ' make Convert.ToDecimal throw.
                If table.Columns.Contains(n) Then target(n) = Convert.ToDecimal(target(n), System.Globalization.CultureInfo.InvariantCulture) + Convert.ToDecimal(row(n), System.Globalization.CultureInfo.InvariantCulture)
            Next
        Next

        ' Sorting through a DataView and ToTable returns a sorted copy. TreeID_3, TreeNum and
        ' TreeID must exist in rows, or setting Sort throws.
        Dim view As New DataView(table) : view.Sort = "TreeID_3, TreeNum, TreeID"
        Dim output As DataTable = view.ToTable() : output.TableName = rows.TableName
        Return output
    End Function

    ''' <summary>
    ''' Sums every row owned by a control into one row per control, keeping the other columns of the
    ''' first such row. Rows without an owner are imported unchanged. Each group's TreeName is
    ''' rewritten with the number of rows merged.
    ''' </summary>
    Public Shared Function CollapseRows(
        ByVal rows As DataTable,
        ByVal owner As IDictionary(Of Long, SilaSubLedgerControl)) As DataTable

        Dim table As DataTable = rows.Clone()
        Dim groups As New Dictionary(Of Long, DataRow)
        Dim counts As New Dictionary(Of Long, Integer)

        For Each row As DataRow In rows.Rows
            Dim treeId As Long = Convert.ToInt64(row("TreeID"), System.Globalization.CultureInfo.InvariantCulture)
            Dim c As SilaSubLedgerControl = Nothing
            If Not owner.TryGetValue(treeId, c) Then
                table.ImportRow(row)
                Continue For
            End If

            Dim target As DataRow = Nothing
            If Not groups.TryGetValue(c.TreeID, target) Then
                ' ItemArray copies the first row's values, and the identity columns are then
                ' overwritten.
                target = table.NewRow() : target.ItemArray = row.ItemArray
                target("TreeID") = c.TreeID : target("TreeNum") = c.TreeNum
                For Each n As String In AmountColumns
                    If table.Columns.Contains(n) Then target(n) = 0D
                Next
                ' Group rows are added to the table only after the loop, so they follow the
                ' passthrough rows until the sort.
                groups(c.TreeID) = target : counts(c.TreeID) = 0
            End If

            For Each n As String In AmountColumns
                If table.Columns.Contains(n) Then target(n) = Convert.ToDecimal(target(n), System.Globalization.CultureInfo.InvariantCulture) + Convert.ToDecimal(row(n), System.Globalization.CultureInfo.InvariantCulture)
            Next
            ' Counts source rows, not distinct accounts. A TreeID appearing twice adds 2.
            counts(c.TreeID) += 1
        Next

        For Each pair As KeyValuePair(Of Long, DataRow) In groups
            ' The group key was taken from an owner value, so First finds a match.
            Dim c As SilaSubLedgerControl = owner.Values.First(Function(x) x.TreeID = pair.Key)
            ' Example: control "Customers" with 3 merged rows becomes "Customers — أستاذ مساعد
            ' (حسابات تحليلية: 3)". IsCollapsedRow matches the fragment in this caption.
            pair.Value("TreeName") = c.TreeName & " — أستاذ مساعد (حسابات تحليلية: " & counts(pair.Key).ToString(System.Globalization.CultureInfo.InvariantCulture) & ")"
            table.Rows.Add(pair.Value)
        Next
        Dim view As New DataView(table) : view.Sort = "TreeID_3, TreeNum, TreeID"
        Dim output As DataTable = view.ToTable() : output.TableName = rows.TableName
        Return output
    End Function

#Region "التقادم"

    ''' <summary>
    ''' The private constructor blocks instances, since every method here is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Bucket order fixes the LoadAging column order. The names must equal the strings BucketFor
    ''' returns.
    ''' </summary>
    Public Shared ReadOnly AgingBuckets() As String =
        {"NotDue", "D30", "D60", "D90", "D180", "Over180"}

    ''' <summary>
    ''' One journal movement for aging. A positive Amount opens a debit, and a negative one counts
    ''' as a payment or credit.
    ''' </summary>
    Public NotInheritable Class AgingLine
        Public Property DocumentDate As Date
        Public Property DueDate As Date
        Public Property Amount As Decimal
    End Class

    ''' <summary>
    ''' Buckets maps each AgingBuckets name to its open amount.
    ''' </summary>
    Public NotInheritable Class AgingResult
        Public Property Balance As Decimal
        Public Property Advance As Decimal
        Public Property OldestOpenDate As Date?
        Public ReadOnly Property Buckets As New Dictionary(Of String, Decimal)(StringComparer.Ordinal)
    End Class

    Public Shared Function IsDebitNatured(ByVal partyType As String) As Boolean
        Return SilaSubLedgerControlService.IsDebitType(partyType)
    End Function

    ''' <summary>
    ''' Example: -3 gives NotDue, 0 and 30 give D30, 45 gives D60, 120 gives D180, and 181 gives
    ''' Over180.
    ''' </summary>
    Public Shared Function BucketFor(ByVal ageDays As Integer) As String
        If ageDays < 0 Then Return "NotDue"
        If ageDays <= 30 Then Return "D30"
        If ageDays <= 60 Then Return "D60"
        If ageDays <= 90 Then Return "D90"
        If ageDays <= 180 Then Return "D180"
        Return "Over180"
    End Function

    ''' <summary>
    ''' Pools all negative amounts and spends the pool on positive lines in document-date order,
    ''' oldest first. The rest of the pool becomes Advance, and each remaining positive amount is
    ''' bucketed by age. Example: an older +100, a newer +200 and a -150 spend the 100 and 50 of the
    ''' 200. That leaves 150 open under the newer line, with Advance 0 and Balance 150.
    ''' </summary>
    Public Shared Function AgeLines(
        ByVal lines As IEnumerable(Of AgingLine),
        ByVal asOf As Date,
        ByVal basis As Integer) As AgingResult

        Dim result As New AgingResult()

        ' Every bucket key is pre-set to 0 so LoadAging can index all of them.
        For Each bucket As String In AgingBuckets : result.Buckets(bucket) = 0D : Next

        ' OrderBy is stable, so lines with the same document date keep their input order.
        Dim ordered As List(Of AgingLine) = lines.OrderBy(Function(l) l.DocumentDate).ToList()

        ' ١) الحركات المدينة تبقى مفتوحة.
        Dim open = ordered.Where(Function(l) l.Amount > 0D) _
            .Select(Function(l) New AgingLine With {
                .DocumentDate = l.DocumentDate, .DueDate = l.DueDate, .Amount = l.Amount}).ToList()

        ' ٢) مجموع الحركات الدائنة سلفة تُخصم من أقدم المدين.
        Dim advancePool As Decimal = ordered.Where(Function(l) l.Amount < 0D) _
            .Sum(Function(l) -l.Amount)

        ' الرصيد = صافي جميع الحركات.
        result.Balance = ordered.Sum(Function(l) l.Amount)

        ' The loop changes only the copies in open, never the caller's lines.
        For Each debit In open
            If advancePool <= 0D Then Exit For
            Dim consumed As Decimal = Math.Min(debit.Amount, advancePool)
            debit.Amount -= consumed
            advancePool -= consumed
        Next
        ' If credits exceed debits, every open line is used up and Advance equals minus Balance.
        ' Otherwise Advance is 0 and the buckets add up to Balance.
        result.Advance = advancePool

        ' ٣) تعمير ما بقي مفتوحًا، مع أقدم تاريخ مستند مفتوح.
        For Each line As AgingLine In open.Where(Function(i) i.Amount > 0D)
            ' Any basis other than AgingByDueDate ages from the document date.
            Dim basisDate As Date = If(basis = AgingByDueDate, line.DueDate, line.DocumentDate)
            ' Positive when the basis date is before asOf. Both sides are whole dates, so the day
            ' count is exact.
            Dim age As Integer = CInt((asOf.Date - basisDate.Date).TotalDays)
            ' A future document date counts as age 0 (D30). Under the due-date basis, a future due
            ' date stays negative and lands in NotDue.
            If basis = AgingByDocumentDate AndAlso age < 0 Then age = 0
            result.Buckets(BucketFor(age)) += line.Amount
            ' OldestOpenDate is taken from document dates even when aging by due date.
            If result.OldestOpenDate Is Nothing OrElse line.DocumentDate < result.OldestOpenDate.Value Then result.OldestOpenDate = line.DocumentDate
        Next
        Return result
    End Function

    ''' <summary>
    ''' For each control, skipping TreeLevel above 8 and the Cash and Bank party types, loads party
    ''' details and then every qualifying journal line of its parties. It signs each line by the
    ''' control's nature, ages each party with AgeLines, and adds a row unless both Balance and
    ''' Advance are 0. A treeCostID of 0 applies no cost filter.
    ''' </summary>
    Public Shared Function LoadAging(
        ByVal connectionString As String,
        ByVal controls As IEnumerable(Of SilaSubLedgerControl),
        ByVal chartMode As Integer,
        ByVal asOf As Date,
        ByVal basis As Integer,
        ByVal treeCostID As Long) As DataTable

        ' The restricted-session flag is read once and used for every control.
        Dim restricted As Boolean = SilaDocumentClassification.IsRestrictedSession()
        Dim table As New DataTable("SubLedgerAging")
        table.Columns.Add("ControlID", GetType(Long))
        table.Columns.Add("ControlName", GetType(String))
        table.Columns.Add("PartyType", GetType(String))
        table.Columns.Add("TreeID", GetType(Long))
        table.Columns.Add("TreeNum", GetType(String))
        table.Columns.Add("TreeName", GetType(String))
        table.Columns.Add("MobileNo", GetType(String))
        table.Columns.Add("Balance", GetType(Decimal))
        For Each bucket As String In AgingBuckets : table.Columns.Add(bucket, GetType(Decimal)) : Next
        table.Columns.Add("Advance", GetType(Decimal))
        table.Columns.Add("OldestOpenDate", GetType(Date))
        table.Columns.Add("CreditLimit", GetType(Decimal))
        table.Columns.Add("OverLimit", GetType(Decimal))

        Using cn As New SqlConnection(connectionString)
            cn.Open()
            For Each control In controls
                If control.TreeLevel > 8 OrElse control.PartyType = "Cash" OrElse control.PartyType = "Bank" Then Continue For
                Dim debit As Boolean = IsDebitNatured(control.PartyType)
                Dim scope As String = SilaSubLedgerControlService.PartyScopePredicate(control, chartMode, "v", "t")
                Dim partyInfo As New Dictionary(Of Long, DataRow)
                ' CreditLimit and DueDays come from the non-deleted customer group with the
                ' highest CustomerGroupID linked to the account, and are 0 when there is none.
                Using cmd As New SqlCommand(
                    "SELECT t.TreeID, CONVERT(nvarchar(100),t.TreeNum) AS TreeNum, t.TreeName, " &
                    "ISNULL(CONVERT(nvarchar(40),t.MobileNo),N'') AS MobileNo, " &
                    "ISNULL((SELECT TOP(1) g.CustomerMaxMelsavel FROM dbo.TblCustomerGroupTree gt JOIN dbo.TblCustomerGroup g ON g.CustomerGroupID=gt.CustomerGroupID " &
                    "WHERE gt.TreeID=t.TreeID AND ISNULL(g.Del,0)<>1 ORDER BY gt.CustomerGroupID DESC),0) AS CreditLimit, " &
                    "ISNULL((SELECT TOP(1) g.CustomerEstehqaqDay FROM dbo.TblCustomerGroupTree gt JOIN dbo.TblCustomerGroup g ON g.CustomerGroupID=gt.CustomerGroupID " &
                    "WHERE gt.TreeID=t.TreeID AND ISNULL(g.Del,0)<>1 ORDER BY gt.CustomerGroupID DESC),0) AS DueDays " &
                    "FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & scope, cn)
                    Using adapter As New SqlDataAdapter(cmd)
                        Dim parties As New DataTable() : adapter.Fill(parties)
                        For Each p As DataRow In parties.Rows
                            partyInfo(Convert.ToInt64(p("TreeID"), System.Globalization.CultureInfo.InvariantCulture)) = p
                        Next
                    End Using
                End Using
                ' A control with no parties skips the journal query entirely.
                If partyInfo.Count = 0 Then Continue For

                Dim detail As New Dictionary(Of Long, List(Of AgingLine))
                Dim restrictedParties As New HashSet(Of Long)
                ' When restricted, RestrictedLine is 1 for lines meeting
                ' RestrictedJournalCondition("n"). The "1=1" lets that condition text be appended
                ' directly after it.
                Dim classifiedColumn As String = If(restricted,
                    ", CASE WHEN 1=1" & SilaClassifiedStatementRows.RestrictedJournalCondition("n") & " THEN 1 ELSE 0 END AS RestrictedLine",
                    ", CAST(0 AS int) AS RestrictedLine")
                ' OUTER APPLY brings one EstehqaqDate from a non-deleted TblFatora sharing the
                ' line's QaidID, or NULL when there is none.
                Dim sql As String =
                    "SELECT q.TreeID, n.DocumentDate, f.EstehqaqDate, ISNULL(q.ma,0)-ISNULL(q.da,0) AS Net" &
                    classifiedColumn & " " &
                    "FROM dbo.TblQaid q JOIN dbo.TblQaidNo n ON n.QaidID=q.QaidID " &
                    "OUTER APPLY (SELECT TOP(1) x.EstehqaqDate FROM dbo.TblFatora x WHERE x.QaidID=q.QaidID AND ISNULL(x.Del,0)<>1) f " &
                    "WHERE q.DocumentWait<>1 AND q.Del<>1 AND n.DocumentDate<=@asOf AND (@cost=0 OR q.TreeCostID=@cost) AND q.TreeID IN " &
                    "(SELECT v.TreeID FROM dbo.ViewTree v JOIN dbo.TblTree t ON t.TreeID=v.TreeID WHERE " & scope &
                    ") ORDER BY q.TreeID, n.DocumentDate, q.IDNumber"
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@asOf", SqlDbType.Date).Value = asOf.Date
                    ' The command timeout is 120 seconds.
                    cmd.Parameters.Add("@cost", SqlDbType.BigInt).Value = treeCostID : cmd.CommandTimeout = 120
                    Using scopeReadAccess = SilaClassifiedCostReadScope.Enter(cn, Nothing, restricted)
                    Using r As SqlDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Dim treeId As Long = Convert.ToInt64(r("TreeID"), System.Globalization.CultureInfo.InvariantCulture)
                            Dim party As DataRow = Nothing
                            ' Lines for accounts missing from partyInfo are ignored.
                            If Not partyInfo.TryGetValue(treeId, party) Then Continue While
                            Dim documentDate As Date = Convert.ToDateTime(r("DocumentDate"), System.Globalization.CultureInfo.InvariantCulture)
                            Dim dueDate As Date = documentDate
                            ' Due date precedence: the invoice's EstehqaqDate, then the document
                            ' date plus a positive DueDays, then the document date. Example:
                            ' DueDays 30 puts the due date 30 days after the document.
                            If Not r.IsDBNull(2) Then
                                dueDate = Convert.ToDateTime(r(2), System.Globalization.CultureInfo.InvariantCulture)
                            Else
                                Dim tradeAllowance As Decimal = Convert.ToDecimal(party("DueDays"), System.Globalization.CultureInfo.InvariantCulture)
                                If tradeAllowance > 0D Then dueDate = documentDate.AddDays(CDbl(tradeAllowance))
                            End If
                            Dim amount As Decimal = Convert.ToDecimal(r("Net"), System.Globalization.CultureInfo.InvariantCulture)
                            ' For party types IsDebitNatured rejects, the sign flips, so a Net of
                            ' -500 becomes +500 and is aged as open.
                            If Not debit Then amount = -amount
                            ' Zero-net lines affect neither the balance nor the pool, so they are
                            ' dropped.
                            If amount = 0D Then Continue While
                            ' One restricted line is enough to flag the party, and its
                            ' OldestOpenDate is then left empty.
                            If Convert.ToInt32(r("RestrictedLine"), System.Globalization.CultureInfo.InvariantCulture) <> 0 Then restrictedParties.Add(treeId)
                            Dim rows As List(Of AgingLine) = Nothing
                            If Not detail.TryGetValue(treeId, rows) Then rows = New List(Of AgingLine)() : detail(treeId) = rows
                            rows.Add(New AgingLine With {.DocumentDate = documentDate, .DueDate = dueDate, .Amount = amount})
                        End While
                    End Using
                    End Using
                End Using

                For Each pair As KeyValuePair(Of Long, List(Of AgingLine)) In detail
                    Dim result As AgingResult = AgeLines(pair.Value, asOf, basis)
                    ' Fully settled parties produce no row.
                    If result.Balance = 0D AndAlso result.Advance = 0D Then Continue For
                    Dim party As DataRow = partyInfo(pair.Key)
                    Dim v As DataRow = table.NewRow()
                    v("ControlID") = control.TreeID : v("ControlName") = control.DisplayName : v("PartyType") = SilaSubLedgerControlService.PartyTypeCaption(control.PartyType)
                    v("TreeID") = pair.Key : v("TreeNum") = party("TreeNum") : v("TreeName") = party("TreeName") : v("MobileNo") = party("MobileNo")
                    v("Balance") = result.Balance
                    For Each bucket As String In AgingBuckets : v(bucket) = result.Buckets(bucket) : Next
                    v("Advance") = result.Advance
                    If result.OldestOpenDate.HasValue AndAlso Not restrictedParties.Contains(pair.Key) Then
                        v("OldestOpenDate") = result.OldestOpenDate.Value
                    End If
                    Dim limit As Decimal = Convert.ToDecimal(party("CreditLimit"), System.Globalization.CultureInfo.InvariantCulture)
                    ' Example: a limit of 1,000 and a balance of 1,300 give an OverLimit of 300. A
                    ' limit of 0 never reports an overrun.
                    v("CreditLimit") = limit : v("OverLimit") = If(limit > 0D AndAlso result.Balance > limit, result.Balance - limit, 0D)
                    table.Rows.Add(v)
                Next
            Next
        End Using
        Return table
    End Function

#End Region


    ''' <summary>
    ''' Recognises rows produced by CollapseRows or CollapsePartyRows through the caption fragment
    ''' they append to TreeName. Null rows and tables without TreeName return False.
    ''' </summary>
    Public Shared Function IsCollapsedRow(ByVal row As DataRow) As Boolean
        Return row IsNot Nothing AndAlso row.Table.Columns.Contains("TreeName") AndAlso Convert.ToString(row("TreeName"), System.Globalization.CultureInfo.InvariantCulture).Contains(" — أستاذ مساعد (")
    End Function

End Class
