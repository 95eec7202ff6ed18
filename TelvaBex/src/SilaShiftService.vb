' Manages users' participation in shifts. Each shift is a TblUserShift header owned by one user,
' and other users join it through TblUserShiftMember rows. Throughout the file a ShiftStatus or
' MemberStatus of 0 or NULL means open or active. ReopenShift checks permissions and conflicting
' open shifts in code, then sends one transactional T-SQL batch that checks the status again,
' reverses the close and puts the caller back as a member. JoinOpenShift and
' GetAvailableOpenShiftsForJoin let a user find and enter another user's open shift, and
' IsCurrentUserJoinedOpenShift counts either ownership or an active member row as being in the
' shift.
Imports System.Text

Partial Public Module SilaShiftService

    ''' <summary>
    ''' Returns True with a message when the shift is already open, so callers cannot tell that case
    ''' from a successful reopen by the return value alone. The permission check comes before any
    ''' lookup.
    ''' </summary>
    Public Function ReopenShift(ByVal shiftID As Long, ByRef message As String) As Boolean
        EnsureShiftSchema()
        Dim settlementQaidIDs As List(Of Long)
        Dim shiftKhazenaID As Long
        Dim shiftCardKhazenaID As Long
        Dim shiftKhazenaName As String
        Dim shiftCardKhazenaName As String
        Dim shiftUserNo As Long
        Dim sql As StringBuilder
        Dim err As String
        Dim currentUserName As String
        message = ""
        If Not CanCurrentUserUnlockShift(False) Then
            message = "عذراً... ليس لديك صلاحية إلغاء قفل وردية."
            Return False
        End If
        If OBJ.ToDec(shiftID, Nothing) = 0 Then
            message = "الرجاء اختيار وردية صحيحة."
            Return False
        End If
        Dim shift As DataRow = GetShiftRow(shiftID)
        If shift Is Nothing Then
            message = "الوردية غير موجودة."
            Return False
        End If

        Dim openShiftID As Long = GetOpenShiftID(-1)
        ' A different open shift for the caller blocks the reopen. If the open shift is this same
        ' one, the code falls through to the status check below.
        If openShiftID <> 0 AndAlso openShiftID <> shiftID Then
            message = "توجد وردية مفتوحة مرتبطة بهذا المستخدم، يجب إقفالها أو الخروج منها أولاً."
            Return False
        End If

        shiftUserNo = CLng(OBJ.ToDec(shift("UserNo"), Nothing))
        ' The shift's owner must not hold another open header. Reopening would otherwise leave
        ' that owner with two open shifts.
        If shiftUserNo <> 0 Then
            If OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS Cnt FROM TblUserShift WHERE UserNo=" & SqlNumber(shiftUserNo) & " AND ShiftID<>" & SqlNumber(shiftID) & " AND ISNULL(ShiftStatus,0)=0", "Cnt"), Nothing) <> 0 Then
                message = "لا يمكن إلغاء قفل هذه الوردية لأن صاحب الوردية لديه وردية مفتوحة أخرى."
                Return False
            End If
        End If

        If OBJ.ToDec(shift("ShiftStatus"), Nothing) = 0 Then
            message = "هذه الوردية مفتوحة حالياً."
            Return True
        End If

        ' The settlement qaid IDs are read before the batch runs because the batch clears
        ' SettlementQaidID on the close rows. After the commit they are used to call
        ' SetTreeMelsavelByQaid.
        settlementQaidIDs = GetShiftSettlementQaidIDs(shiftID)
        ' The caption is preferred over the TblUser name. It goes through SqlText because it is
        ' embedded inside an N'...' literal in the insert below.
        currentUserName = SqlText(If(UserCaption.Trim <> "", UserCaption.Trim, Convert.ToString(OBJ.GetValue("SELECT UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(User, Nothing), "UserName"))))
        ' These are the current user's cash and card khazena, not the owner's. They are used only
        ' if a member row has to be inserted.
        shiftKhazenaID = GetUserKhazenaID(-1)
        shiftCardKhazenaID = GetUserCardKhazenaID(-1)
        shiftKhazenaName = SqlText(GetTreeDisplayName(shiftKhazenaID))
        shiftCardKhazenaName = SqlText(GetTreeDisplayName(shiftCardKhazenaID))
        sql = New StringBuilder()
        ' With XACT_ABORT and TRY/CATCH, any error rolls back everything. The CATCH block raises
        ' the message again, so OBJ.SqlCommand returns a non-blank string, which is treated as
        ' failure below.
        sql.AppendLine("SET XACT_ABORT ON")
        sql.AppendLine("BEGIN TRY")
        sql.AppendLine("BEGIN TRAN")
        ' UPDLOCK with HOLDLOCK locks the header row and checks again that it is still closed.
        ' This covers a concurrent reopen between the earlier status read and this transaction.
        sql.AppendLine("IF NOT EXISTS (SELECT 1 FROM TblUserShift WITH (UPDLOCK, HOLDLOCK) WHERE ShiftID=" & SqlNumber(shiftID) & " AND ISNULL(ShiftStatus,0)<>0)")
        sql.AppendLine("RAISERROR(N'الوردية ليست مقفلة أو تغيرت حالتها أثناء إلغاء القفل.', 16, 1)")
        sql.AppendLine("DECLARE @ShiftID bigint=" & SqlNumber(shiftID))
        sql.AppendLine("DECLARE @UserNo bigint=" & SqlNumber(User))
        ' The date and time come from the client clock as literals. @Today and @NowTime stamp
        ' every edit in the batch so they all match.
        sql.AppendLine("DECLARE @Today date='" & Format(Now, "yyyy-MM-dd") & "'")
        sql.AppendLine("DECLARE @NowTime time='" & Format(Now, "HH:mm:ss") & "'")
        sql.AppendLine("IF NOT EXISTS (SELECT 1 FROM TblUserShift WHERE ShiftID=@ShiftID) RAISERROR(N'الوردية غير موجودة.', 16, 1)")
        sql.AppendLine("IF EXISTS (SELECT 1 FROM TblUserShift WHERE ShiftID=@ShiftID AND ISNULL(ShiftStatus,0)=0) RAISERROR(N'هذه الوردية مفتوحة حالياً.', 16, 1)")
        ' The helper SQL is appended inside the transaction, so its statements commit or roll back
        ' together with the status reset.
        AppendDeletePreviousShiftSettlementSql(sql, shiftID)
        sql.AppendLine("UPDATE TblUserShiftAccountClose SET CloseStatus=0, SettlementQaidID=0, EditUser=@UserNo, EditDate=@Today, EditTime=@NowTime WHERE ShiftID=@ShiftID")
        AppendMarkShiftDocumentsOpenSql(sql, shiftID)
        ' Every close figure and settlement qaid link is zeroed, and the close date and time are
        ' cleared. OpeningCash and OpeningBank are left alone, so the header returns to its opened
        ' state.
        sql.AppendLine("UPDATE TblUserShift SET ShiftStatus=0, CloseDate=NULL, CloseTime=NULL, ActualBeforeSettlement=0, DifferenceBeforeSettlement=0, SettlementDelivered=0, SettlementReceived=0, ExpectedCash=0, ActualCash=0, ShiftDifference=0, CashActualBeforeSettlement=0, CashRemainingAfterSettlement=0, CashDifferenceBeforeSettlement=0, BankActualBeforeSettlement=0, BankRemainingAfterSettlement=0, BankDifferenceBeforeSettlement=0, CashSettlementQaidID=0, BankSettlementQaidID=0, CloseNote=N'', EditUser=@UserNo, EditDate=@Today, EditTime=@NowTime WHERE ShiftID=@ShiftID")
        ' The caller's existing membership is reactivated. If @@ROWCOUNT is 0, no member row
        ' existed, so one is inserted.
        sql.AppendLine("UPDATE TblUserShiftMember SET MemberStatus=0, LeaveDate=NULL, LeaveTime=NULL, EditUser=@UserNo, EditDate=@Today, EditTime=@NowTime WHERE ShiftID=@ShiftID AND UserNo=@UserNo")
        sql.AppendLine("IF @@ROWCOUNT=0")
        sql.AppendLine("BEGIN")
        ' Opening amounts are copied from the header only when the caller owns the shift. For
        ' example, owner 5 with OpeningCash 1000 gets a member row with 1000, while user 7
        ' reopening the same shift gets 0.
        sql.AppendLine("    INSERT INTO TblUserShiftMember (ShiftID, UserNo, UserName, KhazenaID, KhazenaName, CardKhazenaID, CardKhazenaName, OpeningCash, OpeningBank, JoinDate, JoinTime, MemberStatus, SaveUser, SaveDate, SaveTime) SELECT @ShiftID, @UserNo, N'" & currentUserName & "', " & SqlNumber(shiftKhazenaID) & ", N'" & shiftKhazenaName & "', " & SqlNumber(shiftCardKhazenaID) & ", N'" & shiftCardKhazenaName & "', CASE WHEN ISNULL(UserNo,0)=@UserNo THEN ISNULL(OpeningCash,0) ELSE 0 END, CASE WHEN ISNULL(UserNo,0)=@UserNo THEN ISNULL(OpeningBank,0) ELSE 0 END, @Today, @NowTime, 0, @UserNo, @Today, @NowTime FROM TblUserShift WHERE ShiftID=@ShiftID")
        sql.AppendLine("END")
        sql.AppendLine("COMMIT")
        sql.AppendLine("END TRY")
        sql.AppendLine("BEGIN CATCH")
        sql.AppendLine("IF @@TRANCOUNT > 0 ROLLBACK")
        sql.AppendLine("DECLARE @Err nvarchar(4000)=ERROR_MESSAGE()")
        sql.AppendLine("RAISERROR(@Err, 16, 1)")
        sql.AppendLine("END CATCH")
        err = OBJ.SqlCommand(sql.ToString(), False)
        If err.Trim <> "" Then
            message = err
            Return False
        End If

        ' This runs after the commit and outside the transaction, so a failure here does not undo
        ' the reopen.
        For Each qaidID As Long In settlementQaidIDs
            SetTreeMelsavelByQaid(qaidID)
        Next

        ' The history entry is written only after the batch succeeded.
        SetUserHistory(0, shiftID, "إلغاء قفل وردية", "إلغاء قفل وردية رقم [ " & GetShiftNo(shiftID) & " ] عند الساعة: " & Now)
        Return True
    End Function

    ''' <summary>
    ''' A userNo of -1 means the current User. Any exception yields False. The user counts as joined
    ''' if they have an active member row or own this shift while it is open.
    ''' </summary>
    Public Function IsCurrentUserJoinedOpenShift(ByVal shiftID As Long, Optional ByVal userNo As Long = -1) As Boolean
        Try
            EnsureShiftSchema()
            If userNo = -1 Then userNo = CLng(OBJ.ToDec(User, Nothing))
            If OBJ.ToDec(shiftID, Nothing) = 0 OrElse OBJ.ToDec(userNo, Nothing) = 0 Then Return False
            If Not IsShiftOpen(shiftID) Then Return False
            Return OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS Cnt FROM TblUserShiftMember WHERE ShiftID=" & OBJ.ToDec(shiftID, Nothing) & " AND UserNo=" & OBJ.ToDec(userNo, Nothing) & " AND ISNULL(MemberStatus,0)=0", "Cnt"), Nothing) <> 0 OrElse OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS Cnt FROM TblUserShift WHERE ShiftID=" & OBJ.ToDec(shiftID, Nothing) & " AND UserNo=" & OBJ.ToDec(userNo, Nothing) & " AND ISNULL(ShiftStatus,0)=0", "Cnt"), Nothing) <> 0
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Exits silently on zero IDs, on a closed shift, or when the user already has an active member
    ''' row anywhere, because that count is not filtered by ShiftID. The empty Catch hides all
    ''' errors.
    ''' </summary>
    Private Sub EnsureShiftMember(ByVal shiftID As Long, ByVal userNo As Long, Optional ByVal openingCashOverride As Object = Nothing, Optional ByVal openingBankOverride As Object = Nothing)
        Dim openingCash As Decimal
        Dim openingBank As Decimal
        Dim userName As String
        Dim insertSql As Object
        Try
            If OBJ.ToDec(shiftID, Nothing) = 0 OrElse OBJ.ToDec(userNo, Nothing) = 0 Then Exit Sub
            If Not IsShiftOpen(shiftID) Then Exit Sub
            If OBJ.ToDec(OBJ.GetValue("SELECT COUNT(*) AS Cnt FROM TblUserShiftMember WHERE UserNo=" & OBJ.ToDec(userNo, Nothing) & " AND ISNULL(MemberStatus,0)=0", "Cnt"), Nothing) <> 0 Then Exit Sub

            userName = SqlText(Convert.ToString(OBJ.GetValue("SELECT UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(userNo, Nothing), "UserName")))
            Dim khazenaID As Long = GetUserKhazenaID(userNo)
            Dim khazenaName As String = SqlText(GetTreeDisplayName(khazenaID))
            Dim cardKhazenaID As Long = GetUserCardKhazenaID(userNo)
            Dim cardKhazenaName As String = SqlText(GetTreeDisplayName(cardKhazenaID))
            ' Opening values are resolved in order. An explicit override wins. Otherwise, if this
            ' user owns the shift, the header's opening values are used. Failing both, the khazena
            ' tree balance applies. Example: balance 500, header OpeningCash 300 and no override
            ' gives 300, while an override of 200 gives 200.
            openingCash = CDec(GetTreeBalance(khazenaID))
            openingBank = CDec(GetTreeBalance(cardKhazenaID))

            If openingCashOverride IsNot Nothing Then openingCash = CDec(OBJ.ToDec(openingCashOverride, Nothing))
            If openingBankOverride IsNot Nothing Then openingBank = CDec(OBJ.ToDec(openingBankOverride, Nothing))

            If openingCashOverride Is Nothing OrElse openingBankOverride Is Nothing Then
                Dim shiftOpening As DataTable = OBJ.GetDataTable("SELECT TOP(1) OpeningCash, OpeningBank FROM TblUserShift WHERE ShiftID=" & OBJ.ToDec(shiftID, Nothing) & " AND UserNo=" & OBJ.ToDec(userNo, Nothing))
                If shiftOpening IsNot Nothing AndAlso shiftOpening.Rows.Count <> 0 Then
                    If openingCashOverride Is Nothing Then openingCash = CDec(OBJ.ToDec(shiftOpening.Rows(0)("OpeningCash"), Nothing))
                    If openingBankOverride Is Nothing Then openingBank = CDec(OBJ.ToDec(shiftOpening.Rows(0)("OpeningBank"), Nothing))
                End If
            End If

            insertSql = "INSERT INTO TblUserShiftMember (ShiftID, UserNo, UserName, KhazenaID, KhazenaName, CardKhazenaID, CardKhazenaName, OpeningCash, OpeningBank, JoinDate, JoinTime, MemberStatus, SaveUser, SaveDate, SaveTime) VALUES (" & OBJ.ToDec(shiftID, Nothing) & ", " & OBJ.ToDec(userNo, Nothing) & ", N'" & userName & "', " & OBJ.ToDec(khazenaID, Nothing) & ", N'" & khazenaName & "', " & OBJ.ToDec(cardKhazenaID, Nothing) & ", N'" & cardKhazenaName & "', " & OBJ.ToDec(openingCash, Nothing) & ", " & OBJ.ToDec(openingBank, Nothing) & ", '" & Format(Now, "yyyy-MM-dd") & "', '" & Format(Now, "HH:mm:ss") & "', 0, " & OBJ.ToDec(User, Nothing) & ", '" & Format(Now, "yyyy-MM-dd") & "', '" & Format(Now, "HH:mm:ss") & "')"
            ' The result is ignored, so a failed insert leaves no trace.
            OBJ.SqlCommand(insertSql, False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Lists up to 200 open shifts, newest first, that the user neither owns nor has already
    ''' joined. A zero user or any exception returns an empty table.
    ''' </summary>
    Public Function GetAvailableOpenShiftsForJoin(Optional ByVal userNo As Long = -1) As DataTable
        Try
            EnsureShiftSchema()
            If userNo = -1 Then userNo = CLng(OBJ.ToDec(User, Nothing))
            If OBJ.ToDec(userNo, Nothing) = 0 Then Return New DataTable()
            Dim sql As Object
            ' A blank or NULL ShiftNo falls back to the ShiftID. Style 111 renders the date as
            ' yyyy/mm/dd, and LEFT(...,8) trims the time to hh:mm:ss. MemberNames concatenates
            ' active members, each prefixed by an Arabic comma and space, and STUFF drops the
            ' first two characters. For example, members A and B give "A، B".
            sql = "
SELECT TOP(200)
       s.ShiftID,
       ISNULL(NULLIF(s.ShiftNo,N''), CONVERT(nvarchar(50), s.ShiftID)) AS ShiftNo,
       ISNULL(s.UserName,N'') AS UserName,
       ISNULL(s.KhazenaName,N'') AS KhazenaName,
       ISNULL(s.CardKhazenaName,N'') AS CardKhazenaName,
       s.OpenDate,
       s.OpenTime,
       (ISNULL(NULLIF(s.ShiftNo,N''), CONVERT(nvarchar(50), s.ShiftID))
        + N' - ' + ISNULL(s.UserName,N'')
        + N' - ' + CONVERT(nvarchar(10), s.OpenDate, 111)
        + N' ' + LEFT(CONVERT(nvarchar(20), s.OpenTime), 8)) AS DisplayName,
       (SELECT COUNT(*) FROM TblUserShiftMember m WHERE m.ShiftID=s.ShiftID AND ISNULL(m.MemberStatus,0)=0) AS MemberCount,
       STUFF((SELECT N'، ' + ISNULL(m.UserName,N'')
              FROM TblUserShiftMember m
              WHERE m.ShiftID=s.ShiftID AND ISNULL(m.MemberStatus,0)=0
              FOR XML PATH(''), TYPE).value('.', 'nvarchar(max)'), 1, 2, N'') AS MemberNames
FROM TblUserShift s
WHERE ISNULL(s.ShiftStatus,0)=0
  AND ISNULL(s.UserNo,0)<>" & OBJ.ToDec(userNo, Nothing) & "
  AND NOT EXISTS (SELECT 1 FROM TblUserShiftMember m WHERE m.ShiftID=s.ShiftID AND m.UserNo=" & OBJ.ToDec(userNo, Nothing) & " AND ISNULL(m.MemberStatus,0)=0)
ORDER BY s.OpenDate DESC, s.OpenTime DESC, s.ShiftID DESC"
            Return OBJ.GetDataTable(sql)
        Catch
            Return New DataTable()
        End Try
    End Function

    Public Function JoinOpenShift(ByVal shiftID As Long, ByRef message As String) As Boolean
        ' This overload joins with opening cash and bank of zero.
        Return JoinOpenShift(shiftID, 0D, 0D, message)
    End Function

    ''' <summary>
    ''' Joins the current user to an open shift owned by someone else. It returns True without
    ''' inserting when the user is already in this shift.
    ''' </summary>
    Public Function JoinOpenShift(ByVal shiftID As Long, ByVal openingCash As Decimal, ByVal openingBank As Decimal, ByRef message As String) As Boolean
        EnsureShiftSchema()
        Dim cashKhazenaID As Long
        Dim cashKhazenaName As String
        Dim cardKhazenaID As Long
        Dim cardKhazenaName As String
        Dim currentUserName As String
        Dim insertMemberSql As Object
        Dim res As String
        message = ""
        If Not CanCurrentUserJoinShift(False) Then
            ' Without join permission, a user who can manage shifts gets the plain no-permission
            ' text. Everyone else gets an employee or khazena message, depending on
            ' IsCurrentUserShiftEmployee.
            If Not CanCurrentUserManageShift(False) Then
                message = If(IsCurrentUserShiftEmployee(), ShiftKhazenaRequiredMessage(), ShiftEmployeeRequiredMessage())
            Else
                message = "عذراً... ليس لديك صلاحية الدخول في وردية مفتوحة."
            End If
            Return False
        End If
        If Not IsShiftOpen(shiftID) Then
            message = "هذه الوردية أُقفلت ولم تعد متاحة للدخول."
            Return False
        End If
        Dim openShiftID As Long = GetOpenShiftID(-1)
        If openShiftID <> 0 AndAlso openShiftID <> shiftID Then
            message = "توجد وردية مفتوحة مرتبطة بهذا المستخدم، يجب إقفالها أو الخروج منها أولاً."
            Return False
        End If
        If openShiftID = shiftID Then
            Return True
        End If

        currentUserName = SqlText(If(UserCaption.Trim <> "", UserCaption.Trim, Convert.ToString(OBJ.GetValue("SELECT UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(User, Nothing), "UserName"))))
        cashKhazenaID = GetUserKhazenaID(-1)
        ' A cash khazena is mandatory. The card khazena may be 0 and is still written.
        If cashKhazenaID = 0 Then
            message = "الرجاء تحديد خزينة للمستخدم أولاً من شاشة المستخدمين"
            Return False
        End If
        cashKhazenaName = SqlText(GetTreeDisplayName(cashKhazenaID))
        cardKhazenaID = GetUserCardKhazenaID(-1)
        cardKhazenaName = SqlText(GetTreeDisplayName(cardKhazenaID))
        ' Opening amounts are taken as passed. Unlike EnsureShiftMember, no tree balance or header
        ' value is consulted, so the short overload records zeros.
        insertMemberSql = "INSERT INTO TblUserShiftMember (ShiftID, UserNo, UserName, KhazenaID, KhazenaName, CardKhazenaID, CardKhazenaName, OpeningCash, OpeningBank, JoinDate, JoinTime, MemberStatus, SaveUser, SaveDate, SaveTime) VALUES (" & OBJ.ToDec(shiftID, Nothing) & ", " & OBJ.ToDec(User, Nothing) & ", N'" & currentUserName & "', " & OBJ.ToDec(cashKhazenaID, Nothing) & ", N'" & cashKhazenaName & "', " & OBJ.ToDec(cardKhazenaID, Nothing) & ", N'" & cardKhazenaName & "', " & OBJ.ToDec(openingCash, Nothing) & ", " & OBJ.ToDec(openingBank, Nothing) & ", '" & Format(Now, "yyyy-MM-dd") & "', '" & Format(Now, "HH:mm:ss") & "', 0, " & OBJ.ToDec(User, Nothing) & ", '" & Format(Now, "yyyy-MM-dd") & "', '" & Format(Now, "HH:mm:ss") & "')"
        res = OBJ.SqlCommand(insertMemberSql, False)
        ' A non-blank result from OBJ.SqlCommand is returned as the error message, and no history
        ' is written.
        If res.Trim <> "" Then
            message = res
            Return False
        End If
        SetUserHistory(0, shiftID, "دخول وردية", "دخول المستخدم [ " & currentUserName & " ] في وردية رقم [ " & GetShiftNo(shiftID) & " ] عند الساعة: " & Now)
        Return True
    End Function

End Module
