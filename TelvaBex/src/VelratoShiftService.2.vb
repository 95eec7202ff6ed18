' Part of the shift module: it checks whether the shift tables, columns and indexes are present,
' decides whether the current user may analyse, open, join, close or unlock shifts, and looks up a
' user's linked cash drawer, card drawer and open shift. The checks share the module-level User,
' UserDt and UserDr. UserDr is reloaded through RefreshCurrentUserSecurity whenever it lacks a
' column a check needs. Opening and joining add further requirements: the Shifts module must be
' available, the user must be a shift employee, and a drawer must be linked. The open-shift lookup
' looks first at membership rows and then at shifts the user owns.
Imports System.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraReports
Imports DevExpress.XtraSpreadsheet
Imports Newtonsoft.Json

Partial Public Module SilaShiftService

    ''' <summary>
    ''' One SQL batch raises a flag when any shift-related column, table or index is absent, and the
    ''' function returns True when that flag is nonzero. TblKhedma and TblAlamalyat are checked only
    ''' when those tables exist, so a database without them is not flagged for their ShiftID columns
    ''' or indexes.
    ''' </summary>
    Private Function ShiftSchemaNeedsUpdate() As Boolean
        Try
            Dim sql As String = "
DECLARE @NeedsUpdate int = 0

IF COL_LENGTH('dbo.TblUser', 'IsShiftEmployee') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblFatora', 'ShiftID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblEsal', 'ShiftID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblQaidNo', 'ShiftID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblTree', 'ShiftSettlementTreeID') IS NULL SET @NeedsUpdate = 1

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblFatora_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblFatora')) SET @NeedsUpdate = 1
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblEsal_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblEsal')) SET @NeedsUpdate = 1
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblQaidNo_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblQaidNo')) SET @NeedsUpdate = 1

IF OBJECT_ID(N'dbo.TblKhedma', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblKhedma','ShiftID') IS NULL SET @NeedsUpdate = 1
IF OBJECT_ID(N'dbo.TblAlamalyat', N'U') IS NOT NULL AND COL_LENGTH('dbo.TblAlamalyat','ShiftID') IS NULL SET @NeedsUpdate = 1
IF OBJECT_ID(N'dbo.TblKhedma', N'U') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblKhedma_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblKhedma')) SET @NeedsUpdate = 1
IF OBJECT_ID(N'dbo.TblAlamalyat', N'U') IS NOT NULL AND NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name=N'IX_TblAlamalyat_ShiftClose' AND object_id=OBJECT_ID(N'dbo.TblAlamalyat')) SET @NeedsUpdate = 1

IF COL_LENGTH('dbo.TblSecurity', 'BarShiftOpen') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblSecurity', 'BarShiftClose') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblSecurity', 'BarShiftArchive') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblSecurity', 'BarShiftAnalysis') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblSecurity', 'BarShiftUsers') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblSecurity', 'BarShiftJoin') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblSecurity', 'BarShiftUnlock') IS NULL SET @NeedsUpdate = 1

IF OBJECT_ID(N'dbo.TblUserShift', 'U') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'ShiftNo') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'OpeningBank') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'ExpectedBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'ActualBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'DifferenceBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'SettlementDelivered') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'SettlementReceived') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'CardKhazenaID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'CardKhazenaName') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'CashActualBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'CashRemainingAfterSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'CashDifferenceBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'BankExpectedBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'BankActualBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'BankRemainingAfterSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'BankDifferenceBeforeSettlement') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'CashSettlementQaidID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShift', 'BankSettlementQaidID') IS NULL SET @NeedsUpdate = 1

IF OBJECT_ID(N'dbo.TblUserShiftMember', 'U') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftMember', 'KhazenaID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftMember', 'KhazenaName') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftMember', 'CardKhazenaID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftMember', 'CardKhazenaName') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftMember', 'OpeningCash') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftMember', 'OpeningBank') IS NULL SET @NeedsUpdate = 1

IF OBJECT_ID(N'dbo.TblUserShiftAccountClose', 'U') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftAccountClose', 'SettlementTreeID') IS NULL SET @NeedsUpdate = 1
IF COL_LENGTH('dbo.TblUserShiftAccountClose', 'SettlementTreeName') IS NULL SET @NeedsUpdate = 1

IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftMember_UserOpen' AND object_id = OBJECT_ID(N'dbo.TblUserShiftMember')) SET @NeedsUpdate = 1
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftMember_ShiftUser' AND object_id = OBJECT_ID(N'dbo.TblUserShiftMember')) SET @NeedsUpdate = 1
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftAccountClose_ShiftTree' AND object_id = OBJECT_ID(N'dbo.TblUserShiftAccountClose')) SET @NeedsUpdate = 1
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShiftAccountClose_ShiftStatus' AND object_id = OBJECT_ID(N'dbo.TblUserShiftAccountClose')) SET @NeedsUpdate = 1
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShift_UserOpen' AND object_id = OBJECT_ID(N'dbo.TblUserShift')) SET @NeedsUpdate = 1
IF NOT EXISTS (SELECT 1 FROM sys.indexes WHERE name = 'IX_TblUserShift_ShiftNo' AND object_id = OBJECT_ID(N'dbo.TblUserShift')) SET @NeedsUpdate = 1

SELECT @NeedsUpdate AS NeedsUpdate
"
            ' The batch ends by selecting the flag as a single NeedsUpdate value, so any nonzero
            ' result means at least one check above failed.
            Return OBJ.ToDec(OBJ.GetValue(sql, "NeedsUpdate")) <> 0
        Catch
            ' If the check itself fails, the function reports that an update is needed, so an
            ' error never lets the caller conclude the schema is complete.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Runs one schema statement through the schema update service and treats a non-blank returned
    ''' message as failure. The message is shown as a warning, and False tells the caller this step
    ''' did not apply.
    ''' </summary>
    Private Function ExecuteShiftSchemaCommand(sql As String) As Boolean
        Dim errorMessage As String = SilaDatabaseSchemaUpdateService.ExecuteSchemaSql(sql, "")
        If errorMessage.Trim() <> "" Then
            XtraMessageBox.Show(errorMessage, "تحديث جداول الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The result is the module-level _schemaEnsured flag as it stands after EnsureShiftSchema
    ''' runs, not a value returned by that call.
    ''' </summary>
    Public Function EnsureShiftSchemaReady() As Boolean
        EnsureShiftSchema()
        Return _schemaEnsured
    End Function

    ''' <summary>
    ''' Shift features are gated on the "Shifts" scope. Several checks below return False early when
    ''' it is unavailable, and they show no message in that case.
    ''' </summary>
    Public Function ShiftModuleAvailable() As Boolean
        Return VelratoModuleAccessService.ScopeAvailable("Shifts")
    End Function

    ''' <summary>
    ''' Reloads the current user's security-group row joined with the user row, then projects legacy
    ''' permissions onto that first row. User 0 is skipped. If the query returns no row, UserDt is
    ''' replaced but UserDr keeps its earlier row. Any exception is swallowed.
    ''' </summary>
    Public Sub RefreshCurrentUserSecurity()
        Try
            If OBJ.ToDec(User) = 0 Then
                Return
            End If
            UserDt = OBJ.GetDataTable("SELECT * FROM TblSecurity a JOIN TblUser b ON a.GroupNo=b.GroupNo WHERE b.UserNo=" & OBJ.ToDec(User))
            If UserDt Is Nothing OrElse UserDt.Rows.Count = 0 Then
                Return
            End If
            For Each row As DataRow In UserDt.Rows
                For Each column As DataColumn In UserDt.Columns
                    ' Each DBNull becomes 0, so later checks such as OBJ.ToDec(UserDr(name)) <> 0
                    ' read a missing flag as denied.
                    If IsDBNull(row(column)) Then
                        row(column) = 0
                    End If
                Next
            Next
            UserDr = UserDt.Rows(0)
            SilaLegacyPermissionProjection.Apply(UserDr, CLng(OBJ.ToDec(User)))
        Catch
        End Try
    End Sub

    Private Sub ShowPermissionDeniedMessage()
        XtraMessageBox.Show("عذرأ... ليـس لديك الصلاحيـات الازمـة!", "رسـالة", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    ''' <summary>
    ''' The rules apply in order. First, a permission in the Shifts scope fails, with no message,
    ''' when that module is unavailable, even for User 0. Next, User 0 passes every other
    ''' permission, and so does a blank permission name. Otherwise the permission holds only when
    ''' the cached row has that column and its value is nonzero. For example, BarShiftOpen = 1 gives
    ''' True, while a column still missing after the refresh gives False. An exception also falls
    ''' through to the denial path.
    ''' </summary>
    Public Function HasCurrentUserPermission(permissionName As String, Optional showMessage As Boolean = False) As Boolean
        Try
            If VelratoModuleAccessService.PermissionScope(permissionName) = "Shifts" AndAlso Not ShiftModuleAvailable() Then
                Return False
            End If
            If OBJ.ToDec(User) = 0 Then
                Return True
            End If
            If String.IsNullOrWhiteSpace(permissionName) Then
                Return True
            End If
            ' The refresh runs only when the cached row cannot answer the question. An existing
            ' column is trusted as cached, even if its value is 0.
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains(permissionName) Then
                RefreshCurrentUserSecurity()
            End If
            If UserDr IsNot Nothing AndAlso UserDr.Table IsNot Nothing AndAlso UserDr.Table.Columns.Contains(permissionName) AndAlso
               OBJ.ToDec(UserDr(permissionName)) <> 0 Then
                Return True
            End If
        Catch
        End Try
        If showMessage Then
            ShowPermissionDeniedMessage()
        End If
        Return False
    End Function

    Public Function CanOpenShiftAnalysis(Optional showMessage As Boolean = False) As Boolean
        Return HasCurrentUserPermission("BarShiftAnalysis", showMessage)
    End Function

    Private Function ShiftEmployeeRequiredMessage() As String
        Return "عذراً... هذا المستخدم ليس موظف وردية، ولا يمكنه فتح أو الدخول في وردية."
    End Function

    Private Function ShiftKhazenaRequiredMessage() As String
        Return "عذراً... يجب ربط المستخدم بخزينة في بطاقة المستخدمين قبل فتح أو الدخول في وردية."
    End Function

    ''' <summary>
    ''' Shared prerequisites for opening and joining. The module must be available, the user must be
    ''' a shift employee, and a drawer must be linked (nonzero KhazenaID). Only the last two
    ''' failures can show a warning.
    ''' </summary>
    Public Function CanCurrentUserManageShift(Optional showMessage As Boolean = False) As Boolean
        If Not ShiftModuleAvailable() Then
            Return False
        End If
        If Not IsCurrentUserShiftEmployee() Then
            If showMessage Then
                XtraMessageBox.Show(ShiftEmployeeRequiredMessage(), "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If
        If GetUserKhazenaID() = 0 Then
            If showMessage Then
                XtraMessageBox.Show(ShiftKhazenaRequiredMessage(), "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' HasCurrentUserPermission is called without showMessage, so a denial shows only the
    ''' open-specific warning below and not the generic one.
    ''' </summary>
    Public Function CanCurrentUserOpenShift(Optional showMessage As Boolean = False) As Boolean
        If Not CanCurrentUserManageShift(showMessage) Then
            Return False
        End If
        If HasCurrentUserPermission("BarShiftOpen") Then
            Return True
        End If
        If showMessage Then
            XtraMessageBox.Show("عذراً... ليس لديك صلاحية فتح وردية.", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return False
    End Function

    Public Function CanCurrentUserJoinShift(Optional showMessage As Boolean = False) As Boolean
        If Not CanCurrentUserManageShift(showMessage) Then
            Return False
        End If
        ' Joining uses its own BarShiftJoin flag, separate from BarShiftOpen, after the same
        ' manage prerequisites.
        If HasCurrentUserPermission("BarShiftJoin") Then
            Return True
        End If
        If showMessage Then
            XtraMessageBox.Show("عذراً... ليس لديك صلاحية الدخول في وردية مفتوحة.", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Closing needs neither the shift-employee flag nor a linked drawer, only BarShiftClose.
    ''' Module gating happens inside HasCurrentUserPermission when that permission's scope is
    ''' "Shifts".
    ''' </summary>
    Public Function CanCurrentUserCloseShift(Optional showMessage As Boolean = False) As Boolean
        If HasCurrentUserPermission("BarShiftClose") Then
            Return True
        End If
        If showMessage Then
            XtraMessageBox.Show("عذراً... ليس لديك صلاحية إقفال وردية.", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Like closing, unlocking depends only on the BarShiftUnlock flag.
    ''' </summary>
    Public Function CanCurrentUserUnlockShift(Optional showMessage As Boolean = False) As Boolean
        If HasCurrentUserPermission("BarShiftUnlock") Then
            Return True
        End If
        If showMessage Then
            XtraMessageBox.Show("عذراً... ليس لديك صلاحية إلغاء قفل وردية.", "الورديات", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Unlike HasCurrentUserPermission, User 0 yields False here, so the default user is never
    ''' treated as a shift employee. EnsureShiftSchema runs before the IsShiftEmployee column is
    ''' read. If that column is still absent after a refresh, the result is False.
    ''' </summary>
    Public Function IsCurrentUserShiftEmployee() As Boolean
        Try
            If OBJ.ToDec(User) = 0 Then
                Return False
            End If
            If Not ShiftModuleAvailable() Then
                Return False
            End If
            EnsureShiftSchema()
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing OrElse Not UserDr.Table.Columns.Contains("IsShiftEmployee") Then
                RefreshCurrentUserSecurity()
            End If
            If UserDr Is Nothing OrElse UserDr.Table Is Nothing Then
                Return False
            End If
            If Not UserDr.Table.Columns.Contains("IsShiftEmployee") Then
                Return False
            End If
            Return OBJ.ToDec(UserDr("IsShiftEmployee")) <> 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The default of -1 means the current user. For the current user the cached UserDr is used
    ''' when it has KhazenaID, without a query. Other users are read from TblUser. User 0 and any
    ''' error both give 0, which CanCurrentUserManageShift treats as no drawer linked.
    ''' </summary>
    Public Function GetUserKhazenaID(Optional userNo As Long = -1) As Long
        Try
            If userNo = -1 Then
                userNo = OBJ.ToDec(User)
            End If
            If userNo = OBJ.ToDec(User) AndAlso UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("KhazenaID") Then
                Return OBJ.ToDec(UserDr("KhazenaID"))
            End If
            ' This zero check runs after the cache test, so it only guards the database query.
            If OBJ.ToDec(userNo) = 0 Then Return 0
            Return OBJ.ToDec(OBJ.GetValue("SELECT KhazenaID FROM TblUser WHERE UserNo=" & OBJ.ToDec(userNo), "KhazenaID"))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The drawer name is built as TreeNum, a hyphen, then TreeName; for example, TreeNum 101 and
    ''' TreeName Main give "101-Main". No drawer gives an empty string. This function has no Try, so
    ''' a failed lookup propagates to the caller.
    ''' </summary>
    Public Function GetUserKhazenaName(Optional userNo As Long = -1) As String
        Dim khazenaID As Long = GetUserKhazenaID(userNo)
        If khazenaID = 0 Then
            Return ""
        Else
            Return Convert.ToString(OBJ.GetValue("SELECT TreeNum + '-' + TreeName AS TreeName FROM TblTree WHERE TreeID=" & khazenaID, "TreeName"))
        End If
    End Function

    ''' <summary>
    ''' Same lookup pattern as GetUserKhazenaID, but for CardKhazenaID. The cached row is used for
    ''' the current user, and TblUser is queried for anyone else.
    ''' </summary>
    Public Function GetUserCardKhazenaID(Optional userNo As Long = -1) As Long
        Try
            If userNo = -1 Then userNo = OBJ.ToDec(User)
            If userNo = OBJ.ToDec(User) AndAlso UserDr IsNot Nothing AndAlso UserDr.Table.Columns.Contains("CardKhazenaID") Then
                Return OBJ.ToDec(UserDr("CardKhazenaID"))
            End If
            If OBJ.ToDec(userNo) = 0 Then Return 0
            Return OBJ.ToDec(OBJ.GetValue("SELECT CardKhazenaID FROM TblUser WHERE UserNo=" & OBJ.ToDec(userNo), "CardKhazenaID"))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' ISNULL wraps the whole concatenation, so if TreeNum or TreeName is null the result is an
    ''' empty string rather than a null. A zero id or an error also returns an empty string.
    ''' </summary>
    Public Function GetTreeDisplayName(treeID As Long) As String
        Try
            If OBJ.ToDec(treeID) = 0 Then Return ""
            Return Convert.ToString(OBJ.GetValue("SELECT ISNULL(TreeNum + N'-' + TreeName, N'') AS TreeName FROM TblTree WHERE TreeID=" & SqlNumber(treeID), "TreeName"))
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Unlike GetUserKhazenaName, this goes through GetTreeDisplayName and so inherits its error
    ''' handling.
    ''' </summary>
    Public Function GetUserCardKhazenaName(Optional userNo As Long = -1) As String
        Return GetTreeDisplayName(GetUserCardKhazenaID(userNo))
    End Function

    ''' <summary>
    ''' Resolves the user's current shift. The newest open membership comes first. Failing that, the
    ''' function takes the newest shift the user owns whose status is 0 or null, and calls
    ''' EnsureShiftMember for it. Zero is returned for user 0, when no shift is found, or on error.
    ''' </summary>
    Public Function GetOpenShiftID(Optional userNo As Long = -1) As Long
        Try
            EnsureShiftSchema()
            If userNo = -1 Then
                userNo = OBJ.ToDec(User)
            End If
            ' This check comes after the -1 substitution, so a missing current user also returns
            ' 0.
            If userNo = 0 Then Return 0
            Dim memberShiftID As Long = GetOpenMemberShiftID(userNo)
            If memberShiftID <> 0 Then Return memberShiftID
            Dim sql = "SELECT TOP(1) ShiftID FROM TblUserShift WHERE UserNo=" & OBJ.ToDec(userNo) & " AND ISNULL(ShiftStatus,0)=0 ORDER BY ShiftID DESC"
            Dim shiftID As Long = OBJ.ToDec(OBJ.GetValue(sql, "ShiftID"))
            ' EnsureShiftMember is called only for the owner fallback, with Nothing for its last
            ' two arguments.
            If shiftID <> 0 Then EnsureShiftMember(shiftID, userNo, Nothing, Nothing)
            Return shiftID
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A membership counts only when both the member row and its shift have status 0 or null. When
    ''' several match, the highest MemberID wins.
    ''' </summary>
    Private Function GetOpenMemberShiftID(userNo As Long) As Long
        Try
            EnsureShiftSchema()
            If userNo = 0 Then Return 0
            Dim sql =
                "SELECT TOP(1) m.ShiftID FROM TblUserShiftMember m JOIN TblUserShift s ON m.ShiftID=s.ShiftID " &
                "WHERE m.UserNo=" & OBJ.ToDec(userNo) & " AND ISNULL(m.MemberStatus,0)=0 AND ISNULL(s.ShiftStatus,0)=0 " &
                "ORDER BY m.MemberID DESC"
            Return OBJ.ToDec(OBJ.GetValue(sql, "ShiftID"))
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' A shift is open when a row with this id exists and its status is 0 or null. A zero id, a
    ''' missing row or an error all give False.
    ''' </summary>
    Public Function IsShiftOpen(shiftID As Long) As Boolean
        Try
            EnsureShiftSchema()
            If OBJ.ToDec(shiftID) = 0 Then Return False
            Return OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS Cnt FROM TblUserShift WHERE ShiftID=" & OBJ.ToDec(shiftID) & " AND ISNULL(ShiftStatus,0)=0", "Cnt")) <> 0
        Catch
            Return False
        End Try
    End Function
End Module
