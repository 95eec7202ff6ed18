' Closure state of the release note (ReleaseNote): the branch's offline store and the released family.
Partial Public NotInheritable Class SilaBranchOutbox

    Friend NotInheritable Class ReleaseTarget
        Public Store As VelratoOfflineStore
        Public Family As String
    End Class

End Class

' Outbox row states under the names the builder, the counts and the ledger use; the numbers are
' the State constants of SilaBranchOutbox.
Partial Public NotInheritable Class SilaBranchOutbox

    ' An order-state row whose invoice is gone, waiting or already at the sent state stays with this reason.
    Public Const ReasonOrderReady As String = "ORDER_READY"

    Friend Enum BranchOutboxState
        Unjudged = StateChanged
        Sent = StateSealed
        RetryExhausted = StateStays
        Deferred = StateStays
        Released = StateReleased
    End Enum

    Friend Enum LedgerState
        Pending = StateSealed
        Held = StateStays
        Done = StateReleased
    End Enum

    Friend NotInheritable Class SilaBranchOutboxState
        Public Const Unsent As Integer = StateSealed
        Public Const Blocked As Integer = StateStays
        Public Const Settled As Integer = StateReleased
    End Class

End Class

Partial Public NotInheritable Class SilaBranchOutbox

    Partial Private NotInheritable Class Builder

        ' The ref of a sealed entry: its number and this device's code, as the store writes it
        ' ("42-D1").
        Private Function SealedEntryRef(ByVal seq As Long) As String
            Return seq.ToString(Inv) & "-" & _store.Device.DeviceCode
        End Function

        ' The order and work order bodies of the branch, in the company's workorder.delete,
        ' order.confirm/close/reopen and order.price contracts.
        Private Shared Function OfflineRoot(ByVal ref As String, ByVal device As String, ByVal at As Date) As Newtonsoft.Json.Linq.JObject
            Return New Newtonsoft.Json.Linq.JObject() From {{"version", "1"}, {"offline", ShiftOfflineBlock(ref, device, at, Nothing)}}
        End Function

        ' A work order deleted here: its id, its number and the print of the card before the
        ' delete, so the company deletes only the card the branch saw.
        Private Shared Function WorkOrderDeleteBody(ByVal documentNo As String, ByVal workOrderId As Long, ByVal beforePrint As String,
                                       ByVal ref As String, ByVal device As String, ByVal at As Date) As String
            Dim body = OfflineRoot(ref, device, at)
            body("work_order_id") = workOrderId
            body("before_print") = beforePrint
            If documentNo.Length > 0 Then body("number") = documentNo
            Return VelratoOfflineCanonicalJson.Write(body)
        End Function

        ' A state change of an order the company knows by its sealed ref.
        Private Shared Function OrderState(ByVal orderRef As String, ByVal ref As String, ByVal device As String, ByVal at As Date) As String
            Dim body = OfflineRoot(ref, device, at)
            body("order_ref") = orderRef
            Return VelratoOfflineCanonicalJson.Write(body)
        End Function

        ' Prices given here to lines of an order; each line carries its line reference and price.
        Private Shared Function OrderPriceChanges(ByVal orderRef As String, ByVal lines As Newtonsoft.Json.Linq.JArray,
                                                  ByVal ref As String, ByVal device As String, ByVal at As Date) As String
            If lines Is Nothing Then Return Nothing
            Dim body = OfflineRoot(ref, device, at)
            body("order_ref") = orderRef
            Dim sent As New Newtonsoft.Json.Linq.JArray()
            For Each line In lines.OfType(Of Newtonsoft.Json.Linq.JObject)()
                sent.Add(New Newtonsoft.Json.Linq.JObject() From {{"line", line("line")}, {"price", line("price")}})
            Next
            body("lines") = sent
            Return VelratoOfflineCanonicalJson.Write(body)
        End Function

        ' A work order made or changed here, in the company's workorder.create/update contract:
        ' the card's fields and lines as they stand, the order it came from (create) or the work
        ' order it changes with what the company last took of it (update).
        Private Function WorkOrderRequest(ByVal orderId As Long, ByVal eventType As String, ByVal master As DataRow,
                                          ByVal state As WorkOrderState, ByVal orderNo As String, ByVal orderRef As String,
                                          ByVal orderSheet As Long, ByVal orderDoc As Long, ByVal versionRef As String,
                                          ByVal ref As String, ByVal device As String, ByVal at As Date) As String
            Dim body = OfflineRoot(ref, device, at)
            If orderNo.Length > 0 Then body("offline")("document_no") = orderNo
            body("work_order") = state.FieldsJson()
            body("lines") = state.LinesJson()
            If eventType = WorkOrderUpdateKind Then
                If versionRef.Length > 0 Then body("work_order_ref") = versionRef Else body("work_order_id") = orderId
                Dim held = HeldWorkOrderState(orderId)
                If held IsNot Nothing Then
                    body("old") = held.FieldsJson()
                    body("old_lines") = held.LinesJson()
                End If
            ElseIf orderRef.Length > 0 Then
                body("order_ref") = orderRef
            ElseIf orderDoc > 0 Then
                body("order_sheet_id") = orderSheet
                body("order_id") = orderDoc
            End If
            Return VelratoOfflineCanonicalJson.Write(body)
        End Function

        ' A new generation of a work order event: the same request under its new entry ref. The
        ' held state it is measured against is read by WorkOrderRequest itself.
        Private Shared Function FreshRequest(ByVal device As String, ByVal seq As Long, ByVal fromPrior As Boolean,
                                             ByVal heldNow As WorkOrderState, ByVal requestOf As Func(Of String, String, Date, String),
                                             ByVal at As Date) As String
            Return requestOf(seq.ToString(Inv) & "-" & device, device, at)
        End Function

        ' The bodies of a branch document changed or deleted after it was sent, in the company's
        ' branch.doc.edit/delete contract: what names the document (company key or origin ref,
        ' book, number), the print it had before the change, and for an edit its new body.
        Private Shared Function SupersededBody(ByVal device As String, ByVal ref As String, ByVal at As Date) As String
            Return VelratoOfflineCanonicalJson.Write(ShiftOfflineBlock(ref, device, at, Nothing))
        End Function

        Private Function BranchDocHead(ByVal family As Char, ByVal key As Long, ByVal ref As String, ByVal device As String,
                                       ByVal at As Date, ByVal offlineOf As Func(Of String, String, Date, String)) As Newtonsoft.Json.Linq.JObject
            Dim touch = Table("IF OBJECT_ID(N'dbo.TblSilaBranchSeedTouch', N'U') IS NULL " &
                "SELECT TOP(0) CAST('' AS char(64)) BeforePrint, CAST(0 AS bigint) CompanyKey, CAST(0 AS bigint) SheetID, CAST(N'' AS nvarchar(60)) DocNumber ELSE " &
                "SELECT BeforePrint, ISNULL(CompanyKey, 0) CompanyKey, ISNULL(SheetID, 0) SheetID, ISNULL(DocNumber, N'') DocNumber " &
                "FROM dbo.TblSilaBranchSeedTouch WHERE Family = @f AND HeaderKey = @k", "@f", family.ToString(), "@k", key)
            If touch.Rows.Count = 0 Then Return Nothing
            Dim t = touch.Rows(0)
            Dim head As New Newtonsoft.Json.Linq.JObject() From {
                {"version", "1"}, {"family", family.ToString()},
                {"before_print", Convert.ToString(t("BeforePrint"), Inv).Trim().ToLowerInvariant()},
                {"book", Convert.ToInt64(t("SheetID"), Inv)}}
            Dim companyKey = Convert.ToInt64(t("CompanyKey"), Inv)
            If companyKey > 0 Then
                head("company_key") = companyKey
            Else
                Dim origin = Convert.ToString(ScalarOf("SELECT ISNULL(Ref, '') FROM dbo.TblSilaBranchOutbox WHERE Family = @f AND KeyId = @k",
                                                       "@f", family.ToString(), "@k", key), Inv)
                If Not String.IsNullOrEmpty(origin) Then head("origin_ref") = origin
            End If
            Dim number = Convert.ToString(t("DocNumber"), Inv).Trim()
            If number.Length > 0 Then head("number") = number
            head("offline") = VelratoOfflineCanonicalJson.ToTree(offlineOf(ref, device, at))
            Return head
        End Function

        Private Function DeleteBody(ByVal family As Char, ByVal key As Long, ByVal ref As String, ByVal device As String,
                                    ByVal at As Date, ByVal cs As String, ByVal branchId As Long,
                                    ByVal offlineOf As Func(Of String, String, Date, String)) As String
            Dim head = BranchDocHead(family, key, ref, device, at, offlineOf)
            Return If(head Is Nothing, Nothing, VelratoOfflineCanonicalJson.Write(head))
        End Function

        ' The edit carries the document's body as the company would take it new, with its kind
        ' and whether it is approved (posted) here.
        Private Function EditBody(ByVal family As Char, ByVal key As Long, ByVal kindName As String, ByVal ref As String,
                                  ByVal device As String, ByVal at As Date, ByVal doc As VelratoBranchOutboxDocument,
                                  ByVal docNumber As String, ByVal sheetNo As Long, ByVal cs As String, ByVal branchId As Long,
                                  ByVal offlineOf As Func(Of String, String, Date, String), ByVal sendBody As Boolean,
                                  ByVal approve As Boolean, ByVal shiftRef As String, ByVal shiftId As Long) As String
            Dim head = BranchDocHead(family, key, ref, device, at, offlineOf)
            If head Is Nothing Then Return Nothing
            head("book") = sheetNo
            If docNumber.Length > 0 Then head("number") = docNumber
            head("doc_type") = doc.Kind
            head("create_kind") = kindName
            head("approve") = approve
            If sendBody Then
                Dim text = WithShift(WithWorkOrderFields(_reader.BuildPayload(doc, kindName, ref, device, at,
                                     doc.DocDate.ToString("yyyy-MM-dd", Inv), Nothing), doc), shiftRef, shiftId)
                If text Is Nothing Then Return Nothing
                head("body") = VelratoOfflineCanonicalJson.ToTree(text)
            End If
            Return VelratoOfflineCanonicalJson.Write(head)
        End Function

        ' The shift bodies of the branch, in the company's shift.open, shift.join and shift.close
        ' contracts. The moment is the branch's local "yyyy-MM-ddTHH:mm:ss" reading, sent as
        ' client_time; its date is the local date of the offline block.
        Private Shared Function ShiftRoot(ByVal moment As String, ByVal ref As String, ByVal device As String,
                                          ByVal at As Date, ByVal documentNo As String) As Newtonsoft.Json.Linq.JObject
            Dim offline = ShiftOfflineBlock(ref, device, at, moment.Substring(0, 10))
            If Not String.IsNullOrEmpty(documentNo) Then offline("document_no") = documentNo
            Return New Newtonsoft.Json.Linq.JObject() From {{"version", "1"}, {"client_time", moment}, {"offline", offline}}
        End Function

        ' The shift is named by the ref of its sealed open, or by its company id when it has none.
        Private Shared Sub NameShift(ByVal body As Newtonsoft.Json.Linq.JObject, ByVal shiftRef As String, ByVal shiftId As Long)
            If Not String.IsNullOrEmpty(shiftRef) Then
                body("shift_ref") = shiftRef
            ElseIf shiftId > 0 Then
                body("shift_id") = shiftId
            End If
        End Sub

        Private Shared Function ShiftOpenBody(ByVal moment As String, ByVal shiftNo As String, ByVal ref As String,
                                              ByVal device As String, ByVal at As Date, ByVal cash As String,
                                              ByVal bank As String, ByVal note As String) As String
            Dim body = ShiftRoot(moment, ref, device, at, shiftNo)
            body("opening_cash") = cash
            If bank.Length > 0 Then body("opening_bank") = bank
            If note.Length > 0 Then body("note") = note
            Return VelratoOfflineCanonicalJson.Write(body)
        End Function

        Private Shared Function ShiftJoinBody(ByVal moment As String, ByVal shiftRef As String, ByVal shiftId As Long,
                                              ByVal ref As String, ByVal device As String, ByVal at As Date,
                                              ByVal cash As String, ByVal bank As String) As String
            Dim body = ShiftRoot(moment, ref, device, at, Nothing)
            NameShift(body, shiftRef, shiftId)
            body("opening_cash") = cash
            If bank.Length > 0 Then body("opening_bank") = bank
            Return VelratoOfflineCanonicalJson.Write(body)
        End Function

        ' A branch close: every account carries its delivered figure, which tells the company it
        ' is a branch close; journal_sheet_id is the book of the settlement journals.
        Private Shared Function ShiftCloseRequest(ByVal moment As String, ByVal localDay As String, ByVal note As String,
                                                  ByVal accounts As Newtonsoft.Json.Linq.JArray, ByVal shiftRef As String,
                                                  ByVal shiftId As Long, ByVal ref As String, ByVal device As String,
                                                  ByVal journalSheet As Long, ByVal at As Date) As String
            Dim body = ShiftRoot(moment, ref, device, at, Nothing)
            body("offline")("local_date") = localDay
            NameShift(body, shiftRef, shiftId)
            body("accounts") = accounts.DeepClone()
            If note.Length > 0 Then body("note") = note
            If journalSheet > 0 Then body("journal_sheet_id") = journalSheet
            Return VelratoOfflineCanonicalJson.Write(body)
        End Function

    End Class

End Class

Partial Public NotInheritable Class SilaBranchOutbox

    ''' <summary>
    ''' Why a branch may not delete or change a document it owns (payroll runs "R", asset
    ''' movements "V"), checked before anything is written, by the rules the capture trigger
    ''' enforces: a key at or below the family's marker came from the company, and a frozen entry
    ''' was answered by it. Empty when the change may go ahead, or when capture is not installed.
    ''' </summary>
    Public Shared Function OwnedRefusal(branchConnectionString As String, family As String, key As Long) As String
        Dim spec = OwnedSpecs.FirstOrDefault(Function(s) s.Family = family)
        If spec Is Nothing Then Return String.Empty
        Using connection As New SqlClient.SqlConnection(branchConnectionString)
            connection.Open()
            Using command As New SqlClient.SqlCommand(
                "IF OBJECT_ID(N'dbo." & TableName & "', N'U') IS NULL SELECT 0 ELSE " &
                "SELECT CASE WHEN EXISTS (SELECT 1 FROM dbo." & TableName & " WHERE Family = '#' AND KeyId = @m AND @k <= ChangeNo) THEN 1 " &
                "WHEN EXISTS (SELECT 1 FROM dbo." & TableName & " WHERE Family = @f AND KeyId = @k AND Frozen = 1) THEN 2 ELSE 0 END",
                connection)
                command.Parameters.Add("@m", SqlDbType.BigInt).Value = spec.MarkKey
                command.Parameters.Add("@k", SqlDbType.BigInt).Value = key
                command.Parameters.Add("@f", SqlDbType.Char, 1).Value = family
                Select Case Convert.ToInt32(command.ExecuteScalar(), Inv)
                    Case 1 : Return "هذا المستند جاء من الشركة، وتعديله أو حذفه يكون مع الاتصال بالشركة."
                    Case 2 : Return AnsweredLine
                    Case Else : Return String.Empty
                End Select
            End Using
        End Using
    End Function

End Class
