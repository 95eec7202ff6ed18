' Creates chart-of-accounts rows in TblTree under a chosen parent, and ranks candidate parents by
' keyword matching on tree names. SaveAccount opens its own connection and transaction. It checks
' permission, reuses an exact name match under the same parent, locks and validates the parent,
' derives the next child number, inserts only the columns the table really has, commits, and then
' writes history. SaveWebAccount follows a similar path inside a transaction that the caller owns
' and never commits. It reports bad input as SilaWebRejection codes and relies on
' VelratoTreeImportProfile for locking, numbering and insertion. The public suggestion queries run
' outside any transaction through SilaSqlExecutor, and all row mapping goes through ToParentInfo
' and the Safe* readers.
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' Holds only Shared members; the private constructor keeps the class from being instantiated.
''' </summary>
Public NotInheritable Class SilaAccountEntryService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns False when no current session is found; otherwise the result depends only on whether
    ''' that session holds the "BarTree" permission.
    ''' </summary>
    Public Shared Function CanCreateAccounts(logContext As SilaAiLogContext) As Boolean
        Dim session As SilaTelegramAuthSession = Nothing
        If Not SilaPermissionService.TryGetCurrentSession(session, logContext) Then Return False
        Return SilaPermissionService.HasPermission(session, "BarTree")
    End Function

    ''' <summary>
    ''' Returns Nothing for a non-positive id or when no row passes the soft-delete predicate. It
    ''' reads outside any transaction, so it must not be used for the locked check that SaveAccount
    ''' performs.
    ''' </summary>
    Public Shared Function LoadParent(parentTreeId As Integer, logContext As SilaAiLogContext) As SilaAccountParentInfo
        If parentTreeId <= 0 Then Return Nothing

        ' ParentName takes the deepest non-empty ancestor name: TreeName_3 first, then _2, then
        ' _1, and an empty string if all are blank.
        Dim dt = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 1 t.TreeID, t.TreeNum, t.TreeName, t.TreeType, t.TreeLevel,
       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName
FROM TblTree t WITH (NOLOCK)
LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID
WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del") & "
  AND t.TreeID=@tree_id",
            New SqlParameter() {New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = parentTreeId}},
            logContext)

        If dt.Rows.Count = 0 Then Return Nothing
        Return ToParentInfo(dt.Rows(0))
    End Function

    ''' <summary>
    ''' Returns up to 30 visible, named, non-deleted nodes that have no live TblQaid rows and whose
    ''' own or ancestor names contain one of the keyword families. They are ordered by Score, then
    ''' TreeNum, then TreeName. CASE stops at the first matching WHEN, so a node named with both a
    ''' level-100 and a level-85 term scores 100.
    ''' </summary>
    Public Shared Function FindSuggestedParents(logContext As SilaAiLogContext) As List(Of SilaAccountParentInfo)
        Dim result As New List(Of SilaAccountParentInfo)()

        Dim dt = SilaSqlExecutor.ExecuteLookup(
            "SELECT TOP 30 t.TreeID, t.TreeNum, t.TreeName, t.TreeType, t.TreeLevel,
       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName,
       CASE
         WHEN t.TreeName LIKE N'%فروقات%' OR t.TreeName LIKE N'%تسويات%' THEN 100
         WHEN t.TreeName LIKE N'%مصروفات إدارية%' OR t.TreeName LIKE N'%مصروفات ادارية%' OR t.TreeName LIKE N'%مصروفات عمومية%' THEN 85
         WHEN t.TreeName LIKE N'%مصروفات أخرى%' OR t.TreeName LIKE N'%مصروفات اخرى%' THEN 80
         WHEN ISNULL(v.TreeName_3,N'') LIKE N'%مصروفات%' THEN 70
         WHEN ISNULL(v.TreeName_2,N'') LIKE N'%مصروفات%' THEN 65
         WHEN t.TreeName LIKE N'%إيرادات أخرى%' OR t.TreeName LIKE N'%ايرادات اخرى%' THEN 55
         ELSE 20
       END AS Score
FROM TblTree t WITH (NOLOCK)
LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID
WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del") & "
  AND ISNULL(t.TreeName,N'')<>N''
  AND ISNULL(t.HideTree,0)<>1
  AND NOT EXISTS (SELECT 1 FROM TblQaid q WITH (NOLOCK) WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1)
  AND (
       t.TreeName LIKE N'%فروقات%' OR t.TreeName LIKE N'%تسويات%' OR
       t.TreeName LIKE N'%مصروفات%' OR t.TreeName LIKE N'%إيرادات%' OR t.TreeName LIKE N'%ايرادات%' OR
       ISNULL(v.TreeName_1,N'') LIKE N'%مصروفات%' OR ISNULL(v.TreeName_2,N'') LIKE N'%مصروفات%' OR ISNULL(v.TreeName_3,N'') LIKE N'%مصروفات%' OR
       ISNULL(v.TreeName_1,N'') LIKE N'%إيرادات%' OR ISNULL(v.TreeName_2,N'') LIKE N'%إيرادات%' OR ISNULL(v.TreeName_3,N'') LIKE N'%إيرادات%'
  )
ORDER BY Score DESC, t.TreeNum, t.TreeName",
            Nothing,
            logContext)

        ' ToParentInfo turns an unparsable or missing TreeID into 0, so such rows are dropped here
        ' instead of being offered as parents.
        For Each row As DataRow In dt.Rows
            Dim item = ToParentInfo(row)
            If item IsNot Nothing AndAlso item.TreeId > 0 Then result.Add(item)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Sorts the account name plus group hint into a single category and searches for parents
    ''' matching that category's hint words. It falls back to FindSuggestedParents when no category
    ''' applies. Example: a name containing a vehicle word sets both isVehicleAsset and isAsset,
    ''' adds the vehicle scores and the asset-only filter, and never falls back even when nothing is
    ''' found.
    ''' </summary>
    Public Shared Function FindSuggestedParentsForAccount(accountName As String, groupHint As String, logContext As SilaAiLogContext) As List(Of SilaAccountParentInfo)
        Dim name As String = CleanText(accountName)
        Dim group As String = CleanText(groupHint)
        ' Lowercasing after normalization lets the Contains checks ignore case in any Latin text;
        ' the Arabic keywords themselves are matched as plain substrings.
        Dim normalized As String = VelratoCanonicalTerms.NormalizeArabic(name & " " & group).ToLowerInvariant()
        Dim hints As New List(Of String)()

        ' These are substring tests, so a keyword embedded inside a longer word also counts.
        Dim isVehicleAsset As Boolean = normalized.Contains("سيارة") OrElse normalized.Contains("سياره") OrElse normalized.Contains("سيارات") OrElse
                                        normalized.Contains("نقل") OrElse normalized.Contains("مركبة") OrElse normalized.Contains("مركبات")
        ' Including isVehicleAsset here makes every vehicle case an asset case as well, which
        ' switches on the asset filter and asset scores below.
        Dim isAsset As Boolean = normalized.Contains("اصل") OrElse normalized.Contains("أصل") OrElse normalized.Contains("اصول") OrElse normalized.Contains("أصول") OrElse normalized.Contains("معدات") OrElse isVehicleAsset
        ' Only the first matching branch adds hints, so the order decides ties. A text with both
        ' an expense word and a revenue word gets only expense hints, and vehicle always wins over
        ' generic asset.
        If isVehicleAsset Then
            hints.AddRange(New String() {"سيارات", "سيارات نقل", "وسائل نقل", "معدات نقل", "آليات", "اليات", "مركبات", "أصول ثابتة", "اصول ثابتة", "الأصول الثابتة", "الاصول الثابتة"})
        ElseIf isAsset Then
            hints.AddRange(New String() {"أصول ثابتة", "اصول ثابتة", "الأصول الثابتة", "الاصول الثابتة", "معدات", "أصول", "اصول"})
        ElseIf normalized.Contains("مصروف") OrElse normalized.Contains("اهلاك") OrElse normalized.Contains("إهلاك") Then
            hints.AddRange(New String() {"مصروفات", "مصروفات إدارية", "مصروفات عمومية", "مصروفات أخرى"})
        ElseIf normalized.Contains("ايراد") OrElse normalized.Contains("إيراد") Then
            hints.AddRange(New String() {"إيرادات", "ايرادات", "إيرادات أخرى", "ايرادات اخرى"})
        ElseIf normalized.Contains("مورد") Then
            hints.AddRange(New String() {"موردين", "الموردين"})
        ElseIf normalized.Contains("عميل") Then
            hints.AddRange(New String() {"عملاء", "العملاء"})
        End If

        ' No recognised category means there is nothing to build conditions from, so the generic
        ' ranked list is returned instead.
        If hints.Count = 0 Then Return FindSuggestedParents(logContext)

        Dim conditions As New List(Of String)()
        Dim parameters As New List(Of SqlParameter)()
        ' Each hint gets its own parameter (@p0, @p1, ...) wrapped in % wildcards. It is tested
        ' against the node name and all three ancestor levels, and the conditions are later joined
        ' with OR.
        For i As Integer = 0 To hints.Count - 1
            Dim p = "@p" & i.ToString(CultureInfo.InvariantCulture)
            Dim cond = "(t.TreeName LIKE " & p &
                       " OR ISNULL(v.TreeName_1,N'') LIKE " & p &
                       " OR ISNULL(v.TreeName_2,N'') LIKE " & p &
                       " OR ISNULL(v.TreeName_3,N'') LIKE " & p & ")"
            conditions.Add(cond)
            parameters.Add(New SqlParameter(p, SqlDbType.NVarChar, 120) With {.Value = "%" & hints(i) & "%"})
        Next

        ' For asset drafts this clause requires an asset or fixed-asset word somewhere in the node
        ' or its ancestors. It also excludes nodes named like a company, customer or supplier, and
        ' any branch under customers or suppliers.
        Dim assetKeywordFilter As String = ""
        If isAsset Then
            assetKeywordFilter =
                "  AND (" & vbCrLf &
                "       t.TreeName LIKE N'%أصول%' OR t.TreeName LIKE N'%اصول%' OR t.TreeName LIKE N'%ثابتة%' OR t.TreeName LIKE N'%ثابته%' OR" & vbCrLf &
                "       ISNULL(v.TreeName_1,N'') LIKE N'%أصول%' OR ISNULL(v.TreeName_1,N'') LIKE N'%اصول%' OR ISNULL(v.TreeName_1,N'') LIKE N'%ثابتة%' OR ISNULL(v.TreeName_1,N'') LIKE N'%ثابته%' OR" & vbCrLf &
                "       ISNULL(v.TreeName_2,N'') LIKE N'%أصول%' OR ISNULL(v.TreeName_2,N'') LIKE N'%اصول%' OR ISNULL(v.TreeName_2,N'') LIKE N'%ثابتة%' OR ISNULL(v.TreeName_2,N'') LIKE N'%ثابته%' OR" & vbCrLf &
                "       ISNULL(v.TreeName_3,N'') LIKE N'%أصول%' OR ISNULL(v.TreeName_3,N'') LIKE N'%اصول%' OR ISNULL(v.TreeName_3,N'') LIKE N'%ثابتة%' OR ISNULL(v.TreeName_3,N'') LIKE N'%ثابته%'" & vbCrLf &
                "  )" & vbCrLf &
                "  AND t.TreeName NOT LIKE N'%شركة%' AND t.TreeName NOT LIKE N'%عميل%' AND t.TreeName NOT LIKE N'%مورد%'" & vbCrLf &
                "  AND ISNULL(v.TreeName_1,N'') NOT LIKE N'%عملاء%' AND ISNULL(v.TreeName_2,N'') NOT LIKE N'%عملاء%' AND ISNULL(v.TreeName_3,N'') NOT LIKE N'%عملاء%'" & vbCrLf &
                "  AND ISNULL(v.TreeName_1,N'') NOT LIKE N'%موردين%' AND ISNULL(v.TreeName_2,N'') NOT LIKE N'%موردين%' AND ISNULL(v.TreeName_3,N'') NOT LIKE N'%موردين%'" & vbCrLf
        End If

        ' These WHEN lines are spliced in ahead of the asset and hint scores, so vehicle-specific
        ' nodes rank first. Example: a node whose own name contains a vehicle term scores 140, one
        ' whose level-3 ancestor does scores 132, and one whose level-3 ancestor says fixed assets
        ' scores 105.
        Dim vehicleScore As String = ""
        If isVehicleAsset Then
            vehicleScore =
                "         WHEN t.TreeName LIKE N'%سيارات%' OR t.TreeName LIKE N'%سيارات نقل%' OR t.TreeName LIKE N'%وسائل نقل%' OR t.TreeName LIKE N'%معدات نقل%' OR t.TreeName LIKE N'%مركبات%' THEN 140" & vbCrLf &
                "         WHEN ISNULL(v.TreeName_3,N'') LIKE N'%سيارات%' OR ISNULL(v.TreeName_3,N'') LIKE N'%وسائل نقل%' OR ISNULL(v.TreeName_3,N'') LIKE N'%معدات نقل%' THEN 132" & vbCrLf &
                "         WHEN ISNULL(v.TreeName_2,N'') LIKE N'%سيارات%' OR ISNULL(v.TreeName_2,N'') LIKE N'%وسائل نقل%' OR ISNULL(v.TreeName_2,N'') LIKE N'%معدات نقل%' THEN 124" & vbCrLf
        End If

        ' Fixed-asset scores of 115, 105 and 98 sit between the vehicle scores and the @primary
        ' scores of 100, 90 and 80.
        Dim assetScore As String = ""
        If isAsset Then
            assetScore =
                "         WHEN t.TreeName LIKE N'%أصول ثابتة%' OR t.TreeName LIKE N'%اصول ثابتة%' OR t.TreeName LIKE N'%الأصول الثابتة%' OR t.TreeName LIKE N'%الاصول الثابتة%' THEN 115" & vbCrLf &
                "         WHEN ISNULL(v.TreeName_3,N'') LIKE N'%أصول ثابتة%' OR ISNULL(v.TreeName_3,N'') LIKE N'%اصول ثابتة%' THEN 105" & vbCrLf &
                "         WHEN ISNULL(v.TreeName_2,N'') LIKE N'%أصول ثابتة%' OR ISNULL(v.TreeName_2,N'') LIKE N'%اصول ثابتة%' THEN 98" & vbCrLf
        End If

        ' Empty vehicleScore and assetScore strings still leave a valid CASE, because the @primary
        ' WHEN lines and ELSE 50 are always present.
        Dim sql As String =
            "SELECT TOP 30 t.TreeID, t.TreeNum, t.TreeName, t.TreeType, t.TreeLevel,
       COALESCE(NULLIF(v.TreeName_3,N''), NULLIF(v.TreeName_2,N''), NULLIF(v.TreeName_1,N''), N'') AS ParentName,
       CASE
 " & vehicleScore & assetScore & "
         WHEN t.TreeName LIKE @primary THEN 100
         WHEN ISNULL(v.TreeName_3,N'') LIKE @primary THEN 90
         WHEN ISNULL(v.TreeName_2,N'') LIKE @primary THEN 80
         ELSE 50
       END AS Score
FROM TblTree t WITH (NOLOCK)
LEFT JOIN ViewTree v WITH (NOLOCK) ON v.TreeID=t.TreeID
WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del") & "
  AND ISNULL(t.TreeName,N'')<>N''
  AND ISNULL(t.HideTree,0)<>1
  AND NOT EXISTS (SELECT 1 FROM TblQaid q WITH (NOLOCK) WHERE q.TreeID=t.TreeID AND ISNULL(q.Del,0)<>1)
 " & assetKeywordFilter & "
  AND (" & String.Join(" OR ", conditions.ToArray()) & ")
ORDER BY Score DESC, t.TreeNum, t.TreeName"

        ' @primary is the first hint of the chosen category and drives the base score. It is added
        ' after the loop so its name cannot clash with @p0..@pN, and hints(0) exists because an
        ' empty list returned earlier.
        parameters.Add(New SqlParameter("@primary", SqlDbType.NVarChar, 120) With {.Value = "%" & hints(0) & "%"})

        Dim items As New List(Of SilaAccountParentInfo)()
        Dim dt = SilaSqlExecutor.ExecuteLookup(sql, parameters, logContext)
        For Each row As DataRow In dt.Rows
            Dim item = ToParentInfo(row)
            If item IsNot Nothing AndAlso item.TreeId > 0 Then items.Add(item)
        Next

        ' Asset drafts return an empty list instead of falling back, so unrelated expense or
        ' revenue parents are never proposed for an asset.
        If items.Count = 0 AndAlso Not isAsset Then
            Return FindSuggestedParents(logContext)
        End If

        Return items
    End Function

    ''' <summary>
    ''' Validation runs in this order: draft, cleaned name, parent id, permission, then connection
    ''' string. Each failure throws a plain Exception carrying an Arabic user message. On success it
    ''' returns either a new row with Created True or an existing exact match with Created False.
    ''' </summary>
    Public Shared Function SaveAccount(draft As SilaAccountCreateDraft, logContext As SilaAiLogContext) As SilaAccountCreateResult
        If draft Is Nothing Then Throw New Exception("مسودة الحساب غير صالحة.")

        ' The cleaned name is written back into the caller's draft, so the caller sees the same
        ' name that was matched and stored.
        draft.AccountName = CleanText(draft.AccountName)
        If draft.AccountName = "" Then Throw New Exception("اسم الحساب مطلوب.")
        If draft.ParentTreeId <= 0 Then Throw New Exception("يجب تحديد الحساب الأب قبل إنشاء الحساب.")
        If Not CanCreateAccounts(logContext) Then Throw New Exception("لا تملك صلاحية إنشاء حساب جديد في دليل الحسابات.")

        Dim connectionString As String = SilaSqlExecutor.GetConnectionString()
        If String.IsNullOrWhiteSpace(connectionString) Then Throw New Exception("تعذر قراءة اتصال قاعدة البيانات.")

        ' One timestamp feeds both SaveDate and SaveTime, so the two columns cannot straddle
        ' midnight.
        Dim now As Date = Date.Now
        Dim userId As Integer = SafeCurrentUserId()
        SilaUserHistoryService.LogUserContextAppliedToSave("account_entry", userId, logContext)

        Using con As New SqlConnection(connectionString)
            con.Open()
            Using tx = con.BeginTransaction()
                Try
                    ' An account with the same trimmed name under the same parent is returned
                    ' as-is. This makes repeated requests idempotent, and the commit just ends the
                    ' read-only transaction.
                    Dim existing = FindExactAccount(con, tx, draft.AccountName, draft.ParentTreeId)
                    If existing IsNot Nothing AndAlso existing.TreeId > 0 Then
                        tx.Commit()
                        Return existing
                    End If

                    ' The transactional overload reads the parent WITH (UPDLOCK, HOLDLOCK), so the
                    ' parent row stays locked until commit or rollback.
                    Dim parent = LoadParent(con, tx, draft.ParentTreeId)
                    If parent Is Nothing OrElse parent.TreeId <= 0 Then Throw New Exception("الحساب الأب غير موجود.")
                    ' Parents carrying live TblQaid rows are refused; soft-deleted rows with Del=1
                    ' are ignored by this check.
                    If ParentHasMovement(con, tx, parent.TreeId) Then
                        Throw New Exception("لا يمكن إنشاء حساب فرعي تحت حساب لديه حركة من Telegram. اختر حساباً أباً آخر.")
                    End If

                    Dim nextTreeNum As String = GenerateNextTreeNum(con, tx, parent)
                    If nextTreeNum = "" Then Throw New Exception("تعذر توليد رقم الحساب الجديد.")
                    ' Example: parent "12" and new number "1216" give the dotted form "12-16".
                    Dim treeNumDoted As String = BuildTreeNumDoted(parent.TreeNum, nextTreeNum)
                    ' The child level is the parent's level plus one, never below 0, so a parent
                    ' stored with a negative level still yields 0.
                    Dim level As Integer = Math.Max(0, parent.TreeLevel + 1)
                    ' A blank TreeType in the draft inherits the parent's type.
                    Dim treeType As String = If(String.IsNullOrWhiteSpace(draft.TreeType), parent.TreeType, draft.TreeType)

                    ' The keys are matched case-insensitively. InsertRow silently drops any key
                    ' that is not a column of TblTree, so adding a field here has no effect on
                    ' databases that lack it.
                    Dim values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase) From {
                        {"TreeParentID", parent.TreeId},
                        {"TreeNum", nextTreeNum},
                        {"TreeNumDoted", treeNumDoted},
                        {"TreeName", draft.AccountName},
                        {"TreeType", treeType},
                        {"TreeLevel", level},
                        {"TreeMelsavel", 0D},
                        {"TreeNote", ""},
                        {"ContCode", "+218"},
                        {"MobileNo", ""},
                        {"HideTree", 0},
                        {"IsMa", If(draft.IsMa, 1, 0)},
                        {"IsDa", If(draft.IsDa, 1, 0)},
                        {"MelsavelFirstMa", 0D},
                        {"MelsavelFirstDa", 0D},
                        {"TreeCurrID", CurrentSystemCurrencyId()},
                        {"TreeCostID", 0},
                        {"ChShowInAllTreeCost", 0},
                        {"SaveUser", userId},
                        {"SaveDate", now.Date},
                        {"SaveTime", now.ToString("HH:mm:ss", CultureInfo.InvariantCulture)},
                        {"Del", 0}
                    }

                    ' InsertRow returns the identity as Long; CInt narrows it and would throw on
                    ' values above Integer.MaxValue.
                    Dim treeId As Integer = CInt(InsertRow(con, tx, "TblTree", values, "TreeID"))
                    ' The commit happens before the result and history are built, so a failure in
                    ' WriteTelegramHistory still reaches the caller even though the account row
                    ' stays saved. The Rollback in Catch then fails and is swallowed.
                    tx.Commit()

                    Dim resultItem As New SilaAccountCreateResult With {
                        .TreeId = treeId,
                        .TreeNum = nextTreeNum,
                        .TreeName = draft.AccountName,
                        .ParentTreeId = parent.TreeId,
                        .ParentTreeName = parent.TreeName,
                        .Created = True
                    }
                    ' The history text uses the format "[number - name]" under "[parent number -
                    ' parent name]".
                    Dim historyNote As String = "إنشاء حساب عبر الذكاء الاصطناعي سيلا من Telegram: [" & nextTreeNum & " - " & draft.AccountName & "] تحت [" & parent.TreeNum & " - " & parent.TreeName & "]"
                    SilaUserHistoryService.WriteTelegramHistory(0L, treeId, "إضافة حساب Telegram AI", historyNote, logContext)
                    Return resultItem
                Catch
                    ' Rollback is wrapped so that its own failure, for example after an earlier
                    ' commit, cannot replace the original exception; a bare Throw then rethrows
                    ' that original.
                    Try : tx.Rollback() : Catch : End Try
                    Throw
                End Try
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Web AI account creation inside the worker transaction.
    ''' </summary>
    Friend Shared Function SaveWebAccount(c As SqlConnection, tx As SqlTransaction,
            draft As SilaWebAccountDraft, userNo As Long) As SilaAccountCreateResult
        ' The transaction must belong to this exact connection. The method never commits or rolls
        ' back, so the caller owns the outcome of every write made here.
        If c Is Nothing OrElse tx Is Nothing OrElse tx.Connection IsNot c Then
            Throw New InvalidOperationException("SaveWebAccount needs the worker transaction.")
        End If
        If draft Is Nothing OrElse draft.ParentTreeId <= 0 Then
            Throw New SilaWebRejection("WEB_ACCOUNT_ROOT_MISSING", "account_kind")
        End If

        ' Only Trim is applied here, unlike CleanText, so commas, apostrophes and inner whitespace
        ' runs are kept in the stored name.
        Dim name As String = If(draft.AccountName, "").Trim()
        If name = "" Then Throw New SilaWebRejection("WEB_ACCOUNT_NAME_REQUIRED", "name")
        ' Schema absence is raised as InvalidOperationException rather than a rejection, so
        ' callers can tell a configuration error apart from bad input.
        If Not SilaRuntimeSchemaInspector.HasDatabaseColumn("TblTree", "Del") Then _
            Throw New InvalidOperationException("WEB_ACCOUNT_SCHEMA_CHECK_FAILED")

        ' The numbering lock is taken before the duplicate lookup, so both the lookup and the
        ' number generation below run after it within the same transaction.
        VelratoTreeImportProfile.AcquireNumberingLock(c, tx)
        Dim existing = FindExactAccount(c, tx, name, draft.ParentTreeId)
        ' A duplicate returns the existing row with Created False and performs no writes.
        If existing IsNot Nothing AndAlso existing.TreeId > 0 Then Return existing

        Dim parent = LoadParent(c, tx, draft.ParentTreeId)
        If parent Is Nothing OrElse parent.TreeId <= 0 Then
            Throw New SilaWebRejection("WEB_ACCOUNT_ROOT_MISSING", "account_kind")
        End If

        ' Unlike ParentHasMovement, this check counts every TblQaid row, including soft-deleted
        ' ones, and reads without NOLOCK inside the transaction.
        Using cmd As New SqlCommand("SELECT TOP(1) 1 FROM dbo.TblQaid WHERE TreeID=@p", c, tx)
            cmd.Parameters.Add("@p", SqlDbType.BigInt).Value = parent.TreeId
            If cmd.ExecuteScalar() IsNot Nothing Then
                Throw New SilaWebRejection("WEB_PARENT_HAS_MOVEMENT", "account_kind")
            End If
        End Using

        ' The parent level is floored at 0 before adding one. A parent at level 8 yields 9 and is
        ' accepted, while a parent at level 9 yields 10 and is rejected.
        Dim level As Long = Math.Max(0, parent.TreeLevel) + 1L
        If level >= 10 Then Throw New SilaWebRejection("WEB_ACCOUNT_LEVEL_LIMIT", "account_kind")

        ' The candidate number must pass IsValidNumber and must not already exist anywhere;
        ' otherwise the request is rejected as a number conflict.
        Dim numberResult = VelratoTreeImportProfile.NextNumberFor(c, tx, parent.TreeId, parent.TreeNum, draft.NumberingMode)
        If Not VelratoTreeImportProfile.IsValidNumber(numberResult.TreeNum) OrElse
                VelratoTreeImportProfile.NumberExists(c, tx, numberResult.TreeNum) Then
            Throw New SilaWebRejection("WEB_ACCOUNT_NUMBER_CONFLICT", "account_kind")
        End If

        ' One column set is fetched and shared by InsertAccountCore and the optional-field update,
        ' so both see the same schema.
        Dim existingColumns = VelratoTreeImportProfile.ExistingColumns(c, tx)
        Dim treeId = VelratoTreeImportProfile.InsertAccountCore(c, tx, existingColumns, parent.TreeId,
                                                             level, numberResult, name,
                                                             parent.TreeType, draft.CurrencyId, userNo,
                                                             Nothing, draft.CostCenterId)

        ' These optional fields are written only if the column exists. A blank country code
        ' defaults to "+218", and the text fields are trimmed with null treated as empty.
        Dim extras As New List(Of KeyValuePair(Of String, Object)) From {
            New KeyValuePair(Of String, Object)("MobileNo", If(draft.MobileNo, "").Trim()),
            New KeyValuePair(Of String, Object)("ContCode", If(String.IsNullOrWhiteSpace(draft.CountryCode), "+218", draft.CountryCode.Trim())),
            New KeyValuePair(Of String, Object)("TreeAddress", If(draft.Address, "").Trim()),
            New KeyValuePair(Of String, Object)("TreeNote", If(draft.Note, "").Trim()),
            New KeyValuePair(Of String, Object)("EmpMoratab", 0D),
            New KeyValuePair(Of String, Object)("EmpHoures", 0D),
            New KeyValuePair(Of String, Object)("EmpHouresMoratab", 0D),
            New KeyValuePair(Of String, Object)("EmpHouresPlusMoratab", 0D),
            New KeyValuePair(Of String, Object)("EmpBioID", ""),
            New KeyValuePair(Of String, Object)("EmpPayrollGroup", ""),
            New KeyValuePair(Of String, Object)("EmpPayrollActive", 1)}
        ' A single UPDATE is built from whichever extra columns exist and is skipped entirely when
        ' none do. Column names come from the fixed list above, never from input.
        Using cmd As New SqlCommand()
            cmd.Connection = c : cmd.Transaction = tx
            Dim sets As New List(Of String)
            For Each extra In extras
                If existingColumns.Contains(extra.Key) Then
                    sets.Add("[" & extra.Key & "]=@" & extra.Key)
                    cmd.Parameters.AddWithValue("@" & extra.Key, extra.Value)
                End If
            Next
            If sets.Count > 0 Then
                cmd.CommandText = "UPDATE dbo.TblTree SET " & String.Join(",", sets) & " WHERE TreeID=@TreeID"
                cmd.Parameters.Add("@TreeID", SqlDbType.BigInt).Value = treeId
                cmd.ExecuteNonQuery()
            End If
        End Using

        ' CInt narrows the Long id the same way SaveAccount does.
        Return New SilaAccountCreateResult() With {
            .TreeId = CInt(treeId),
            .TreeNum = numberResult.TreeNum,
            .TreeName = name,
            .ParentTreeId = parent.TreeId,
            .ParentTreeName = parent.TreeName,
            .Created = True}
    End Function

    ''' <summary>
    ''' Columns absent from the source query come back as "" or 0. The public queries carry no
    ''' TreeParentID, HierarchyPath, HasMovement or HasChildren, so those fields stay empty, 0 or
    ''' False there.
    ''' </summary>
    Private Shared Function ToParentInfo(row As DataRow) As SilaAccountParentInfo
        If row Is Nothing Then Return Nothing
        Return New SilaAccountParentInfo() With {
            .TreeId = SafeRowInt(row, "TreeID"),
            .ParentTreeId = SafeRowInt(row, "TreeParentID"),
            .TreeNum = SafeRowString(row, "TreeNum"),
            .TreeName = SafeRowString(row, "TreeName"),
            .TreeType = SafeRowString(row, "TreeType"),
            .TreeLevel = SafeRowInt(row, "TreeLevel"),
            .ParentName = SafeRowString(row, "ParentName"),
            .HierarchyPath = SafeRowString(row, "HierarchyPath"),
            .HasMovement = SafeRowInt(row, "HasMovement") <> 0,
            .HasChildren = SafeRowInt(row, "HasChildren") <> 0,
            .Score = SafeRowDecimal(row, "Score")}
    End Function

    ''' <summary>
    ''' Unlike the public overload, this one runs in the caller's transaction and takes UPDLOCK and
    ''' HOLDLOCK on the parent row. It also computes HasMovement and HasChildren, while leaving
    ''' ParentName and HierarchyPath empty.
    ''' </summary>
    Private Shared Function LoadParent(con As SqlConnection, tx As SqlTransaction, parentTreeId As Integer) As SilaAccountParentInfo
        Using cmd As New SqlCommand("SELECT TOP 1 TreeID, TreeParentID, TreeNum, TreeName, TreeType, TreeLevel, N'' AS ParentName," & vbCrLf &
                                    "       N'' AS HierarchyPath," & vbCrLf &
                                    "       CASE WHEN EXISTS (SELECT 1 FROM TblQaid q WITH (NOLOCK) WHERE q.TreeID=TblTree.TreeID AND ISNULL(q.Del,0)<>1) THEN 1 ELSE 0 END AS HasMovement," & vbCrLf &
                                    "       CASE WHEN EXISTS (SELECT 1 FROM TblTree child WITH (NOLOCK) WHERE child.TreeParentID=TblTree.TreeID) THEN 1 ELSE 0 END AS HasChildren," & vbCrLf &
                                    "       0 AS Score" & vbCrLf &
                                    "FROM TblTree WITH (UPDLOCK, HOLDLOCK)" & vbCrLf &
                                    "WHERE TreeID=@tree_id AND " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "", "Del"), con, tx)
            cmd.Parameters.Add(New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = parentTreeId})
            Using da As New SqlDataAdapter(cmd)
                Dim dt As New DataTable()
                da.Fill(dt)
                If dt.Rows.Count = 0 Then Return Nothing
                Return ToParentInfo(dt.Rows(0))
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The stored name is trimmed before the comparison, so " Cash " matches "Cash"; case
    ''' sensitivity follows the column collation. With duplicates, the lowest TreeID wins. The
    ''' NOLOCK read can see uncommitted rows from other transactions.
    ''' </summary>
    Private Shared Function FindExactAccount(con As SqlConnection, tx As SqlTransaction, accountName As String, parentTreeId As Integer) As SilaAccountCreateResult
        Using cmd As New SqlCommand("SELECT TOP 1 t.TreeID, t.TreeNum, t.TreeName, t.TreeParentID, ISNULL(p.TreeName,N'') AS ParentTreeName" & vbCrLf &
                                    "FROM TblTree t WITH (NOLOCK)" & vbCrLf &
                                    "LEFT JOIN TblTree p WITH (NOLOCK) ON p.TreeID=t.TreeParentID" & vbCrLf &
                                    "WHERE " & SilaRuntimeSchemaInspector.BuildOptionalSoftDeletePredicate("TblTree", "t", "Del") & vbCrLf &
                                    "  AND LTRIM(RTRIM(t.TreeName))=@tree_name" & vbCrLf &
                                    "  AND t.TreeParentID=@parent_tree_id" & vbCrLf &
                                    "ORDER BY t.TreeID", con, tx)
            cmd.Parameters.Add(New SqlParameter("@tree_name", SqlDbType.NVarChar, 250) With {.Value = accountName})
            cmd.Parameters.Add(New SqlParameter("@parent_tree_id", SqlDbType.Int) With {.Value = parentTreeId})
            Using rd = cmd.ExecuteReader()
                If Not rd.Read() Then Return Nothing
                Return New SilaAccountCreateResult With {
                    .TreeId = SafeReaderInt(rd, "TreeID"),
                    .TreeNum = SafeReaderString(rd, "TreeNum"),
                    .TreeName = SafeReaderString(rd, "TreeName"),
                    .ParentTreeId = SafeReaderInt(rd, "TreeParentID"),
                    .ParentTreeName = SafeReaderString(rd, "ParentTreeName"),
                    .Created = False}
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Any non-deleted TblQaid row for the tree counts as movement; rows with Del=1 are ignored.
    ''' </summary>
    Private Shared Function ParentHasMovement(con As SqlConnection, tx As SqlTransaction, parentTreeId As Integer) As Boolean
        Using cmd As New SqlCommand("SELECT TOP 1 1 FROM TblQaid WITH (NOLOCK) WHERE TreeID=@tree_id AND ISNULL(Del,0)<>1", con, tx)
            cmd.Parameters.Add(New SqlParameter("@tree_id", SqlDbType.Int) With {.Value = parentTreeId})
            Dim v = cmd.ExecuteScalar()
            Return v IsNot Nothing AndAlso v IsNot DBNull.Value
        End Using
    End Function

    ''' <summary>
    ''' Takes the child TreeNum that is longest and then greatest as text, strips the parent prefix,
    ''' and increments the remainder. Example: parent "12" with children "129" and "1215" picks
    ''' "1215" because it is longer, giving serial "15", then "16", then "1216". With no children
    ''' the result is "121".
    ''' </summary>
    Private Shared Function GenerateNextTreeNum(con As SqlConnection, tx As SqlTransaction, parent As SilaAccountParentInfo) As String
        Dim parentNum As String = If(parent.TreeNum, "").Trim()
        Using cmd As New SqlCommand("SELECT TOP 1 TreeNum" & vbCrLf &
                                    "FROM TblTree WITH (UPDLOCK, HOLDLOCK)" & vbCrLf &
                                    "WHERE TreeParentID=@parent_id AND ISNULL(TreeNum,N'')<>N''" & vbCrLf &
                                    "ORDER BY LEN(TreeNum) DESC, TreeNum DESC", con, tx)
            cmd.Parameters.Add(New SqlParameter("@parent_id", SqlDbType.Int) With {.Value = parent.TreeId})
            Dim maxNum As String = Convert.ToString(cmd.ExecuteScalar(), CultureInfo.InvariantCulture).Trim()
            ' With no children the first child is simply the parent number followed by "1".
            If maxNum = "" Then Return parentNum & "1"

            Dim serial As String = maxNum
            If parentNum <> "" AndAlso maxNum.StartsWith(parentNum, StringComparison.OrdinalIgnoreCase) Then
                serial = maxNum.Substring(parentNum.Length)
            End If
            ' When the maximum equals the parent number, the stripped serial is empty, so the
            ' whole number is incremented instead. Example: parent "12" with max "12" gives "12" &
            ' "13" = "1213".
            If serial = "" Then serial = maxNum
            Return parentNum & GetNextSerial(serial)
        End Using
    End Function

    ''' <summary>
    ''' Inserts a dash between the parent prefix and the child suffix. A number that does not start
    ''' with the parent number is returned unchanged with no dash.
    ''' </summary>
    Private Shared Function BuildTreeNumDoted(parentNum As String, treeNum As String) As String
        Dim cleanParent As String = If(parentNum, "").Trim()
        Dim cleanNum As String = If(treeNum, "").Trim()
        If cleanParent <> "" AndAlso cleanNum.StartsWith(cleanParent, StringComparison.OrdinalIgnoreCase) Then
            Return cleanParent & "-" & cleanNum.Substring(cleanParent.Length)
        End If
        Return cleanNum
    End Function

    Private Shared Function InsertRow(con As SqlConnection, tx As SqlTransaction, tableName As String, values As Dictionary(Of String, Object), identityColumn As String) As Long
        Dim validColumns = LoadTableColumns(con, tx, tableName)
        Dim cols As New List(Of String)()
        Dim pars As New List(Of String)()
        Dim sqlParams As New List(Of SqlParameter)()
        Dim i As Integer = 0

        For Each kv In values
            If Not validColumns.Contains(kv.Key) Then Continue For
            Dim p As String = "@p" & i.ToString(CultureInfo.InvariantCulture)
            ' Doubling "]" keeps a column name inside its brackets.
            cols.Add("[" & kv.Key.Replace("]", "]]") & "]")
            pars.Add(p)
            sqlParams.Add(New SqlParameter(p, If(kv.Value, DBNull.Value)))
            i += 1
        Next

        ' An empty column list would produce invalid SQL, so it is reported with the table name
        ' instead.
        If cols.Count = 0 Then Throw New Exception("لا توجد حقول صالحة للحفظ في " & tableName)
        ' The table name is restricted to ASCII letters, digits and underscores before being
        ' concatenated into the statement.
        Dim sql As String = "INSERT INTO [" & SafeSqlTableName(tableName) & "] (" & String.Join(", ", cols.ToArray()) & ") "
        If identityColumn <> "" AndAlso validColumns.Contains(identityColumn) Then
            sql &= "OUTPUT INSERTED.[" & identityColumn.Replace("]", "]]") & "] "
        End If
        sql &= "VALUES (" & String.Join(", ", pars.ToArray()) & ")"

        Using cmd As New SqlCommand(sql, con, tx)
            For Each p In sqlParams
                cmd.Parameters.Add(p)
            Next
            If identityColumn <> "" AndAlso validColumns.Contains(identityColumn) Then
                Dim v As Object = cmd.ExecuteScalar()
                If v Is Nothing OrElse v Is DBNull.Value Then Throw New Exception("تعذر الحصول على رقم الحساب الجديد.")
                Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
            End If
            cmd.ExecuteNonQuery()
        End Using
        Return 0
    End Function

    ''' <summary>
    ''' Column names are looked up by table name only, in any schema, and compared
    ''' case-insensitively. An empty result throws, which stops InsertRow before any SQL is built.
    ''' </summary>
    Private Shared Function LoadTableColumns(con As SqlConnection, tx As SqlTransaction, tableName As String) As HashSet(Of String)
        Dim result As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using cmd As New SqlCommand("SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME=@table_name", con, tx)
            cmd.Parameters.Add(New SqlParameter("@table_name", SqlDbType.NVarChar, 128) With {.Value = SafeSqlTableName(tableName)})
            Using rd = cmd.ExecuteReader()
                While rd.Read()
                    result.Add(Convert.ToString(rd("COLUMN_NAME"), CultureInfo.InvariantCulture).Trim())
                End While
            End Using
        End Using
        If result.Count = 0 Then Throw New Exception("الجدول غير موجود أو لا يمكن قراءة حقوله: " & tableName)
        Return result
    End Function

    ''' <summary>
    ''' Uses TelvaBexModule.SysCurrID when it parses to a positive integer. Any other value, or an
    ''' exception while reading it, yields 1.
    ''' </summary>
    Private Shared Function CurrentSystemCurrencyId() As Integer
        Try
            Dim cur As Integer = 0
            If Integer.TryParse(Convert.ToString(TelvaBexModule.SysCurrID, CultureInfo.InvariantCulture), cur) AndAlso cur > 0 Then Return cur
        Catch
        End Try
        Return 1
    End Function

    ''' <summary>
    ''' Increments the rightmost digit and carries left across nines, skipping non-digit characters.
    ''' Examples: "A19" becomes "A20", "1A9" becomes "2A0", and "99" becomes "100". A string with no
    ''' digits gets "1" prefixed, so "AB" becomes "1AB".
    ''' </summary>
    Private Shared Function GetNextSerial(serial As String) As String
        Dim clean As String = If(serial, "").Trim()
        If clean = "" Then Return "1"
        Dim chars() As Char = clean.ToCharArray()
        For i As Integer = chars.Length - 1 To 0 Step -1
            If Char.IsDigit(chars(i)) Then
                If chars(i) = "9"c Then
                    chars(i) = "0"c
                Else
                    chars(i) = ChrW(AscW(chars(i)) + 1)
                    Return New String(chars)
                End If
            End If
        Next
        Return "1" & New String(chars)
    End Function

    ''' <summary>
    ''' Commas and apostrophes become spaces and whitespace runs collapse to one space. Example: "
    ''' Car ,  Rent'al " becomes "Car Rent al". Null becomes "".
    ''' </summary>
    Private Shared Function CleanText(value As String) As String
        Return Regex.Replace((If(value, "")).Replace(",", " ").Replace("'", " ").Trim(), "\s+", " ").Trim()
    End Function

    ''' <summary>
    ''' Anything outside [A-Za-z0-9_], including the empty string and schema-qualified names,
    ''' throws.
    ''' </summary>
    Private Shared Function SafeSqlTableName(value As String) As String
        Dim clean As String = If(value, "").Trim()
        If Not Regex.IsMatch(clean, "^[A-Za-z0-9_]+$") Then Throw New Exception("اسم جدول غير صالح.")
        Return clean
    End Function

    ''' <summary>
    ''' Returns 0 when TelvaBexModule.User cannot be converted to an Integer.
    ''' </summary>
    Private Shared Function SafeCurrentUserId() As Integer
        Try
            Return Convert.ToInt32(TelvaBexModule.User, CultureInfo.InvariantCulture)
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns "" for a null row, a missing column, DBNull or any conversion error; otherwise the
    ''' value is trimmed.
    ''' </summary>
    Private Shared Function SafeRowString(row As DataRow, columnName As String) As String
        Try
            If row Is Nothing OrElse row.Table Is Nothing OrElse Not row.Table.Columns.Contains(columnName) OrElse row(columnName) Is DBNull.Value Then Return ""
            Return Convert.ToString(row(columnName), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' NumberStyles.Any accepts group separators, so "1,234" parses as 1234. Anything unparsable
    ''' becomes 0.
    ''' </summary>
    Private Shared Function SafeRowInt(row As DataRow, columnName As String) As Integer
        Try
            Dim value As Integer = 0
            If Integer.TryParse(SafeRowString(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then Return value
        Catch
        End Try
        Return 0
    End Function

    Private Shared Function SafeRowDecimal(row As DataRow, columnName As String) As Decimal
        Try
            Dim value As Decimal = 0D
            If Decimal.TryParse(SafeRowString(row, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then Return value
        Catch
        End Try
        Return 0D
    End Function

    ''' <summary>
    ''' GetOrdinal throws for an unknown column; that exception is caught and treated like DBNull,
    ''' so the method returns "".
    ''' </summary>
    Private Shared Function SafeReaderString(reader As SqlDataReader, columnName As String) As String
        Try
            Dim ordinal As Integer = reader.GetOrdinal(columnName)
            If reader.IsDBNull(ordinal) Then Return ""
            Return Convert.ToString(reader.GetValue(ordinal), CultureInfo.InvariantCulture).Trim()
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Built on SafeReaderString, so a missing, null or non-numeric column all yield 0.
    ''' </summary>
    Private Shared Function SafeReaderInt(reader As SqlDataReader, columnName As String) As Integer
        Dim value As Integer = 0
        If Integer.TryParse(SafeReaderString(reader, columnName), NumberStyles.Any, CultureInfo.InvariantCulture, value) Then Return value
        Return 0
    End Function

End Class
