' Finds or creates the current user's working shift before money or stock screens post a movement,
' and opens new shifts. The Ensure functions return a shift ID, 0 when no shift is needed, or -1
' when the action must stop. The Prepare functions wrap Ensure and write the ID into a screen
' label. Both paths fall back to PromptOpenOrJoinShift, which shows FrmShiftOpen, and then re-read
' the open shift from the database. OpenCurrentUserShift inserts the shift row and then fixes up
' the member row, branch and user history.
Imports DevExpress.XtraEditors

Partial Public Module SilaShiftService

#Region " عمليات الوردية الحالية "

    Public Function GetShiftCashMovement(ByVal shiftID As Long, ByVal khazenaID As Long) As Decimal
        Try
            ' A zero shift or treasury ID returns 0 without a query. khazenaID is used only for
            ' this check, because the totals are taken for the whole shift.
            If OBJ.ToDec(shiftID, Nothing) = 0 OrElse OBJ.ToDec(khazenaID, Nothing) = 0 Then Return 0
            Dim totals As SilaShiftCashTotals = GetShiftCloseTotals(shiftID)
            Return totals.OperatingNet
        Catch
            ' Any failure, including in GetShiftCloseTotals, is reported as zero movement rather
            ' than as an error.
            Return 0
        End Try
    End Function

    Public Function GetExpectedCash(ByVal shiftID As Long) As Decimal
        ' There is no Try here, so errors from the totals query reach the caller.
        Dim totals As SilaShiftCashTotals = GetShiftCloseTotals(shiftID)
        Return totals.ExpectedAfterSettlement
    End Function

    Public Function EnsureFinancialShift(ByVal owner As Windows.Forms.IWin32Window) As Long
        If Not ShiftModuleAvailable() Then Return 0
        EnsureShiftSchema()

        If Not IsCurrentUserShiftEmployee() Then Return 0

        ' A member row the user already holds wins over the shift that GetOpenShiftID finds, so a
        ' user who joined another user's shift keeps that shift.
        Dim memberShiftID As Long = GetOpenMemberShiftID(OBJ.ToDec(User, Nothing))
        If memberShiftID <> 0 Then Return memberShiftID

        ' An open shift only counts if the user has joined it. Otherwise the user is prompted.
        Dim currentShiftID As Long = GetOpenShiftID(-1)
        If currentShiftID <> 0 AndAlso IsCurrentUserJoinedOpenShift(currentShiftID, -1) Then Return currentShiftID

        currentShiftID = PromptOpenOrJoinShift(owner)
        ' The prompt's return value is replaced by a fresh read. A shift opened or joined in the
        ' dialog is therefore picked up, and this path does not check membership again.
        currentShiftID = GetOpenShiftID(-1)
        If currentShiftID = 0 Then
            XtraMessageBox.Show("يجب فتح وردية قبل تنفيذ هذه الحركة المالية", "الورديات", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            ' -1 is the only blocking result. Callers treat 0 as "no shift required".
            Return -1
        End If
        Return currentShiftID
    End Function

    Public Function PrepareFinancialShift(ByVal owner As Windows.Forms.IWin32Window, ByVal shiftControl As LabelControl) As Boolean
        If shiftControl Is Nothing Then
            XtraMessageBox.Show("لا توجد أداة ShiftID في هذه الشاشة المالية", "الورديات", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return False
        End If

        ' Blank or non-numeric label text is normalised to "0", so a user who is not a shift
        ' employee saves with shift 0.
        If OBJ.ToDec(shiftControl.Text, Nothing) = 0 Then shiftControl.Text = 0
        If Not IsCurrentUserShiftEmployee() Then Return True

        Dim shiftID As Long = EnsureFinancialShift(owner)
        ' Only -1 fails. A 0 from an unavailable shift module still returns True, and the label
        ' then shows 0.
        If shiftID < 0 Then Return False
        shiftControl.Text = OBJ.ToDec(shiftID, Nothing).ToString()
        Return True
    End Function

    ''' <summary>
    ''' Same flow as EnsureFinancialShift. The only difference is that actionName is placed in the
    ''' warning.
    ''' </summary>
    Public Function EnsureOperationalShift(ByVal owner As Windows.Forms.IWin32Window, Optional ByVal actionName As String = "هذه الحركة") As Long
        If Not ShiftModuleAvailable() Then Return 0
        EnsureShiftSchema()

        If Not IsCurrentUserShiftEmployee() Then Return 0

        Dim memberShiftID As Long = GetOpenMemberShiftID(OBJ.ToDec(User, Nothing))
        If memberShiftID <> 0 Then Return memberShiftID

        Dim currentShiftID As Long = GetOpenShiftID(-1)
        If currentShiftID <> 0 AndAlso IsCurrentUserJoinedOpenShift(currentShiftID, -1) Then Return currentShiftID

        currentShiftID = PromptOpenOrJoinShift(owner)
        currentShiftID = GetOpenShiftID(-1)
        If currentShiftID = 0 Then
            ' A blank or spaces-only actionName falls back to the default wording, so the message
            ' never ends in an empty phrase.
            If actionName.Trim() = "" Then actionName = "هذه الحركة"
            XtraMessageBox.Show("يجب فتح وردية قبل تنفيذ " & actionName, "الورديات", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return -1
        End If
        Return currentShiftID
    End Function

    Public Function PromptOpenOrJoinShift(ByVal owner As Windows.Forms.IWin32Window) As Long
        If Not ShiftModuleAvailable() Then Return -1
        If Not CanCurrentUserManageShift(True) Then Return -1

        ' An already open shift is returned without showing the dialog and without checking that
        ' the user is a member of it.
        If GetOpenShiftID(-1) <> 0 Then Return GetOpenShiftID(-1)

        Dim canJoin As Boolean = CanCurrentUserJoinShift(False)
        Dim canOpen As Boolean = CanCurrentUserOpenShift(False)
        Dim availableShifts As DataTable = If(canJoin, GetAvailableOpenShiftsForJoin(-1), New DataTable())

        ' The dialog is shown only when the user may either join or open a shift. Its two Allow
        ' flags limit the buttons to what the user is permitted to do.
        If canJoin OrElse canOpen Then
            Using frm As New FrmShiftOpen()
                frm.AllowOpenShift = canOpen
                frm.AllowJoinShift = canJoin
                frm.ShowDialog(owner)
            End Using
        Else
            XtraMessageBox.Show("عذراً... ليس لديك صلاحية فتح وردية أو الدخول في وردية مفتوحة.", "الورديات", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return -1
        End If

        Dim openShiftID As Long = GetOpenShiftID(-1)
        ' After the dialog closes, success requires that a shift is open and that the user has
        ' joined it. Cancelling the dialog therefore gives -1.
        If openShiftID <> 0 AndAlso IsCurrentUserJoinedOpenShift(openShiftID, -1) Then Return openShiftID
        Return -1
    End Function

    Public Function PrepareOperationalShift(ByVal owner As Windows.Forms.IWin32Window, ByVal shiftControl As LabelControl, Optional ByVal actionName As String = "هذه الحركة") As Boolean
        If shiftControl Is Nothing Then
            XtraMessageBox.Show("لا توجد أداة ShiftID في هذه الشاشة", "الورديات", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            Return False
        End If

        If OBJ.ToDec(shiftControl.Text, Nothing) = 0 Then shiftControl.Text = 0
        If Not IsCurrentUserShiftEmployee() Then Return True

        Dim shiftID As Long = EnsureOperationalShift(owner, actionName)
        If shiftID < 0 Then Return False
        shiftControl.Text = OBJ.ToDec(shiftID, Nothing).ToString()
        Return True
    End Function

    Public Sub PromptOpenShiftAfterLogin(ByVal owner As Windows.Forms.IWin32Window)
        If Not ShiftModuleAvailable() Then Exit Sub
        EnsureShiftSchema()
        If Not IsCurrentUserShiftEmployee() Then Exit Sub
        ' When a shift is already open, nothing is shown at login.
        If GetOpenShiftID(-1) <> 0 Then Exit Sub
        PromptOpenOrJoinShift(owner)
    End Sub

    Public Function OpenCurrentUserShift(ByVal openingCash As Decimal, ByVal openNote As String, ByRef message As String) As Boolean
        ' Opens with a bank balance of zero.
        Return OpenCurrentUserShift(openingCash, 0D, openNote, message)
    End Function

    Public Function OpenCurrentUserShift(ByVal openingCash As Decimal, ByVal openingBank As Decimal, ByVal openNote As String, ByRef message As String) As Boolean
        EnsureShiftSchema()
        message = ""

        ' Checks run in a fixed order: manage rights, open rights, a logged-in user, no open
        ' shift, and then a treasury. The first failure sets message and stops before any write.
        If Not CanCurrentUserManageShift(False) Then
            ' A shift employee who cannot manage a shift is told that a treasury is required.
            ' Anyone else is told they must be a shift employee.
            message = If(IsCurrentUserShiftEmployee(), ShiftKhazenaRequiredMessage(), ShiftEmployeeRequiredMessage())
            Return False
        End If

        If Not CanCurrentUserOpenShift(False) Then
            message = "عذراً... ليس لديك صلاحية فتح وردية."
            Return False
        End If

        If OBJ.ToDec(User, Nothing) = 0 Then
            message = "لا يمكن فتح وردية بدون مستخدم"
            Return False
        End If

        If GetOpenShiftID(-1) <> 0 Then
            message = "توجد وردية مفتوحة لهذا المستخدم"
            Return False
        End If

        Dim treasuryID As Long = GetUserKhazenaID(-1)
        If treasuryID = 0 Then
            message = "الرجاء تحديد خزينة للمستخدم أولا من شاشة المستخدمين"
            Return False
        End If

        Dim shiftNo As String = SqlText(BuildNextShiftNo(OBJ.ToDec(User, Nothing)))
        Dim treasuryName As String = SqlText(GetUserKhazenaName(-1))
        Dim cardTreasuryID As Long = GetUserCardKhazenaID(-1)
        Dim cardTreasuryName As String = SqlText(GetTreeDisplayName(cardTreasuryID))
        ' Uses the display caption when it is not blank. Otherwise the name is looked up in
        ' TblUser by user number.
        Dim userName As String = SqlText(If(UserCaption.Trim <> "", UserCaption.Trim, System.Convert.ToString(OBJ.GetValue("SELECT UserName FROM TblUser WHERE UserNo=" & OBJ.ToDec(User, Nothing), "UserName"))))
        Dim note As String = SqlText(openNote)
        ' The opening figures seed the expected totals, and every actual, difference and
        ' settlement figure starts at 0. For example, opening cash 500 and bank 200 store
        ' ExpectedBeforeSettlement=500, ExpectedCash=500 and BankExpectedBeforeSettlement=200.
        Dim result As String = OBJ.SqlCommand("INSERT INTO TblUserShift (ShiftNo, UserNo, UserName, KhazenaID, KhazenaName, CardKhazenaID, CardKhazenaName, OpenDate, OpenTime, OpeningCash, OpeningBank, ExpectedBeforeSettlement, ActualBeforeSettlement, DifferenceBeforeSettlement, SettlementDelivered, SettlementReceived, ExpectedCash, ActualCash, ShiftDifference, CashActualBeforeSettlement, CashRemainingAfterSettlement, CashDifferenceBeforeSettlement, BankExpectedBeforeSettlement, BankActualBeforeSettlement, BankRemainingAfterSettlement, BankDifferenceBeforeSettlement, ShiftStatus, OpenNote, SaveUser, SaveDate, SaveTime) VALUES (N'" & shiftNo & "', " & OBJ.ToDec(User, Nothing) & ", N'" & userName & "', " & OBJ.ToDec(treasuryID, Nothing) & ", N'" & treasuryName & "', " & OBJ.ToDec(cardTreasuryID, Nothing) & ", N'" & cardTreasuryName & "', " & "'" & Format(Now, "yyyy-MM-dd") & "', '" & Format(Now, "HH:mm:ss") & "', " & OBJ.ToDec(openingCash, Nothing) & ", " & OBJ.ToDec(openingBank, Nothing) & ", " & OBJ.ToDec(openingCash, Nothing) & ", 0, 0, 0, 0, " & OBJ.ToDec(openingCash, Nothing) & ", 0, 0, 0, 0, 0, " & OBJ.ToDec(openingBank, Nothing) & ", 0, 0, 0, 0, N'" & note & "', " & OBJ.ToDec(User, Nothing) & ", '" & Format(Now, "yyyy-MM-dd") & "', " & "'" & Format(Now, "HH:mm:ss") & "')", False)
        ' SqlCommand returns error text. Any non-blank text aborts the open and is passed to the
        ' caller.
        If result.Trim <> "" Then
            message = result
            Return False
        End If

        ' The new shift's ID is found by reading the user's open shift again, not from the insert
        ' itself.
        Dim memberShiftID As Long = GetOpenShiftID(-1)
        EnsureShiftMember(memberShiftID, OBJ.ToDec(User, Nothing), openingCash, openingBank)
        ' BranchID is written only when a branch is set. Otherwise the column keeps whatever value
        ' the insert gave it.
        If CurrentBranchID > 0 Then
            OBJ.SqlCommand("UPDATE TblUserShift SET BranchID=" & CurrentBranchID & " WHERE ShiftID=" & OBJ.ToDec(memberShiftID, Nothing), False)
        End If
        ' The active member row (MemberStatus null or 0) is made to match the shift's treasuries
        ' and opening balances. The results of these follow-up commands are not checked, so once
        ' the insert succeeds the method returns True.
        OBJ.SqlCommand("UPDATE TblUserShiftMember SET KhazenaID=" & OBJ.ToDec(treasuryID, Nothing) & ", " & "KhazenaName=N'" & treasuryName & "', " & "CardKhazenaID=" & OBJ.ToDec(cardTreasuryID, Nothing) & ", " & "CardKhazenaName=N'" & cardTreasuryName & "', " & "OpeningCash=" & OBJ.ToDec(openingCash, Nothing) & ", " & "OpeningBank=" & OBJ.ToDec(openingBank, Nothing) & " WHERE ShiftID=" & OBJ.ToDec(memberShiftID, Nothing) & " AND UserNo=" & OBJ.ToDec(User, Nothing) & " AND ISNULL(MemberStatus,0)=0", False)
        SetUserHistory(0, memberShiftID, "فتح وردية", "فتح وردية رقم [ " & shiftNo & " ] للمستخدم [ " & userName & " ] عند الساعة: " & Now)
        Return True
    End Function

    Public Function CloseCurrentUserShift(ByVal actualAfterCash As Decimal, ByVal actualBeforeCash As Decimal, ByVal closeNote As String, ByRef message As String) As Boolean
        ' The cash arguments are forwarded with actualBeforeCash first and actualAfterCash second,
        ' and both bank amounts are sent as 0.
        Return CloseCurrentUserShift(actualBeforeCash, actualAfterCash, 0D, 0D, closeNote, message)
    End Function

#End Region

End Module
