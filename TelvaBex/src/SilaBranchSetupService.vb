' Sets up a non-main branch in two steps. Propose reads the branch row, its default cost center
' and store, the document templates visible to the main branch, and the security groups, and
' returns an editable SetupPlan. Execute takes that plan after the user has changed its Include
' flags, names and prefixes. Inside one serializable transaction guarded by an application lock,
' it creates or reuses the cost center and store, clones the chosen roles and books, and links
' roles to shared books. Users are created only after the commit, each saved on its own, so a user
' failure is recorded in Problems without undoing roles or books.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Windows.Forms
Imports DevExpress.XtraEditors

''' <summary>S-C492 — تهيئة فرع ثانٍ: خط دفاتر طبيعي + مراكز/مخازن + أدوار + مستخدمون،
''' بعقود S-C487/§13/bindings — لا تركيب OBJ.Save_* ولا مساس بالفرع الرئيسي.</summary>
Public NotInheritable Class SilaBranchSetupService

    ''' <summary>
    ''' Private constructor: the class exposes only Shared members and nested plan and result types,
    ''' so it is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>بادئة عرض خط فرع (S-C490) — حتى ٨ خانات أبجدية رقمية لا شرطة؛ وإلا «B»+رقمه.</summary>
    Public Shared Function BranchPrefixCode(branchNo As String, branchId As Long) As String
        ' A null branch number becomes empty, which falls through to the fallback below.
        Dim b = (If(branchNo, "")).Trim()
        ' The branch number is used as it stands only when it has 1–8 characters, ValidatePrefix
        ' returns no message for it (the same test Execute applies), and it has no hyphen. For
        ' example, " 12 " gives "12".
        If b.Length > 0 AndAlso b.Length <= 8 AndAlso
           VelratoDocumentNumbering.ValidatePrefix(b) = "" AndAlso Not b.Contains("-") Then Return b
        ' Fallback example: branchId 7 with branchNo "AB-1" (contains a hyphen) gives "B7".
        Return "B" & branchId.ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>لقطة القوالب+المخزن+مركز الكلفة للخط الرئيسي واقتراحات أسماء الأدوار.</summary>
    Public Shared Function Propose(connectionString As String, branchId As Long) As SetupPlan
        Dim plan As New SetupPlan() With {.BranchID = branchId}
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' الفرع والمخزن ومركز الكلفة الاختياريان (§13 — الاختيار لا تخصيص إجباري)
            Dim branch = Table(cn, Nothing, "SELECT BranchID, ISNULL(BranchNo,N'') BranchNo, BranchName, ISNULL(DefaultStoreID,0) DefaultStoreID, " _
                & "ISNULL(DefaultTreeCostID,0) DefaultTreeCostID, ISNULL(DefaultKhazenaTreeID,0) DefaultKhazenaTreeID, ISNULL(IsMainBranch,0) IsMainBranch " _
                & "FROM dbo.TblBranch WHERE BranchID=@b AND ISNULL(Del,0)=0", "@b", branchId)
            ' A missing or deleted branch stops the proposal before anything else is read.
            If branch.Rows.Count = 0 Then Throw New InvalidOperationException("الفرع غير موجود أو محذوف.")
            Dim br = branch.Rows(0)
            ' الرئيسي تهيئته دفاتر الشركة نفسها لا خط فرع (§13)
            If Convert.ToInt32(br("IsMainBranch"), CultureInfo.InvariantCulture) <> 0 Then Throw New InvalidOperationException("الفرع الرئيسي مهيأ أصلًا بدفاتر الشركة؛ التهيئة للفروع الأخرى.")
            plan.BranchName = Convert.ToString(br("BranchName"), CultureInfo.InvariantCulture).Trim()
            plan.BranchNo = Convert.ToString(br("BranchNo"), CultureInfo.InvariantCulture).Trim()
            ' The cashbox tree is only carried in the plan; Execute passes it to CreateUser, which
            ' sets KhazenaID only when it is above zero.
            plan.CashboxTreeID = Convert.ToInt64(br("DefaultKhazenaTreeID"), CultureInfo.InvariantCulture)
            plan.CostCenterID = Convert.ToInt64(br("DefaultTreeCostID"), CultureInfo.InvariantCulture)
            ' A configured default cost center is kept and only its name is looked up. If that row
            ' no longer exists, Scalar yields DBNull and Convert.ToString turns it into an empty
            ' name.
            If plan.CostCenterID > 0 Then
                plan.CostCenterName = Convert.ToString(Scalar(cn, Nothing, "SELECT TreeCostName FROM dbo.TblTreeCost WHERE TreeCostID=@c", "@c", plan.CostCenterID), CultureInfo.InvariantCulture)
            Else
                ' With no default, the center is named after the branch and an existing
                ' non-deleted center with that exact name is reused. Otherwise CostCenterID stays
                ' 0 and Execute creates the center.
                plan.CostCenterName = plan.BranchName
                Dim existingCost = Scalar(cn, Nothing, "SELECT TOP(1) TreeCostID FROM dbo.TblTreeCost WHERE TreeCostName=@n AND ISNULL(Del,0)=0", "@n", plan.CostCenterName)
                If existingCost IsNot DBNull.Value Then plan.CostCenterID = Convert.ToInt64(existingCost, CultureInfo.InvariantCulture)
            End If
            plan.StoreID = Convert.ToInt64(br("DefaultStoreID"), CultureInfo.InvariantCulture)
            ' Same pattern for the store: keep the default, else propose the fixed store prefix
            ' plus the branch name and reuse a store already carrying that name.
            If plan.StoreID > 0 Then
                plan.StoreName = Convert.ToString(Scalar(cn, Nothing, "SELECT StoreName FROM dbo.TblStore WHERE StoreID=@s", "@s", plan.StoreID), CultureInfo.InvariantCulture)
            Else
                plan.StoreName = "مخزن " & plan.BranchName
                Dim existingStore = Scalar(cn, Nothing, "SELECT TOP(1) StoreID FROM dbo.TblStore WHERE StoreName=@n", "@n", plan.StoreName)
                If existingStore IsNot DBNull.Value Then plan.StoreID = Convert.ToInt64(existingStore, CultureInfo.InvariantCulture)
            End If
            ' Computed once and used as the base for every book's suggested prefix.
            Dim prefix = BranchPrefixCode(plan.BranchNo, branchId)
            ' خط الفرع المقترح لكل نوع قالب (S-C492): قالب الفرع نفسه إن وُجد وإلا قالب الرئيسي.
            Dim mainBranch = Scalar(cn, Nothing, "SELECT TOP(1) BranchID FROM dbo.TblBranch WHERE ISNULL(Del,0)=0 AND ISNULL(IsMainBranch,0)<>0 ORDER BY BranchID")
            Dim mainBranchId = If(Information.IsDBNull(mainBranch), 0L, Convert.ToInt64(mainBranch, CultureInfo.InvariantCulture))
            ' Groups non-deleted sheets by document type, skipping types 22 and 23 and sheets
            ' flagged Fatora_Resturant or Fatora_Hotel. Only company-wide (null or 0 BranchID),
            ' this-branch or main-branch sheets count. SourceSheetID prefers a company-wide or
            ' main sheet whose SheetID equals its DocumentType, then the lowest company-wide
            ' sheet, then the lowest main-branch sheet, then the lowest of all. Example: type 3
            ' with company-wide sheet 3 and main sheet 40 picks 3; with only main sheets 40 and 55
            ' it picks 40.
            Dim sources = Table(cn, Nothing,
                "SELECT s.DocumentType, ISNULL(d.DocumentTypeName,N'') DocumentTypeName, " &
                "COALESCE(MIN(CASE WHEN s.SheetID=s.DocumentType AND ISNULL(s.BranchID,0) IN (0,@m) THEN s.SheetID END), " &
                "MIN(CASE WHEN ISNULL(s.BranchID,0)=0 THEN s.SheetID END), " &
                "MIN(CASE WHEN s.BranchID=@m THEN s.SheetID END), MIN(s.SheetID)) SourceSheetID, " &
                "MAX(CASE WHEN s.BranchID=@b THEN 1 ELSE 0 END) HasBranchBook " &
                "FROM dbo.TblSheet s LEFT JOIN dbo.TblDocumentType d ON d.DocumentType=s.DocumentType " &
                "WHERE ISNULL(s.Del,0)<>1 AND s.DocumentType NOT IN (22,23) " &
                "AND (ISNULL(s.BranchID,0)=0 OR s.BranchID=@b OR (@m>0 AND s.BranchID=@m)) " &
                "AND ISNULL(s.Fatora_Resturant,0)=0 AND ISNULL(s.Fatora_Hotel,0)=0 " &
                "GROUP BY s.DocumentType, d.DocumentTypeName ORDER BY s.DocumentType",
                "@b", branchId, "@m", mainBranchId)
            ' Checked once before the loop, so category lists are read only when both category
            ' tables and the sheet flag column exist.
            Dim hasCategories = HasCategoryTables(cn, Nothing)
            ' Holds the names already proposed in this run, compared case-insensitively, so two
            ' document types whose branch-qualified names clash still get distinct names.
            Dim proposedNames As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each r As DataRow In sources.Rows
                Dim documentType = Convert.ToInt32(r("DocumentType"), CultureInfo.InvariantCulture)
                Dim sourceSheetId = Convert.ToInt64(r("SourceSheetID"), CultureInfo.InvariantCulture)
                Dim typeName = Convert.ToString(r("DocumentTypeName"), CultureInfo.InvariantCulture).Trim()
                ' HasBranchBook comes from MAX over the group, so one sheet of this type already
                ' owned by the branch is enough to mark it.
                Dim hasBranchBook = Convert.ToInt32(r("HasBranchBook"), CultureInfo.InvariantCulture) = 1
                Dim categoryIds = ""
                If IsInventoryDocument(documentType) AndAlso hasCategories Then
                    ' Builds the source sheet's category IDs in ascending order as a comma list;
                    ' STUFF removes the leading comma, so categories 5 and 12 give "5,12". If the
                    ' source sheet has AllowFatoraItemGroupSheet off or no categories, FOR XML
                    ' yields null, Scalar returns DBNull and the text becomes empty.
                    categoryIds = Convert.ToString(Scalar(cn, Nothing,
                        "SELECT STUFF((SELECT N','+CONVERT(nvarchar(20),c.ItemCategoryID) FROM dbo.TblItemCategoryAndSheet c " &
                        "JOIN dbo.TblSheet s ON s.SheetID=c.SheetID " &
                        "WHERE c.SheetID=@s AND ISNULL(s.AllowFatoraItemGroupSheet,0)<>0 ORDER BY c.ItemCategoryID FOR XML PATH('')),1,1,N'')",
                        "@s", sourceSheetId), CultureInfo.InvariantCulture)
                End If
                ' Types the branch already has start with Include off and Exists on, and Execute
                ' skips Exists rows even if Include is ticked later. Name is branch-qualified and
                ' then made unique. Prefix is suggested only for types VelratoDocumentNumbering
                ' supports; otherwise it is blank.
                Dim item = New BookPlan() With {
                    .Include = Not hasBranchBook,
                    .Exists = hasBranchBook,
                    .DocumentType = documentType,
                    .TypeName = typeName,
                    .SourceSheetID = sourceSheetId,
                    .AllowsCategories = IsInventoryDocument(documentType),
                    .CategoryIds = categoryIds,
                    .SourceName = Convert.ToString(Scalar(cn, Nothing, "SELECT SheetName FROM dbo.TblSheet WHERE SheetID=@s", "@s", sourceSheetId), CultureInfo.InvariantCulture),
                    .Name = UniqueBookName(cn, SilaBookService.NameWithBranch(typeName, plan.BranchName), proposedNames),
                    .Prefix = If(VelratoDocumentNumbering.SupportsPrefix(documentType), VelratoDocumentNumbering.SuggestPrefix(documentType, prefix, 1), ""),
                    .State = If(hasBranchBook, "للفرع دفتر من هذا النوع", "سيُنشأ")}
                plan.Books.Add(item)
                ' Added after the name is chosen, so later rows in this loop avoid it.
                proposedNames.Add(item.Name)
            Next
            ' أدوار مجموعة النظام (GroupNo 1) لا تُقترح للاستنساخ لخط الفرع (S-C495).
            For Each securityRow As DataRow In Table(cn, Nothing, "SELECT GroupNo, GroupName FROM dbo.TblSecurity WHERE GroupNo>1 ORDER BY GroupNo").Rows
                Dim rowName = Convert.ToString(securityRow("GroupName"), CultureInfo.InvariantCulture).Trim()
                ' Include keeps the GroupPlan default of False, so no role is cloned unless the
                ' user ticks it. The proposed name is the source name, a dash, and the branch
                ' name.
                plan.Groups.Add(New GroupPlan() With {
                    .SourceGroupNo = Convert.ToInt64(securityRow("GroupNo"), CultureInfo.InvariantCulture),
                    .SourceName = rowName,
                    .NewName = rowName & " – " & plan.BranchName})
            Next
        End Using
        Return plan
    End Function

    ''' <summary>
    ''' Tries the wanted name cut to 190 characters. While a non-deleted sheet or an earlier
    ''' proposal uses it, it tries a 185-character cut plus " (2)", " (3)" and so on. For example,
    ''' if "Sales – North" is taken, the result is "Sales – North (2)". The 185 cut keeps one- and
    ''' two-digit counters within 190 characters.
    ''' </summary>
    Private Shared Function UniqueBookName(connection As SqlConnection, wanted As String, proposedInPlan As HashSet(Of String)) As String
        Dim candidate = Left(wanted, 190)
        Dim n = 2
        ' Each attempt runs one COUNT query against TblSheet before checking the in-memory set.
        While Convert.ToInt32(Scalar(connection, Nothing, "SELECT COUNT(*) FROM dbo.TblSheet WHERE SheetName=@n AND ISNULL(Del,0)<>1", "@n", candidate), CultureInfo.InvariantCulture) > 0 OrElse proposedInPlan.Contains(candidate)
            candidate = Left(wanted, 185) & " (" & n.ToString(CultureInfo.InvariantCulture) & ")"
            n += 1
        End While
        Return candidate
    End Function

    ''' <summary>ينفذ خطة مثبتة: مركز كلفة/مخزن ← أدوار مستنسخة ← دفاتر مستنسخة مضمومة
    ''' للأدوار داخل معاملة واحدة مقفلة (S-C394)، ثم المستخدمون.</summary>
    Public Shared Function Execute(connectionString As String, plan As SetupPlan, actor As Long) As SetupResult
        ' A plan without a positive BranchID is rejected before any database work.
        If plan Is Nothing OrElse plan.BranchID <= 0 Then Throw New InvalidOperationException("اختر الفرع أولًا.")
        Dim result As New SetupResult()
        ' Maps each role name used in this run to its group number, so user rows can resolve
        ' RoleName without another query.
        Dim roleNumberByName As New Dictionary(Of String, Long)(StringComparer.OrdinalIgnoreCase)
        ' Role profiles are loaded before the connection and transaction open, since
        ' LoadRoleProfile takes no connection. A LoadFailed state aborts before anything is
        ' written.
        Dim sourceRoleProfiles As New Dictionary(Of Long, SilaPermissionV2Repository.SilaRoleProfileLoadResult)
        For Each roleToPrepare In plan.Groups.Where(Function(g) g.Include)
            Dim loaded = SilaPermissionV2Repository.LoadRoleProfile(roleToPrepare.SourceGroupNo)
            If loaded.State = SilaRoleResourceProfileState.LoadFailed Then
                Throw New InvalidOperationException("تعذر قراءة صلاحيات «" & roleToPrepare.SourceName & "»: " & loaded.Error)
            End If
            sourceRoleProfiles(roleToPrepare.SourceGroupNo) = loaded
        Next
        ' Maps a document type to the new sheet ID cloned in this run. Roles are not linked to
        ' company-wide sheets of these types.
        Dim targetByDocumentType As New Dictionary(Of Integer, Long)
        Using connection As New SqlConnection(connectionString)
            connection.Open()
            ' Serializable isolation together with the application lock makes concurrent branch
            ' setups wait for one another. The lock is owned by the transaction, so it is released
            ' on commit or rollback.
            Using transaction = connection.BeginTransaction(IsolationLevel.Serializable)
                ' sp_getapplock returns a negative code when it cannot get the lock within 20
                ' seconds. THROW then raises error 51131 as a SqlException, and disposing the
                ' uncommitted transaction rolls it back.
                Exec(connection, transaction, "DECLARE @r int; EXEC @r=sys.sp_getapplock @Resource='Sila:BranchSetup',@LockMode='Exclusive',@LockOwner='Transaction',@LockTimeout=20000; IF @r<0 THROW 51131,'BRANCH_SETUP_BUSY',1;")
                ' مركز الكلفة: يُنشأ إن لم يُختر واحد
                result.CostCenterID = plan.CostCenterID
                ' A center is created only when the plan carries none; Propose may already have
                ' found one by name.
                If result.CostCenterID <= 0 Then
                    Dim costName = (If(plan.CostCenterName, "")).Trim()
                    If costName = "" Then costName = plan.BranchName
                    ' The next number is derived with GetNextSerial from the number of the center
                    ' with the highest TreeCostID. It is "1" when the table is empty or that
                    ' number is blank.
                    Dim costNo = Convert.ToString(Scalar(connection, transaction, "SELECT TOP(1) TreeCostNo FROM dbo.TblTreeCost ORDER BY TreeCostID DESC"), CultureInfo.InvariantCulture)
                    Dim nextCostNo = If(String.IsNullOrWhiteSpace(costNo), "1", GetNextSerial(costNo))
                    ' OUTPUT into a table variable, followed by SELECT, returns the new TreeCostID
                    ' as the scalar result.
                    result.CostCenterID = Convert.ToInt64(Scalar(connection, transaction,
                        "DECLARE @created TABLE(ID bigint); INSERT dbo.TblTreeCost(TreeCostName,TreeCostNo,Del,SaveUser,SaveDate,SaveTime) " &
                        "OUTPUT INSERTED.TreeCostID INTO @created VALUES(@n,@no,0,@u,CONVERT(date,GETDATE()),CONVERT(time(0),GETDATE())); SELECT ID FROM @created;",
                        "@n", costName, "@no", nextCostNo, "@u", actor), CultureInfo.InvariantCulture)
                    result.CostCenterCreated = True
                    ' Turns on UseCostCenters only when the column exists. Wrapping the UPDATE in
                    ' EXEC keeps the batch compiling on databases that lack the column.
                    Exec(connection, transaction, "IF COL_LENGTH(N'dbo.TblProgSetting',N'UseCostCenters') IS NOT NULL EXEC(N'UPDATE dbo.TblProgSetting SET UseCostCenters=1 WHERE ISNULL(ProgGroupNo,0)=0 AND ISNULL(UseCostCenters,0)=0')")
                End If
                result.StoreID = plan.StoreID
                ' Store creation mirrors the cost center. The new store is tied to this branch
                ' through BranchID.
                If result.StoreID <= 0 Then
                    Dim storeName = (If(plan.StoreName, "")).Trim()
                    If storeName = "" Then storeName = "مخزن " & plan.BranchName
                    ' StoreTreeID is copied from the lowest-ID company-wide store; with no such
                    ' store, DBNull flows into the insert as null.
                    Dim storeTreeId = Scalar(connection, transaction, "SELECT TOP(1) StoreTreeID FROM dbo.TblStore WHERE ISNULL(BranchID,0)=0 ORDER BY StoreID")
                    result.StoreID = Convert.ToInt64(Scalar(connection, transaction, "INSERT dbo.TblStore(StoreName,StoreTreeID,BranchID) OUTPUT INSERTED.StoreID VALUES(@n,@t,@b)", "@n", storeName, "@t", storeTreeId, "@b", plan.BranchID), CultureInfo.InvariantCulture)
                    result.StoreCreated = True
                End If
                ' تثبيت افتراضيات الفرع
                Exec(connection, transaction, "UPDATE dbo.TblBranch SET DefaultTreeCostID=CASE WHEN ISNULL(DefaultTreeCostID,0)=0 THEN @c ELSE DefaultTreeCostID END, DefaultStoreID=CASE WHEN ISNULL(DefaultStoreID,0)=0 THEN @s ELSE DefaultStoreID END, EditUser=@u, EditDate=CONVERT(date,GETDATE()), EditTime=CONVERT(time(0),GETDATE()) WHERE BranchID=@b",
                    "@c", result.CostCenterID, "@s", result.StoreID, "@u", actor, "@b", plan.BranchID)
                Dim selectedRoles = plan.Groups.Where(Function(g) g.Include).ToList()
                ' The company-wide permission write lock is taken inside the same transaction, and
                ' only when roles will be written.
                If selectedRoles.Count > 0 Then SilaPermissionPriorPolicyStore.LockCompanyForWrite(connection, transaction)
                ' (أ) الأدوار المستنسخة داخل المعاملة.
                For Each g In selectedRoles
                    Dim newText = (If(g.NewName, "")).Trim()
                    ' A blank new role name throws, rolling back everything done so far, including
                    ' a just-created cost center or store.
                    If newText = "" Then Throw New InvalidOperationException("اكتب اسم الدور الجديد لـ «" & g.SourceName & "».")
                    Dim newGroup As Long
                    ' A group with the same name is reused as it stands: no profile, audit or
                    ' workspace copy. It is reported in Problems, not GroupsCreated.
                    If Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSecurity WHERE GroupName=@n", "@n", newText), CultureInfo.InvariantCulture) > 0 Then
                        newGroup = Convert.ToInt64(Scalar(connection, transaction, "SELECT TOP(1) GroupNo FROM dbo.TblSecurity WHERE GroupName=@n ORDER BY GroupNo", "@n", newText), CultureInfo.InvariantCulture)
                        roleNumberByName(newText) = newGroup
                        g.CreatedGroupNo = newGroup
                        result.Problems.Add("الدور «" & newText & "» موجود فاستُعمل كما هو.")
                    Else
                        ' Copies the source TblSecurity row under the new name, then writes the
                        ' grants and scopes loaded before the transaction onto the new group.
                        newGroup = CloneSecurityRow(connection, transaction, g.SourceGroupNo, newText)
                        SilaPermissionV2Repository.InitializeNewRoleIntent(connection, transaction, newGroup, sourceRoleProfiles(g.SourceGroupNo).Grants, sourceRoleProfiles(g.SourceGroupNo).Scopes, actor)
                        ' An audit row for the new role is written only when the source role has a
                        ' SaveRoleActions audit entry.
                        If Convert.ToInt32(Scalar(connection, transaction, "SELECT COUNT(*) FROM dbo.TblSecurityAudit WHERE TargetType=N'Role' AND TargetID=@g AND ActionName=@a",
                                "@g", g.SourceGroupNo, "@a", "SaveRoleActions"), CultureInfo.InvariantCulture) > 0 Then
                            Exec(connection, transaction, "INSERT dbo.TblSecurityAudit(ActorUserNo,TargetType,TargetID,ActionName,NewValue) VALUES(@u,N'Role',@g,@a,N'S-C492 branch setup copy')",
                                "@u", actor, "@g", newGroup, "@a", "SaveRoleActions")
                        End If
                        ' Workspace shortcuts and home sections are copied only if those tables
                        ' exist with a GroupNo column.
                        CopyGroupRows(connection, transaction, "TblWorkspaceGroupShortcut", g.SourceGroupNo, newGroup)
                        CopyGroupRows(connection, transaction, "TblWorkspaceGroupHomeSection", g.SourceGroupNo, newGroup)
                        g.CreatedGroupNo = newGroup
                        roleNumberByName(newText) = newGroup
                        result.GroupsCreated.Add(newText)
                    End If
                Next
                ' Holds the group numbers of both created and reused roles; CloneBook receives
                ' them for the new books.
                Dim createdGroups = selectedRoles.Select(Function(g) g.CreatedGroupNo).Where(Function(n) n > 0).ToList()
                Dim hasCategories = HasCategoryTables(connection, transaction)
                ' Rows marked Exists are skipped regardless of Include.
                For Each b In plan.Books.Where(Function(x) x.Include AndAlso Not x.Exists)
                    ' Every cloned book is forced onto this branch, and all five cost-center
                    ' columns point at the branch cost center.
                    Dim [overrides] As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"BranchID", plan.BranchID},
                        {"FatoraTreeCostID", result.CostCenterID},
                        {"EsalTreeCostID_ma", result.CostCenterID},
                        {"EsalTreeCostID_da", result.CostCenterID},
                        {"QaidTreeCostID", result.CostCenterID},
                        {"EsalHajezTreeCostID", result.CostCenterID}}
                    ' Inventory types also take the branch store. Type 14 additionally sets
                    ' FatoraEntajStoreID.
                    If IsInventoryDocument(b.DocumentType) Then [overrides]("FatoraStoreID") = result.StoreID
                    If b.DocumentType = 14 Then [overrides]("FatoraEntajStoreID") = result.StoreID
                    Dim prefix = (If(b.Prefix, "")).Trim()
                    Dim clone As SilaBookService.CloneResult
                    ' A prefix applies only when it is non-blank and the type supports one. An
                    ' invalid prefix throws and rolls back the whole setup. A valid one restarts
                    ' numbering at 1 with padding 5.
                    If prefix <> "" AndAlso VelratoDocumentNumbering.SupportsPrefix(b.DocumentType) Then
                        Dim prefixError = VelratoDocumentNumbering.ValidatePrefix(prefix)
                        If prefixError <> "" Then Throw New InvalidOperationException(b.Name & ": " & prefixError)
                        [overrides]("NumberPrefix") = prefix
                        [overrides]("NumberPadding") = 5
                        [overrides]("NextNumber") = 1L
                    End If
                    clone = SilaBookService.CloneBook(connection, transaction, b.SourceSheetID, b.Name, [overrides], actor, createdGroups)
                    ' Replaces the clone's category links with the IDs in the plan row, which may
                    ' have been edited since Propose.
                    If b.AllowsCategories AndAlso hasCategories Then ApplyBookCategories(connection, transaction, clone.SheetID, ParseIds(b.CategoryIds))
                    targetByDocumentType(b.DocumentType) = clone.SheetID
                    result.BooksCreated.Add(b.Name)
                Next
                ' For each role with a group number, copies its links to the source role's
                ' non-deleted company-wide sheets, except types now covered by a branch book. IF
                ' NOT EXISTS prevents duplicate links for reused roles.
                For Each role In selectedRoles.Where(Function(g) g.CreatedGroupNo > 0)
                    For Each source As DataRow In Table(connection, transaction, "SELECT gs.SheetID, s.DocumentType FROM dbo.TblGroupAndSheet gs JOIN dbo.TblSheet s ON s.SheetID=gs.SheetID WHERE gs.GroupNo=@g AND ISNULL(s.Del,0)<>1 AND ISNULL(s.BranchID,0)=0",
                            "@g", role.SourceGroupNo).Rows
                        If Not targetByDocumentType.ContainsKey(Convert.ToInt32(source("DocumentType"), CultureInfo.InvariantCulture)) Then
                            Exec(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo.TblGroupAndSheet WHERE GroupNo=@g AND SheetID=@s) INSERT dbo.TblGroupAndSheet(GroupNo,SheetID) VALUES(@g,@s)",
                                "@g", role.CreatedGroupNo, "@s", Convert.ToInt64(source("SheetID"), CultureInfo.InvariantCulture))
                        End If
                    Next
                Next
                ' Any exception before this line leaves the Using block uncommitted, so nothing
                ' written in the transaction persists.
                transaction.Commit()
            End Using
        End Using
        ' Permission and data-scope caches are cleared after the commit and before users are
        ' saved, so the new roles are visible to the user saves.
        SilaPermissionEvaluator.Invalidate()
        VelratoWorkspaceAuthorizationService.InvalidateDataScopeCache()
        ' (د) المستخدمون: كل مستخدم مختار باسم وكلمة مرور ودور ثابت
        For Each u In plan.Users
            Dim userName = (If(u.UserName, "")).Trim()
            ' Rows with a blank user name are skipped silently.
            If userName = "" Then Continue For
            Dim groupNo As Long = 0
            ' Looks up names from this run first, then falls back to a name lookup in TblSecurity.
            ' A role that does not resolve to a positive number makes the row fail below.
            If Not roleNumberByName.TryGetValue((If(u.RoleName, "")).Trim(), groupNo) Then
                Dim groupText As String = OBJ.GetValue(
                    "SELECT TOP(1) GroupNo FROM TblSecurity WHERE GroupName=N'" & (If(u.RoleName, "")).Replace("'", "''").Trim() & "'", "GroupNo")
                groupNo = Convert.ToInt64(CDec(OBJ.ToDec(groupText, Nothing)))
            End If
            ' A missing role or blank password is recorded on the row and in Problems, and the
            ' loop moves on.
            If groupNo <= 0 OrElse String.IsNullOrWhiteSpace(u.Password) Then
                u.Outcome = "لم يُنشأ: اختر الدور واكتب كلمة المرور."
                result.Problems.Add(userName & ": " & u.Outcome)
                Continue For
            End If
            Try
                ' Each user is saved separately. Only InvalidOperationException is caught; any
                ' other exception ends the loop, but the committed roles and books stay.
                u.CreatedUserNo = CreateUser(userName, u.Password.Trim(), groupNo, plan.BranchID, result.CostCenterID, result.StoreID, plan.CashboxTreeID, actor)
                u.Outcome = "أُنشئ برقم " & u.CreatedUserNo.ToString(CultureInfo.InvariantCulture)
                result.UsersCreated.Add(userName)
            Catch ex As InvalidOperationException
                u.Outcome = ex.Message
                result.Problems.Add(userName & ": " & ex.Message)
            End Try
        Next
        ' Branch scope and session caches are cleared once, after all user attempts.
        VelratoBranchScope.Invalidate()
        VelratoReadOnlyDataLoader.ClearSessionCache()  ' أدوار الفرع الجديدة ظاهرة فورًا
        Return result
    End Function

    ''' <summary>أشجار الأصناف لاختيار مجموعة الصنف لكل دفتر (S-C388/S-C489).</summary>
    Public Shared Function ItemCategories(connectionString As String) As DataTable
        Using cn As New SqlConnection(connectionString)
            cn.Open()
            ' The recursive query builds path names such as "Root / Child", skipping deleted and
            ' inactive categories. A path deeper than 50 levels makes the query fail instead of
            ' looping.
            If Not HasCategoryTables(cn, Nothing) Then Return New DataTable()
            ' مسار جذري بعمق تكراري محدد — لا يُصنَّف مجموعة في نفسها (§6.2)
            Return Table(cn, Nothing,
                ";WITH tree AS (" &
                "SELECT CategoryID, CAST(CategoryName AS nvarchar(1000)) AS DisplayName FROM dbo.TblItemCategory " &
                "WHERE ISNULL(ParentCategoryID,0)=0 AND ISNULL(Del,0)=0 AND ISNULL(IsActive,1)=1 " &
                "UNION ALL SELECT c.CategoryID, CAST(t.DisplayName + N' / ' + c.CategoryName AS nvarchar(1000)) " &
                "FROM dbo.TblItemCategory c JOIN tree t ON c.ParentCategoryID=t.CategoryID WHERE ISNULL(c.Del,0)=0 AND ISNULL(c.IsActive,1)=1) " &
                "SELECT CategoryID, DisplayName FROM tree ORDER BY DisplayName OPTION (MAXRECURSION 50)")
        End Using
    End Function

    Private Shared Function HasCategoryTables(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' Returns True only if both category tables and the AllowFatoraItemGroupSheet column
        ' exist. Both Propose and Execute check this before touching categories.
        Return Convert.ToInt32(Scalar(connection, transaction, "SELECT CASE WHEN OBJECT_ID(N'dbo.TblItemCategoryAndSheet') IS NOT NULL AND " &
            "OBJECT_ID(N'dbo.TblItemCategory') IS NOT NULL AND COL_LENGTH(N'dbo.TblSheet',N'AllowFatoraItemGroupSheet') IS NOT NULL THEN 1 ELSE 0 END"), CultureInfo.InvariantCulture) = 1
    End Function

    ''' <summary>
    ''' Keeps positive integers in their first-seen order and drops blanks, junk and duplicates. For
    ''' example, "5, x,12,5,-3" gives [5, 12]; a null text gives an empty list.
    ''' </summary>
    Public Shared Function ParseIds(text As String) As List(Of Long)
        Dim result As New List(Of Long)
        For Each part In (If(text, "")).Split(","c)
            Dim value As Long
            If Long.TryParse(part.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, value) AndAlso value > 0 AndAlso Not result.Contains(value) Then result.Add(value)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Clears the sheet's links, then inserts only IDs that exist in TblItemCategory.
    ''' </summary>
    Private Shared Sub ApplyBookCategories(connection As SqlConnection, transaction As SqlTransaction, sheetId As Long, categories As List(Of Long))
        Exec(connection, transaction, "DELETE dbo.TblItemCategoryAndSheet WHERE SheetID=@s", "@s", sheetId)
        For Each categoryId In categories
            Exec(connection, transaction, "IF EXISTS(SELECT 1 FROM dbo.TblItemCategory WHERE CategoryID=@c) INSERT dbo.TblItemCategoryAndSheet(SheetID,ItemCategoryID) VALUES(@s,@c)",
                "@s", sheetId, "@c", categoryId)
        Next
        ' The flag is set from the requested count, so it is turned on even if none of the
        ' requested IDs existed.
        Exec(connection, transaction, "UPDATE dbo.TblSheet SET AllowFatoraItemGroupSheet=@on WHERE SheetID=@s",
            "@on", If(categories.Count > 0, 1, 0), "@s", sheetId)
    End Sub

    ''' <summary>
    ''' Decides which types get the branch store override and category support, both here and in
    ''' Propose.
    ''' </summary>
    Private Shared Function IsInventoryDocument(documentType As Integer) As Boolean
        ' المستندات المخزنية: تأخذ مخزن الفرع إضافة إلى مركز الكلفة (§13)
        Select Case documentType
            Case 1, 2, 3, 4, 5, 6, 7, 10, 13, 14, 15, 16, 17, 18, 24 : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>ينسخ صف TblSecurity بالأعمدة القابلة للكتابة كاملةً من المصدر مع اسم جديد (S-C492).</summary>
    Private Shared Function CloneSecurityRow(connection As SqlConnection, transaction As SqlTransaction, sourceGroup As Long, newName As String) As Long
        ' ColumnsOf leaves out identity, computed, timestamp/rowversion and uniqueidentifier
        ' columns, so those take their defaults. The new GroupNo is read back through OUTPUT.
        Dim columns = ColumnsOf(connection, transaction, "TblSecurity")
        Dim columnList = String.Join(",", columns.Select(Function(c) "[" & c & "]"))
        ' Both lists follow the same column order, with GroupName replaced by the @name parameter.
        ' If the source group is missing, nothing is inserted and converting the DBNull result
        ' throws.
        Dim selectList = String.Join(",", columns.Select(Function(c) If(String.Equals(c, "GroupName", StringComparison.OrdinalIgnoreCase), "@name", "[" & c & "]")))
        Return Convert.ToInt64(Scalar(connection, transaction,
            "DECLARE @created TABLE(GroupNo bigint); " &
            "INSERT dbo.TblSecurity(" & columnList & ") OUTPUT INSERTED.GroupNo INTO @created " &
            "SELECT " & selectList & " FROM dbo.TblSecurity WHERE GroupNo=@g; SELECT TOP(1) GroupNo FROM @created;",
            "@name", newName, "@g", sourceGroup), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>ينسخ صفوف جدول مرتبط بالدور (اختصارات/ترتيب مساحة العمل) إن وُجد.</summary>
    Private Shared Sub CopyGroupRows(connection As SqlConnection, transaction As SqlTransaction, tableName As String, sourceGroup As Long, newGroup As Long)
        ' Returns quietly when the table does not exist. Callers pass only fixed table names.
        If Information.IsDBNull(Scalar(connection, transaction, "SELECT OBJECT_ID(@t)", "@t", "dbo." & tableName)) Then Return
        Dim columns = ColumnsOf(connection, transaction, tableName)
        ' Tables without a GroupNo column are skipped.
        If Not columns.Contains("GroupNo", StringComparer.OrdinalIgnoreCase) Then Return
        Dim columnList = String.Join(",", columns.Select(Function(c) "[" & c & "]"))
        Dim selectList = String.Join(",", columns.Select(Function(c) If(String.Equals(c, "GroupNo", StringComparison.OrdinalIgnoreCase), "@new", "[" & c & "]")))
        ' Copies only when the new group has no rows in that table yet, so a repeated call does
        ' not duplicate rows.
        Exec(connection, transaction, "IF NOT EXISTS(SELECT 1 FROM dbo.[" & tableName & "] WHERE GroupNo=@new) " &
            "INSERT dbo.[" & tableName & "](" & columnList & ") SELECT " & selectList &
            " FROM dbo.[" & tableName & "] WHERE GroupNo=@old", "@new", newGroup, "@old", sourceGroup)
    End Sub

    ''' <summary>
    ''' Returns names in column_id order, which keeps the insert list and the select list aligned in
    ''' both clone methods.
    ''' </summary>
    Private Shared Function ColumnsOf(connection As SqlConnection, transaction As SqlTransaction, tableName As String) As List(Of String)
        Dim result As New List(Of String)
        For Each r As DataRow In Table(connection, transaction,
            "SELECT c.name FROM sys.columns c JOIN sys.types t ON t.user_type_id=c.user_type_id " &
            "WHERE c.object_id=OBJECT_ID(@t) AND c.is_identity=0 AND c.is_computed=0 AND t.name NOT IN('timestamp','rowversion','uniqueidentifier') ORDER BY c.column_id",
            "@t", "dbo." & tableName).Rows
            result.Add(Convert.ToString(r(0), CultureInfo.InvariantCulture))
        Next
        Return result
    End Function

    ''' <summary>ينشئ مستخدمًا بدور ثابت (لا تغيير صلاحية) عبر طبقة السجلات المشتركة (S-C492).</summary>
    Public Shared Function CreateUser(userName As String, password As String, groupNo As Long, branchId As Long,
                                      costCenterId As Long, storeId As Long, cashboxTreeId As Long, actor As Long) As Long
        ' Loads the company edit stamp and the role's native stamp first; if either is missing, it
        ' throws before saving. The user fields are passed as named TextEdit controls in a Panel.
        Dim companyStampText = String.Empty
        Dim companyStamp = SilaPermissionV2Repository.TryLoadCompanyEditStampNative(companyStampText)
        If companyStamp Is Nothing Then Throw New InvalidOperationException(If(companyStampText, "تعذر التأكد من هوية قاعدة الشركة."))
        Dim roleProfile = SilaPermissionV2Repository.LoadRoleProfile(groupNo)
        If roleProfile.NativeStamp Is Nothing Then Throw New InvalidOperationException("تعذر قراءة الدور: " & roleProfile.Error)
        ' Disposing the panel also disposes the TextEdit controls added to it.
        Using holder As New Panel()
            Dim addValue = Sub(name As String, value As String) holder.Controls.Add(New TextEdit() With {.Name = name, .Text = value})
            addValue.Invoke("UserName", userName)
            addValue.Invoke("UserPassword", password)
            addValue.Invoke("GroupNo", groupNo.ToString(CultureInfo.InvariantCulture))
            addValue.Invoke("BranchID", branchId.ToString(CultureInfo.InvariantCulture))
            ' Cost center, store and cashbox fields are added only when positive; otherwise no
            ' control with that name is added.
            If costCenterId > 0 Then addValue.Invoke("TreeCostID", costCenterId.ToString(CultureInfo.InvariantCulture))
            If storeId > 0 Then addValue.Invoke("StoreID", storeId.ToString(CultureInfo.InvariantCulture))
            If cashboxTreeId > 0 Then addValue.Invoke("KhazenaID", cashboxTreeId.ToString(CultureInfo.InvariantCulture))
            Dim saveResult = OBJ.SavePermissionUserNative(holder, companyStamp, Nothing, roleProfile.NativeStamp, actor)
            ' An unknown commit outcome gets its own message, because the user may already exist
            ' and simply retrying could repeat the save.
            If saveResult.CommitOutcomeUnknown Then Throw New InvalidOperationException("تعذر تأكيد حفظ المستخدم؛ راجع قائمة المستخدمين قبل الإعادة.")
            If Not saveResult.Committed Then Throw New InvalidOperationException(If(String.IsNullOrWhiteSpace(saveResult.ErrorMessage), "تعذر حفظ المستخدم (" & saveResult.DiagnosticCode & ").", saveResult.ErrorMessage))
            ' History is written only after a confirmed save.
            SetUserHistory(0, 0, "إضافة مستخدم", "تهيئة الفرع: إضافة المستخدم [ " & userName & " ] عند الساعة: " & Now)
            Return saveResult.UserNo
        End Using
    End Function

    ''' <summary>
    ''' Parameters come as alternating name and value pairs, and a trailing unpaired element is
    ''' ignored. A Nothing value is sent as DBNull, and the command timeout is 120 seconds.
    ''' </summary>
    Private Shared Function Table(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As DataTable
        Using command As New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}
            For i As Integer = 0 To pairs.Length - 2 Step 2
                command.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
            Next
            Dim result As New DataTable()
            Using adapter As New SqlDataAdapter(command)
                adapter.Fill(result)
            End Using
            Return result
        End Using
    End Function

    ''' <summary>
    ''' ExecuteScalar returns Nothing when there are no rows; this becomes DBNull, so callers test
    ''' only for DBNull.
    ''' </summary>
    Private Shared Function Scalar(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object) As Object
        Using command As New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}
            For i As Integer = 0 To pairs.Length - 2 Step 2
                command.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
            Next
            Return If(command.ExecuteScalar(), DBNull.Value)
        End Using
    End Function

    ''' <summary>
    ''' Same parameter convention as Table and Scalar; any affected-row count is discarded.
    ''' </summary>
    Private Shared Sub Exec(connection As SqlConnection, transaction As SqlTransaction, sql As String, ParamArray pairs() As Object)
        Using command As New SqlCommand(sql, connection, transaction) With {.CommandTimeout = 120}
            For i As Integer = 0 To pairs.Length - 2 Step 2
                command.Parameters.AddWithValue(CStr(pairs(i)), If(pairs(i + 1), DBNull.Value))
            Next
            command.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>بند دفتر في خطة الاستنساخ.</summary>
    Public NotInheritable Class BookPlan
        ''' <summary>
        ''' Defaults to True, but Propose always sets it from whether the branch already has this
        ''' book.
        ''' </summary>
        Public Property Include As Boolean = True
        Public Property DocumentType As Integer
        Public Property TypeName As String = ""
        Public Property SourceSheetID As Long
        Public Property SourceName As String = ""
        Public Property Name As String = ""
        Public Property Prefix As String = ""
        Public Property State As String = ""
        Public Property CategoryIds As String = ""
        ''' <summary>
        ''' Browsable(False) keeps these properties out of property lists and bound grid columns.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Public Property AllowsCategories As Boolean
        <System.ComponentModel.Browsable(False)>
        Public Property Exists As Boolean                 ' للفرع دفتره بالفعل — استثناء تصريحي
    End Class

    ''' <summary>بند دور في خطة الاستنساخ.</summary>
    Public NotInheritable Class GroupPlan
        ''' <summary>
        ''' False by default, so a role is cloned only when the user ticks it.
        ''' </summary>
        Public Property Include As Boolean
        Public Property SourceGroupNo As Long
        Public Property SourceName As String = ""
        Public Property NewName As String = ""
        <System.ComponentModel.Browsable(False)>
        Public Property CreatedGroupNo As Long
    End Class

    ''' <summary>بند مستخدم مقترح.</summary>
    Public NotInheritable Class UserPlan
        Public Property UserName As String = ""
        Public Property Password As String = ""
        Public Property RoleName As String = ""
        <System.ComponentModel.Browsable(False)>
        Public Property CreatedUserNo As Long
        <System.ComponentModel.Browsable(False)>
        Public Property Outcome As String = ""
    End Class

    Public NotInheritable Class SetupPlan
        Public Property BranchID As Long
        Public Property BranchName As String = ""
        Public Property BranchNo As String = ""
        Public Property CostCenterID As Long
        Public Property CostCenterName As String = ""
        Public Property StoreID As Long
        Public Property StoreName As String = ""
        Public Property CashboxTreeID As Long
        ''' <summary>
        ''' BindingList instances, so edits in bound grids go straight into the plan that Execute
        ''' reads.
        ''' </summary>
        Public Property Books As New System.ComponentModel.BindingList(Of BookPlan)
        Public Property Groups As New System.ComponentModel.BindingList(Of GroupPlan)
        Public Property Users As New System.ComponentModel.BindingList(Of UserPlan)
    End Class

    ''' <summary>
    ''' Collects the IDs used, creation flags, created names and non-fatal problems for Execute's
    ''' caller.
    ''' </summary>
    Public NotInheritable Class SetupResult
        Public Property CostCenterID As Long
        Public Property CostCenterCreated As Boolean
        Public Property StoreID As Long
        Public Property StoreCreated As Boolean
        Public Property BooksCreated As New List(Of String)
        Public Property GroupsCreated As New List(Of String)
        Public Property UsersCreated As New List(Of String)
        Public Property Problems As New List(Of String)
    End Class
End Class
