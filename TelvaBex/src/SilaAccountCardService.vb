' Loads, saves, deletes and moves account rows of dbo.TblTree for an account card screen, using
' only shared methods. Save checks each requested field against FieldTypes, normalizes it, then
' runs InsertCard or UpdateCard inside one serializable transaction and clears the account-class
' cache once that succeeds. Two paths call MoveWithin: adding a child under a parent that already
' has journal rows, and the explicit Move operation. MoveWithin repoints the movement tables from
' one TreeID to another in the caller's transaction. Rows flagged Del=1 are filtered out of every
' read and lock.
Imports System.Data.SqlClient
Imports System.Globalization

Public NotInheritable Class SilaAccountCardService
    Private Const ActiveAccount As String = "ISNULL(t.Del,0)<>1"
    Private Const MissingAccount As String = "لم يعد الحساب متاحًا."
    Private Const MissingPermission As String = "عذرًا، ليست لديك الصلاحية اللازمة لهذه العملية."
    Private Const BranchMovement As String = "نقل حركة الحساب متاح من قاعدة الشركة الرئيسية."
    ''' <summary>
    ''' Under XACT_ABORT, any failing statement rolls back the whole transaction. If
    ''' TblSilaBranchServer exists and holds the row Id=1, error 50001 stops the move before any
    ''' update runs. Seven TreeID columns across five tables are then repointed. The text ends in a
    ''' dangling ELSE, so it must be followed directly by another statement. MoveWithin appends
    ''' LegacyPartyMovementSql, which becomes the branch taken when either party table is missing.
    ''' </summary>
    Private Const MovementSql As String =
        "SET XACT_ABORT ON;" &
        "IF OBJECT_ID(N'dbo.TblSilaBranchServer',N'U') IS NOT NULL " &
        "EXEC sys.sp_executesql N'IF EXISTS(SELECT 1 FROM dbo.TblSilaBranchServer WITH (HOLDLOCK) WHERE Id=1) THROW 50001,@message,1;', " &
        "N'@message nvarchar(2048)',@message=@branchMessage; " &
        "UPDATE dbo.TblQaid SET TreeID=@to WHERE TreeID=@from;" &
        "UPDATE dbo.TblCustomerGroupTree SET TreeID=@to WHERE TreeID=@from;" &
        "UPDATE dbo.TblFatora SET TreeID=@to WHERE TreeID=@from;" &
        "UPDATE dbo.TblFatora SET TreeID_Mandob=@to WHERE TreeID_Mandob=@from;" &
        "UPDATE dbo.TblEsal SET TreeID_da=@to WHERE TreeID_da=@from;" &
        "UPDATE dbo.TblEsal SET TreeID_ma=@to WHERE TreeID_ma=@from;" &
        "UPDATE dbo.TblGarmetraAmal SET TreeID=@to WHERE TreeID=@from;" &
        "IF OBJECT_ID(N'dbo.TblParty',N'U') IS NOT NULL AND OBJECT_ID(N'dbo.TblPartyLink',N'U') IS NOT NULL " &
        "EXEC sys.sp_executesql @linkedMovement; ELSE "
    ''' <summary>
    ''' Moves the customer and supplier links of a non-deleted party only when no other non-deleted
    ''' party already points at the target. A target account therefore never gains a second party in
    ''' the same role.
    ''' </summary>
    Private Const LegacyPartyMovementSql As String =
        "IF OBJECT_ID(N'dbo.TblParty',N'U') IS NOT NULL " &
        "EXEC sys.sp_executesql " &
        "N'UPDATE p SET CustomerTreeID=@to " &
        "FROM dbo.TblParty p " &
        "WHERE p.CustomerTreeID=@from AND p.Del=0 " &
        "AND NOT EXISTS(SELECT 1 FROM dbo.TblParty x WHERE x.CustomerTreeID=@to AND x.Del=0);" &
        "UPDATE p SET SupplierTreeID=@to " &
        "FROM dbo.TblParty p " &
        "WHERE p.SupplierTreeID=@from AND p.Del=0 " &
        "AND NOT EXISTS(SELECT 1 FROM dbo.TblParty x WHERE x.SupplierTreeID=@to AND x.Del=0);', " &
        "N'@from bigint,@to bigint',@from=@from,@to=@to;"
    ''' <summary>
    ''' Lists every column a save request may set, with the SqlDbType it is bound as. Keys compare
    ''' case-insensitively. SaveCore rejects any key not listed, and AddFields reads parameter types
    ''' from the same map. The column names spliced into the INSERT and UPDATE text therefore always
    ''' pass this list first.
    ''' </summary>
    Private Shared ReadOnly FieldTypes As New Dictionary(Of String, SqlDbType)(StringComparer.OrdinalIgnoreCase) From {
        {"TreeName", SqlDbType.NVarChar}, {"TreeType", SqlDbType.NVarChar},
        {"TreeGroup", SqlDbType.NVarChar}, {"TreeNote", SqlDbType.NVarChar},
        {"ContCode", SqlDbType.NVarChar}, {"MobileNo", SqlDbType.NVarChar},
        {"HideTree", SqlDbType.BigInt}, {"TreeAddress", SqlDbType.NVarChar},
        {"TreeDetails", SqlDbType.NVarChar},
        {"MelsavelFirstMa", SqlDbType.[Decimal]}, {"MelsavelFirstDa", SqlDbType.[Decimal]},
        {"TreeCurrID", SqlDbType.BigInt}, {"TreeLocation", SqlDbType.NVarChar},
        {"TreeCity", SqlDbType.NVarChar}, {"TreeNat", SqlDbType.NVarChar},
        {"TreeIdType", SqlDbType.NVarChar}, {"TreeIdNumber", SqlDbType.NVarChar},
        {"CarEngine", SqlDbType.NVarChar}, {"CarMoreInfo", SqlDbType.NVarChar},
        {"CarCountry", SqlDbType.NVarChar}, {"CarColor", SqlDbType.NVarChar},
        {"CarIDNo", SqlDbType.NVarChar}, {"CarYearMade", SqlDbType.[Date]},
        {"CarMeter", SqlDbType.NVarChar}, {"CarName", SqlDbType.NVarChar},
        {"EmpMoratab", SqlDbType.[Decimal]}, {"EmpHouresPlusMoratab", SqlDbType.[Decimal]},
        {"EmpHouresMoratab", SqlDbType.[Decimal]}, {"EmpHoures", SqlDbType.[Decimal]},
        {"EmpBank", SqlDbType.NVarChar}, {"EmpBankNo", SqlDbType.NVarChar},
        {"EmpNickName", SqlDbType.NVarChar}, {"EmpDepart", SqlDbType.NVarChar},
        {"EmpBioID", SqlDbType.NVarChar}, {"EmpDateStart", SqlDbType.[Date]},
        {"EmpNote", SqlDbType.NVarChar}, {"EmpPayrollGroup", SqlDbType.NVarChar},
        {"EmpPayrollActive", SqlDbType.Int}, {"EmpIdNo", SqlDbType.NVarChar},
        {"TreeCostID", SqlDbType.BigInt}, {"IsMa", SqlDbType.BigInt},
        {"IsDa", SqlDbType.BigInt}, {"ChShowInAllTreeCost", SqlDbType.Int},
        {"ShiftSettlementTreeID", SqlDbType.BigInt},
        {"AccountClass", SqlDbType.NVarChar}, {"AccountClassManual", SqlDbType.Bit}}

    ''' <summary>
    ''' The private constructor stops instances from being created; every member is Shared.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function LoadList(connectionString As String,
                                    request As VelratoAccountCardListRequest) As DataTable
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        If request.ParentID < 0 OrElse request.TreeCostID < 0 OrElse
           request.ChartType < 0 OrElse request.ChartType > 2 Then
            Throw New ArgumentException("نطاق عرض الحسابات غير صالح.")
        End If
        Dim top = If(request.ParentID > 0 AndAlso Not request.ShowAll, "TOP (200) ", "")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Dim branchPredicate = If(request.ParentID > 0,
                " AND " & SilaAccountCardMembership.ListPredicate(connection, Nothing, request.ChartType), "")
            ' Rows whose trimmed TreeNum converts to a number sort first, by numeric value, and
            ' other rows follow. Ties fall back to the text and then the id. For example, "10",
            ' "9" and "A1" come back as 9, 10, A1. Hidden rows need @includeHidden. A nonzero cost
            ' filter also admits rows flagged ChShowInAllTreeCost.
            Dim sql =
                "SELECT " & top & "t.TreeID,t.TreeParentID,t.TreeNum,t.TreeNumDoted,t.TreeName,t.TreeType," &
                "t.TreeGroup,t.TreeLevel,t.TreeCostID,c.TreeCostName,t.MobileNo,t.TreeNote,t.IsMa,t.IsDa," &
                "t.TreeCurrID,t.HideTree,t.TreeCity,t.TreeAddress,t.SaveDate,t.EmpDepart " &
                "FROM dbo.TblTree t LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=t.TreeCostID " &
                "CROSS APPLY (VALUES(TRY_CONVERT(decimal(38,0),LTRIM(RTRIM(t.TreeNum))))) n(NumberValue) " &
                "WHERE ISNULL(t.Del,0)<>1" & branchPredicate &
                " AND (@includeHidden=1 OR t.HideTree=0) AND (@costID=0 OR t.TreeCostID=@costID OR t.ChShowInAllTreeCost=1) " &
                "AND (@search=N'' OR CHARINDEX(@search,t.TreeNum)>0 OR CHARINDEX(@search,t.TreeNumDoted)>0 OR " &
                "CHARINDEX(@search,t.TreeName)>0) " &
                "ORDER BY CASE WHEN n.NumberValue IS NULL THEN 1 ELSE 0 END,n.NumberValue,t.TreeNum,t.TreeID"
            Using command As New SqlCommand(sql, connection)
                command.Parameters.Add("@parentID", SqlDbType.BigInt).Value = request.ParentID
                command.Parameters.Add("@includeHidden", SqlDbType.Bit).Value = request.IncludeHidden
                command.Parameters.Add("@costID", SqlDbType.BigInt).Value = request.TreeCostID
                ' Size -1 binds nvarchar(max). A null search becomes empty after Trim, as does
                ' whitespace-only text, and the @search=N'' test then matches every row.
                command.Parameters.Add("@search", SqlDbType.NVarChar, -1).Value =
                    If(request.SearchText, String.Empty).Trim()
                Return ReadTable(command)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive id, and when the row is deleted or is hidden while
    ''' includeHidden is off. The connection is never opened here; SqlDataAdapter.Fill opens and
    ''' closes it.
    ''' </summary>
    Public Shared Function LoadAccount(connectionString As String, treeID As Long,
                                       Optional includeHidden As Boolean = False) As DataRow
        If treeID <= 0 Then Return Nothing
        Using connection As New SqlConnection(connectionString)
            Using command As New SqlCommand(
                "SELECT t.*,c.TreeCostName FROM dbo.TblTree t " &
                "LEFT JOIN dbo.TblTreeCost c ON c.TreeCostID=t.TreeCostID " &
                "WHERE t.TreeID=@id AND ISNULL(t.Del,0)<>1 AND (@includeHidden=1 OR t.HideTree=0)", connection)
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = treeID
                command.Parameters.Add("@includeHidden", SqlDbType.Bit).Value = includeHidden
                Dim table = ReadTable(command)
                ' Columns.Remove throws if the column is absent, so the loaded table must contain
                ' TreeMelsavel. The caller never receives that column.
                table.Columns.Remove("TreeMelsavel")
                Return If(table.Rows.Count = 0, Nothing, table.Rows(0))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Public entry that does not collect statistics; the round-trip count goes to a discarded
    ''' local.
    ''' </summary>
    Public Shared Function Save(connectionString As String, request As VelratoAccountCardSaveRequest) As Long
        Dim ignored As Long = Nothing
        Return SaveCore(connectionString, request, False, ignored)
    End Function

    ''' <summary>
    ''' Same as Save, but also reports the ServerRoundtrips statistic for the connection that did
    ''' the work.
    ''' </summary>
    Friend Shared Function SaveMeasured(connectionString As String,
                                        request As VelratoAccountCardSaveRequest,
                                        ByRef serverRoundtrips As Long) As Long
        Return SaveCore(connectionString, request, True, serverRoundtrips)
    End Function

    ''' <summary>
    ''' Validation and normalization run before any connection opens. Insert or update then runs in
    ''' a single serializable transaction, and the class cache is cleared only after the commit has
    ''' returned.
    ''' </summary>
    Private Shared Function SaveCore(connectionString As String,
                                     request As VelratoAccountCardSaveRequest,
                                     measure As Boolean,
                                     ByRef serverRoundtrips As Long) As Long
        If request Is Nothing Then Throw New ArgumentNullException(NameOf(request))
        ' TreeID 0 means add; any positive TreeID edits that account.
        If request.TreeID < 0 OrElse request.ParentID < 0 Then Throw New ArgumentException("معرّف الحساب غير صالح.")
        Dim isAdd = request.TreeID = 0
        ' The permission flag checked depends on the mode: CanCreate for an add, CanEdit for an
        ' edit.
        If Not If(isAdd, request.CanCreate, request.CanEdit) Then Throw New UnauthorizedAccessException(MissingPermission)
        Dim fields As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim treeID As Long
        For Each field In request.Values
            Dim fieldType As SqlDbType
            ' An unknown key aborts the whole save before anything reaches the database.
            If Not FieldTypes.TryGetValue(field.Key, fieldType) Then Throw New ArgumentException("طلب الحفظ يتضمن حقلًا خارج بيانات البطاقة.")
            ' Add throws when two request keys differ only by case, because fields compares keys
            ' case-insensitively.
            fields.Add(field.Key, NormalizeField(field.Key, fieldType, field.Value))
        Next
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Statistics are switched on after Open, so the reported round trips cover only the
            ' transaction and its commands.
            If measure Then connection.StatisticsEnabled = True
            ' An exception other than the one caught below leaves the transaction uncommitted, and
            ' disposing it rolls everything back.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                Try
                    If isAdd Then
                        treeID = InsertCard(connection, transaction, request, fields)
                    Else
                        UpdateCard(connection, transaction, request, fields)
                        treeID = request.TreeID
                    End If
                    transaction.Commit()
                Catch ex As SqlException When isAdd AndAlso ex.Number = 1205
                    Throw New InvalidOperationException("تزامن إنشاء الحساب مع عملية أخرى. أعد المحاولة.", ex)
                End Try
            End Using
            If measure Then
                ' RetrieveStatistics returns a dictionary of counters; only ServerRoundtrips is
                ' read, converted to Long.
                serverRoundtrips = Convert.ToInt64(connection.RetrieveStatistics()("ServerRoundtrips"),
                    CultureInfo.InvariantCulture)
            End If
        End Using
        SilaAccountClassService.ClearCache()
        Return treeID
    End Function

    ''' <summary>
    ''' The permission check comes before the id check. VelratoTreeDeletionService returns a
    ''' non-blank reason when it refuses, and that text becomes the exception message. The cache is
    ''' cleared only after a delete succeeds.
    ''' </summary>
    Public Shared Sub Delete(connectionString As String, treeID As Long, canDelete As Boolean)
        If Not canDelete Then Throw New UnauthorizedAccessException(MissingPermission)
        If treeID <= 0 Then Throw New ArgumentException(MissingAccount)
        Dim reason = VelratoTreeDeletionService.DeleteUnusedAccount(connectionString, treeID)
        If Not String.IsNullOrWhiteSpace(reason) Then Throw New InvalidOperationException(reason)
        SilaAccountClassService.ClearCache()
    End Sub

    Public Shared Sub Move(connectionString As String, fromTreeID As Long,
                           toTreeID As Long, canMove As Boolean)
        If Not canMove Then Throw New UnauthorizedAccessException(MissingPermission)
        If fromTreeID <= 0 OrElse toTreeID <= 0 Then Throw New ArgumentException(MissingAccount)
        ' Rejecting equal ids here also lets the locked count below mean two distinct accounts.
        If fromTreeID = toTreeID Then Throw New ArgumentException("اختر حسابًا آخر لاستقبال الحركة.")
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' UPDLOCK,HOLDLOCK keep both rows locked until commit, so neither can be deleted
                ' while the movements are repointed. A count other than 2 means one of them is
                ' missing or deleted.
                Using command As New SqlCommand(
                    "SELECT COUNT(*) FROM dbo.TblTree t WITH (UPDLOCK,HOLDLOCK) " &
                    "WHERE t.TreeID IN (@from,@to) AND ISNULL(t.Del,0)<>1", connection, transaction)
                    command.Parameters.Add("@from", SqlDbType.BigInt).Value = fromTreeID
                    command.Parameters.Add("@to", SqlDbType.BigInt).Value = toTreeID
                    If CInt(command.ExecuteScalar()) <> 2 Then Throw New InvalidOperationException(MissingAccount)
                End Using
                MoveWithin(connection, transaction, fromTreeID, toTreeID)
                transaction.Commit()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Takes a per-parent application lock, then reads and locks the parent: its level, its number,
    ''' and whether TblQaid holds rows for it. It then picks the next free number and inserts the
    ''' row. Last, it repoints the parent's movements to the new child. For a root account (ParentID
    ''' 0) no parent is read, the level stays 0, and the lock name ends in ".0", so all root inserts
    ''' queue behind one another.
    ''' </summary>
    Private Shared Function InsertCard(connection As SqlConnection,
                                       transaction As SqlTransaction,
                                       request As VelratoAccountCardSaveRequest,
                                       fields As Dictionary(Of String, Object)) As Long
        Dim hasParent = request.ParentID > 0
        Dim level = 0
        Dim parentNumber As String = ""
        Dim hasMovements = False
        Dim numbering As SilaTreeNumbering.Result

        Using command As New SqlCommand(
            If(hasParent,
                "SET DEADLOCK_PRIORITY LOW; DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@resource," &
                "@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=5000; " &
                "IF @r<0 THROW 50001,N'هذا الفرع قيد التعديل. أعد المحاولة.',1; " &
                "SELECT t.TreeLevel,t.TreeNum,CONVERT(bit,CASE WHEN EXISTS" &
                " (SELECT 1 FROM dbo.TblQaid WITH (UPDLOCK,HOLDLOCK) WHERE TreeID=@parentID) THEN 1 ELSE 0 END) " &
                "FROM dbo.TblTree t WITH (UPDLOCK,HOLDLOCK) WHERE t.TreeID=@parentID AND ISNULL(t.Del,0)<>1",
                "SET DEADLOCK_PRIORITY LOW; DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource=@resource," &
                "@LockMode=N'Exclusive',@LockOwner=N'Transaction',@LockTimeout=5000; " &
                "IF @r<0 THROW 50001,N'هذا الفرع قيد التعديل. أعد المحاولة.',1; "),
            connection, transaction)
            command.Parameters.Add("@resource", SqlDbType.NVarChar, 255).Value =
                "Sila.TreeNum." & request.ParentID.ToString(CultureInfo.InvariantCulture)
            If hasParent Then
                command.Parameters.Add("@parentID", SqlDbType.BigInt).Value = request.ParentID
                Using reader = command.ExecuteReader()
                    If Not reader.Read() Then Throw New InvalidOperationException(MissingAccount)
                    ' A parent at TreeLevel 3 yields a child at level 4; a null level reads as 0,
                    ' giving 1.
                    level = CInt(NumberValue(reader.Item(0))) + 1
                    parentNumber = TextValue(reader.Item(1))
                    hasMovements = reader.GetBoolean(2)
                End Using
            Else
                command.ExecuteNonQuery()
            End If
        End Using
        If hasParent Then
            ' A parent at level 9 would produce level 10, which is refused, so level 9 accounts
            ' cannot receive children.
            If level < 1 OrElse level > 9 Then Throw New InvalidOperationException("لا يمكن إضافة فرع بعد المستوى الأقصى للحساب.")
            If String.IsNullOrWhiteSpace(parentNumber) Then Throw New InvalidOperationException("رقم الحساب الأب غير صالح.")
            ' A parent with TblQaid rows can gain a child only when the caller agrees to move
            ' those rows to the new account.
            If hasMovements AndAlso Not request.MoveParentMovement Then Throw New InvalidOperationException("توجد حركة للحساب الأب. أكّد نقلها إلى الحساب الفرعي قبل الإضافة.")
        End If
        ' Passing Nothing as the current row puts SetDefaults in add mode, where the add-only
        ' defaults are filled in.
        SetDefaults(fields, Nothing, request.DefaultCurrencyID)
        numbering = SilaTreeNumbering.ComputeNextFreeNumber(connection, transaction, request.ParentID, parentNumber)
        SilaTreeRenumberService.RequireCompatibleNumber(numbering.TreeNum)

        Using command As New SqlCommand("", connection, transaction)
            ' Parameters are bound before the text exists, because the column list and the @fieldN
            ' names come from the pairs AddFields returns.
            Dim pairs = AddFields(command, fields)
            command.CommandText =
                "SET XACT_ABORT ON; " &
                "IF EXISTS(SELECT 1 FROM dbo.TblTree WITH (UPDLOCK,HOLDLOCK) " &
                "WHERE ISNULL(Del,0)<>1 AND TRY_CONVERT(decimal(38,0),LTRIM(RTRIM(TreeNum)))=CONVERT(decimal(38,0),@number)) " &
                "THROW 50001,N'يوجد حساب آخر يستعمل القيمة الرقمية المقترحة.',1;" &
                "INSERT dbo.TblTree(TreeParentID,TreeLevel,TreeNum,TreeNumDoted,SaveUser,SaveDate,SaveTime," &
                String.Join(",", pairs.Select(Function([field]) [field].Key)) &
                ") VALUES(@parentID,@level,@number,@doted,@user,@date,@time," &
                String.Join(",", pairs.Select(Function([field]) [field].Value)) &
                "); SELECT CONVERT(bigint,SCOPE_IDENTITY());"
            command.Parameters.Add("@parentID", SqlDbType.BigInt).Value = request.ParentID
            command.Parameters.Add("@level", SqlDbType.Int).Value = level
            command.Parameters.Add("@number", SqlDbType.NVarChar, 38).Value = numbering.TreeNum
            command.Parameters.Add("@doted", SqlDbType.NVarChar, 39).Value = numbering.TreeNumDoted
            AddStamp(command, request)
            ' SCOPE_IDENTITY returns the identity from this batch. NumberValue turns a NULL result
            ' into 0, which the next line rejects.
            Dim treeID = NumberValue(command.ExecuteScalar())
            If treeID <= 0 Then Throw New InvalidOperationException("تعذر تأكيد معرّف الحساب المحفوظ.")
            ' Movements move only after the insert, so the new row already exists as the target.
            If hasMovements Then MoveWithin(connection, transaction, request.ParentID, treeID)
            Return treeID
        End Using
    End Function

    ''' <summary>
    ''' Reads the current row under update locks. When a list scope is given, the row must also
    ''' match that list's filters, or the missing-account error is raised. Only the fields that
    ''' actually differ are written.
    ''' </summary>
    Private Shared Sub UpdateCard(connection As SqlConnection,
                                  transaction As SqlTransaction,
                                  request As VelratoAccountCardSaveRequest,
                                  fields As Dictionary(Of String, Object))
        Dim current = ReadCardForUpdate(connection, transaction, request.TreeID, request.CardListScope)
        Dim level = NumberValue(current("TreeLevel"))
        If level < 0 OrElse level > 9 Then Throw New InvalidOperationException("مستوى الحساب خارج النطاق المسموح.")
        SetDefaults(fields, current, request.DefaultCurrencyID)

        ' Computed before unchanged fields are dropped, so it reflects the request against the
        ' stored row.
        Dim hideChanged = fields.ContainsKey("HideTree") AndAlso
                          NumberValue(fields("HideTree")) <> NumberValue(current("HideTree"))
        For Each field In fields.Keys.ToArray()
            ' Equals compares the boxed values. A Long 1 from NormalizeField matches a bigint 1
            ' read from the row, but an Int32 never equals an Int64, so a type mismatch keeps the
            ' field and rewrites it.
            If current.Table.Columns.Contains(field) AndAlso Equals(current(field), fields(field)) Then
                fields.Remove(field)
            End If
        Next
        ' When nothing differs, no UPDATE runs and the edit stamp is left as it was.
        If fields.Count > 0 Then
            Using command As New SqlCommand("", connection, transaction)
                Dim pairs = AddFields(command, fields)
                command.CommandText =
                    "UPDATE dbo.TblTree SET " & String.Join(",", pairs.Select(Function([field]) [field].Key & "=" & [field].Value)) &
                    ",EditUser=@user,EditDate=@date,EditTime=@time WHERE TreeID=@id;"
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = request.TreeID
                AddStamp(command, request)
                command.ExecuteNonQuery()
            End Using
            ' hideChanged can only be true when HideTree differed, so that key survived the
            ' pruning above and fields("HideTree") exists on the next lines.
            If hideChanged Then
                ' Picks descendants through the ViewTree column TreeID_<level+1>; for example, an
                ' account at level 2 uses TreeID_3. Only rows other than the account whose
                ' HideTree is null or different are updated.
                Dim descendantLevel = "TreeID_" & (level + 1).ToString(CultureInfo.InvariantCulture)
                Dim sql = "UPDATE t SET HideTree=@hide " & _
                          "FROM dbo.TblTree t WHERE t.TreeID<>@id AND ISNULL(t.Del,0)<>1 " & _
                          "AND EXISTS(SELECT 1 FROM dbo.ViewTree v WHERE v.TreeID=t.TreeID AND v." & _
                          descendantLevel & "=@id) AND (t.HideTree IS NULL OR t.HideTree<>@hide)"
                Using command As New SqlCommand(sql, connection, transaction)
                    command.Parameters.Add("@id", SqlDbType.BigInt).Value = request.TreeID
                    command.Parameters.Add("@hide", SqlDbType.BigInt).Value = fields("HideTree")
                    command.ExecuteNonQuery()
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works in two modes: current is Nothing for an add and holds the stored row for an edit. Name
    ''' and type are required in both modes, read from the request first and then from the row.
    ''' Currency and contact-code defaults apply on an add, or on an edit only when the request
    ''' sends that field blank or zero.
    ''' </summary>
    Private Shared Sub SetDefaults(fields As Dictionary(Of String, Object), current As DataRow, defaultCurrency As Long)
        If String.IsNullOrWhiteSpace(TextValue(SavedOrCurrent(fields, current, "TreeName"))) Then
            Throw New ArgumentException("اسم الحساب مطلوب.")
        End If
        If String.IsNullOrWhiteSpace(TextValue(SavedOrCurrent(fields, current, "TreeType"))) Then
            Throw New ArgumentException("نوع الحساب مطلوب.")
        End If
        If current Is Nothing OrElse fields.ContainsKey("TreeCurrID") Then
            If NumberValue(SavedOrCurrent(fields, current, "TreeCurrID")) = 0 Then
                fields("TreeCurrID") = defaultCurrency
            End If
        End If
        If current Is Nothing OrElse fields.ContainsKey("ContCode") Then
            If TextValue(SavedOrCurrent(fields, current, "ContCode")).Trim() = "" Then
                ' An empty or whitespace ContCode is replaced by this fixed default code.
                fields("ContCode") = "+218"
            End If
        End If
        ' Only a new account gets HideTree 0 and both IsDa and IsMa set to 1 when the request
        ' leaves them out.
        If current Is Nothing Then
            If Not fields.ContainsKey("HideTree") Then fields("HideTree") = 0L
            If Not fields.ContainsKey("IsDa") Then fields("IsDa") = 1L
            If Not fields.ContainsKey("IsMa") Then fields("IsMa") = 1L
        End If
        ' An account cannot end up with both flags at 0. For example, an edit sending IsMa=0 while
        ' the stored IsDa is 0 sets both to 1.
        If fields.ContainsKey("IsMa") OrElse fields.ContainsKey("IsDa") Then
            If NumberValue(SavedOrCurrent(fields, current, "IsMa")) = 0 AndAlso
               NumberValue(SavedOrCurrent(fields, current, "IsDa")) = 0 Then
                fields("IsMa") = 1L
                fields("IsDa") = 1L
            End If
        End If
    End Sub

    ''' <summary>
    ''' A request value wins, even DBNull. Otherwise the stored value is used, or Nothing when
    ''' adding. Indexing the row by a key that is not a column throws.
    ''' </summary>
    Private Shared Function SavedOrCurrent(fields As Dictionary(Of String, Object),
                                           current As DataRow, key As String) As Object
        Dim value As Object = Nothing
        If fields.TryGetValue(key, value) Then Return value
        Return If(current Is Nothing, Nothing, current(key))
    End Function

    Private Shared Function NormalizeField(name As String,
                                           fieldType As SqlDbType,
                                           value As Object) As Object
        ' HideTree is handled before the null check, so null becomes 0L and any nonzero value
        ' becomes 1L.
        If String.Equals(name, "HideTree", StringComparison.OrdinalIgnoreCase) Then
            Return CType(If(NumberValue(value) <> 0, 1, 0), Long)
        End If
        If value Is Nothing OrElse value Is DBNull.Value Then Return DBNull.Value
        Select Case fieldType
            Case SqlDbType.NVarChar
                ' Only TreeName and TreeType are trimmed; other text keeps its surrounding spaces.
                Return If(name.Equals("TreeName", StringComparison.OrdinalIgnoreCase) OrElse
                          name.Equals("TreeType", StringComparison.OrdinalIgnoreCase),
                          TextValue(value).Trim(), TextValue(value))
            Case SqlDbType.BigInt
                Return NumberValue(value)
            Case SqlDbType.Int
                ' CInt throws for values outside the Int32 range.
                Return CInt(NumberValue(value))
            Case SqlDbType.Bit
                Return NumberValue(value) <> 0
            Case SqlDbType.[Date]
                ' Text input is parsed with the current culture, so dates and decimals follow the
                ' user's locale. Dates are cut to midnight.
                Return Convert.ToDateTime(value, CultureInfo.CurrentCulture).Date
            Case SqlDbType.[Decimal]
                Return Convert.ToDecimal(value, CultureInfo.CurrentCulture)
            Case Else
                Throw New ArgumentException("نوع الحقل غير مدعوم.")
        End Select
    End Function

    Private Shared Function AddFields(command As SqlCommand,
                                      fields As Dictionary(Of String, Object)) As List(Of KeyValuePair(Of String, String))
        Dim result As New List(Of KeyValuePair(Of String, String))
        For Each field In fields
            Dim parameterName = "@field" & result.Count.ToString(CultureInfo.InvariantCulture)
            Dim parameter = command.Parameters.Add(parameterName, FieldTypes(field.Key))
            parameter.Value = field.Value
            ' Size -1 binds text as nvarchar(max).
            If parameter.SqlDbType = SqlDbType.NVarChar Then parameter.Size = -1
            If parameter.SqlDbType = SqlDbType.Decimal Then
                parameter.Precision = CByte(18)
                parameter.Scale = CByte(3)
            End If
            result.Add(New KeyValuePair(Of String, String)("[" & field.Key & "]", parameterName))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Splits EditAt into separate date and time parameters. The insert fills SaveUser, SaveDate
    ''' and SaveTime from them, and the update fills the Edit columns.
    ''' </summary>
    Private Shared Sub AddStamp(command As SqlCommand, request As VelratoAccountCardSaveRequest)
        command.Parameters.Add("@user", SqlDbType.BigInt).Value = request.EditUser
        command.Parameters.Add("@date", SqlDbType.[Date]).Value = request.EditAt.Date
        command.Parameters.Add("@time", SqlDbType.Time).Value = request.EditAt.TimeOfDay
    End Sub

    Private Shared Function ReadCardForUpdate(connection As SqlConnection,
                                              transaction As SqlTransaction,
                                              id As Long,
                                              Optional listScope As VelratoAccountCardListRequest = Nothing) As DataRow
        ' UPDLOCK,HOLDLOCK keep the row locked until the serializable transaction ends, so no
        ' concurrent save can change it between the read and the UPDATE.
        Dim query = "SELECT t.* FROM dbo.TblTree t WITH (UPDLOCK,HOLDLOCK) WHERE t.TreeID=@id AND ISNULL(t.Del,0)<>1"
        If listScope IsNot Nothing AndAlso listScope.ParentID > 0 Then
            ' The membership predicate gets the open transaction so its lookup runs inside the
            ' same unit of work.
            query &= " AND " & SilaAccountCardMembership.ListPredicate(connection, transaction, listScope.ChartType) &
                     " AND (@includeHidden=1 OR t.HideTree=0) AND (@costID=0 OR t.TreeCostID=@costID OR t.ChShowInAllTreeCost=1)"
        End If
        Using command As New SqlCommand(query, connection, transaction)
            command.Parameters.Add("@id", SqlDbType.BigInt).Value = id
            If listScope IsNot Nothing AndAlso listScope.ParentID > 0 Then
                command.Parameters.Add("@parentID", SqlDbType.BigInt).Value = listScope.ParentID
                command.Parameters.Add("@includeHidden", SqlDbType.Bit).Value = listScope.IncludeHidden
                command.Parameters.Add("@costID", SqlDbType.BigInt).Value = listScope.TreeCostID
            End If
            Dim table = ReadTable(command)
            ' Exactly one row must match; zero means the account is missing, deleted or outside
            ' the given list scope.
            If table.Rows.Count <> 1 Then Throw New InvalidOperationException(MissingAccount)
            Return table.Rows(0)
        End Using
    End Function

    ''' <summary>
    ''' When the connection is closed, Fill opens and closes it; when it is open, as inside a
    ''' transaction, it stays open.
    ''' </summary>
    Private Shared Function ReadTable(command As SqlCommand) As DataTable
        Dim result As New DataTable()
        Using adapter As New SqlDataAdapter(command)
            adapter.Fill(result)
        End Using
        Return result
    End Function

    Private Shared Sub MoveWithin(connection As SqlConnection,
                                  transaction As SqlTransaction,
                                  fromTreeID As Long,
                                  toTreeID As Long)
        ' The two texts are concatenated so the dangling ELSE in MovementSql takes the legacy
        ' party branch.
        Using command As New SqlCommand(MovementSql & LegacyPartyMovementSql, connection, transaction)
            command.Parameters.Add("@from", SqlDbType.BigInt).Value = fromTreeID
            command.Parameters.Add("@to", SqlDbType.BigInt).Value = toTreeID
            command.Parameters.Add("@branchMessage", SqlDbType.NVarChar, 2048).Value = BranchMovement
            ' The statement text from VelratoPartyLinkService runs through sp_executesql only when
            ' both TblParty and TblPartyLink exist.
            command.Parameters.Add("@linkedMovement", SqlDbType.NVarChar, -1).Value = _
                VelratoPartyLinkService.MoveLeafSql(fromTreeID, toTreeID)
            ' A 60-second timeout leaves room for the UPDATE statements across the movement
            ' tables.
            command.CommandTimeout = 60
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Null and DBNull read as 0, which lets missing levels, flags and ids compare as zero.
    ''' Non-numeric text throws.
    ''' </summary>
    Private Shared Function NumberValue(value As Object) As Long
        If value Is Nothing OrElse value Is DBNull.Value Then Return 0
        Return Convert.ToInt64(value, CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Null and DBNull become an empty string, so callers can Trim or test for blanks without a
    ''' null check.
    ''' </summary>
    Private Shared Function TextValue(value As Object) As String
        Return If(value Is Nothing OrElse value Is DBNull.Value,
                  String.Empty, Convert.ToString(value, CultureInfo.CurrentCulture))
    End Function
End Class
