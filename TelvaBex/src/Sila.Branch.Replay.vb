' Turns captured branch models into JSON request bodies for replaying offline work: party and
' account creation, receipt transfers, currency entries, and account and item edits. Each builder
' starts a JObject with version "1", adds only the members its model fills, and hands the object
' to VelratoOfflineCanonicalJson.Write for the final string. OfflineBlock supplies the shared
' offline member, ChangeList and ValueToken shape field edits, and SideBody shapes each currency
' side. Transfer and currency bodies each have two public forms that share one body method, and
' withOffline decides whether the classification and offline members are attached.
Imports System.Globalization
Imports Newtonsoft.Json.Linq

Public NotInheritable Class SilaBranchReplayPayloads

    ''' <summary>
    ''' Kind names paired with the transfer, account edit, item edit and party create bodies built
    ''' below.
    ''' </summary>
    Public Const TransferKind As String = "receipt.transfer"
    Public Const AccountEditKind As String = "account.update"
    Public Const ItemEditKind As String = "item.update"
    Public Const PartyCreateKind As String = "party.create"

    ''' <summary>
    ''' Private constructor: the class holds only shared members and is never instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function BuildPartyCreate(model As VelratoBranchPartyCreate) As String
        '*** Volatile Replay buffer: build the rigid party.create body.
        '    A supplied id reuses an existing party; otherwise the new card
        '    rides along as `party`.
        Dim body As New JObject() From {{"version", "1"}}
        ' Any positive PartyId wins, so the body carries party_id and no party card, and name,
        ' email, tax number, phone and note are ignored; zero or a negative id falls through to
        ' building a new card.
        If model.PartyId > 0 Then
            body("party_id") = model.PartyId
        Else
            ' name is always present, as an empty string when Name is Nothing, while the optional
            ' fields are left out when blank or whitespace and trimmed otherwise.
            Dim card As New JObject() From {{"name", If(model.Name, "").Trim()}}
            If Not String.IsNullOrWhiteSpace(model.Email) Then card("email") = model.Email.Trim()
            If Not String.IsNullOrWhiteSpace(model.TaxNumber) Then card("tax_number") = model.TaxNumber.Trim()
            If Not String.IsNullOrWhiteSpace(model.Phone) Then card("phone") = model.Phone.Trim()
            If Not String.IsNullOrWhiteSpace(model.Note) Then card("note") = model.Note.Trim()
            body("party") = card
        End If
        ' control_id and the offline block are written in both branches.
        body("control_id") = model.ControlId
        body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate)
        Return VelratoOfflineCanonicalJson.Write(body)
    End Function

    '*** Volatile Replay buffer: build the rigid account create body
    '    (canonical form); the card is created under its account_kind,
    '    customer when none is given.
    Public Shared Function BuildAccountCreate(model As VelratoBranchAccountCreate) As String
        Dim body As New JObject() From {{"version", "1"}}
        ' A whitespace-only kind also falls back to "customer"; a non-blank kind goes through
        ' untrimmed, unlike the text fields below.
        body("account_kind") = If(String.IsNullOrWhiteSpace(model.AccountKind), "customer", model.AccountKind)
        ' parent_id and currency_id are omitted unless positive, so 0 means none.
        If model.ParentId > 0 Then body("parent_id") = model.ParentId
        body("name") = If(model.Name, "").Trim()
        If Not String.IsNullOrWhiteSpace(model.Mobile) Then body("mobile") = model.Mobile.Trim()
        If Not String.IsNullOrWhiteSpace(model.CountryCode) Then body("country_code") = model.CountryCode.Trim()
        If Not String.IsNullOrWhiteSpace(model.Address) Then body("address") = model.Address.Trim()
        If Not String.IsNullOrWhiteSpace(model.Note) Then body("note") = model.Note.Trim()
        If model.CurrencyId > 0 Then body("currency_id") = model.CurrencyId
        body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate)
        Return VelratoOfflineCanonicalJson.Write(body)
    End Function

    ''' <summary>
    ''' captured_utc is converted with ToUniversalTime, which treats a Date of Unspecified kind as
    ''' local time, and is written to whole seconds with a literal Z, so 10:15:30.900 UTC becomes
    ''' 10:15:30Z.
    ''' </summary>
    Private Shared Function OfflineBlock(ref As String, device As String,
                                         capturedUtc As Date, localDate As String) As JObject
        '*** Volatile Replay buffer: the shared offline envelope block.
        Dim offline As New JObject() From {
            {"ref", ref},
            {"device", device},
            {"captured_utc", capturedUtc.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)}
        }
        ' local_date is left out when null or empty, so the block then has only ref, device and
        ' captured_utc.
        If Not String.IsNullOrEmpty(localDate) Then offline("local_date") = localDate
        Return offline
    End Function

    ''' <summary>
    ''' Maps old and new field values to JSON tokens by runtime type, in the order tested below;
    ''' types not listed, such as Double, end up as invariant-culture strings rather than numbers.
    ''' </summary>
    Private Shared Function ValueToken(value As Object) As JToken
        '*** Volatile Replay buffer: a field value as a canonical scalar token
        '    (decimals fixed-3, dates ISO).
        If value Is Nothing Then Return JValue.CreateNull()
        If TypeOf value Is Boolean Then Return New JValue(DirectCast(value, Boolean))
        If TypeOf value Is String Then Return New JValue(DirectCast(value, String))
        ' Integer, Long and Short all widen to Int64, so the same number gives the same token
        ' whatever its source width.
        If TypeOf value Is Integer OrElse TypeOf value Is Long OrElse
           TypeOf value Is Short Then
            Return New JValue(Convert.ToInt64(value, CultureInfo.InvariantCulture))
        End If
        ' Decimals are rounded with Decimal.Round's default to-even rule and then written as a
        ' string, so 2.5 gives "2.500", 1.2345 gives "1.234" and 1.2355 gives "1.236".
        If TypeOf value Is Decimal Then Return New JValue(Decimal.Round(DirectCast(value, Decimal), 3).ToString("0.000", CultureInfo.InvariantCulture))
        ' Only the calendar date is kept; any time of day is dropped and no UTC conversion
        ' happens, unlike captured_utc.
        If TypeOf value Is Date Then Return New JValue(DirectCast(value, Date).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
        Return New JValue(Convert.ToString(value, CultureInfo.InvariantCulture))
    End Function

    ''' <summary>
    ''' Keeps the order of the input sequence, one object per change; an empty sequence yields an
    ''' empty array.
    ''' </summary>
    Private Shared Function ChangeList(changes As IEnumerable(Of VelratoBranchFieldChange)) As JArray
        '*** Volatile Replay buffer: serialize additive {field, old, new}
        '    changes.
        Dim arr As New JArray()
        For Each ch In changes
            arr.Add(New JObject() From {
                {"field", ch.Field},
                {"old", ValueToken(ch.OldValue)},
                {"new", ValueToken(ch.NewValue)}
            })
        Next
        Return arr
    End Function

    Public Shared Function TransferBody(model As VelratoBranchTransferCapture,
                                        withOffline As Boolean) As JObject
        '*** Volatile Replay buffer: the rigid receipt.transfer body; with
        '    withOffline off the offline keys stay out.
        Dim body As New JObject() From {{"version", "1"}}
        ' sheet_id and to_account_id are omitted unless positive, while from_account_id and
        ' currency_id are always written, even when zero.
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        body("from_account_id") = model.FromAccountId
        If model.ToAccountId > 0 Then body("to_account_id") = model.ToAccountId
        body("currency_id") = model.CurrencyId
        ' amount always goes through Decimal3, while discount and local_amount are added only when
        ' their text is not blank.
        body("amount") = SilaOfflinePayloads.Decimal3(model.Amount)
        If Not String.IsNullOrWhiteSpace(model.Discount) Then
            body("discount") = SilaOfflinePayloads.Decimal3(model.Discount)
        End If
        body("note") = If(model.Note, "").Trim()
        ' rate is passed on as the raw string, without Decimal3.
        If Not String.IsNullOrWhiteSpace(model.Rate) Then body("rate") = model.Rate
        ' credit_account_name is tested only for Nothing, so an empty string is still sent.
        If model.CreditAccountName IsNot Nothing Then body("credit_account_name") = model.CreditAccountName
        ' A reminder object appears when the date or time is non-empty or the note is not Nothing,
        ' so an empty note alone still produces a reminder holding just "note": "".
        If Not String.IsNullOrEmpty(model.ReminderDate) OrElse
           Not String.IsNullOrEmpty(model.ReminderTime) OrElse
           model.ReminderNote IsNot Nothing Then
            Dim reminder As New JObject()
            If Not String.IsNullOrEmpty(model.ReminderDate) Then reminder("date") = model.ReminderDate
            If Not String.IsNullOrEmpty(model.ReminderTime) Then reminder("time") = model.ReminderTime
            If model.ReminderNote IsNot Nothing Then reminder("note") = model.ReminderNote
            body("reminder") = reminder
        End If
        If Not String.IsNullOrWhiteSpace(model.LocalAmount) Then
            body("local_amount") = SilaOfflinePayloads.Decimal3(model.LocalAmount)
        End If
        ' The cost centres are nullable, so a stored 0 is still sent; only a missing value leaves
        ' the key out.
        If model.DebitCostCenterId.HasValue Then body("debit_cost_center_id") = model.DebitCostCenterId.Value
        If model.CreditCostCenterId.HasValue Then body("credit_cost_center_id") = model.CreditCostCenterId.Value
        '*** Volatile Replay buffer: a branch rides as branch_id only when
        '    stamped; the project item only together with a project.
        If model.BranchId > 0 Then body("branch_id") = model.BranchId
        ' project_item_id is dropped when ProjectId is not positive, even if it is set.
        If model.ProjectId > 0 Then
            body("project_id") = model.ProjectId
            If model.ProjectItemId > 0 Then body("project_item_id") = model.ProjectItemId
        End If
        ' With withOffline off, both the classification member and the offline block are skipped,
        ' which is the only difference between BuildTransfer and BuildTransferOnline.
        If withOffline Then
            SilaOfflinePayloads.ClassificationMember(body, model.Classification)
        End If
        If withOffline Then
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate)
        End If
        Return body
    End Function

    Public Shared Function BuildTransfer(model As VelratoBranchTransferCapture) As String
        '*** Volatile Replay buffer: build the rigid receipt.transfer body
        '    (canonical form).
        Return VelratoOfflineCanonicalJson.Write(TransferBody(model, True))
    End Function

    Public Shared Function BuildTransferOnline(model As VelratoBranchTransferCapture) As String
        '*** Volatile Replay buffer: the transfer body without offline keys.
        Return VelratoOfflineCanonicalJson.Write(TransferBody(model, False))
    End Function

    Public Shared Function CurrencyBody(model As VelratoBranchCurrencyCapture,
                                        withOffline As Boolean) As JObject
        '*** Volatile Replay buffer: the rigid currency-kind body; with
        '    withOffline off the offline keys stay out.
        Dim body As New JObject() From {{"version", "1"}}
        If model.SheetId > 0 Then body("sheet_id") = model.SheetId
        ' Both debit and credit are always written, as empty objects when a side has no filled
        ' field.
        SideBody(body, "debit", model.Debit)
        SideBody(body, "credit", model.Credit)
        ' customer_id and direct are kept only for Kind 20; for any other kind they are ignored
        ' even when set.
        If model.Kind = 20 Then
            If model.CustomerId > 0 Then body("customer_id") = model.CustomerId
            If model.Direct.HasValue Then body("direct") = model.Direct.Value
        End If
        body("note") = If(model.Note, "").Trim()
        '*** Volatile Replay buffer: a branch rides as branch_id only when
        '    stamped; the project item only together with a project.
        If model.BranchId > 0 Then body("branch_id") = model.BranchId
        If model.ProjectId > 0 Then
            body("project_id") = model.ProjectId
            If model.ProjectItemId > 0 Then body("project_item_id") = model.ProjectItemId
        End If
        ' Charges of Nothing leaves the key out, while an empty list writes "charges": [].
        If model.Charges IsNot Nothing Then
            Dim arr As New JArray()
            For Each charge In model.Charges
                Dim jc As New JObject() From {{"amount", SilaOfflinePayloads.Decimal3(charge.Amount)}}
                If charge.AccountId > 0 Then jc("account_id") = charge.AccountId
                ' pay_account_id is always written, account_id only when positive and load_on_cost
                ' only when True.
                jc("pay_account_id") = charge.PayAccountId
                If charge.LoadOnCost Then jc("load_on_cost") = True
                ' A charge rate is sent only together with a positive currency_id; without one the
                ' rate is dropped.
                If charge.CurrencyId > 0 Then
                    jc("currency_id") = charge.CurrencyId
                    If Not String.IsNullOrWhiteSpace(charge.Rate) Then jc("rate") = charge.Rate
                End If
                ' A note that trims to empty is dropped.
                If charge.Note IsNot Nothing AndAlso charge.Note.Trim() <> "" Then jc("note") = charge.Note.Trim()
                arr.Add(jc)
            Next
            body("charges") = arr
        End If
        ' As with transfers, this flag is what separates BuildCurrency from BuildCurrencyOnline.
        If withOffline Then
            SilaOfflinePayloads.ClassificationMember(body, model.Classification)
        End If
        If withOffline Then
            body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate)
        End If
        Return body
    End Function

    ''' <summary>
    ''' Every member of a side is optional: ids only when positive, rate as raw text, and amount and
    ''' local through Decimal3 when not blank; the finished object is stored under body(name).
    ''' </summary>
    Private Shared Sub SideBody(body As JObject, name As String, side As VelratoBranchCurrencySide)
        '*** Volatile Replay buffer: one debit/credit side of the currency
        '    body.
        Dim s As New JObject()
        If side.AccountId > 0 Then s("account_id") = side.AccountId
        If side.CurrencyId > 0 Then s("currency_id") = side.CurrencyId
        If Not String.IsNullOrWhiteSpace(side.Rate) Then s("rate") = side.Rate
        If Not String.IsNullOrWhiteSpace(side.Amount) Then s("amount") = SilaOfflinePayloads.Decimal3(side.Amount)
        ' LocalValue goes out under the key "local".
        If Not String.IsNullOrWhiteSpace(side.LocalValue) Then s("local") = SilaOfflinePayloads.Decimal3(side.LocalValue)
        If side.CostCenterId > 0 Then s("cost_center_id") = side.CostCenterId
        body(name) = s
    End Sub

    Public Shared Function BuildCurrency(model As VelratoBranchCurrencyCapture) As String
        '*** Volatile Replay buffer: build the rigid currency-kind body
        '    (canonical form).
        Return VelratoOfflineCanonicalJson.Write(CurrencyBody(model, True))
    End Function

    Public Shared Function BuildCurrencyOnline(model As VelratoBranchCurrencyCapture) As String
        '*** Volatile Replay buffer: the currency body without offline keys.
        Return VelratoOfflineCanonicalJson.Write(CurrencyBody(model, False))
    End Function

    Public Shared Function AccountEditBody(model As VelratoBranchCardEdit) As JObject
        '*** Volatile Replay buffer: the rigid account.update body.
        Dim body As New JObject() From {
            {"version", "1"},
            {"account_id", model.CardId}
        }
        ' stopped_before is sent whenever a value is set, whatever that value is.
        If model.StoppedBefore.HasValue Then body("stopped_before") = model.StoppedBefore.Value
        ' changes is always written here, as an empty array when there are none, whereas
        ' ItemEditBody leaves it out when empty.
        body("changes") = ChangeList(model.Changes)
        body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate)
        Return body
    End Function

    Public Shared Function BuildAccountEdit(model As VelratoBranchCardEdit) As String
        '*** Volatile Replay buffer: build the rigid account.update body
        '    (canonical form).
        Return VelratoOfflineCanonicalJson.Write(AccountEditBody(model))
    End Function

    Public Shared Function ItemEditBody(model As VelratoBranchCardEdit) As JObject
        '*** Volatile Replay buffer: the rigid item.update body; units and
        '    barcodes ride as sub-lists of add/change operations.
        Dim body As New JObject() From {
            {"version", "1"},
            {"item_id", model.CardId}
        }
        If model.StoppedBefore.HasValue Then body("stopped_before") = model.StoppedBefore.Value
        ' Changes, Units and Barcodes are read through Count, so the model must supply them as
        ' lists, even if empty; each empty one leaves its key out.
        If model.Changes.Count > 0 Then body("changes") = ChangeList(model.Changes)
        If model.Units.Count > 0 Then
            Dim arr As New JArray()
            For Each u In model.Units
                Dim j As New JObject() From {{"op", u.Op}}
                ' An "add" unit carries name, factor and price, price defaulting to "0" when
                ' blank; every other op carries unit_id, and only "change" also nests a change
                ' list.
                If u.Op = "add" Then
                    j("name") = If(u.Name, "").Trim()
                    j("factor") = SilaOfflinePayloads.Decimal3(u.Factor)
                    j("price") = SilaOfflinePayloads.Decimal3(If(String.IsNullOrWhiteSpace(u.Price), "0", u.Price))
                Else
                    j("unit_id") = u.UnitId
                    If u.Op = "change" Then j("changes") = ChangeList(u.Changes)
                End If
                arr.Add(j)
            Next
            body("units") = arr
        End If
        If model.Barcodes.Count > 0 Then
            Dim arr As New JArray()
            For Each b In model.Barcodes
                ' Every barcode entry carries its trimmed text, an empty string when Barcode is
                ' Nothing.
                Dim j As New JObject() From {{"op", b.Op}, {"barcode", If(b.Barcode, "").Trim()}}
                If b.Op = "add" Then
                    ' For an "add", a positive UnitId wins over UnitName; when neither is set the
                    ' barcode goes without a unit key.
                    If b.UnitId > 0 Then
                        j("unit_id") = b.UnitId
                    ElseIf Not String.IsNullOrWhiteSpace(b.UnitName) Then
                        j("unit_name") = b.UnitName.Trim()
                    End If
                End If
                arr.Add(j)
            Next
            body("barcodes") = arr
        End If
        ' category_ref is passed through untrimmed and only when non-empty.
        If Not String.IsNullOrEmpty(model.CategoryRef) Then body("category_ref") = model.CategoryRef
        body("offline") = OfflineBlock(model.Ref, model.Device, model.CapturedUtc, model.LocalDate)
        Return body
    End Function

    Public Shared Function BuildItemEdit(model As VelratoBranchCardEdit) As String
        '*** Volatile Replay buffer: build the rigid item.update body
        '    (canonical form).
        Return VelratoOfflineCanonicalJson.Write(ItemEditBody(model))
    End Function

End Class
