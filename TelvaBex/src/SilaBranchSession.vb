' Holds the session's active work branch in shared state and decides which branches the current
' user may see and work in. ChooseAfterLogin, ActivateAfterSetup and SwitchBranch each build a
' work-branch table through WorkBranches, pick a row (a preferred one, the default, or the one
' chosen in FrmChooseBranch) and pass it to Apply. Apply sets the current branch on
' TelvaBexModule, overlays the branch's default cost centre and store on the user row, and raises
' WorkBranchChanged. The first Apply after Reset captures the card's own cost centre and store, so
' that Reset can put them back and UserCostCentreFilter can tell card values from branch defaults.
' Every permission check treats user number 0 as unrestricted.
Imports System.Data.SqlClient
Imports System.Globalization

''' <summary>Branch runtime state: active branch, permission resolution, and
''' post-login branch selection.</summary>
Public NotInheritable Class SilaBranchSession

    ''' <summary>
    ''' Raised with a Nothing sender after every Apply and every Reset, so listeners hear about both
    ''' a newly set branch and a cleared one.
    ''' </summary>
    Public Shared Event WorkBranchChanged As EventHandler

    ''' <summary>
    ''' Serves two roles: as a user-table column, its presence decides whether the switch permission
    ''' is checked at all; as a legacy field name, it is what SilaPermissionEvaluator is asked
    ''' about.
    ''' </summary>
    Public Const SwitchWorkBranchColumn As String = "SwitchWorkBranch"

    ''' <summary>Number of work branches available to the current user.</summary>
    Private Shared _workBranchCount As Integer = 0

    ''' <summary>Single-branch statement hint (shown when the user sees one branch).</summary>
    Public Const SingleBranchStatementHint As String = "أنت مربوط بفرع واحد، فيظهر الكشف لهذا الفرع. الكشف الشامل لمن مُنح أكثر من فرع في بطاقة المستخدم."

    ''' <summary>
    ''' Set by the first ApplyBranchDefaultsToSession after Reset. While it is False,
    ''' UserCostCentreFilter answers from the live user row instead.
    ''' </summary>
    Private Shared _cardTreeCostCaptured As Boolean = False
    ''' <summary>
    ''' The card's TreeCostID as a number, read before any branch default overwrote it in the user
    ''' row.
    ''' </summary>
    Private Shared _cardTreeCostID As Long = 0
    ''' <summary>
    ''' Every positive DefaultTreeCostID found in ReadBranches(Cs(), True). It is used to recognise
    ''' a card cost centre that is also some branch's default.
    ''' </summary>
    Private Shared _branchDefaultCosts As HashSet(Of Long)
    ''' <summary>The card's cost centre and store as the user row held them before branch defaults replaced them.</summary>
    Private Shared _cardValues As Object()

    ''' <summary>
    ''' One-shot branch request. ChooseAfterLogin reads it and then zeroes it.
    ''' </summary>
    Friend Shared PreferredBranchID As Long
    Friend Shared BranchBeforeOutage As Long

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The user row gets the card's cost centre and store back (a branch's defaults replaced them),
    ''' and clearing the capture flag makes the next Apply recapture them from it.
    ''' </summary>
    Public Shared Sub Reset()
        ' Values are restored only if a capture took place. The StoreID slot is Nothing when the
        ' user table had no StoreID column, and in that case the store is left as it is.
        If _cardValues IsNot Nothing AndAlso TelvaBexModule.UserDr IsNot Nothing Then
            TelvaBexModule.UserDr("TreeCostID") = _cardValues(0)
            If _cardValues(1) IsNot Nothing Then TelvaBexModule.UserDr("StoreID") = _cardValues(1)
        End If
        ' All capture state is cleared together, so a later session never mixes an old card value
        ' with a new branch's defaults.
        _cardValues = Nothing
        TelvaBexModule.CurrentBranchID = 0
        TelvaBexModule.CurrentBranchName = ""
        _workBranchCount = 0
        _cardTreeCostCaptured = False
        _cardTreeCostID = 0
        _branchDefaultCosts = Nothing
        VelratoBranchScope.Invalidate()
        RaiseEvent WorkBranchChanged(Nothing, EventArgs.Empty)
    End Sub

    Public Shared Function Active() As Boolean
        ' Reset sets the ID to 0, so this stays False when branches are disabled and after a
        ' failed login.
        Return TelvaBexModule.CurrentBranchID > 0
    End Function

    ''' <summary>System-wide branch permission: see other branches and their data.</summary>
    Public Shared Function CanSeeAllBranches() As Boolean
        Try
            ' A failed conversion or evaluator call throws, and the catch then denies.
            If CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)) = 0 Then Return True
            Return SilaPermissionEvaluator.CanExecuteLegacyField("ShowAllBranches", False)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>System-wide branch permission: switch the active work branch.</summary>
    Public Shared Function CanChangeBranch() As Boolean
        Try
            ' Follows the same rules as CanSeeAllBranches: user 0 is allowed, and any exception
            ' denies.
            If CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)) = 0 Then Return True
            Return SilaPermissionEvaluator.CanExecuteLegacyField("ChangeBranch", False)
        Catch
            Return False
        End Try
    End Function

    Public Shared Function CanSwitchWorkBranch() As Boolean
        Try
            ' Unlike the two checks above, this one leans toward allowing. A missing user row or a
            ' user table without the SwitchWorkBranch column returns True, the evaluator receives
            ' True as its second argument, and an exception also returns True.
            If CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)) = 0 Then Return True
            If TelvaBexModule.UserDr Is Nothing OrElse TelvaBexModule.UserDr.Table Is Nothing OrElse Not TelvaBexModule.UserDr.Table.Columns.Contains(SwitchWorkBranchColumn) Then Return True
            Return SilaPermissionEvaluator.CanExecuteLegacyField(SwitchWorkBranchColumn, True)
        Catch
            Return True
        End Try
    End Function

    Public Shared Function CanSwitchNow() As Boolean
        ' Switching is offered only with an active branch and at least two work branches. For
        ' example, three work branches plus the permission gives True, while a single branch gives
        ' False.
        Return Active() AndAlso _workBranchCount > 1 AndAlso CanSwitchWorkBranch()
    End Function

    ''' <summary>Strict branch-feature read used by schema readiness and desktop activation.</summary>
    Friend Shared Function ReadFeatureEnabled(connection As SqlConnection, transaction As SqlTransaction) As Boolean
        ' COL_LENGTH returns 0 for a database without the UseBranches column. Otherwise the query
        ' goes through sp_executesql, so the statement naming UseBranches is compiled only when
        ' the column exists. HOLDLOCK holds the setting row for the rest of a caller's
        ' transaction. Only the lowest-IDNumber row whose ProgGroupNo is 0 or NULL is read.
        Using command As New SqlCommand("IF COL_LENGTH(N'dbo.TblProgSetting',N'UseBranches') IS NULL SELECT CONVERT(int,0); ELSE EXEC sys.sp_executesql N'SELECT TOP(1) CONVERT(int,ISNULL(UseBranches,0)) FROM dbo.TblProgSetting WITH(HOLDLOCK) WHERE ISNULL(ProgGroupNo,0)=0 ORDER BY IDNumber';", connection, transaction)
            Dim value = command.ExecuteScalar()
            ' With no matching row, ExecuteScalar returns Nothing. That case raises an error
            ' instead of meaning "disabled", which is what makes this read strict.
            If value Is Nothing OrElse IsDBNull(value) Then
                Throw New InvalidOperationException("تعذر التحقق من إعداد الفروع للشركة.")
            End If
            ' Any nonzero value means enabled, so both 1 and 2 give True.
            Return Convert.ToInt32(value, CultureInfo.InvariantCulture) <> 0
        End Using
    End Function

    Public Shared Function FeatureEnabledStrict() As Boolean
        ' The connection is opened without a transaction. An unreachable database throws rather
        ' than returning False.
        Using connection As New SqlConnection(Cs())
            connection.Open()
            Return ReadFeatureEnabled(connection, Nothing)
        End Using
    End Function

    Private Shared Function Cs() As String
        Return VelratoFinancialStatementsSchemaService.ResolveConnectionString("")
    End Function

    Public Shared Function MainBranchId(cs As String) As Long
        For Each valueRow As DataRow In VelratoBranchService.ReadBranches(cs, True).Rows
            ' The first row flagged IsMainBranch wins. If no row is flagged, the result is 0.
            If Convert.ToBoolean(valueRow("IsMainBranch"), CultureInfo.InvariantCulture) Then
                Return Convert.ToInt64(valueRow("BranchID"), CultureInfo.InvariantCulture)
            End If
        Next
        Return 0
    End Function

    Public Shared Function AllowedBranchIds(cs As String) As HashSet(Of Long)
        ' Nothing means unrestricted, and FilterBranches then keeps every row.
        If CanSeeAllBranches() Then Return Nothing
        Dim mainBranch = MainBranchId(cs)
        Dim result As New HashSet(Of Long)
        For Each id In VelratoBranchService.AllowedBranchIds(cs, CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing)))
            ' A stored ID of 0 or less stands for the main branch. For example, configured IDs {0,
            ' 7} with main branch 3 give {3, 7}. Without a main branch, that entry is dropped.
            Dim branchId = If(id > 0, id, mainBranch)
            If branchId > 0 Then result.Add(branchId)
        Next
        Return result
    End Function

    ''' <summary>Branches selectable as work branches for the current user.</summary>
    Public Shared Function WorkBranchIds(cs As String) As HashSet(Of Long)
        Dim userId = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
        If userId = 0 Then Return Nothing ' admin can switch to any branch

        Dim configured = VelratoBranchService.AllowedBranchIds(cs, userId)
        ' The all-branches fallback applies only when the user has no positive configured branch.
        ' A user with explicit branches stays limited to them even if CanSeeAllBranches is True,
        ' which differs from AllowedBranchIds.
        If Not configured.Any(Function(id) id > 0) AndAlso CanSeeAllBranches() Then Return Nothing

        Dim mainBranch = MainBranchId(cs)
        Dim result As New HashSet(Of Long)
        For Each id In configured
            Dim branchId = If(id > 0, id, mainBranch)
            If branchId > 0 Then result.Add(branchId)
        Next
        ' The set may be empty when nothing maps to a branch. ChooseAfterLogin treats an empty
        ' table as an error.
        Return result
    End Function

    Public Shared Function WorkBranches(cs As String) As DataTable
        Return FilterBranches(VelratoBranchService.ReadBranches(cs, False), WorkBranchIds(cs))
    End Function

    Public Shared Function AvailableBranches(cs As String) As DataTable
        Return FilterBranches(VelratoBranchService.ReadBranches(cs, False), AllowedBranchIds(cs))
    End Function

    ''' <summary>
    ''' Removes rows from the table it was given and returns that same table.
    ''' </summary>
    Private Shared Function FilterBranches(table As DataTable, allowed As HashSet(Of Long)) As DataTable
        If allowed Is Nothing Then Return table
        ' Rows are copied to a list first, because removing rows while enumerating Rows itself
        ' would break the enumeration.
        For Each row In table.Rows.Cast(Of DataRow).ToList()
            If Not allowed.Contains(Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)) Then table.Rows.Remove(row)
        Next
        ' After this call, every remaining row is in the Unchanged state.
        table.AcceptChanges()
        Return table
    End Function

    Public Shared Function DefaultBranchId(cs As String, table As DataTable) As Long
        ' The order of choice is: the user's TblUser.BranchID if it is in the table, then the
        ' first main-branch row, then the first row. For example, a stored 9 with table {4, 5} and
        ' 5 as main gives 5.
        If table Is Nothing OrElse table.Rows.Count = 0 Then Return 0
        Dim preferred As Long = 0
        Try
            Using conn As New SqlConnection(cs)
                Using command As New SqlCommand("SELECT ISNULL(BranchID,0) FROM dbo.TblUser WHERE UserNo=@user", conn)
                    command.Parameters.Add("@user", SqlDbType.BigInt).Value = CLng(TelvaBexModule.OBJ.ToDec(TelvaBexModule.User, Nothing))
                    conn.Open()
                    Dim value = command.ExecuteScalar()
                    If value IsNot Nothing AndAlso Not IsDBNull(value) Then preferred = Convert.ToInt64(value, CultureInfo.InvariantCulture)
                End Using
            End Using
        Catch
            ' A failed lookup only loses the stored preference; the choice falls through to the
            ' main row or the first row.
            preferred = 0
        End Try
        Dim availableIds = table.Rows.Cast(Of DataRow)() _
            .Select(Function(r) Convert.ToInt64(r("BranchID"), CultureInfo.InvariantCulture)).ToList()
        If preferred > 0 AndAlso availableIds.Contains(preferred) Then Return preferred
        For Each r As DataRow In table.Rows
            If Convert.ToBoolean(r("IsMainBranch"), CultureInfo.InvariantCulture) Then Return Convert.ToInt64(r("BranchID"), CultureInfo.InvariantCulture)
        Next
        Return availableIds(0)
    End Function

    Private Shared Sub Apply(row As DataRow)
        ' The order matters. CurrentBranchID is set before ApplyBranchDefaultsToSession, because
        ' the store check there compares against the new branch. The event is raised last, so
        ' handlers see the defaults already in place.
        TelvaBexModule.CurrentBranchID = Convert.ToInt64(row("BranchID"), CultureInfo.InvariantCulture)
        TelvaBexModule.CurrentBranchName = Convert.ToString(row("BranchName"), CultureInfo.InvariantCulture).Trim()
        VelratoBranchScope.Invalidate()
        ApplyBranchDefaultsToSession(row)
        RaiseEvent WorkBranchChanged(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Cost-centre filter after branch: branch defaults override TblUser.TreeCostID; otherwise the card value only.</summary>
    Public Shared Function UserCostCentreFilter() As Long
        ' This value is the answer before any Apply, or whenever no capture has happened yet.
        Dim cardTreeCost As Long = 0
        If TelvaBexModule.UserDr IsNot Nothing AndAlso TelvaBexModule.UserDr.Table IsNot Nothing AndAlso TelvaBexModule.UserDr.Table.Columns.Contains("TreeCostID") Then
            cardTreeCost = CLng(CDec(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("TreeCostID"), Nothing)))
        End If
        Try
            ' Once a capture exists, the saved card value is used instead of the overwritten row.
            ' The result is 0 when that value is not positive or equals some branch's default. For
            ' example, card 12 with branch defaults {12, 15} gives 0, while card 20 gives 20.
            If Not Active() OrElse Not _cardTreeCostCaptured Then Return cardTreeCost
            If _cardTreeCostID <= 0 Then Return 0
            If _branchDefaultCosts IsNot Nothing AndAlso _branchDefaultCosts.Contains(_cardTreeCostID) Then Return 0
            Return _cardTreeCostID
        Catch
            Return cardTreeCost
        End Try
    End Function

    Private Shared Sub ApplyBranchDefaultsToSession(row As DataRow)
        ' Errors are only traced and then swallowed, so Apply still finishes and raises its event.
        Try
            If TelvaBexModule.UserDr Is Nothing OrElse row Is Nothing Then Return
            Dim userTable = TelvaBexModule.UserDr.Table

            ' Runs once per Reset, and before this branch's defaults overwrite the row, so the
            ' saved values are the card's own.
            If Not _cardTreeCostCaptured AndAlso userTable.Columns.Contains("TreeCostID") Then
                _cardTreeCostID = CLng(CDec(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("TreeCostID"), Nothing)))
                _cardValues = {TelvaBexModule.UserDr("TreeCostID"), If(userTable.Columns.Contains("StoreID"), TelvaBexModule.UserDr("StoreID"), Nothing)}

                Dim branchDefaults As New HashSet(Of Long)
                Dim allBranches = VelratoBranchService.ReadBranches(Cs(), True)
                If allBranches.Columns.Contains("DefaultTreeCostID") Then
                    For Each branchRow As DataRow In allBranches.Rows
                        Dim defaultCost = CLng(CDec(TelvaBexModule.OBJ.ToDec(branchRow("DefaultTreeCostID"), Nothing)))
                        If defaultCost > 0 Then branchDefaults.Add(defaultCost)
                    Next
                End If

                _branchDefaultCosts = branchDefaults
                _cardTreeCostCaptured = True
            End If

            If row.Table.Columns.Contains("DefaultTreeCostID") AndAlso userTable.Columns.Contains("TreeCostID") Then
                Dim treeCostId = CLng(CDec(TelvaBexModule.OBJ.ToDec(row("DefaultTreeCostID"), Nothing)))
                ' Only a positive default overwrites. A branch without one keeps the current
                ' TreeCostID, which may be an earlier branch's default.
                If treeCostId > 0 Then TelvaBexModule.UserDr("TreeCostID") = treeCostId
            End If

            If row.Table.Columns.Contains("DefaultStoreID") AndAlso userTable.Columns.Contains("StoreID") Then
                Dim defaultStoreId = CLng(CDec(TelvaBexModule.OBJ.ToDec(row("DefaultStoreID"), Nothing)))
                Dim currentStoreId = CLng(CDec(TelvaBexModule.OBJ.ToDec(TelvaBexModule.UserDr("StoreID"), Nothing)))
                If defaultStoreId > 0 AndAlso currentStoreId <> defaultStoreId Then
                    Dim currentStoreBranch = CLng(CDec(TelvaBexModule.OBJ.ToDec(TelvaBexModule.OBJ.GetValue("SELECT ISNULL(BranchID,0) AS BranchID FROM TblStore WHERE StoreID=" & currentStoreId.ToString(CultureInfo.InvariantCulture), "BranchID"), Nothing)))
                    ' The store is replaced only when the user has no store, or when the current
                    ' store belongs to another branch. A store whose BranchID is 0 is kept. For
                    ' example, a store in branch 2, switching to branch 4 whose default store is
                    ' 8, gives StoreID 8.
                    If currentStoreId <= 0 OrElse (currentStoreBranch > 0 AndAlso currentStoreBranch <> TelvaBexModule.CurrentBranchID) Then TelvaBexModule.UserDr("StoreID") = defaultStoreId
                End If
            End If
        Catch ex As Exception
            Trace.TraceWarning("Branch session defaults unavailable: " & ex.GetType().Name)
        End Try
    End Sub

    Private Shared Function FindRow(table As DataTable, branchId As Long) As DataRow
        For Each r As DataRow In table.Rows
            If Convert.ToInt64(r("BranchID"), CultureInfo.InvariantCulture) = branchId Then Return r
        Next
        ' Nothing means the ID is not in the table; callers treat that as no usable selection.
        Return Nothing
    End Function

    ''' <summary>Called after a successful login (and after setup completes).
    ''' Chooses the active WorkBranchID for the session. Returns True if the session may continue; the login must be cancelled
    ''' when it returns False. When branches are disabled the session runs with no active branch.</summary>
    Public Shared Function ChooseAfterLogin(owner As IWin32Window) As Boolean
        ' Clearing first means a failure anywhere below leaves no branch from an earlier session.
        Reset()
        Dim dt As DataTable
        Dim defaultId As Long
        Try
            ' When branches are disabled, the login succeeds with no active branch. An unreadable
            ' setting throws instead, and the login is cancelled.
            If Not FeatureEnabledStrict() Then Return True
            Dim connectionString = Cs()
            If Not VelratoBranchService.SchemaReady(connectionString) Then Throw New InvalidOperationException("تعذر التحقق من فروع الشركة.")
            ' Invalidated before WorkBranches, so the permission checks inside it are evaluated
            ' afresh for this login.
            SilaPermissionEvaluator.Invalidate()
            dt = WorkBranches(connectionString)
            If dt.Rows.Count = 0 Then
                Throw New InvalidOperationException("لا يوجد فرع عمل متاح لهذا المستخدم. راجع الفروع المسموحة في بطاقة المستخدم.")
            End If
            _workBranchCount = dt.Rows.Count
            defaultId = DefaultBranchId(connectionString, dt)
            Dim preferred = PreferredBranchID
            ' Cleared before it is used, so a request that matches no work branch is not carried
            ' into the next login.
            PreferredBranchID = 0
            ' When there is no explicit request, a branch database's own BranchID is preferred.
            If preferred <= 0 AndAlso SilaBranchMode.IsBranchDatabase Then preferred = SilaBranchMode.BranchID
            If preferred > 0 Then
                Dim selectedRow = FindRow(dt, preferred)
                If selectedRow IsNot Nothing Then
                    Apply(selectedRow)
                    _workBranchCount = dt.Rows.Count
                    Return True
                End If
            End If
            If dt.Rows.Count = 1 OrElse Not CanSwitchWorkBranch() Then
                ' With one branch, or without switch permission, the default is applied without
                ' asking. If defaultId is missing from the table, the first row is used.
                Apply(If(FindRow(dt, defaultId), dt.Rows(0)))
                _workBranchCount = dt.Rows.Count
                Return True
            End If
        Catch ex As Exception
            Trace.TraceError("Branch selection after login failed: " & ex.ToString())
            ' Reset again, so the card values are restored and no branch is active after the
            ' failure.
            Reset()
            DevExpress.XtraEditors.XtraMessageBox.Show(owner, "تعذر تحديد فرع العمل. تحقق من الاتصال والفروع المسموحة ثم حاول مجددًا.", "فرع العمل", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
        ' Reached only with several branches and switch permission, and dt and defaultId are
        ' assigned on every path that gets here.
        Using frm As New FrmChooseBranch(dt, defaultId, False)
            frm.TopMost = True
            ' Cancelling the dialog, or getting back an ID that is not in the table, cancels the
            ' login.
            If frm.ShowDialog(owner) <> DialogResult.OK Then Return False
            Dim rr = FindRow(dt, frm.SelectedBranchID)
            If rr Is Nothing Then Return False
            Apply(rr)
            _workBranchCount = dt.Rows.Count
        End Using
        Return True
    End Function

    ''' <summary>Called from the setup window once branches are configured first. Only initializes
    ''' the active WorkBranchID — it never prompts (the user chooses at login).</summary>
    Public Shared Function ActivateAfterSetup() As Boolean
        ' Does nothing when a branch is already active, so it never overrides a branch chosen at
        ' login.
        If Active() Then Return False
        Try
            ' Uses VelratoBranchSettings.IsEnabled rather than the strict read, and every failed
            ' check simply returns False.
            If Not VelratoBranchSettings.IsEnabled() Then Return False
            Dim connectionString = Cs()
            If Not VelratoBranchService.SchemaReady(connectionString) Then Return False
            Dim table = WorkBranches(connectionString)
            If table.Rows.Count = 0 Then Return False
            Dim selectedRow = FindRow(table, DefaultBranchId(connectionString, table))
            If selectedRow Is Nothing Then Return False
            Apply(selectedRow)
            _workBranchCount = table.Rows.Count
            ' Invalidated after Apply here, whereas ChooseAfterLogin invalidates before reading
            ' the branches.
            SilaPermissionEvaluator.Invalidate()
            VelratoReadOnlyDataLoader.ClearSessionCache()
            Return True
        Catch ex As Exception
            Trace.TraceError("Branch activation after setup failed: " & ex.ToString())
            Reset()
            Return False
        End Try
    End Function

    ''' <summary>Work branch switch from main.</summary>
    Public Shared Function SwitchBranch(owner As IWin32Window) As Boolean
        Dim connectionString = Cs()
        If Not VelratoBranchSettings.IsEnabled() OrElse Not VelratoBranchService.SchemaReady(connectionString) Then
            DevExpress.XtraEditors.XtraMessageBox.Show(owner, "الفروع غير مفعّلة لهذه الشركة.", "الفروع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        If Not CanSwitchWorkBranch() Then
            DevExpress.XtraEditors.XtraMessageBox.Show(owner, "تعمل على فرع «" & TelvaBexModule.CurrentBranchName & "». تبديل فرع العمل يمنحه المدير من «الصلاحيات».", "الفروع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Dim dt = WorkBranches(connectionString)
        ' The count is refreshed from this read even if the switch is then declined, so
        ' CanSwitchNow follows the current set of allowed branches.
        _workBranchCount = dt.Rows.Count
        If dt.Rows.Count <= 1 Then
            DevExpress.XtraEditors.XtraMessageBox.Show(owner, "لك فرع واحد فقط؛ لتغييره حدّد الفروع المسموحة من «المستخدمين».", "الفروع", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        ' The dialog starts on the current branch, or on the default one when none is active.
        Using frm As New FrmChooseBranch(dt, If(TelvaBexModule.CurrentBranchID > 0, TelvaBexModule.CurrentBranchID, DefaultBranchId(connectionString, dt)), True)
            If frm.ShowDialog(owner) <> DialogResult.OK Then Return False
            Dim newRow = FindRow(dt, frm.SelectedBranchID)
            ' Picking the current branch again counts as no switch, and all refresh work is
            ' skipped.
            If newRow Is Nothing OrElse frm.SelectedBranchID = TelvaBexModule.CurrentBranchID Then Return False
            Dim oldName = TelvaBexModule.CurrentBranchName
            Apply(newRow)
            _workBranchCount = dt.Rows.Count
            ' Permissions, the session context and the read-only cache are refreshed after Apply,
            ' so later reads use the new branch. The history entry records the old and new names.
            SilaPermissionEvaluator.Invalidate()
            VelratoSessionContext.Refresh(0)
            VelratoReadOnlyDataLoader.ClearSessionCache()
            TelvaBexModule.SetUserHistory(0, 0, "تبديل الفرع", "تبديل فرع الجلسة من [ " & oldName & " ] إلى [ " & TelvaBexModule.CurrentBranchName & " ] عند الساعة: " & Now & " ")
        End Using
        Return True
    End Function

    Public Shared Function DocumentDefaultBranch(sheetBranchId As Long) As Long
        ' Without an active branch the result is 0. Otherwise it is the sheet's own branch if that
        ' is positive, or else the current branch; for example, sheet 0 with current branch 5
        ' gives 5.
        If Not Active() Then Return 0
        Return If(sheetBranchId > 0, sheetBranchId, TelvaBexModule.CurrentBranchID)
    End Function

End Class
