Imports System.Data.SqlClient
Imports Newtonsoft.Json.Linq

Partial Public NotInheritable Class SilaWebRequests

    ' The current branch request (desktop replay or a branch phone submit) and its shift context, carried
    ' per thread since workers run on thread-pool threads. desktopShiftNoted keeps the not-joined waiting
    ' note single-sourced: both the receipt settlement and the tail stamping mention the branch shift.

    ' The branch's queued offline.shift_ref/shift_id, validated under the same bounds the phone's
    ' BranchCaptureShift enforces, into the thread-local.
    Private Shared Sub DesktopShiftRead(ByVal offline As JObject)
        ' The reset runs before the active check, so a pool thread that served an earlier desktop
        ' request never carries its shift context into a later request, desktop or not.
        desktopShiftRef = Nothing
        desktopShiftId = 0
        desktopShiftNoted = False
        If Not desktopRequestActive OrElse offline Is Nothing Then
            Return
        End If

        Dim tk = offline("shift_ref")
        If tk IsNot Nothing AndAlso tk.Type <> JTokenType.Null Then
            Dim device = If(offline("device") Is Nothing, "", Convert.ToString(offline("device"), Globalization.CultureInfo.InvariantCulture))
            ' The reference must be a string of 1-30 digits, a dash and a 2-3 digit suffix equal
            ' to offline.device. For example, "12345-07" passes only when device is "07".
            If tk.Type <> JTokenType.String OrElse Not System.Text.RegularExpressions.Regex.IsMatch(CStr(tk), "^[0-9]{1,30}-[0-9]{2,3}$") OrElse
                    Not CStr(tk).EndsWith("-" + device, StringComparison.Ordinal) Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.shift_ref")
            End If
            desktopShiftRef = CStr(tk)
        End If

        Dim tn = offline("shift_id")
        If tn IsNot Nothing AndAlso tn.Type <> JTokenType.Null Then
            Dim sv As Long
            ' NumberStyles.None rejects signs, spaces, decimal points and exponents. A zero or
            ' negative value is rejected as well.
            If Not Long.TryParse(Convert.ToString(tn, Globalization.CultureInfo.InvariantCulture), Globalization.NumberStyles.None,
                                 Globalization.CultureInfo.InvariantCulture, sv) OrElse sv <= 0 Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline.shift_id")
            End If
            desktopShiftId = sv
        End If
    End Sub

    ''' <summary>
    ''' This clears the thread-locals after a request so the pool thread starts its next request
    ''' clean.
    ''' </summary>
    Private Shared Sub EndDesktopShift()
        desktopShiftRef = Nothing
        desktopShiftId = 0
        desktopShiftNoted = False
    End Sub

    ' The shift a recorded shift.open opened in the branch, preferring a done request over one awaiting
    ' approval. Zero while the branch never opened it.
    Private Shared Function ShiftOpenedByRef(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal refText As String) As Long
        ' The device is the text after the last dash. For "12345-07" the lookup uses OfflineDevice
        ' "07". No dash, or a leading dash, gives zero without a query.
        Dim dash = refText.LastIndexOf("-"c)
        If dash <= 0 Then Return 0
        ' Among several recorded opens for the same reference, a done one wins over one awaiting
        ' approval, and the newest wins within each state.
        Dim rv = VelratoStoreRepository.Scalar(c, tx, "SELECT TOP(1) ISNULL(DocumentID,0) FROM sila_web.Request WHERE Origin='desktop'" +
            " AND OfflineDevice=@d AND OfflineRef=@r AND Kind='shift.open'" +
            " AND State IN('done','awaiting_approval') AND ISNULL(DocumentID,0)>0" +
            " ORDER BY CASE WHEN State='done' THEN 0 ELSE 1 END,ReceivedUtc DESC",
            "@d", refText.Substring(dash + 1), "@r", refText)
        If rv Is Nothing OrElse IsDBNull(rv) Then Return 0
        Return Convert.ToInt64(rv, Globalization.CultureInfo.InvariantCulture)
    End Function

    ' The CURRENT shift of the acting employee that the branch queued a desktop request into, resolved
    ' from the offline.shift_ref/shift_id the phone landed on, live, never frozen at submit. Negative when
    ' no branch shift context rides the request; zero when the shift it names is not the caller's open
    ' shift, so the branch row waits instead of joining the desktop shift by chance.
    Private Shared Function DesktopMappedShift(ByVal c As SqlConnection, ByVal tx As SqlTransaction, ByVal user As WebUser) As Long
        ' Minus one means no branch shift context. Callers treat only zero as "wait for the join".
        If Not desktopRequestActive OrElse (desktopShiftRef Is Nothing AndAlso desktopShiftId <= 0) Then Return -1
        Dim raw As Long
        ' When both shift_ref and shift_id are present, shift_ref wins and shift_id is ignored.
        If desktopShiftRef IsNot Nothing Then
            raw = ShiftOpenedByRef(c, tx, desktopShiftRef)
        Else
            raw = desktopShiftId
        End If
        ' If the referenced shift.open has not produced a shift yet, the row waits rather than
        ' falling through to any other shift.
        If raw <= 0 Then Return 0
        ' The shift must be open and the caller must own it or be an active member of it.
        Dim n = Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
            "SELECT COUNT(*) FROM dbo.TblUserShift s" +
            " WHERE s.ShiftID=@s AND ISNULL(s.ShiftStatus,0)=0" +
            " AND (s.UserNo=@u OR EXISTS(SELECT 1 FROM dbo.TblUserShiftMember m" +
            " WHERE m.ShiftID=s.ShiftID AND m.UserNo=@u AND ISNULL(m.MemberStatus,0)=0))",
            "@s", raw, "@u", user.UserNo), Globalization.CultureInfo.InvariantCulture)
        ' A shift that exists but is closed, or that the caller neither owns nor actively belongs
        ' to, also gives zero.
        Return If(n > 0, raw, 0)
    End Function

    ' The shift a desktop money request posts into: the caller's mapped branch shift when the branch's
    ' join landed. While the mapped shift has not yet been joined the request waits, beside any receipt
    ' mismatch. Zero meaning: hold the row for a later event.
    Private Shared Function DesktopShiftFor(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal user As WebUser, ByVal desktop As DesktopReview) As Long
        Dim mapped = DesktopMappedShift(c, tx, user)
        If mapped > 0 Then Return mapped
        If mapped = 0 Then
            ' The waiting note belongs with the request's settlement when one settles the row in this
            ' same pass: the receipt's own mismatch stands alone, one reason, in one sentence.
            If desktop IsNot Nothing Then
                ' The mismatch reason is added at most once, even when the review already carries
                ' it.
                If Not desktop.Reasons.Any(Function(r) r.Code = DesktopShiftMismatchCode) Then
                    desktop.Reasons.Add(New SilaWebRejection(DesktopShiftMismatchCode, "offline.shift_ref"))
                End If
                ' The flag makes DesktopReceiptShiftReview and later calls skip adding the same
                ' note again for this request.
                desktopShiftNoted = True
            ElseIf Not desktopShiftNoted Then
                DesktopWaits(DesktopShiftMismatchCode, "offline.shift_ref")
                desktopShiftNoted = True
            End If
        End If
        Return 0
    End Function

    ' A mapped request whose receipt stays for the pass that follows the join carries its waiting note
    ' here.
    Private Shared Sub DesktopReceiptShiftReview(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal user As WebUser, ByVal live As List(Of SilaWebRejection))
        ' The late note applies only to shift employees, and only when no earlier step of this
        ' request already recorded it.
        If desktopRequestActive AndAlso live IsNot Nothing AndAlso user.IsShiftEmployee AndAlso
                Not desktopShiftNoted AndAlso DesktopMappedShift(c, tx, user) = 0 Then
            live.Add(New SilaWebRejection(DesktopShiftMismatchCode, "offline.shift_ref"))
            desktopShiftNoted = True
        End If
    End Sub

    ' The moment a shift request acts at from the branch's own join: the client time the branch sent,
    ' when it reads the same date as the request's effective date. A date correction beside it wins the
    ' date, a future reading falls back to the request's time, and a standalone request keeps its own stamp.
    Private Shared Function BranchShiftMoment(ByVal body As JObject, ByVal review As DesktopReview,
            ByVal offline As OfflineCapture) As DateTime
        Dim deskStamp = DesktopShiftMoment(review, offline)
        Dim bt = body("client_time")
        If bt Is Nothing OrElse bt.Type <> JTokenType.String Then Return deskStamp
        Dim joinStamp As DateTime
        ' The format has no zone and no fractional seconds, so the value is read as a plain local
        ' reading and compared with DateTime.Now.
        If Not DateTime.TryParseExact(CStr(bt), "yyyy-MM-dd'T'HH:mm:ss", Globalization.CultureInfo.InvariantCulture,
                Globalization.DateTimeStyles.None, joinStamp) Then Return deskStamp
        ' The branch's time is used only when it falls on the review's effective date and that
        ' date was not corrected.
        If review Is Nothing OrElse Not review.EffectiveDate.HasValue OrElse
                review.EffectiveDate.Value.Date <> joinStamp.Date OrElse review.DateCorrected Then Return deskStamp
        ' A branch time ahead of this machine's clock is never stamped.
        If joinStamp > DateTime.Now Then Return deskStamp
        Return joinStamp
    End Function

    ' The phone's own ShiftNo carried through re-check. A free number takes the shift row at once; a used
    ' one is a typed reason, the request waits for the operator.
    Private Shared Sub DesktopShiftCarryNo(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal body As JObject, ByVal shiftId As Long, ByVal reasons As List(Of SilaWebRejection))
        Dim block = TryCast(body("offline"), JObject)
        If shiftId <= 0 OrElse block Is Nothing OrElse block("document_no") Is Nothing OrElse
                block("document_no").Type <> JTokenType.String Then Return
        Dim num = CStr(block("document_no")).Trim()
        ' Blank numbers and numbers over 50 characters are ignored silently rather than rejected.
        If num = "" OrElse num.Length > 50 Then Return
        ' If another shift already holds the number, a typed reason is added and this shift's
        ' ShiftNo is left untouched.
        If Convert.ToInt32(VelratoStoreRepository.Scalar(c, tx,
                "SELECT COUNT(*) FROM dbo.TblUserShift WHERE ShiftNo=@n AND ShiftID<>@s", "@n", num, "@s", shiftId), Globalization.CultureInfo.InvariantCulture) > 0 Then
            reasons.Add(New SilaWebRejection(DesktopNumberUsedCode, "offline.document_no"))
            Return
        End If
        ' The comparison skips the write when the row already holds the same number.
        VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblUserShift SET ShiftNo=@n WHERE ShiftID=@s AND ISNULL(ShiftNo,N'')<>@n",
            "@n", num, "@s", shiftId)
    End Sub

    ' The join half of the opened shift the branch already recorded, carried by the desktop request
    ' shift.open. When the shift cannot be joined yet, the request waits with a typed reason.
    Private Shared Function DesktopShiftJoin(ByVal c As SqlConnection, ByVal tx As SqlTransaction,
            ByVal row As DataRow, ByVal user As WebUser, ByVal body As JObject, ByVal connectionString As String) As Outcome
        Allow(body, "", ShiftJoinDesktopFields)
        Dim offline = OfflineOf(body)
        If offline Is Nothing Then Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "offline")
        StampOffline(c, tx, row, offline)
        Dim desk = ReviewDesktopDocument(c, tx, row, body)
        ' The moment the branch chose for this join.
        Dim joinAt = BranchShiftMoment(body, desk, offline)
        Dim reasons As New List(Of SilaWebRejection)
        ' Review reasons travel with the outcome whether the join succeeds or waits.
        If desk IsNot Nothing Then reasons.AddRange(desk.Reasons)
        RequireShiftEmployee(user, "shifts.join.access")
        RequireShiftSchema(c, tx)
        Dim openingCash = Amount(body, "opening_cash", "opening_cash", False)
        Dim openingBank = Amount(body, "opening_bank", "opening_bank", False)

        Dim shiftId As Long
        Dim tk = body("shift_ref")
        If tk IsNot Nothing AndAlso tk.Type <> JTokenType.Null Then
            ' The reference is capped at 40 characters before the same pattern and device-suffix
            ' check as offline.shift_ref.
            Dim ref = Text(body, "shift_ref", 40, "shift_ref")
            If Not System.Text.RegularExpressions.Regex.IsMatch(ref, "^[0-9]{1,30}-[0-9]{2,3}$") OrElse
                    Not ref.EndsWith("-" + offline.Device, StringComparison.Ordinal) Then
                Throw New SilaWebRejection("WEB_INVALID_ENVELOPE", "shift_ref")
            End If
            shiftId = ShiftOpenedByRef(c, tx, ref)
            If shiftId <= 0 Then
                ' Inserting at index 0 puts the blocking reason ahead of any desktop review
                ' reasons.
                reasons.Insert(0, New SilaWebRejection(DesktopShiftNotOpenedCode, "shift_ref"))
                ' Zero is passed as the shift id because no shift could be resolved from the
                ' reference.
                Return DesktopShiftWaiting(c, tx, offline, 0, reasons, desk)
            End If
        Else
            shiftId = Id(body, "shift_id", "shift_id", True)
            If shiftId <= 0 Then Throw New SilaWebRejection("WEB_ID_REQUIRED", "shift_id")
        End If

        ' The join the branch already asked for, stamped afterwards with the moment the branch chose (joinAt).
        Dim joined = CurrentShiftOf(c, tx, user.UserNo)
        ' When the caller is already in this shift, the join and the time rewrite are both
        ' skipped, and only the outcome is produced.
        If joined <> shiftId Then
            If joined > 0 Then
                ' The caller already sits in a different open shift, so joining would place them
                ' in two shifts.
                reasons.Insert(0, New SilaWebRejection("WEB_SHIFT_OTHER_OPEN", "shift_id"))
                Return DesktopShiftWaiting(c, tx, offline, shiftId, reasons, desk)
            End If
            If Not ShiftIsOpen(c, tx, shiftId) Then
                reasons.Insert(0, New SilaWebRejection("WEB_SHIFT_NOT_OPEN", "shift_id"))
                Return DesktopShiftWaiting(c, tx, offline, shiftId, reasons, desk)
            End If
            Dim joinErr As String = ""
            Dim joined2 As Boolean
            Using shiftScope = BeginShiftUserScope(c, tx, connectionString, user)
                joined2 = SilaShiftService.JoinOpenShift(shiftId, openingCash, openingBank, joinErr)
            End Using
            ' A reported failure is ignored when the caller ends up in the shift anyway. Only a
            ' failure that leaves them outside it makes the request wait.
            If Not joined2 AndAlso CurrentShiftOf(c, tx, user.UserNo) <> shiftId Then
                reasons.Insert(0, ShiftRejection(joinErr, "shift_id"))
                Return DesktopShiftWaiting(c, tx, offline, shiftId, reasons, desk)
            End If
            ' JoinOpenShift stamps its own local clock as both join date and join time; the branch's
            ' moment settles BOTH.
            VelratoStoreRepository.Exec(c, tx, "UPDATE dbo.TblUserShiftMember SET JoinDate=@d,JoinTime=@t" +
                " WHERE ShiftID=@s AND UserNo=@u AND ISNULL(MemberStatus,0)=0",
                "@d", joinAt.Date, "@t", joinAt.TimeOfDay, "@s", shiftId, "@u", user.UserNo)
        End If
        Dim result = ShiftOutcome(c, tx, shiftId, "الدخول في وردية من الفرع")
        ' The join settled; the remaining reasons ride along with the result.
        DesktopShiftResult(result, offline, reasons, desk)
        Return result
    End Function

    ' A branch shift close carries accounts whose first entry has a delivered figure.
    Friend Shared Function IsBranchShiftClose(ByVal body As JObject) As Boolean
        Dim accounts = TryCast(body("accounts"), JArray)
        ' A missing or empty accounts array means the close is not a branch close.
        If accounts Is Nothing OrElse accounts.Count = 0 Then Return False
        Dim first = TryCast(accounts(0), JObject)
        Return first IsNot Nothing AndAlso first("delivered") IsNot Nothing
    End Function

    ' One expected-balance field of the branch's shift bill, exactly the parsing the phone's
    ' CaptureBranchShiftTotals applies to its own bill.
    Private Shared Function ShiftBookAmount(ByVal j As JObject, ByVal name As String, ByVal field As String) As Decimal
        Dim tk = j(name)
        ' Amounts must arrive as JSON strings, and a JSON number is rejected.
        If tk Is Nothing OrElse tk.Type <> JTokenType.String Then Throw New SilaWebRejection("WEB_AMOUNT_REQUIRED", field)
        Dim v As Decimal
        ' The value may have at most three decimals and an absolute value of at most
        ' 999,999,999,999. For example, "12.3456" fails, while "-12.345" passes. Thousands
        ' separators and exponents are not accepted.
        If Not Decimal.TryParse(CStr(tk), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint,
                Globalization.CultureInfo.InvariantCulture, v) OrElse Decimal.Compare(v, Decimal.Round(v, 3)) <> 0 OrElse
                Decimal.Compare(Math.Abs(v), 999999999999D) > 0 Then
            Throw New SilaWebRejection("WEB_AMOUNT_INVALID", field)
        End If
        Return v
    End Function

End Class
