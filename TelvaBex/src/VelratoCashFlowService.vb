' Builds a cash flow statement that groups cash receipts and payments by activity, and keeps the
' per-account activity mapping that steers it. BuildContext loads the accounts, the
' financial-statement position codes, the newest TblTreeStatic row and the saved mappings, and
' from them fixes the set of cash accounts. SaveMapping, LoadSetupTable and BuildCore all start
' from such a context. BuildCore reads opening and closing cash, the period cash change and every
' line of each journal that touches cash; AllocateJournal then splits each journal's net cash over
' its counter-accounts, whose statement lines come from ResolveSpec. AddDetail sums the pieces per
' line key, and BuildReportLines turns those sums into ordered report rows with reconciliation
' checks, while every database read switches to SilaCapturedFinancialRead whenever it is active.
Imports System.Data.SqlClient
Imports ZaldaTor

''' <summary>
''' Holds only Shared members. The private constructor prevents instances, and NotInheritable
''' prevents subclasses.
''' </summary>
Public NotInheritable Class VelratoCashFlowService
    ''' <summary>
    ''' One row of dbo.TblTree. TreeParentID is 0 when the parent is NULL, and that 0 is what ends
    ''' the upward walks in IsUnder, ResolveFs and FindManual.
    ''' </summary>
    Private Class AccountInfo
        Public Property TreeID As Long
        Public Property TreeParentID As Long
        Public Property TreeNum As String
        Public Property TreeName As String
        Public Property TreeType As String
    End Class

    ''' <summary>
    ''' One live row of dbo.TblCashFlowAccountMap. LoadMappings builds it only for activity codes 1
    ''' to 5, and an EditUser of 0 is one of the signs IsAutomaticSeed uses to discard a row.
    ''' </summary>
    Private Class MappingInfo
        Public Property TreeID As Long
        Public Property ActivityCode As SilaCashFlowActivityCode
        Public Property LineCaption As String
        Public Property DisplayOrder As Integer
        Public Property EditUser As Long
    End Class

    ''' <summary>
    ''' Upper-cased codes from dbo.TblFinancialStatementAccountMap. The empty defaults match no case
    ''' in SpecFromFs, so an account without a map falls through to the classifier.
    ''' </summary>
    Private Class FsMapInfo
        Public Property PositionCode As String = ""
        Public Property PerformanceCode As String = ""
        Public Property OciCode As String = ""
    End Class

    ''' <summary>
    ''' The statement line a counter-account feeds. Activity plus Key form the "activity|key" string
    ''' that groups counters in AllocateJournal and totals in AddDetail, so two accounts with the
    ''' same pair land on one line. Sort orders the line within its section, and StockOnly marks
    ''' inventory and cost-of-sales sources that AllocateJournal uses only as a last resort.
    ''' </summary>
    Private Class LineSpec
        Public Property Activity As SilaCashFlowActivityCode
        Public Property Key As String
        Public Property Caption As String
        Public Property Sort As Integer
        Public Property StockOnly As Boolean
    End Class

    ''' <summary>
    ''' One non-cash line of a journal. Signed is ma minus da, so its sign tells whether the line
    ''' moves with the cash lines or against them.
    ''' </summary>
    Private Class CounterLine
        Public Property Row As DataRow
        Public Property TreeID As Long
        Public Property Signed As Decimal
        Public Property Spec As LineSpec
    End Class

    ''' <summary>
    ''' All non-cash lines of one journal that resolved to the same activity and key. Net is the sum
    ''' of their Signed values and decides whether the group may receive a share of the cash.
    ''' </summary>
    Private Class CounterGroup
        Public Property Spec As LineSpec
        Public Property Net As Decimal
        Public Property Lines As New List(Of CounterLine)
        Public ReadOnly Property StockPure As Boolean
            Get
                ' True only when every line in the group came from a stock-only spec. Groups are
                ' created together with their first line, so the list is never empty at this
                ' point.
                Return Lines.All(Function(item) item.Spec.StockOnly)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Per-call state that BuildContext creates and every resolver reads. Its caches live only for
    ''' one build or setup call, so a mapping edit is seen on the next call.
    ''' </summary>
    Private Class CashContext
        Public Property Accounts As Dictionary(Of Long, AccountInfo)
        Public Property Manual As New Dictionary(Of Long, MappingInfo)
        Public Property FsMap As New Dictionary(Of Long, FsMapInfo)
        Public Property CashSet As New HashSet(Of Long)
        ''' <summary>
        ''' True when at least one account resolves to the CASH_EQUIVALENTS position code. In that
        ''' case the position map alone decides which accounts are cash, and manual cash mappings
        ''' that conflict with it only produce notices.
        ''' </summary>
        Public Property CashFromPosition As Boolean
        Public Property FxRoots As New HashSet(Of Long)
        Public Property SalaryRoots As New HashSet(Of Long)
        Public Property StaticRow As DataRow
        Public Property Notices As New List(Of String)
        ''' <summary>
        ''' Keyed by tree ID plus "i" or "o" for the cash direction, e.g. "42i". The direction is
        ''' part of the key because investing and partner accounts resolve to different lines for
        ''' inflows and outflows.
        ''' </summary>
        Public Property SpecCache As New Dictionary(Of String, LineSpec)(StringComparer.Ordinal)
        Public Property FsCache As New Dictionary(Of Long, FsMapInfo)
        ''' <summary>
        ''' Stays Nothing until ClassifierCode first needs it, then holds one classifier code per
        ''' classified account.
        ''' </summary>
        Public Property ClassifierCodes As Dictionary(Of Long, String)
    End Class

    ''' <summary>
    ''' Running totals for one statement line, keyed by the same "activity|key" string. CashIn and
    ''' CashOut hold magnitudes and are rounded after every addition.
    ''' </summary>
    Private Class LineAccumulator
        Public Property LineKey As String
        Public Property ActivityCode As SilaCashFlowActivityCode
        Public Property ActivityName As String
        Public Property SourceTreeID As Long
        Public Property LineCaption As String
        Public Property DisplayOrder As Integer
        Public Property CashIn As Decimal
        Public Property CashOut As Decimal
    End Class

    ''' <summary>
    ''' Shared instance that ResolveFs returns when no ancestor has a map. Every caller receives the
    ''' same object, so its values must stay unchanged.
    ''' </summary>
    Private Shared ReadOnly EmptyFsMap As New FsMapInfo
    ''' <summary>
    ''' Half of the smallest unit kept by RoundMoney. Any value of 0.0005 or less in magnitude
    ''' counts as zero; for example, a line with ma 10.0004 and da 10 is skipped.
    ''' </summary>
    Private Const AmountTolerance As Decimal = 0.0005D

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The label strings must stay identical to those in ActivityCodeFromName, so that a label
    ''' produced here maps back to the same code. Any code not listed, Unclassified included, gets
    ''' the Else label.
    ''' </summary>
    Public Shared Function ActivityName(ByVal code As Integer) As String
        Select Case CType(code, SilaCashFlowActivityCode)
            Case SilaCashFlowActivityCode.CashEquivalent
                Return "نقد وما في حكمه"
            Case SilaCashFlowActivityCode.Operating
                Return "أنشطة تشغيلية"
            Case SilaCashFlowActivityCode.Investing
                Return "أنشطة استثمارية"
            Case SilaCashFlowActivityCode.Financing
                Return "أنشطة تمويلية"
            Case SilaCashFlowActivityCode.ExchangeEffect
                Return "أثر تغير أسعار الصرف"
            Case Else
                Return "غير مصنف"
        End Select
    End Function

    ''' <summary>
    ''' Null is treated as empty and surrounding spaces are trimmed. Any text that does not match a
    ''' label exactly gives Unclassified.
    ''' </summary>
    Public Shared Function ActivityCodeFromName(ByVal name As String) As SilaCashFlowActivityCode
        Select Case If(name, "").Trim()
            Case "نقد وما في حكمه" : Return SilaCashFlowActivityCode.CashEquivalent
            Case "أنشطة تشغيلية" : Return SilaCashFlowActivityCode.Operating
            Case "أنشطة استثمارية" : Return SilaCashFlowActivityCode.Investing
            Case "أنشطة تمويلية" : Return SilaCashFlowActivityCode.Financing
            Case "أثر تغير أسعار الصرف" : Return SilaCashFlowActivityCode.ExchangeEffect
            Case Else : Return SilaCashFlowActivityCode.Unclassified
        End Select
    End Function

    ''' <summary>
    ''' Returns an empty string on success and the exception message on failure, so callers compare
    ''' the result with "". DemandWritesAllowed runs outside the Try, so anything it throws reaches
    ''' the caller instead of becoming a returned message.
    ''' </summary>
    Public Shared Function EnsureSchema() As String
        SilaCapturedFinancialRead.DemandWritesAllowed()
        Try
            Using connection As New SqlConnection(GetConnectionString())
                connection.Open()
                ' The DDL runs only when the table is absent, so calling this before every write
                ' does nothing once the table exists. TreeID as primary key allows one mapping per
                ' account, and Del marks soft deletes instead of removing rows.
                Dim sql = SqlText(
                    "IF OBJECT_ID(N'dbo.TblCashFlowAccountMap', N'U') IS NULL",
                    "BEGIN",
                    "    CREATE TABLE dbo.TblCashFlowAccountMap(",
                    "        TreeID bigint NOT NULL,",
                    "        ActivityCode int NOT NULL CONSTRAINT DF_TblCashFlowAccountMap_ActivityCode DEFAULT(0),",
                    "        LineCaption nvarchar(200) NULL,",
                    "        DisplayOrder int NOT NULL CONSTRAINT DF_TblCashFlowAccountMap_DisplayOrder DEFAULT(0),",
                    "        SaveUser bigint NULL,",
                    "        SaveDate date NULL,",
                    "        SaveTime time(7) NULL,",
                    "        EditUser bigint NULL,",
                    "        EditDate date NULL,",
                    "        EditTime time(7) NULL,",
                    "        DeleteUser bigint NULL,",
                    "        DeleteDate date NULL,",
                    "        DeleteTime time(7) NULL,",
                    "        Del int NOT NULL CONSTRAINT DF_TblCashFlowAccountMap_Del DEFAULT(0),",
                    "        CONSTRAINT PK_TblCashFlowAccountMap PRIMARY KEY CLUSTERED(TreeID)",
                    "    );",
                    "    CREATE INDEX IX_TblCashFlowAccountMap_ActivityCode",
                    "        ON dbo.TblCashFlowAccountMap(ActivityCode, Del);",
                    "END")
                Using command As New SqlCommand(sql, connection)
                    ' Allows up to 120 seconds for the table and index creation.
                    command.CommandTimeout = 120
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Shared Function SeedSuggestedMappings(Optional ByVal includeNameSuggestions As Boolean = False) As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Checks run in this order: arguments, schema creation, consistency with the position-derived
    ''' cash set, then the upsert. Each failure returns its message and stops the method, and an
    ''' empty string means the row was written.
    ''' </summary>
    Public Shared Function SaveMapping(ByVal treeID As Long, ByVal activityCode As SilaCashFlowActivityCode,
                                       ByVal lineCaption As String,
                                       ByVal displayOrder As Integer) As String
        If treeID = 0 Then Return "لم يتم تحديد الحساب."
        If activityCode = SilaCashFlowActivityCode.Unclassified Then Return "اختر تصنيف التدفق النقدي."
        Dim schemaError = EnsureSchema()
        If schemaError <> "" Then Return schemaError
        Try
            ' The whole context is built only to learn the cash set. When cash comes from position
            ' codes, the method refuses a cash mapping for a non-cash account and a non-cash
            ' mapping for a cash account. These are the same conflicts that BuildContext reports
            ' as notices.
            Dim ctx = BuildContext(GetConnectionString())
            If ctx.CashFromPosition Then
                Dim positionCash = ctx.CashSet.Contains(treeID)
                If activityCode = SilaCashFlowActivityCode.CashEquivalent AndAlso Not positionCash Then
                    Return "هذا الحساب ليس نقدًا في قائمة المركز المالي، فلا يُصنَّف نقدًا هنا. لتغييره افتح القوائم المالية ← الإعدادات ← تصنيف الحسابات."
                End If
                If activityCode <> SilaCashFlowActivityCode.CashEquivalent AndAlso positionCash Then
                    Return "هذا الحساب نقد في قائمة المركز المالي، فلا يُصنَّف نشاطًا آخر هنا. لتغييره افتح القوائم المالية ← الإعدادات ← تصنيف الحسابات."
                End If
            End If
        Catch ex As Exception
            Return ex.Message
        End Try
        Try
            Using connection As New SqlConnection(GetConnectionString())
                connection.Open()
                ' Upsert keyed by TreeID. The update also resets Del to 0, so saving revives a row
                ' that ClearMapping cleared. Both branches write the current user into EditUser,
                ' which stops IsAutomaticSeed from treating the row as a seed unless CurrentUserID
                ' returned 0.
                Dim sql = SqlText(
                    "IF EXISTS(SELECT 1 FROM dbo.TblCashFlowAccountMap WHERE TreeID=@TreeID)",
                    "BEGIN",
                    "    UPDATE dbo.TblCashFlowAccountMap",
                    "       SET ActivityCode=@ActivityCode,",
                    "           LineCaption=@LineCaption,",
                    "           DisplayOrder=@DisplayOrder,",
                    "           EditUser=@UserID,",
                    "           EditDate=CAST(GETDATE() AS date),",
                    "           EditTime=CAST(GETDATE() AS time),",
                    "           Del=0",
                    "     WHERE TreeID=@TreeID;",
                    "END",
                    "ELSE",
                    "BEGIN",
                    "    INSERT INTO dbo.TblCashFlowAccountMap",
                    "        (TreeID, ActivityCode, LineCaption, DisplayOrder, SaveUser, SaveDate, SaveTime, EditUser, EditDate, EditTime, Del)",
                    "    VALUES",
                    "        (@TreeID, @ActivityCode, @LineCaption, @DisplayOrder, @UserID,",
                    "         CAST(GETDATE() AS date), CAST(GETDATE() AS time), @UserID,",
                    "         CAST(GETDATE() AS date), CAST(GETDATE() AS time), 0);",
                    "END")
                Using command As New SqlCommand(sql, connection)
                    command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                    command.Parameters.Add("@ActivityCode", SqlDbType.Int).Value = CInt(activityCode)
                    ' Blank or whitespace captions are stored as NULL. LoadMappings reads them
                    ' back as "", and ResolveSpec then uses the account name as the caption.
                    command.Parameters.Add("@LineCaption", SqlDbType.NVarChar, 200).Value =
                        If(String.IsNullOrWhiteSpace(lineCaption), DirectCast(DBNull.Value, Object), lineCaption.Trim())
                    command.Parameters.Add("@DisplayOrder", SqlDbType.Int).Value = displayOrder
                    command.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Soft-deletes the row by setting Del to 1 and stamping the delete fields. When no row exists,
    ''' the UPDATE touches nothing and the method still returns "".
    ''' </summary>
    Public Shared Function ClearMapping(ByVal treeID As Long) As String
        If treeID = 0 Then Return "لم يتم تحديد الحساب."
        Dim schemaError = EnsureSchema()
        If schemaError <> "" Then Return schemaError
        Try
            Using connection As New SqlConnection(GetConnectionString())
                connection.Open()
                Dim sql = SqlText(
                    "UPDATE dbo.TblCashFlowAccountMap",
                    "    SET Del=1,",
                    "        DeleteUser=@UserID,",
                    "        DeleteDate=CAST(GETDATE() AS date),",
                    "        DeleteTime=CAST(GETDATE() AS time)",
                    "  WHERE TreeID=@TreeID")
                Using command As New SqlCommand(sql, connection)
                    command.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeID
                    command.Parameters.Add("@UserID", SqlDbType.BigInt).Value = CurrentUserID()
                    command.ExecuteNonQuery()
                End Using
            End Using
            Return ""
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Produces one row per account for the mapping setup screen. The effective activity follows
    ''' the same precedence as a build: membership in the cash set first, then the nearest non-cash
    ''' manual mapping on the account or an ancestor, then the automatic spec. The Direct columns
    ''' show only a mapping saved on the account itself. GetConnectionString and BuildContext run
    ''' outside any Try, so their exceptions reach the caller.
    ''' </summary>
    Public Shared Function LoadSetupTable() As DataTable
        Dim ctx = BuildContext(GetConnectionString())
        Dim result As New DataTable("CashFlowSetupDt")
        result.Columns.Add("TreeID", GetType(Long))
        result.Columns.Add("TreeParentID", GetType(Long))
        result.Columns.Add("TreeNum", GetType(String))
        result.Columns.Add("TreeName", GetType(String))
        result.Columns.Add("TreeType", GetType(String))
        result.Columns.Add("DirectActivityCode", GetType(Integer))
        result.Columns.Add("DirectActivityName", GetType(String))
        result.Columns.Add("EffectiveActivityCode", GetType(Integer))
        result.Columns.Add("EffectiveActivityName", GetType(String))
        result.Columns.Add("LineCaption", GetType(String))
        result.Columns.Add("EffectiveLineCaption", GetType(String))
        result.Columns.Add("DisplayOrder", GetType(Integer))
        result.Columns.Add("MappingSourceTreeID", GetType(Long))
        result.Columns.Add("EffectiveBasis", GetType(String))

        ' Left-padding to 40 characters with zeros makes numeric account numbers sort by value:
        ' "9" becomes …0009 and sorts before "10" as …0010. Ties are broken by TreeID.
        For Each item In ctx.Accounts.Values.OrderBy(Function(a) NormalizeTreeNumber(a.TreeNum)).ThenBy(Function(a) a.TreeID)
            Dim direct As MappingInfo = Nothing
            ctx.Manual.TryGetValue(item.TreeID, direct)
            Dim activity As SilaCashFlowActivityCode
            Dim caption As String
            Dim sourceTreeID As Long = 0
            Dim basis As String
            If ctx.CashSet.Contains(item.TreeID) Then
                activity = SilaCashFlowActivityCode.CashEquivalent
                caption = "النقد وما في حكمه"
                basis = If(ctx.CashFromPosition, "نقدية في قائمة المركز المالي ولا تُصنَّف نشاطًا آخر", "تصنيف محفوظ")
            Else
                ' sourceTreeID records which account's mapping was applied. It differs from
                ' item.TreeID when the mapping was inherited from an ancestor, and the basis text
                ' then names that ancestor.
                Dim inherited = FindManual(item.TreeID, ctx)
                If inherited IsNot Nothing Then
                    activity = inherited.ActivityCode
                    sourceTreeID = inherited.TreeID
                    Dim sourceName = If(ctx.Accounts.ContainsKey(inherited.TreeID), ctx.Accounts(inherited.TreeID).TreeName, "")
                    caption = If(String.IsNullOrWhiteSpace(inherited.LineCaption), sourceName, inherited.LineCaption.Trim())
                    basis = If(inherited.TreeID = item.TreeID, "تصنيف محفوظ لهذا الحساب", "موروث من الحساب «" & sourceName & "»")
                Else
                    ' Resolved as an outflow, so direction-split keys come out as INV_OUT or
                    ' PARTNERS_OUT. SetupCaption replaces those with a caption that covers both
                    ' directions.
                    Dim spec = ResolveSpec(item.TreeID, False, ctx)
                    activity = spec.Activity
                    caption = SetupCaption(spec)
                    basis = If(activity = SilaCashFlowActivityCode.Unclassified, "غير مصنف: اختر تصنيفه يدويًا", "اقتراح تلقائي من تصنيف الحساب")
                End If
            End If
            ' The values are positional and must follow the column order declared above.
            result.Rows.Add(item.TreeID, item.TreeParentID, item.TreeNum, item.TreeName, item.TreeType,
                            CInt(If(direct Is Nothing, SilaCashFlowActivityCode.Unclassified, direct.ActivityCode)),
                            If(direct Is Nothing, "", ActivityName(CInt(direct.ActivityCode))),
                            CInt(activity), ActivityName(CInt(activity)), If(direct Is Nothing, "", direct.LineCaption),
                            caption, If(direct Is Nothing, 0, direct.DisplayOrder), sourceTreeID, basis)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Uses the connection string from GetConnectionString and builds without a branch scope.
    ''' </summary>
    Public Shared Function Build(ByVal fromDate As Date, ByVal toDate As Date) As VelratoCashFlowBuildResult
        Return BuildCore(fromDate, toDate, GetConnectionString(), True)
    End Function

    ''' <summary>
    ''' Requires an external connection string, which is trimmed before use.
    ''' </summary>
    Public Shared Function Build(ByVal fromDate As Date, ByVal toDate As Date,
                                 ByVal connectionString As String) As VelratoCashFlowBuildResult
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return VelratoCashFlowBuildResult.CreateValidation(
                "لم يتم تحديد اتصال قاعدة البيانات الخارجية لقائمة التدفقات النقدية.")
        End If
        Return BuildCore(fromDate, toDate, connectionString.Trim(), False)
    End Function

    ''' <summary>
    ''' Branch-scoped variant. The scope adds a branch filter to every cash and journal query, and
    ''' BuildCore rejects the build when the scope meets nonzero legacy opening balances.
    ''' </summary>
    Friend Shared Function Build(ByVal fromDate As Date, ByVal toDate As Date,
                                 ByVal connectionString As String,
                                 ByVal scope As SilaFinancialBranchReadScope) As VelratoCashFlowBuildResult
        If String.IsNullOrWhiteSpace(connectionString) Then
            Return VelratoCashFlowBuildResult.CreateValidation(
                "لم يتم تحديد اتصال قاعدة البيانات لقائمة التدفقات النقدية للفرع.")
        End If
        Return BuildCore(fromDate, toDate, connectionString.Trim(), False, scope)
    End Function

    ''' <summary>
    ''' Reports problems as a validation result instead of throwing. A reversed date range, an empty
    ''' cash set, unavailable legacy openings and any exception all come back this way. Otherwise it
    ''' fills the balances, allocates each journal's cash and passes the accumulated lines to
    ''' BuildReportLines.
    ''' </summary>
    Private Shared Function BuildCore(ByVal fromDate As Date, ByVal toDate As Date,
                                      ByVal connectionString As String,
                                      ByVal allowSchemaSetup As Boolean,
                                      Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As VelratoCashFlowBuildResult
        If fromDate.Date > toDate.Date Then
            Return VelratoCashFlowBuildResult.CreateValidation("تاريخ بداية قائمة التدفقات أكبر من تاريخ النهاية.")
        End If
        Try
            Dim ctx = BuildContext(connectionString)
            ' With no cash accounts, no cash movement could be found, so the build stops here with
            ' a message.
            If ctx.CashSet.Count = 0 Then
                Return VelratoCashFlowBuildResult.CreateValidation(
                    "لا توجد حسابات نقدية لقائمة التدفقات. صنّف الخزائن والمصارف نقدًا من القوائم المالية ← الإعدادات ← تصنيف الحسابات.")
            End If
            Dim cashIDs = ctx.CashSet.ToList()
            Dim result As New VelratoCashFlowBuildResult With {.CashAccountCount = cashIDs.Count}
            Dim legacyOpeningUnavailable As Boolean
            ' Opening cash uses the exclusive boundary and also counts IsQaidFirst rows dated from
            ' fromDate through toDate. Such rows inside the period therefore count as opening
            ' cash, not as movement. GetCashBalance sets legacyOpeningUnavailable by reference
            ' when a branch-scoped build meets legacy opening amounts.
            result.OpeningCash = RoundMoney(GetCashBalance(cashIDs, fromDate.Date, False, connectionString, scope, legacyOpeningUnavailable, toDate.Date))
            If legacyOpeningUnavailable Then
                Return VelratoCashFlowBuildResult.CreateValidation(
                    "الرصيد الافتتاحي القديم (ترصيد مباشر بلا قيد افتتاحي) لا يحمل فرعاً، فلا يمكن إثبات اكتمال " &
                    "قائمة تدفقات نقدية لفرع واحد.")
            End If
            ' Closing cash includes toDate. Passing Date.MinValue as the upper date tells
            ' GetCashBalance that no upper limit applies. The flag can be reused because it must
            ' have been False to reach this line.
            result.ClosingCash = RoundMoney(GetCashBalance(cashIDs, toDate.Date, True, connectionString, scope, legacyOpeningUnavailable, Date.MinValue))
            If legacyOpeningUnavailable Then
                Return VelratoCashFlowBuildResult.CreateValidation(
                    "الرصيد الافتتاحي القديم (ترصيد مباشر بلا قيد افتتاحي) لا يحمل فرعاً، فلا يمكن إثبات اكتمال " &
                    "قائمة تدفقات نقدية لفرع واحد.")
            End If
            ' An independent SQL total of the period's cash movement. BuildReportLines later
            ' compares it with the sum actually allocated to statement lines.
            result.PeriodCashChange = RoundMoney(GetPeriodCashChange(cashIDs, fromDate.Date, toDate.Date, connectionString, scope))
            Dim table = LoadPeriodJournalLines(cashIDs, fromDate.Date, toDate.Date, connectionString, scope)
            Dim accumulators As New Dictionary(Of String, LineAccumulator)(StringComparer.Ordinal)
            ' Rows are grouped by QaidID so each journal is allocated on its own. The query has
            ' already returned every line of each journal that touches cash.
            For Each group In table.AsEnumerable().GroupBy(Function(row) SafeLong(row("QaidID")))
                AllocateJournal(group.ToList(), ctx, accumulators, result.Details)
            Next
            BuildReportLines(result, accumulators, ctx)
            Return result
        Catch ex As Exception
            Return VelratoCashFlowBuildResult.CreateValidation("تعذر تجهيز قائمة التدفقات النقدية: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Column order is fixed because BuildReportLines, AddActivityLines and AddSubtotal add rows
    ''' positionally: kind, activity code, activity name, caption, in, out, net, line key, map tree
    ''' ID, sort order.
    ''' </summary>
    Public Shared Function CreateLinesTable() As DataTable
        Dim result As New DataTable("CashFlowDt")
        result.Columns.Add("RowKind", GetType(String))
        result.Columns.Add("ActivityCode", GetType(Integer))
        result.Columns.Add("CashFlowActivity", GetType(String))
        result.Columns.Add("CashFlowStatement", GetType(String))
        result.Columns.Add("CashFlowIn", GetType(Decimal))
        result.Columns.Add("CashFlowOut", GetType(Decimal))
        result.Columns.Add("CashFlowNet", GetType(Decimal))
        result.Columns.Add("LineKey", GetType(String))
        result.Columns.Add("MapTreeID", GetType(Long))
        result.Columns.Add("SortOrder", GetType(Integer))
        Return result
    End Function

    ''' <summary>
    ''' Column order must match the positional Rows.Add in AddDetail. Rows with QaidID 0 are the
    ''' per-line summary rows that AddDetail keeps for restricted movements.
    ''' </summary>
    Public Shared Function CreateDetailsTable() As DataTable
        Dim result As New DataTable("CashFlowDetailsDt")
        result.Columns.Add("LineKey", GetType(String))
        result.Columns.Add("ActivityCode", GetType(Integer))
        result.Columns.Add("ActivityName", GetType(String))
        result.Columns.Add("LineCaption", GetType(String))
        result.Columns.Add("DocumentDate", GetType(Date))
        result.Columns.Add("QaidID", GetType(Long))
        result.Columns.Add("DocumentType", GetType(Long))
        result.Columns.Add("DocumentID", GetType(Long))
        result.Columns.Add("DocumentNo", GetType(String))
        result.Columns.Add("DocumentTypeName", GetType(String))
        result.Columns.Add("IDNumber", GetType(Long))
        result.Columns.Add("TreeID", GetType(Long))
        result.Columns.Add("TreeNum", GetType(String))
        result.Columns.Add("TreeName", GetType(String))
        result.Columns.Add("TreeCostName", GetType(String))
        result.Columns.Add("Statement", GetType(String))
        result.Columns.Add("CashIn", GetType(Decimal))
        result.Columns.Add("CashOut", GetType(Decimal))
        result.Columns.Add("NetAmount", GetType(Decimal))
        Return result
    End Function

    ''' <summary>
    ''' Splits one journal's net cash movement across its counter-accounts. Only groups moving
    ''' against the cash share it, in proportion to their net, and within a group only lines moving
    ''' against the cash share that group's portion. The last group and the last line take whatever
    ''' rounding left over, so the pieces add up to the journal's cash amount. Example: cash of 100
    ''' over three equal groups gives 33.333, 33.333 and 100 − 66.666 = 33.334.
    ''' </summary>
    Private Shared Sub AllocateJournal(ByVal rows As List(Of DataRow), ByVal ctx As CashContext,
                                       ByVal accumulators As Dictionary(Of String, LineAccumulator),
                                       ByVal detailTable As DataTable)
        If rows Is Nothing OrElse rows.Count = 0 Then Return
        ' Cash is netted across all cash lines first. A journal that only moves money between cash
        ' accounts therefore nets to zero, is skipped, and adds nothing to any line.
        Dim cashSigned As Decimal = 0
        For Each row As DataRow In rows
            If ctx.CashSet.Contains(SafeLong(row("TreeID"))) Then
                cashSigned += SafeDecimal(row("ma")) - SafeDecimal(row("da"))
            End If
        Next
        cashSigned = RoundMoney(cashSigned)
        If Math.Abs(cashSigned) <= AmountTolerance Then Return
        ' A positive net (ma above da on the cash lines) is treated as an inflow. The direction
        ' decides which counter groups qualify and which direction-split spec each counter-account
        ' gets.
        Dim cashInflow = cashSigned > 0

        Dim counters As New Dictionary(Of String, CounterGroup)(StringComparer.Ordinal)
        Dim counterGroups As New List(Of CounterGroup)
        ' Counter lines are grouped by "activity|key" in the order they are first seen. That order
        ' decides which group absorbs the rounding remainder.
        For Each row As DataRow In rows
            Dim treeID = SafeLong(row("TreeID"))
            If ctx.CashSet.Contains(treeID) Then Continue For
            Dim signed = SafeDecimal(row("ma")) - SafeDecimal(row("da"))
            If Math.Abs(signed) <= AmountTolerance Then Continue For
            Dim spec = ResolveSpec(treeID, cashInflow, ctx)
            Dim key = CStr(CInt(spec.Activity)) & "|" & spec.Key
            Dim group As CounterGroup = Nothing
            If Not counters.TryGetValue(key, group) Then
                group = New CounterGroup With {.Spec = spec}
                counters(key) = group
                counterGroups.Add(group)
            End If
            group.Net += signed
            group.Lines.Add(New CounterLine With {.Row = row, .TreeID = treeID, .Signed = signed, .Spec = spec})
        Next

        ' For an inflow, only groups whose net is below −AmountTolerance qualify; for an outflow,
        ' only those above +AmountTolerance. Groups moving in the same direction as the cash get
        ' no share.
        Dim eligible As List(Of CounterGroup) = counterGroups.
            Where(Function(group) If(cashInflow, group.Net < -AmountTolerance, group.Net > AmountTolerance)).
            ToList()
        ' Groups made only of stock-only lines (inventory and cost-of-sales codes) are dropped
        ' whenever any other group qualifies. They receive a share only when nothing else
        ' qualifies.
        Dim preferred As List(Of CounterGroup) = eligible.Where(Function(group) Not group.StockPure).ToList()
        If preferred.Count > 0 Then eligible = preferred

        Dim cashAmount = Math.Abs(cashSigned)
        ' With no qualifying counter, the whole amount goes to the unclassified line. Tree ID 0
        ' matches no account in AddDetail, so the fallback text becomes the detail's TreeName, and
        ' the first row supplies the document fields.
        If eligible.Count = 0 Then
            AddDetail(rows(0), 0, Cat("UNCLASSIFIED", False), cashInflow, cashAmount, ctx, accumulators, detailTable, "قيد نقدي دون حساب مقابل قابل للتصنيف")
            Return
        End If

        ' Every eligible net exceeds AmountTolerance in magnitude, so the divisor is positive.
        ' Example: nets of −700 and −300 on an inflow of 1000 give 700 to the first group and 1000
        ' − 700 = 300 to the last.
        Dim totalCounter = eligible.Sum(Function(item) Math.Abs(item.Net))
        Dim remainingCash = cashAmount
        Dim cashAllocated As Decimal = 0
        For groupIndex = 0 To eligible.Count - 1
            Dim groupAmount As Decimal
            If groupIndex = eligible.Count - 1 Then
                groupAmount = RoundMoney(remainingCash - cashAllocated)
            Else
                groupAmount = RoundMoney(cashAmount * Math.Abs(eligible(groupIndex).Net) / totalCounter)
                cashAllocated += groupAmount
            End If
            ' Leaves are the lines signed against the cash; if a group has none, all its lines are
            ' used instead. Each leaf's share follows the same scheme as the groups: proportional
            ' to its absolute Signed value, with the last leaf taking the remainder. Example: a
            ' group amount of 700 with leaves of −400 and −300 gives 400 and 300.
            Dim leaves = eligible(groupIndex).Lines.
                Where(Function(line) If(cashInflow, line.Signed < 0, line.Signed > 0)).
                ToList()
            If leaves.Count = 0 Then leaves = eligible(groupIndex).Lines
            Dim totalLeaf = leaves.Sum(Function(line) Math.Abs(line.Signed))
            Dim remainingGroup = groupAmount
            Dim groupAllocated As Decimal = 0
            For leafIndex = 0 To leaves.Count - 1
                Dim leafAmount As Decimal
                If leafIndex = leaves.Count - 1 Then
                    leafAmount = RoundMoney(remainingGroup - groupAllocated)
                Else
                    leafAmount = RoundMoney(groupAmount * Math.Abs(leaves(leafIndex).Signed) / totalLeaf)
                    groupAllocated += leafAmount
                End If
                ' The amounts passed on are magnitudes; the direction travels separately as
                ' cashInflow.
                AddDetail(leaves(leafIndex).Row, leaves(leafIndex).TreeID, eligible(groupIndex).Spec, cashInflow, leafAmount,
                          ctx, accumulators, detailTable, "")
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds one allocated amount to its statement line and records where it came from. The
    ''' accumulator key is built exactly as in AllocateJournal, and a new accumulator takes its
    ''' caption and sort from the spec. Restricted source rows feed a single summary detail row per
    ''' line key; every other row gets its own detail row.
    ''' </summary>
    Private Shared Sub AddDetail(ByVal sourceRow As DataRow, ByVal treeID As Long, ByVal spec As LineSpec,
                                 ByVal inflow As Boolean,
                                 ByVal amount As Decimal, ByVal ctx As CashContext,
                                 ByVal accumulators As Dictionary(Of String, LineAccumulator),
                                 ByVal detailTable As DataTable,
                                 ByVal fallbackName As String)
        Dim lineKey = CStr(CInt(spec.Activity)) & "|" & spec.Key
        Dim caption = spec.Caption
        Dim accumulator As LineAccumulator = Nothing
        If Not accumulators.TryGetValue(lineKey, accumulator) Then
            accumulator = New LineAccumulator With {
                .LineKey = lineKey, .ActivityCode = spec.Activity,
                .ActivityName = ActivityName(CInt(spec.Activity)),
                .SourceTreeID = 0, .LineCaption = caption, .DisplayOrder = spec.Sort
            }
            accumulators(lineKey) = accumulator
        End If
        Dim inflowAmount = If(inflow, amount, 0D)
        Dim outflowAmount = If(inflow, 0D, amount)
        accumulator.CashIn = RoundMoney(accumulator.CashIn + inflowAmount)
        accumulator.CashOut = RoundMoney(accumulator.CashOut + outflowAmount)
        Dim account As AccountInfo = Nothing
        ctx.Accounts.TryGetValue(treeID, account)
        ' LoadPeriodJournalLines always returns RestrictedLine and sets it nonzero only in
        ' restricted sessions. A table without that column is treated as unrestricted.
        If sourceRow.Table.Columns.Contains("RestrictedLine") AndAlso SafeLong(sourceRow("RestrictedLine")) <> 0 Then
            ' Totals remain honest for every authorized cash turnover even when the
            ' controlled counter-account is not named. A hidden counter stays hidden.
            Dim hiddenRow = detailTable.AsEnumerable().FirstOrDefault(Function(row)
                                                                          Return SafeText(row("LineKey")) = lineKey AndAlso SafeLong(row("QaidID")) = 0
                                                                      End Function)
            If hiddenRow Is Nothing Then
                hiddenRow = detailTable.NewRow()
                ' Sets every string column to "" and every non-date column to 0, leaving
                ' DocumentDate as DBNull, so the later SafeDecimal reads start from zero.
                For Each column As DataColumn In detailTable.Columns
                    If column.DataType Is GetType(String) Then
                        hiddenRow(column) = ""
                    ElseIf column.DataType IsNot GetType(Date) Then
                        hiddenRow(column) = 0
                    End If
                Next
                hiddenRow("LineKey") = lineKey
                hiddenRow("ActivityCode") = CInt(spec.Activity)
                hiddenRow("ActivityName") = ActivityName(CInt(spec.Activity))
                hiddenRow("LineCaption") = caption
                hiddenRow("Statement") = "إجمالي حركات غير معروضة بحسب الصلاحية"
                detailTable.Rows.Add(hiddenRow)
            End If
            ' The inputs are already rounded to three decimals, so these running sums stay at
            ' three decimals without rounding again.
            hiddenRow("CashIn") = SafeDecimal(hiddenRow("CashIn")) + inflowAmount
            hiddenRow("CashOut") = SafeDecimal(hiddenRow("CashOut")) + outflowAmount
            hiddenRow("NetAmount") = SafeDecimal(hiddenRow("CashIn")) - SafeDecimal(hiddenRow("CashOut"))
            Return
        End If
        ' The values follow the column order of CreateDetailsTable. The statement text is the
        ' first non-blank of the line Note, the RecNote and the header's QaidNote. TreeNum is
        ' blank, and TreeName falls back to fallbackName, only when the tree ID has no account, as
        ' on the unclassified path.
        detailTable.Rows.Add(lineKey, CInt(spec.Activity), ActivityName(CInt(spec.Activity)), caption,
                             SafeDate(sourceRow("DocumentDate")), SafeLong(sourceRow("QaidID")),
                             SafeLong(sourceRow("DocumentType")), SafeLong(sourceRow("DocumentID")),
                             SafeText(sourceRow("DocumentNo")), SafeText(sourceRow("DocumentTypeName")),
                             SafeLong(sourceRow("IDNumber")),
                             treeID, If(account Is Nothing, "", account.TreeNum),
                             If(account Is Nothing, fallbackName, account.TreeName),
                             SafeText(sourceRow("TreeCostName")),
                             FirstNonBlank(SafeText(sourceRow("Note")), SafeText(sourceRow("RecNote")), SafeText(sourceRow("QaidNote"))),
                             inflowAmount, outflowAmount, RoundMoney(inflowAmount - outflowAmount))
    End Sub

    ''' <summary>
    ''' Emits the report rows in a fixed sequence: for operating, investing and financing, a header,
    ''' detail lines and a subtotal; then exchange-effect lines without a header; one combined
    ''' unclassified warning; up to three notices; the reconciliation summaries; and finally the
    ''' validation text. For an activity with code n, the header sorts at n×1000 and the subtotal at
    ''' n×1000+950, so manual lines at n×1000+100 to n×1000+899 fall between them.
    ''' </summary>
    Private Shared Sub BuildReportLines(ByVal result As VelratoCashFlowBuildResult,
                                        ByVal accumulators As Dictionary(Of String, LineAccumulator),
                                        ByVal ctx As CashContext)
        For Each activity In {SilaCashFlowActivityCode.Operating, SilaCashFlowActivityCode.Investing, SilaCashFlowActivityCode.Financing}
            Dim sortStart = CInt(activity) * 1000
            result.Lines.Rows.Add("Header", CInt(activity), ActivityName(CInt(activity)), SectionCaption(activity), DBNull.Value, DBNull.Value, DBNull.Value, "", 0, sortStart)
            AddActivityLines(result, accumulators, activity)
            AddSubtotal(result, accumulators, activity, sortStart + 950)
        Next
        If accumulators.Values.Where(Function(item) item.ActivityCode = SilaCashFlowActivityCode.ExchangeEffect).ToList().Count > 0 Then
            AddActivityLines(result, accumulators, SilaCashFlowActivityCode.ExchangeEffect)
        End If
        Dim unclassifiedRows = accumulators.Values.Where(Function(item) item.ActivityCode = SilaCashFlowActivityCode.Unclassified).ToList()
        ' The gross amount adds inflows and outflows, so 50 in and 50 out count as 100 even though
        ' they net to zero. Any gross above tolerance adds a message, which blocks printing.
        result.UnclassifiedGrossAmount = RoundMoney(unclassifiedRows.Sum(Function(item) item.CashIn + item.CashOut))
        ' Counts detail rows whose ActivityCode is 0. A summary row for restricted movements
        ' counts once, however many movements it holds.
        result.UnclassifiedMovementCount = result.Details.AsEnumerable().Count(Function(row) SafeLong(row("ActivityCode")) = 0)
        If unclassifiedRows.Count > 0 Then
            Dim inflow = RoundMoney(unclassifiedRows.Sum(Function(item) item.CashIn))
            Dim outflow = RoundMoney(unclassifiedRows.Sum(Function(item) item.CashOut))
            ' All unclassified accumulators are merged into one warning row that uses the first
            ' one's caption and key and sorts at 6000.
            result.Lines.Rows.Add("Warning", 0, ActivityName(0), unclassifiedRows(0).LineCaption & " — صنّفها من «إعداد تصنيف التدفقات النقدية»", inflow, outflow, RoundMoney(inflow - outflow), unclassifiedRows(0).LineKey, 0, 6000)
        End If
        Dim noticeSort = 6100
        ' Only the first three notices are shown; the rest do not appear in the report.
        For Each notice In ctx.Notices.Take(3)
            result.Lines.Rows.Add("Warning", 0, "تنبيه", notice, DBNull.Value, DBNull.Value, DBNull.Value, "", 0, noticeSort)
            noticeSort += 1
        Next
        ' Includes every accumulator, the unclassified and exchange-effect lines too, so it is the
        ' full cash movement the allocation accounted for.
        result.AllocatedCashChange = RoundMoney(accumulators.Values.Sum(Function(item) item.CashIn - item.CashOut))
        ' Example: opening 500, allocated 120 and closing 620 give a difference of 0. A closing of
        ' 625 gives 5, which adds a warning row and a message.
        result.ReconciliationDifference = RoundMoney(result.ClosingCash - (result.OpeningCash + result.AllocatedCashChange))
        result.Lines.Rows.Add("Summary", -1, "المطابقة", "صافي التغير في النقدية", DBNull.Value, DBNull.Value, result.AllocatedCashChange, "", 0, 7000)
        result.Lines.Rows.Add("Summary", -1, "المطابقة", "النقدية أول الفترة", DBNull.Value, DBNull.Value, result.OpeningCash, "", 0, 7001)
        result.Lines.Rows.Add("Summary", -1, "المطابقة", "النقدية آخر الفترة", DBNull.Value, DBNull.Value, result.ClosingCash, "", 0, 7002)
        If Math.Abs(result.ReconciliationDifference) > AmountTolerance Then
            result.Lines.Rows.Add("Warning", -1, "المطابقة", "فرق مطابقة قائمة التدفقات", DBNull.Value, DBNull.Value, result.ReconciliationDifference, "", 0, 7003)
        End If
        Dim messages As New List(Of String)
        If result.UnclassifiedGrossAmount > AmountTolerance Then
            messages.Add("توجد حركات نقدية غير مصنفة بقيمة إجمالية " & result.UnclassifiedGrossAmount.ToString("n3") & ". افتح «إعداد تصنيف التدفقات النقدية» وصنّف الحسابات الظاهرة في تفاصيل بند «حركات نقدية غير مصنفة».")
        End If
        If Math.Abs(result.ReconciliationDifference) > AmountTolerance Then
            messages.Add("فرق مطابقة التدفقات يساوي " & result.ReconciliationDifference.ToString("n3") & ".")
        End If
        ' Checks the allocated total against the SQL period total. A gap beyond tolerance adds a
        ' message and so blocks printing.
        If Math.Abs(RoundMoney(result.PeriodCashChange - result.AllocatedCashChange)) > AmountTolerance Then
            messages.Add("إجمالي الحركة النقدية لا يساوي الحركة الموزعة على الأنشطة.")
        End If
        result.ValidationMessage = String.Join(Environment.NewLine, messages.ToArray())
        ' Printing is allowed only when none of the three checks added a message; notices never
        ' block it.
        result.CanPrint = messages.Count = 0
    End Sub

    ''' <summary>
    ''' Sorted by DisplayOrder, then by caption. MapTreeID is taken from SourceTreeID, which
    ''' AddDetail sets to 0 when it creates an accumulator.
    ''' </summary>
    Private Shared Sub AddActivityLines(ByVal result As VelratoCashFlowBuildResult,
                                        ByVal accumulators As Dictionary(Of String, LineAccumulator),
                                        ByVal activity As SilaCashFlowActivityCode)
        Dim rows As List(Of LineAccumulator) = accumulators.Values.
            Where(Function(item) item.ActivityCode = activity).
            OrderBy(Function(item) item.DisplayOrder).
            ThenBy(Function(item) item.LineCaption).
            ToList()
        For Each item In rows
            result.Lines.Rows.Add("Detail", CInt(activity), ActivityName(CInt(activity)), item.LineCaption,
                                  RoundMoney(item.CashIn), RoundMoney(item.CashOut), RoundMoney(item.CashIn - item.CashOut),
                                  item.LineKey, item.SourceTreeID, item.DisplayOrder)
        Next
    End Sub

    ''' <summary>
    ''' Only the net is filled; inflow and outflow stay DBNull on subtotal rows. The summed
    ''' accumulator values are already rounded, so the result stays at three decimals before the
    ''' final rounding.
    ''' </summary>
    Private Shared Sub AddSubtotal(ByVal result As VelratoCashFlowBuildResult,
                                   ByVal accumulators As Dictionary(Of String, LineAccumulator),
                                   ByVal activity As SilaCashFlowActivityCode,
                                   ByVal sortOrder As Integer)
        Dim inflow = accumulators.Values.Where(Function(item) item.ActivityCode = activity).Sum(Function(item) item.CashIn)
        Dim outflow = accumulators.Values.Where(Function(item) item.ActivityCode = activity).Sum(Function(item) item.CashOut)
        result.Lines.Rows.Add("Subtotal", CInt(activity), ActivityName(CInt(activity)), SubtotalCaption(activity), DBNull.Value, DBNull.Value,
                              RoundMoney(inflow - outflow), "", 0, sortOrder)
    End Sub

    ''' <summary>
    ''' Codes without a section of their own fall back to the activity name.
    ''' </summary>
    Private Shared Function SectionCaption(ByVal code As SilaCashFlowActivityCode) As String
        Select Case code
            Case SilaCashFlowActivityCode.Operating : Return "التدفقات من الأنشطة التشغيلية"
            Case SilaCashFlowActivityCode.Investing : Return "التدفقات من الأنشطة الاستثمارية"
            Case SilaCashFlowActivityCode.Financing : Return "التدفقات من الأنشطة التمويلية"
            Case Else : Return ActivityName(CInt(code))
        End Select
    End Function

    ''' <summary>
    ''' Without a connection string, the application's connection is used. Rows with TreeID 0 are
    ''' dropped, and NULL parents become 0 so that upward walks stop there.
    ''' </summary>
    Private Shared Function LoadAccounts(Optional ByVal connectionString As String = Nothing) As Dictionary(Of Long, AccountInfo)
        Dim table = ExecuteTableWithConnection(If(String.IsNullOrWhiteSpace(connectionString), GetConnectionString(), connectionString),
            "SELECT TreeID, ISNULL(TreeParentID,0) AS TreeParentID, ISNULL(TreeNum,N'') AS TreeNum, " &
            "ISNULL(TreeName,N'') AS TreeName, ISNULL(TreeType,N'') AS TreeType FROM dbo.TblTree")
        Dim result As New Dictionary(Of Long, AccountInfo)
        For Each row As DataRow In table.Rows
            Dim info = New AccountInfo With {
                .TreeID = SafeLong(row("TreeID")),
                .TreeParentID = SafeLong(row("TreeParentID")),
                .TreeNum = SafeText(row("TreeNum")),
                .TreeName = SafeText(row("TreeName")),
                .TreeType = SafeText(row("TreeType"))
            }
            If info.TreeID <> 0 Then result(info.TreeID) = info
        Next
        Return result
    End Function

    ''' <summary>
    ''' When the table does not exist, the query returns an empty result with the same columns, so
    ''' builds work before EnsureSchema has ever run. Rows with Del 1 are excluded, and activity
    ''' codes outside 1 to 5 are skipped.
    ''' </summary>
    Private Shared Function LoadMappings(Optional ByVal connectionString As String = Nothing) As Dictionary(Of Long, MappingInfo)
        Dim table = ExecuteTableWithConnection(If(String.IsNullOrWhiteSpace(connectionString), GetConnectionString(), connectionString),
            "IF OBJECT_ID(N'dbo.TblCashFlowAccountMap',N'U') IS NULL " &
            "SELECT CAST(0 AS bigint) AS TreeID, CAST(0 AS int) AS ActivityCode, " &
            "CAST(N'' AS nvarchar(200)) AS LineCaption, CAST(0 AS int) AS DisplayOrder, " &
            "CAST(0 AS bigint) AS EditUser WHERE 1=0 " &
            "ELSE SELECT TreeID, ActivityCode, ISNULL(LineCaption,N'') AS LineCaption, " &
            "ISNULL(DisplayOrder,0) AS DisplayOrder, ISNULL(EditUser,0) AS EditUser " &
            "FROM dbo.TblCashFlowAccountMap WHERE ISNULL(Del,0)<>1")
        Dim result As New Dictionary(Of Long, MappingInfo)
        For Each row As DataRow In table.Rows
            Dim activity = CInt(SafeLong(row("ActivityCode")))
            If activity < 1 OrElse activity > 5 Then Continue For
            Dim item = New MappingInfo With {
                .TreeID = SafeLong(row("TreeID")),
                .ActivityCode = CType(activity, SilaCashFlowActivityCode),
                .LineCaption = SafeText(row("LineCaption")),
                .DisplayOrder = CInt(SafeLong(row("DisplayOrder"))),
                .EditUser = SafeLong(row("EditUser"))
            }
            result(item.TreeID) = item
        Next
        Return result
    End Function

    ''' <summary>
    ''' Uses the same absent-table pattern as LoadMappings. Codes are upper-cased so that SpecFromFs
    ''' and the CASH_EQUIVALENTS test can compare them ordinally.
    ''' </summary>
    Private Shared Function LoadFsMap(ByVal connectionString As String) As Dictionary(Of Long, FsMapInfo)
        Dim table = ExecuteTableWithConnection(connectionString,
            "IF OBJECT_ID(N'dbo.TblFinancialStatementAccountMap',N'U') IS NULL " &
            "SELECT CAST(0 AS bigint) AS TreeID, CAST(N'' AS nvarchar(60)) AS PositionCode, " &
            "CAST(N'' AS nvarchar(60)) AS PerformanceCode, CAST(N'' AS nvarchar(60)) AS OciCode WHERE 1=0 " &
            "ELSE SELECT TreeID, ISNULL(PositionCode,N'') AS PositionCode, " &
            "ISNULL(PerformanceCode,N'') AS PerformanceCode, ISNULL(OciCode,N'') AS OciCode " &
            "FROM dbo.TblFinancialStatementAccountMap WHERE ISNULL(Del,0)<>1")
        Dim result As New Dictionary(Of Long, FsMapInfo)
        For Each row As DataRow In table.Rows
            Dim treeID = SafeLong(row("TreeID"))
            If treeID = 0 Then Continue For
            result(treeID) = New FsMapInfo With {
                .PositionCode = SafeText(row("PositionCode")).ToUpperInvariant(),
                .PerformanceCode = SafeText(row("PerformanceCode")).ToUpperInvariant(),
                .OciCode = SafeText(row("OciCode")).ToUpperInvariant()
            }
        Next
        Return result
    End Function

    ''' <summary>
    ''' Recognises a saved row that looks machine-generated; BuildContext then ignores it. The row
    ''' must not be investing or financing, must have no editing user, must have a caption equal to
    ''' the account name and must have the activity's default display order. Example: an operating
    ''' row with EditUser 0, a caption identical to the account name and order 1000 is discarded;
    ''' changing any one of these keeps it.
    ''' </summary>
    Private Shared Function IsAutomaticSeed(ByVal map As MappingInfo,
                                            ByVal accounts As Dictionary(Of Long, AccountInfo)) As Boolean
        If map.ActivityCode = SilaCashFlowActivityCode.Investing _
           OrElse map.ActivityCode = SilaCashFlowActivityCode.Financing Then Return False
        If map.EditUser <> 0 Then Return False
        Dim account As AccountInfo = Nothing
        If Not accounts.TryGetValue(map.TreeID, account) Then Return False
        Return String.Equals(map.LineCaption.Trim(), account.TreeName.Trim(), StringComparison.Ordinal) _
            AndAlso map.DisplayOrder = DefaultDisplayOrder(map.ActivityCode)
    End Function

    ''' <summary>
    ''' Order matters. Accounts are loaded first because every resolver walks them. Manual mappings
    ''' are filtered through IsAutomaticSeed before the cash set is built, because the fallback cash
    ''' roots read them. The static-root columns feed the FX and salary roots that Derive checks
    ''' first.
    ''' </summary>
    Private Shared Function BuildContext(ByVal connectionString As String) As CashContext
        Dim result As New CashContext With {.Accounts = LoadAccounts(connectionString)}
        result.FsMap = LoadFsMap(connectionString)
        result.StaticRow = LoadLatestTreeStatic(connectionString)
        For Each item In LoadMappings(connectionString).Values
            If Not IsAutomaticSeed(item, result.Accounts) Then result.Manual(item.TreeID) = item
        Next
        AddStaticRoot(result.FxRoots, result.StaticRow, "TreeID_CurrencyRebah")
        AddStaticRoot(result.FxRoots, result.StaticRow, "TreeID_CurrencyKhasara")
        AddStaticRoot(result.SalaryRoots, result.StaticRow, "TreeID_Moratabat")
        AddStaticRoot(result.SalaryRoots, result.StaticRow, "TreeID_Employee")

        For Each account In result.Accounts.Values
            ' ResolveFs inherits from the nearest mapped ancestor. Every descendant of an account
            ' coded CASH_EQUIVALENTS is therefore cash too, unless the descendant itself or a
            ' nearer ancestor has a different map.
            If ResolveFs(account.TreeID, result).PositionCode = "CASH_EQUIVALENTS" Then
                result.CashSet.Add(account.TreeID)
            End If
        Next
        result.CashFromPosition = result.CashSet.Count > 0
        ' Fallback when no position code marks cash. Accounts under the TreeID_Khazena or
        ' TreeID_Bank static roots, or under any manual CashEquivalent mapping, form the cash set.
        ' With no roots at all the set stays empty, and BuildCore stops with a validation message.
        If Not result.CashFromPosition Then
            Dim roots As New HashSet(Of Long)
            AddStaticRoot(roots, result.StaticRow, "TreeID_Khazena")
            AddStaticRoot(roots, result.StaticRow, "TreeID_Bank")
            For Each item In result.Manual.Values
                If item.ActivityCode = SilaCashFlowActivityCode.CashEquivalent Then roots.Add(item.TreeID)
            Next
            If roots.Count > 0 Then
                For Each account In result.Accounts.Values
                    If IsUnder(account.TreeID, roots, result.Accounts) Then result.CashSet.Add(account.TreeID)
                Next
            End If
        Else
            ' Position codes win here. A manual mapping that contradicts them adds a notice and
            ' leaves the cash set unchanged.
            For Each item In result.Manual.Values
                Dim accountName = If(result.Accounts.ContainsKey(item.TreeID), result.Accounts(item.TreeID).TreeName, item.TreeID.ToString())
                Dim positionCash = result.CashSet.Contains(item.TreeID)
                If item.ActivityCode = SilaCashFlowActivityCode.CashEquivalent AndAlso Not positionCash Then
                    result.Notices.Add("إعداد التدفقات يصنف «" & accountName & "» نقدًا لكنه ليس نقدًا في قائمة المركز المالي، لذلك لم يُعتمد هذا التصنيف.")
                ElseIf item.ActivityCode <> SilaCashFlowActivityCode.CashEquivalent AndAlso positionCash Then
                    result.Notices.Add("إعداد التدفقات يصنف «" & accountName & "» ضمن " & ActivityName(CInt(item.ActivityCode)) & " لكنه نقد في قائمة المركز المالي، لذلك لم يُعتمد هذا التصنيف.")
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the same cash set a build would use, recomputed from a fresh context on every call.
    ''' </summary>
    Friend Shared Function EffectiveCashAccountIds(ByVal connectionString As String) As HashSet(Of Long)
        Return BuildContext(connectionString).CashSet
    End Function

    ''' <summary>
    ''' A missing row, a missing column or a zero value adds nothing.
    ''' </summary>
    Private Shared Sub AddStaticRoot(ByVal target As HashSet(Of Long), ByVal row As DataRow, ByVal fieldName As String)
        If row IsNot Nothing AndAlso row.Table.Columns.Contains(fieldName) Then
            Dim treeID = SafeLong(row(fieldName))
            If treeID <> 0 Then target.Add(treeID)
        End If
    End Sub

    ''' <summary>
    ''' Walks from the account itself up through its parents and returns True at the first ID found
    ''' in roots. The visited set stops a parent cycle from looping forever, and an ID absent from
    ''' accounts ends the walk. Example: 30 → 12 → 4, with 4 in roots, gives True.
    ''' </summary>
    Private Shared Function IsUnder(ByVal treeID As Long, ByVal roots As HashSet(Of Long),
                                    ByVal accounts As Dictionary(Of Long, AccountInfo)) As Boolean
        Dim current = treeID
        Dim visited As New HashSet(Of Long)
        Do While current <> 0 AndAlso visited.Add(current)
            If roots.Contains(current) Then Return True
            Dim account As AccountInfo = Nothing
            If Not accounts.TryGetValue(current, account) Then Exit Do
            current = account.TreeParentID
        Loop
        Return False
    End Function

    ''' <summary>
    ''' The nearest mapped ancestor wins, the account itself included. The result, EmptyFsMap
    ''' included, is cached per tree ID, so each account is walked only once per context.
    ''' </summary>
    Private Shared Function ResolveFs(ByVal treeID As Long, ByVal ctx As CashContext) As FsMapInfo
        Dim cached As FsMapInfo = Nothing
        If ctx.FsCache.TryGetValue(treeID, cached) Then Return cached
        Dim current = treeID
        Dim visited As New HashSet(Of Long)
        Dim result = EmptyFsMap
        Do While current <> 0 AndAlso visited.Add(current)
            Dim direct As FsMapInfo = Nothing
            If ctx.FsMap.TryGetValue(current, direct) Then
                result = direct
                Exit Do
            End If
            Dim account As AccountInfo = Nothing
            If Not ctx.Accounts.TryGetValue(current, account) Then Exit Do
            current = account.TreeParentID
        Loop
        ctx.FsCache(treeID) = result
        Return result
    End Function

    ''' <summary>
    ''' Returns the nearest mapping on the account or an ancestor. CashEquivalent mappings are
    ''' skipped and the walk continues above them, because cash membership is decided by the cash
    ''' set rather than here.
    ''' </summary>
    Private Shared Function FindManual(ByVal treeID As Long, ByVal ctx As CashContext) As MappingInfo
        If ctx.Manual.Count = 0 Then Return Nothing
        Dim current = treeID
        Dim visited As New HashSet(Of Long)
        Do While current <> 0 AndAlso visited.Add(current)
            Dim direct As MappingInfo = Nothing
            If ctx.Manual.TryGetValue(current, direct) AndAlso direct.ActivityCode <> SilaCashFlowActivityCode.CashEquivalent Then Return direct
            Dim account As AccountInfo = Nothing
            If Not ctx.Accounts.TryGetValue(current, account) Then Exit Do
            current = account.TreeParentID
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' A manual mapping replaces the derived spec but keeps the derived StockOnly flag. Its key,
    ''' "M" plus the mapped tree ID, makes every account that inherits one mapping share a single
    ''' line. Sort is clamped: with activity code n and DisplayOrder 15 it is n×1000+115, an order
    ''' of −5 gives n×1000+100, and 1200 gives n×1000+899.
    ''' </summary>
    Private Shared Function ResolveSpec(ByVal treeID As Long, ByVal inflow As Boolean, ByVal ctx As CashContext) As LineSpec
        Dim specKey = treeID.ToString() & If(inflow, "i", "o")
        Dim cached As LineSpec = Nothing
        If ctx.SpecCache.TryGetValue(specKey, cached) Then Return cached
        Dim derived = Derive(treeID, inflow, ctx)
        Dim result = derived
        Dim manual = FindManual(treeID, ctx)
        If manual IsNot Nothing Then
            Dim sourceName = If(ctx.Accounts.ContainsKey(manual.TreeID), ctx.Accounts(manual.TreeID).TreeName, "")
            result = New LineSpec With {
                .Activity = manual.ActivityCode,
                .Key = "M" & manual.TreeID.ToString(),
                .Caption = If(String.IsNullOrWhiteSpace(manual.LineCaption), sourceName, manual.LineCaption.Trim()),
                .Sort = CInt(manual.ActivityCode) * 1000 + 100 + Math.Min(Math.Max(manual.DisplayOrder, 0), 799),
                .StockOnly = derived.StockOnly
            }
        End If
        ctx.SpecCache(specKey) = result
        Return result
    End Function

    ''' <summary>
    ''' Precedence is FX static roots, then salary static roots, then financial-statement codes,
    ''' then classifier codes, then unclassified. Only the FS and classifier paths depend on the
    ''' cash direction.
    ''' </summary>
    Private Shared Function Derive(ByVal treeID As Long, ByVal inflow As Boolean, ByVal ctx As CashContext) As LineSpec
        If ctx.FxRoots.Count > 0 AndAlso IsUnder(treeID, ctx.FxRoots, ctx.Accounts) Then
            Return Cat("FX", False)
        End If
        If ctx.SalaryRoots.Count > 0 AndAlso IsUnder(treeID, ctx.SalaryRoots, ctx.Accounts) Then
            Return Cat("SALARIES", False)
        End If
        Dim fs = ResolveFs(treeID, ctx)
        Dim fsSpec = SpecFromFs(fs, inflow)
        If fsSpec IsNot Nothing Then Return fsSpec
        Dim classCode = ClassifierCode(treeID, ctx)
        Dim accountName = If(ctx.Accounts.ContainsKey(treeID), ctx.Accounts(treeID).TreeName, "")
        Dim classSpec = SpecFromClass(classCode, accountName, inflow)
        If classSpec IsNot Nothing Then Return classSpec
        Return Cat("UNCLASSIFIED", False)
    End Function

    ''' <summary>
    ''' Position codes are checked first, then performance codes, then OCI codes; Nothing means the
    ''' map gave no answer and Derive moves on. Inventory and cost-of-sales map to SUPPLIERS with
    ''' StockOnly set, so they share the supplier line but lose priority in AllocateJournal.
    ''' </summary>
    Private Shared Function SpecFromFs(ByVal fs As FsMapInfo, ByVal inflow As Boolean) As LineSpec
        Select Case fs.PositionCode
            Case "TRADE_RECEIVABLES" : Return Cat("CUSTOMERS", False)
            Case "INVENTORY" : Return Cat("SUPPLIERS", True)
            Case "TRADE_PAYABLES" : Return Cat("SUPPLIERS", False)
            Case "OTHER_CURRENT_ASSET", "OTHER_CURRENT_LIABILITY" : Return Cat("OTHER_OP", False)
            Case "PPE", "INTANGIBLE_ASSET", "LONG_TERM_INVESTMENT", "OTHER_NONCURRENT_ASSET" : Return Cat(If(inflow, "INV_IN", "INV_OUT"), False)
            Case "SHORT_TERM_BORROWING", "LONG_TERM_BORROWING", "OTHER_NONCURRENT_LIABILITY" : Return Cat("LOANS", False)
            Case "EQUITY_PARTNERS" : Return Cat(If(inflow, "PARTNERS_IN", "PARTNERS_OUT"), False)
        End Select
        ' Checked after EQUITY_PARTNERS, so that code keeps its direction-split lines. Every other
        ' EQUITY_ code goes to CAPITAL.
        If fs.PositionCode.StartsWith("EQUITY_", StringComparison.Ordinal) Then Return Cat("CAPITAL", False)
        Select Case fs.PerformanceCode
            Case "REVENUE" : Return Cat("CUSTOMERS", False)
            Case "OTHER_OPERATING_INCOME", "INCOME_TAX", "DISCONTINUED" : Return Cat("OTHER_OP", False)
            Case "COST_OF_SALES" : Return Cat("SUPPLIERS", True)
            Case "DISTRIBUTION_EXPENSE", "ADMIN_EXPENSE", "OTHER_OPERATING_EXPENSE" : Return Cat("EXPENSES", False)
            Case "INVESTING_INCOME", "INVESTING_EXPENSE" : Return Cat("INV_OTHER", False)
            Case "FINANCE_INCOME", "FINANCE_COST" : Return Cat("FIN_COST", False)
        End Select
        If fs.OciCode = "OCI_FX" Then Return Cat("FX", False)
        ' Any OCI code other than OCI_FX counts as other operating.
        If fs.OciCode <> "" Then Return Cat("OTHER_OP", False)
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps classifier codes to lines. Current liabilities and equity are refined by keyword checks
    ''' on the account name after VelratoAccountClassifier.NormalizeText, which can pick LOANS or
    ''' the partner lines. Unknown codes, including "", return Nothing.
    ''' </summary>
    Private Shared Function SpecFromClass(ByVal code As String, ByVal name As String, ByVal inflow As Boolean) As LineSpec
        Dim text = VelratoAccountClassifier.NormalizeText(name)
        Select Case code
            Case "receivable", "income" : Return Cat("CUSTOMERS", False)
            Case "payable" : Return Cat("SUPPLIERS", False)
            Case "inventory", "cost_of_revenue" : Return Cat("SUPPLIERS", True)
            Case "expense", "depreciation", "manufacturing" : Return Cat("EXPENSES", False)
            Case "current_asset", "other_income" : Return Cat("OTHER_OP", False)
            Case "fixed_asset", "noncurrent_asset" : Return Cat(If(inflow, "INV_IN", "INV_OUT"), False)
            Case "noncurrent_liability" : Return Cat("LOANS", False)
            Case "current_liability"
                Return Cat(If(text.Contains("قرض") OrElse text.Contains("قروض") OrElse text.Contains("تمويل"), "LOANS", "OTHER_OP"), False)
            Case "equity"
                Return Cat(If(text.Contains("شريك") OrElse text.Contains("شركاء") OrElse text.Contains("جاري"),
                              If(inflow, "PARTNERS_IN", "PARTNERS_OUT"), "CAPITAL"), False)
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Classifies all accounts in one call the first time it is needed and caches the codes in the
    ''' context. Static-root columns listed in StaticRootCodes become anchors when the latest static
    ''' row holds a positive ID for them. Accounts absent from the result get "".
    ''' </summary>
    Private Shared Function ClassifierCode(ByVal treeID As Long, ByVal ctx As CashContext) As String
        If ctx.ClassifierCodes Is Nothing Then
            Dim request As New SilaAccountClassRequest With {.ChartMode = 2}
            For Each account In ctx.Accounts.Values
                request.Accounts.Add(New SilaAccountClassInput With {
                    .TreeID = account.TreeID, .TreeParentID = account.TreeParentID,
                    .TreeNum = account.TreeNum, .TreeName = account.TreeName,
                    .TreeType = account.TreeType
                })
            Next
            If ctx.StaticRow IsNot Nothing Then
                For Each pair In VelratoAccountClassifier.StaticRootCodes
                    If ctx.StaticRow.Table.Columns.Contains(pair.Key) Then
                        Dim anchorID = SafeLong(ctx.StaticRow(pair.Key))
                        If anchorID > 0 Then request.Anchors.Add(New SilaAccountClassAnchor With {
                            .TreeID = anchorID, .Code = pair.Value, .Source = SilaAccountClassSource.StaticRoot
                        })
                    End If
                Next
            End If
            Dim output As New Dictionary(Of Long, String)
            For Each item In VelratoAccountClassifier.Classify(request)
                output(item.Key) = item.Value.Code
            Next
            ctx.ClassifierCodes = output
        End If
        Dim classCode As String = Nothing
        If ctx.ClassifierCodes.TryGetValue(treeID, classCode) Then Return classCode
        Return ""
    End Function

    ''' <summary>
    ''' Each call returns a new spec. Unknown keys are normalised to UNCLASSIFIED, so the key, the
    ''' activity and sort 6000 stay consistent with the warning row in BuildReportLines.
    ''' </summary>
    Private Shared Function Cat(ByVal key As String, ByVal stockOnly As Boolean) As LineSpec
        Dim activity As SilaCashFlowActivityCode
        Dim caption As String
        Dim sort As Integer
        Select Case key
            Case "CUSTOMERS" : activity = SilaCashFlowActivityCode.Operating : caption = "المقبوضات من العملاء والمبيعات" : sort = 2010
            Case "SUPPLIERS" : activity = SilaCashFlowActivityCode.Operating : caption = "المدفوعات للموردين والمشتريات" : sort = 2020
            Case "EXPENSES" : activity = SilaCashFlowActivityCode.Operating : caption = "مدفوعات المصروفات التشغيلية" : sort = 2030
            Case "SALARIES" : activity = SilaCashFlowActivityCode.Operating : caption = "مدفوعات الرواتب والموظفين" : sort = 2040
            Case "OTHER_OP" : activity = SilaCashFlowActivityCode.Operating : caption = "تدفقات تشغيلية أخرى" : sort = 2090
            Case "INV_OUT" : activity = SilaCashFlowActivityCode.Investing : caption = "مدفوعات لشراء أصول ثابتة وأصول طويلة الأجل" : sort = 3010
            Case "INV_IN" : activity = SilaCashFlowActivityCode.Investing : caption = "متحصلات من بيع أصول ثابتة وأصول طويلة الأجل" : sort = 3020
            Case "INV_OTHER" : activity = SilaCashFlowActivityCode.Investing : caption = "إيرادات ومصروفات استثمارية" : sort = 3030
            Case "CAPITAL" : activity = SilaCashFlowActivityCode.Financing : caption = "رأس المال والاحتياطيات" : sort = 4010
            Case "PARTNERS_IN" : activity = SilaCashFlowActivityCode.Financing : caption = "إيداعات الشركاء" : sort = 4020
            Case "PARTNERS_OUT" : activity = SilaCashFlowActivityCode.Financing : caption = "مسحوبات الشركاء" : sort = 4030
            Case "LOANS" : activity = SilaCashFlowActivityCode.Financing : caption = "القروض والالتزامات طويلة الأجل" : sort = 4040
            Case "FIN_COST" : activity = SilaCashFlowActivityCode.Financing : caption = "تكاليف وإيرادات التمويل" : sort = 4050
            Case "FX" : activity = SilaCashFlowActivityCode.ExchangeEffect : caption = "أثر تغير أسعار الصرف على النقد وما في حكمه" : sort = 5010
            Case Else : key = "UNCLASSIFIED" : activity = SilaCashFlowActivityCode.Unclassified : caption = "حركات نقدية غير مصنفة" : sort = 6000
        End Select
        Return New LineSpec With {.Activity = activity, .Key = key, .Caption = caption, .Sort = sort, .StockOnly = stockOnly}
    End Function

    ''' <summary>
    ''' Used only by the setup table, where the cash direction is unknown.
    ''' </summary>
    Private Shared Function SetupCaption(ByVal spec As LineSpec) As String
        Select Case spec.Key
            Case "INV_OUT", "INV_IN" : Return "الأصول الثابتة والأصول طويلة الأجل"
            Case "PARTNERS_IN", "PARTNERS_OUT" : Return "حسابات الشركاء"
            Case Else : Return spec.Caption
        End Select
    End Function

    ''' <summary>
    ''' Sums ma minus da on the cash accounts up to a boundary, skipping IsQaidLast rows and
    ''' inactive or out-of-branch lines, then adds legacy rollover balances. Inclusive mode takes
    ''' everything dated on or before the boundary. Exclusive mode takes rows before the boundary
    ''' plus IsQaidFirst rows dated from the boundary through upperDate. This matches
    ''' GetPeriodCashChange and LoadPeriodJournalLines, which leave the IsQaidFirst rows out.
    ''' </summary>
    Private Shared Function GetCashBalance(ByVal cashAccountIDs As List(Of Long),
                                           ByVal boundaryDate As Date,
                                           ByVal inclusive As Boolean,
                                           Optional ByVal connectionString As String = Nothing,
                                           Optional ByVal scope As SilaFinancialBranchReadScope = Nothing,
                                           Optional ByRef legacyOpeningUnavailable As Boolean = False,
                                           Optional ByVal upperDate As Date = Nothing) As Decimal
        Dim upperBound As Date
        ' Date.MinValue, which is also the value of an omitted Date argument, means no upper
        ' limit.
        If upperDate <> Date.MinValue Then
            upperBound = upperDate.Date
        Else
            upperBound = Date.MaxValue.Date
        End If
        Dim comparison = If(inclusive, "n.DocumentDate<=@BoundaryDate",
            "(n.DocumentDate<@BoundaryDate OR (n.DocumentDate>=@BoundaryDate AND n.DocumentDate<=@UpperDate AND ISNULL(n.IsQaidFirst,0)=1))")
        Dim extraParameters As List(Of SqlParameter) = Nothing
        Dim branchFilter = BuildBranchFilterText(scope, "q.BranchID", "@fsCashBalance", extraParameters)
        Dim sql = "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS CashBalance " &
            "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
            "WHERE q.TreeID IN (" & NumericList(cashAccountIDs) & ") AND " & comparison & " " &
            "AND ISNULL(n.IsQaidLast,0)<>1 " & ActiveJournalFilter("q", "n") & branchFilter
        ' SUM over no rows gives NULL, which SafeDecimal turns into 0.
        Dim ongoing = ExecuteAccountingDecimal(
            If(String.IsNullOrWhiteSpace(connectionString), GetConnectionString(), connectionString), sql,
            CombineParameters(New SqlParameter() {
                New SqlParameter("@BoundaryDate", SqlDbType.Date) With {.Value = boundaryDate},
                New SqlParameter("@UpperDate", SqlDbType.Date) With {.Value = upperBound}
            }, extraParameters))
        Return ongoing + GetLegacyOpeningCashBalance(cashAccountIDs, boundaryDate,
            If(String.IsNullOrWhiteSpace(connectionString), GetConnectionString(), connectionString),
            scope, legacyOpeningUnavailable)
    End Function

    ''' <summary>
    ''' Reads the balances stored for the cash accounts in the latest completed legacy-mode rollover
    ''' that starts on or before the boundary and has no OpeningQaidID. It first checks that both
    ''' rollover tables and the OpeningModeCode column exist, and returns 0 if not. For a
    ''' branch-scoped read, any nonzero total or any error sets unavailable and returns 0. Without a
    ''' branch scope, errors simply return 0.
    ''' </summary>
    Private Shared Function GetLegacyOpeningCashBalance(ByVal cashAccountIDs As List(Of Long),
                                                        ByVal boundaryDate As Date,
                                                        ByVal connectionString As String,
                                                        Optional ByVal scope As SilaFinancialBranchReadScope = Nothing,
                                                        Optional ByRef unavailable As Boolean = False) As Decimal
        ' Returns before any SQL is built, so an empty list never produces an empty IN clause.
        If cashAccountIDs Is Nothing OrElse cashAccountIDs.Count = 0 Then Return 0D
        If scope IsNot Nothing AndAlso scope.IsBranchScoped Then
            Try
                If ExecuteDecimalWithConnection(connectionString,
                    "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND " &
                    "OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND " &
                    "COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL THEN 1 ELSE 0 END") = 0 Then Return 0D
                Dim legacy = ExecuteDecimalWithConnection(connectionString,
                    "SELECT ISNULL(SUM(b.OpeningAmount),0) FROM dbo.TblFiscalYearRolloverBalance b " &
                    "WHERE b.RolloverID=(SELECT TOP(1) r.RolloverID FROM dbo.TblFiscalYearRollover r " &
                    "WHERE r.StatusCode=@Completed AND r.OpeningModeCode=@Legacy AND " &
                    "r.NewPeriodFromDate<=@BoundaryDate AND ISNULL(r.OpeningQaidID,0)=0 " &
                    "ORDER BY r.NewPeriodFromDate DESC,r.RolloverID DESC) AND b.TreeID IN (" &
                    NumericList(cashAccountIDs) & ")",
                    New SqlParameter("@Completed", SqlDbType.Int) With {.Value = 7},
                    New SqlParameter("@Legacy", SqlDbType.Int) With {.Value = 1},
                    New SqlParameter("@BoundaryDate", SqlDbType.Date) With {.Value = boundaryDate})
                If Math.Abs(legacy) > 0.0005D Then
                    unavailable = True
                    Return 0D
                End If
                Return legacy
            Catch
                unavailable = True
                Return 0D
            End Try
        End If
        Try
            If ExecuteDecimalWithConnection(connectionString,
                "SELECT CASE WHEN OBJECT_ID(N'dbo.TblFiscalYearRollover',N'U') IS NOT NULL AND " &
                "OBJECT_ID(N'dbo.TblFiscalYearRolloverBalance',N'U') IS NOT NULL AND " &
                "COL_LENGTH(N'dbo.TblFiscalYearRollover',N'OpeningModeCode') IS NOT NULL THEN 1 ELSE 0 END") = 0 Then Return 0D
            Return ExecuteDecimalWithConnection(connectionString,
                "SELECT ISNULL(SUM(b.OpeningAmount),0) FROM dbo.TblFiscalYearRolloverBalance b " &
                "WHERE b.RolloverID=(SELECT TOP(1) r.RolloverID FROM dbo.TblFiscalYearRollover r " &
                "WHERE r.StatusCode=@Completed AND r.OpeningModeCode=@Legacy AND " &
                "r.NewPeriodFromDate<=@BoundaryDate AND ISNULL(r.OpeningQaidID,0)=0 " &
                "ORDER BY r.NewPeriodFromDate DESC,r.RolloverID DESC) AND b.TreeID IN (" &
                NumericList(cashAccountIDs) & ")",
                New SqlParameter("@Completed", SqlDbType.Int) With {.Value = 7},
                New SqlParameter("@Legacy", SqlDbType.Int) With {.Value = 1},
                New SqlParameter("@BoundaryDate", SqlDbType.Date) With {.Value = boundaryDate})
        Catch
            Return 0D
        End Try
    End Function

    ''' <summary>
    ''' Both ends of the period are inclusive. IsQaidFirst and IsQaidLast rows are excluded,
    ''' matching the rows LoadPeriodJournalLines returns.
    ''' </summary>
    Private Shared Function GetPeriodCashChange(ByVal cashAccountIDs As List(Of Long),
                                                ByVal fromDate As Date, ByVal toDate As Date,
                                                Optional ByVal connectionString As String = Nothing,
                                                Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As Decimal
        Dim extraParameters As List(Of SqlParameter) = Nothing
        Dim branchFilter = BuildBranchFilterText(scope, "q.BranchID", "@fsCashChange", extraParameters)
        Dim sql = "SELECT SUM(ISNULL(q.ma,0)-ISNULL(q.da,0)) AS CashChange " &
            "FROM dbo.TblQaid q INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID " &
            "WHERE q.TreeID IN (" & NumericList(cashAccountIDs) & ") " &
            "AND n.DocumentDate BETWEEN @FromDate AND @ToDate " &
            "AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 " & ActiveJournalFilter("q", "n") & branchFilter
        Return ExecuteAccountingDecimal(If(String.IsNullOrWhiteSpace(connectionString), GetConnectionString(), connectionString), sql,
                       CombineParameters(New SqlParameter() {
                           New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate},
                           New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate}
                       }, extraParameters))
    End Function

    ''' <summary>
    ''' The CTE picks every QaidID that has a cash line in the period. The outer query returns all
    ''' lines of those journals, cash and counter alike, under the same date, flag, active-row and
    ''' branch filters. Ordering by date, save time, QaidID and IDNumber fixes the sequence of
    ''' detail rows and which row is first for unclassified details.
    ''' </summary>
    Private Shared Function LoadPeriodJournalLines(ByVal cashAccountIDs As List(Of Long),
                                                   ByVal fromDate As Date, ByVal toDate As Date,
                                                   Optional ByVal connectionString As String = Nothing,
                                                   Optional ByVal scope As SilaFinancialBranchReadScope = Nothing) As DataTable
        Dim extraCteParameters As List(Of SqlParameter) = Nothing
        Dim extraOuterParameters As List(Of SqlParameter) = Nothing
        ' Each copy of the filter gets its own parameter prefix, so the two sets of branch
        ' parameters do not collide in one command.
        Dim cteBranchFilter = BuildBranchFilterText(scope, "q.BranchID", "@fsCashCte", extraCteParameters)
        Dim outerBranchFilter = BuildBranchFilterText(scope, "q.BranchID", "@fsCashOuter", extraOuterParameters)
        Dim sql = SqlText(
            "WITH CashQaid AS",
            "(",
            "    SELECT DISTINCT q.QaidID",
            "      FROM dbo.TblQaid q",
            "      INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID",
            "     WHERE q.TreeID IN (" & NumericList(cashAccountIDs) & ")",
            "       AND n.DocumentDate BETWEEN @FromDate AND @ToDate",
            "       AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 " & ActiveJournalFilter("q", "n") & cteBranchFilter, ")",
            "SELECT q.IDNumber, q.QaidID, n.DocumentType, n.DocumentID,",
            If(SilaDocumentClassification.IsRestrictedSession(),
                "CASE WHEN 1=1" & SilaClassifiedStatementRows.RestrictedJournalCondition("n") & " THEN 1 ELSE 0 END AS RestrictedLine,",
                "CAST(0 AS int) AS RestrictedLine,"),
            "       ISNULL(n.DocumentNo,N'') AS DocumentNo,",
            "       ISNULL(s.SheetName,N'') AS DocumentTypeName,",
            "       n.DocumentDate, n.SaveTime,",
            "       q.TreeID, ISNULL(t.TreeNum,N'') AS TreeNum, ISNULL(t.TreeName,N'') AS TreeName,",
            "       q.TreeCostID, ISNULL(tc.TreeCostName,N'') AS TreeCostName,",
            "       ISNULL(q.ma,0) AS ma, ISNULL(q.da,0) AS da,",
            "       ISNULL(q.Note,N'') AS Note, ISNULL(q.RecNote,N'') AS RecNote,",
            "       ISNULL(n.QaidNote,N'') AS QaidNote",
            "  FROM dbo.TblQaid q",
            "  INNER JOIN dbo.TblQaidNo n ON q.QaidID=n.QaidID",
            "  INNER JOIN CashQaid cq ON q.QaidID=cq.QaidID",
            "  LEFT JOIN dbo.TblTree t ON q.TreeID=t.TreeID",
            "  LEFT JOIN dbo.TblTreeCost tc ON q.TreeCostID=tc.TreeCostID",
            "  LEFT JOIN dbo.TblSheet s ON n.DocumentType=s.SheetID",
            " WHERE n.DocumentDate BETWEEN @FromDate AND @ToDate",
            "   AND ISNULL(n.IsQaidFirst,0)<>1 AND ISNULL(n.IsQaidLast,0)<>1 " & ActiveJournalFilter("q", "n") & outerBranchFilter,
            " ORDER BY n.DocumentDate, n.SaveTime, q.QaidID, q.IDNumber")
        Return ExecuteAccountingTable(If(String.IsNullOrWhiteSpace(connectionString), GetConnectionString(), connectionString), sql,
                       CombineParameters(New SqlParameter() {
                           New SqlParameter("@FromDate", SqlDbType.Date) With {.Value = fromDate},
                           New SqlParameter("@ToDate", SqlDbType.Date) With {.Value = toDate}
                       }, extraCteParameters, extraOuterParameters))
    End Function

    ''' <summary>
    ''' Starts with " AND", so it is appended to an existing WHERE. It drops rows whose line or
    ''' header is flagged Del or DocumentWait.
    ''' </summary>
    Private Shared Function ActiveJournalFilter(ByVal lineAlias As String, ByVal headerAlias As String) As String
        Return " AND ISNULL(" & lineAlias & ".Del,0)<>1 AND ISNULL(" & lineAlias & ".DocumentWait,0)<>1 " _
            & "AND ISNULL(" & headerAlias & ".Del,0)<>1 AND ISNULL(" & headerAlias & ".DocumentWait,0)<>1 "
    End Function

    ''' <summary>
    ''' Always assigns a new list, even without a scope, so CombineParameters never receives Nothing
    ''' from here. An unscoped call adds no SQL.
    ''' </summary>
    Private Shared Function BuildBranchFilterText(ByVal scope As SilaFinancialBranchReadScope,
                                                  ByVal qualifiedColumn As String,
                                                  ByVal parameterPrefix As String,
                                                  ByRef extraParameters As List(Of SqlParameter)) As String
        extraParameters = New List(Of SqlParameter)
        If scope Is Nothing OrElse Not scope.IsBranchScoped Then Return ""
        Return scope.BuildFilter(qualifiedColumn, parameterPrefix, extraParameters)
    End Function

    ''' <summary>
    ''' Null extra lists are skipped. Parameters are combined in order: the base array first, then
    ''' each list in turn.
    ''' </summary>
    Private Shared Function CombineParameters(ByVal base() As SqlParameter,
                                              ByVal ParamArray extraLists() As List(Of SqlParameter)) As SqlParameter()
        Dim result As New List(Of SqlParameter)(base)
        If extraLists IsNot Nothing Then
            For Each list In extraLists
                If list IsNot Nothing Then result.AddRange(list)
            Next
        End If
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' Uses the row with the highest IDNumber. A missing table yields no rows and any error yields
    ''' Nothing, so callers then add no static roots or anchors.
    ''' </summary>
    Private Shared Function LoadLatestTreeStatic(ByVal connectionString As String) As DataRow
        Try
            Dim table = ExecuteTableWithConnection(connectionString,
                "IF OBJECT_ID(N'dbo.TblTreeStatic',N'U') IS NULL SELECT TOP(0) 1 AS NoStatic " &
                "ELSE SELECT TOP(1) * FROM dbo.TblTreeStatic ORDER BY IDNumber DESC")
            If table.Rows.Count = 0 Then Return Nothing
            Return table.Rows(0)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only IsAutomaticSeed uses these values, to recognise seeded rows.
    ''' </summary>
    Private Shared Function DefaultDisplayOrder(ByVal code As SilaCashFlowActivityCode) As Integer
        Select Case code
            Case SilaCashFlowActivityCode.Operating : Return 1000
            Case SilaCashFlowActivityCode.Investing : Return 2000
            Case SilaCashFlowActivityCode.Financing : Return 3000
            Case SilaCashFlowActivityCode.ExchangeEffect : Return 4000
            Case Else : Return 0
        End Select
    End Function

    Private Shared Function SubtotalCaption(ByVal code As SilaCashFlowActivityCode) As String
        Select Case code
            Case SilaCashFlowActivityCode.Operating : Return "صافي التدفقات النقدية من الأنشطة التشغيلية"
            Case SilaCashFlowActivityCode.Investing : Return "صافي التدفقات النقدية من الأنشطة الاستثمارية"
            Case SilaCashFlowActivityCode.Financing : Return "صافي التدفقات النقدية من الأنشطة التمويلية"
            Case SilaCashFlowActivityCode.ExchangeEffect : Return "أثر تغير أسعار الصرف على النقد وما في حكمه"
            Case Else : Return "صافي التدفقات"
        End Select
    End Function

    ''' <summary>
    ''' Keeps only positive values, removes duplicates and sorts them. The result is inlined into
    ''' SQL; because it is built from Long values, it contains only digits and commas. When every
    ''' value is filtered out, the result is "".
    ''' </summary>
    Private Shared Function NumericList(ByVal values As IEnumerable(Of Long)) As String
        Return String.Join(",", values.Where(Function(value) value > 0).Distinct().OrderBy(Function(value) value).Select(Function(value) value.ToString()).ToArray())
    End Function

    Private Shared Function SqlText(ParamArray lines() As String) As String
        Return String.Join(Environment.NewLine, lines)
    End Function

    ''' <summary>
    ''' During a captured read, the SQL is handed to SilaCapturedFinancialRead. Otherwise the query
    ''' runs on the open connection inside SilaClassifiedCostReadScope, with a 180-second timeout.
    ''' </summary>
    Private Shared Function ExecuteAccountingTable(ByVal connectionString As String, ByVal sql As String,
                                                   ByVal ParamArray parameters() As SqlParameter) As DataTable
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Table(connectionString, sql, parameters, True)
        End If
        Dim result As New DataTable()
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using reportAccess = SilaClassifiedCostReadScope.Enter(connection, Nothing, False)
                Using command As New SqlCommand(sql, connection)
                    command.CommandTimeout = 180
                    If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                    Using adapter As New SqlDataAdapter(command)
                        adapter.Fill(result)
                    End Using
                End Using
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Follows the same path as ExecuteAccountingTable but returns a single value; a NULL scalar
    ''' becomes 0.
    ''' </summary>
    Private Shared Function ExecuteAccountingDecimal(ByVal connectionString As String, ByVal sql As String,
                                                     ByVal ParamArray parameters() As SqlParameter) As Decimal
        If SilaCapturedFinancialRead.IsActive Then
            Return SafeDecimal(SilaCapturedFinancialRead.Scalar(connectionString, sql, parameters, True))
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using reportAccess = SilaClassifiedCostReadScope.Enter(connection, Nothing, False)
                Using command As New SqlCommand(sql, connection)
                    command.CommandTimeout = 180
                    If parameters IsNot Nothing AndAlso parameters.Length > 0 Then command.Parameters.AddRange(parameters)
                    Return SafeDecimal(command.ExecuteScalar())
                End Using
            End Using
        End Using
    End Function

    Private Shared Function ExecuteTable(ByVal sql As String,
                                         ByVal ParamArray parameters() As SqlParameter) As DataTable
        Return ExecuteTableWithConnection(GetConnectionString(), sql, parameters)
    End Function

    ''' <summary>
    ''' A plain read without the cost-read scope. SqlDataAdapter.Fill opens and closes the
    ''' connection itself.
    ''' </summary>
    Private Shared Function ExecuteTableWithConnection(ByVal connectionString As String, ByVal sql As String,
                                                       ByVal ParamArray parameters() As SqlParameter) As DataTable
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.Table(connectionString, sql, parameters, False)
        End If
        Dim result As New DataTable()
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 180
                If parameters IsNot Nothing AndAlso parameters.Length <> 0 Then command.Parameters.AddRange(parameters)
                Using adapter As New SqlDataAdapter(command)
                    adapter.Fill(result)
                End Using
            End Using
        End Using
        Return result
    End Function

    Private Shared Function ExecuteDecimal(ByVal sql As String,
                                           ByVal ParamArray parameters() As SqlParameter) As Decimal
        Return ExecuteDecimalWithConnection(GetConnectionString(), sql, parameters)
    End Function

    ''' <summary>
    ''' A plain scalar read; NULL becomes 0 through SafeDecimal.
    ''' </summary>
    Private Shared Function ExecuteDecimalWithConnection(ByVal connectionString As String, ByVal sql As String,
                                                         ByVal ParamArray parameters() As SqlParameter) As Decimal
        If SilaCapturedFinancialRead.IsActive Then
            Return SafeDecimal(SilaCapturedFinancialRead.Scalar(connectionString, sql, parameters, False))
        End If
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using command As New SqlCommand(sql, connection)
                command.CommandTimeout = 180
                If parameters IsNot Nothing AndAlso parameters.Length <> 0 Then command.Parameters.AddRange(parameters)
                Return SafeDecimal(command.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A captured read supplies its own source. Otherwise the string comes from OBJ.SQLconn, and a
    ''' missing connection or a blank string throws.
    ''' </summary>
    Private Shared Function GetConnectionString() As String
        If SilaCapturedFinancialRead.IsActive Then
            Return SilaCapturedFinancialRead.ResolveSource(Nothing)
        End If
        If OBJ Is Nothing OrElse OBJ.SQLconn Is Nothing Then
            Throw New Exception("اتصال قاعدة البيانات غير متاح.")
        End If
        Dim connectionString = If(OBJ.SQLconn.ConnectionString, "").Trim()
        If connectionString = "" Then
            Throw New Exception("نص اتصال قاعدة البيانات فارغ.")
        End If
        Return connectionString
    End Function

    ''' <summary>
    ''' Any failure yields 0. A user ID of 0 leaves EditUser at 0, which lets IsAutomaticSeed treat
    ''' the saved row as a seed.
    ''' </summary>
    Private Shared Function CurrentUserID() As Long
        Try
            Return CLng(OBJ.ToDec(User, Nothing))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Null becomes "", and values already 40 characters or longer come back unchanged.
    ''' </summary>
    Private Shared Function NormalizeTreeNumber(ByVal value As String) As String
        Return If(value, "").Trim().PadLeft(40, "0"c)
    End Function

    ''' <summary>
    ''' Rounds to three decimals with halves away from zero: 1.2345 → 1.235 and −1.2345 → −1.235.
    ''' </summary>
    Private Shared Function RoundMoney(ByVal value As Decimal) As Decimal
        Return Decimal.Round(value, 3, MidpointRounding.AwayFromZero)
    End Function

    ''' <summary>
    ''' Non-decimal values are parsed from their text in the current culture; anything unparseable
    ''' becomes 0.
    ''' </summary>
    Private Shared Function SafeDecimal(ByVal value As Object) As Decimal
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0D
        If TypeOf value Is Decimal Then Return CDec(value)
        Dim parsed As Decimal
        If Decimal.TryParse(value.ToString(), parsed) Then Return parsed
        Return 0D
    End Function

    ''' <summary>
    ''' Text that is not an integer is parsed as a decimal and converted with CLng, which rounds
    ''' halves to even: "2.5" gives 2 and "3.5" gives 4. Unparseable text gives 0.
    ''' </summary>
    Private Shared Function SafeLong(ByVal value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        If TypeOf value Is Long Then Return CLng(value)
        Dim parsedLong As Long
        If Long.TryParse(value.ToString(), parsedLong) Then Return parsedLong
        Dim parsedDecimal As Decimal
        If Decimal.TryParse(value.ToString(), parsedDecimal) Then Return CLng(parsedDecimal)
        Return 0
    End Function

    ''' <summary>
    ''' Values go through their text and Date.TryParse in the current culture. Null or unparseable
    ''' input gives Date.MinValue.
    ''' </summary>
    Private Shared Function SafeDate(ByVal value As Object) As Date
        If value Is Nothing OrElse value Is DBNull.Value Then Return Date.MinValue
        Dim parsed As Date
        If Date.TryParse(value.ToString(), parsed) Then Return parsed
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' Null and DBNull become ""; any other value is converted to text and trimmed.
    ''' </summary>
    Private Shared Function SafeText(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return value.ToString().Trim()
    End Function

    ''' <summary>
    ''' Returns the first argument that has non-whitespace text, trimmed, or "" when all are blank.
    ''' </summary>
    Private Shared Function FirstNonBlank(ByVal ParamArray values() As String) As String
        For Each value In values
            If Not String.IsNullOrWhiteSpace(value) Then Return value.Trim()
        Next
        Return ""
    End Function
End Class
