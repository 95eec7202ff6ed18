Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>The closing reservation-fund capture queued when reservation was
''' posted offline.</summary>
Public NotInheritable Class VelratoBranchReservationCapture

    ''' <summary>When greater than zero, post this capture to the same accounting
    ''' sheet as an already uploaded branch queue batch.</summary>
    Public SheetId As Long

    ''' <summary>The selected cash-box account ID.</summary>
    Public CashBoxId As Long

    ''' <summary>The selected bank-cash account ID.</summary>
    Public AccountId As Long

    ''' <summary>The bank-cash reference understood by the server.</summary>
    Public AccountRef As String = String.Empty

    ''' <summary>The selected cost-center ID.</summary>
    Public CostCenterId As Long

    ''' <summary>The reservation amount captured before close.</summary>
    Public Amount As String = String.Empty

    ''' <summary>An optional discount captured before close.</summary>
    Public Discount As String = String.Empty

    ''' <summary>The operator note.</summary>
    Public Note As String = String.Empty

    ''' <summary>The Naqaba component.</summary>
    Public NaqabaAmount As String = String.Empty

    ''' <summary>The Balady municipality component.</summary>
    Public BaladyAmount As String = String.Empty

    ''' <summary>The Balady driver component.</summary>
    Public DriverAmount As String = String.Empty

    ''' <summary>The driver-cost capitalization switch.</summary>
    Public DriverCost As Boolean

    ''' <summary>The credit account name, sent only when set.</summary>
    Public CreditAccountName As String

    ''' <summary>The custom-field values by header, sent as the booking's welvezo.
    ''' Empty when no field was filled.</summary>
    Public ReadOnly Columns As New SortedDictionary(Of String, Object)(StringComparer.Ordinal)

    ''' <summary>When greater than zero, the booking posts against this accounting
    ''' invoice.</summary>
    Public InvoiceSheetId As Long

    ''' <summary>The accounting invoice reference understood by the server.</summary>
    Public InvoiceRef As String = String.Empty

    ''' <summary>The posted accounting invoice ID.</summary>
    Public InvoiceId As Long

    ''' <summary>The branch selected for the capture.</summary>
    Public BranchId As Long

    ''' <summary>The project selected for the capture.</summary>
    Public ProjectId As Long

    ''' <summary>The project item selected for the capture.</summary>
    Public ProjectItemId As Long

    ''' <summary>The offline reference.</summary>
    Public [Ref] As String = String.Empty

    ''' <summary>The device identifier.</summary>
    Public Device As String = String.Empty

    ''' <summary>The original UTC capture time supplied by the client.</summary>
    Public CapturedUtc As DateTime

    ''' <summary>The original local calendar date supplied by the client.</summary>
    Public LocalDate As String = String.Empty

End Class

''' <summary>Builds the reservation-close request body recorded offline.</summary>
Public NotInheritable Class VelratoBranchReservationPayloads

    ''' <summary>
    ''' Only shared members; this class cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Builds the body posted to the server-side reservation
    ''' closing endpoint.</summary>
    Public Shared Function Body(ByVal model As VelratoBranchReservationCapture) As JObject
        Dim root As JObject = New JObject
        root("version") = "1"
        ' Sent only when positive. Zero or a negative value leaves sheet_id out of the body
        ' entirely.
        If model.SheetId > 0 Then root("sheet_id") = model.SheetId

        root("cash_box_id") = model.CashBoxId
        ' account_ref takes precedence, so at most one of account_ref and account_id is sent.
        ' Neither is sent when the ref is empty and the ID is not positive.
        If Not String.IsNullOrEmpty(model.AccountRef) Then
            root("account_ref") = model.AccountRef
        ElseIf model.AccountId > 0 Then
            root("account_id") = model.AccountId
        End If
        If model.CostCenterId > 0 Then root("cost_center_id") = model.CostCenterId
        ' Blank or whitespace amount and component values become "0", so these four keys are
        ' always present. A blank discount is left out instead.
        root("amount") = SilaOfflinePayloads.Decimal3(If(String.IsNullOrWhiteSpace(model.Amount), "0", model.Amount))
        If Not String.IsNullOrWhiteSpace(model.Discount) Then root("discount") = SilaOfflinePayloads.Decimal3(model.Discount)
        ' A Nothing note is sent as an empty string and is not trimmed.
        root("note") = If(model.Note, "")
        root("naqaba_amount") = SilaOfflinePayloads.Decimal3(If(String.IsNullOrWhiteSpace(model.NaqabaAmount), "0", model.NaqabaAmount))
        root("balady_amount") = SilaOfflinePayloads.Decimal3(If(String.IsNullOrWhiteSpace(model.BaladyAmount), "0", model.BaladyAmount))
        root("driver_amount") = SilaOfflinePayloads.Decimal3(If(String.IsNullOrWhiteSpace(model.DriverAmount), "0", model.DriverAmount))
        root("driver_cost") = model.DriverCost
        ' Only Nothing omits the key, so an empty name is still sent as "".
        If model.CreditAccountName IsNot Nothing Then root("credit_account_name") = model.CreditAccountName

        ' welvezo is omitted only when Columns is empty. If every value is Nothing, an empty object
        ' is still sent.
        If model.Columns.Count > 0 Then
            Dim welvezo As New JObject
            ' Columns uses an ordinal comparer, so keys come out in ordinal order regardless of
            ' insertion order.
            For Each item As KeyValuePair(Of String, Object) In model.Columns
                If item.Value Is Nothing Then Continue For
                If TypeOf item.Value Is String Then
                    welvezo(item.Key) = DirectCast(item.Value, String)
                ElseIf TypeOf item.Value Is Decimal Then
                    ' Up to six decimals with trailing zeros dropped. For example, 12.500 gives
                    ' "12.5", 3 gives "3", and 1.23456789 gives "1.234568".
                    welvezo(item.Key) = DirectCast(item.Value, Decimal).ToString("0.######", CultureInfo.InvariantCulture)
                Else
                    ' Any other type becomes a JSON integer. A Double of 2.5 converts to 2. A
                    ' value Convert cannot handle throws, and the whole Body call fails with it.
                    welvezo(item.Key) = Convert.ToInt64(item.Value, CultureInfo.InvariantCulture)
                End If
            Next
            root("welvezo") = welvezo
        End If

        If model.InvoiceSheetId > 0 Then root("invoice_sheet_id") = model.InvoiceSheetId
        ' Same precedence as the account: the ref wins over the positive ID.
        If Not String.IsNullOrEmpty(model.InvoiceRef) Then
            root("invoice_ref") = model.InvoiceRef
        ElseIf model.InvoiceId > 0 Then
            root("invoice_id") = model.InvoiceId
        End If
        If model.BranchId > 0 Then root("branch_id") = model.BranchId
        ' project_item_id is sent only together with a positive project_id. An item without a
        ' project is dropped.
        If model.ProjectId > 0 Then
            root("project_id") = model.ProjectId
            If model.ProjectItemId > 0 Then root("project_item_id") = model.ProjectItemId
        End If

        Dim offline As New JObject
        ' ref and device are always present, even when empty.
        offline("ref") = model.Ref
        offline("device") = model.Device
        ' An Unspecified or Local time is converted from local time, and a Utc time is kept as is.
        ' The output has whole seconds only, with the fraction dropped.
        offline("captured_utc") = model.CapturedUtc.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)
        ' local_date is omitted when empty rather than sent blank.
        If Not String.IsNullOrEmpty(model.LocalDate) Then offline("local_date") = model.LocalDate
        root("offline") = offline

        Return root
    End Function

    ''' <summary>Builds the canonical JSON text stored offline.</summary>
    Public Shared Function Build(ByVal model As VelratoBranchReservationCapture) As String
        Return VelratoOfflineCanonicalJson.Write(Body(model))
    End Function

End Class

''' <summary>Carries one accrued daily marble wage captured offline.</summary>
Public NotInheritable Class VelratoBranchMarbleWageCapture

    ''' <summary>When greater than zero, post this capture to the same accounting
    ''' sheet as an already uploaded branch queue batch.</summary>
    Public SheetId As Long

    ''' <summary>The device-recorded record identity.</summary>
    Public SourceId As Guid

    ''' <summary>The technician account ID.</summary>
    Public TechnicianAccountId As Long

    ''' <summary>The wage date captured by the device.</summary>
    Public WorkDate As DateTime

    ''' <summary>The counted day quantity.</summary>
    Public DayCount As Decimal

    ''' <summary>The daily wage rate.</summary>
    Public DayRate As Decimal

    ''' <summary>The optional operator note.</summary>
    Public Note As String = String.Empty

    ''' <summary>The offline reference.</summary>
    Public [Ref] As String = String.Empty

    ''' <summary>The device identifier.</summary>
    Public Device As String = String.Empty

    ''' <summary>The original UTC capture time supplied by the client.</summary>
    Public CapturedUtc As DateTime

    ''' <summary>The original local calendar date supplied by the client.</summary>
    Public LocalDate As String = String.Empty

End Class

''' <summary>Builds the accrued marble wage request body recorded offline.</summary>
Public NotInheritable Class VelratoBranchMarbleWagePayloads

    ''' <summary>
    ''' Only shared members; this class cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>Builds the body posted to the server-side wage recorder.</summary>
    Public Shared Function Body(ByVal model As VelratoBranchMarbleWageCapture) As JObject
        Dim root As JObject = New JObject
        root("version") = "1"
        If model.SheetId > 0 Then root("sheet_id") = model.SheetId
        ' Sent as 36 hyphenated lowercase characters.
        root("source_id") = model.SourceId.ToString("D")
        root("technician_account_id") = model.TechnicianAccountId
        ' Only the calendar date is sent. The time of day is dropped, and no UTC conversion is
        ' applied.
        root("work_date") = model.WorkDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        ' Rounds to three decimals with banker's rounding, then drops trailing zeros. For example,
        ' 1.2345 gives "1.234", 1.2355 gives "1.236", 1.500 gives "1.5", and 0 gives "0".
        root("day_count") = Decimal.Round(model.DayCount, 3).ToString("0.###", CultureInfo.InvariantCulture)
        ' Rounds the same way at six decimals. For example, 150.1234565 gives "150.123456".
        root("day_rate") = Decimal.Round(model.DayRate, 6).ToString("0.######", CultureInfo.InvariantCulture)
        ' Unlike the reservation body, this note is trimmed.
        root("note") = If(model.Note, "").Trim()

        Dim offline As New JObject
        offline("ref") = model.Ref
        offline("device") = model.Device
        ' Same rules as the reservation capture time: whole seconds with a Z suffix.
        offline("captured_utc") = model.CapturedUtc.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:ss'Z'", CultureInfo.InvariantCulture)
        If Not String.IsNullOrEmpty(model.LocalDate) Then offline("local_date") = model.LocalDate
        root("offline") = offline

        Return root
    End Function

    ''' <summary>Builds the canonical JSON text stored offline.</summary>
    Public Shared Function Build(ByVal model As VelratoBranchMarbleWageCapture) As String
        Return VelratoOfflineCanonicalJson.Write(Body(model))
    End Function

End Class

''' <summary>Carries one account-to-account transfer captured offline.</summary>
Public NotInheritable Class VelratoBranchTransferCapture

    ''' <summary>When greater than zero, post this capture to the same accounting
    ''' sheet as an already uploaded branch queue batch.</summary>
    Public SheetId As Long

    ''' <summary>The account debited by the transfer.</summary>
    Public FromAccountId As Long

    ''' <summary>The account credited by the transfer.</summary>
    Public ToAccountId As Long

    ''' <summary>The transfer currency.</summary>
    Public CurrencyId As Integer

    ''' <summary>The transferred amount.</summary>
    Public Amount As String = String.Empty

    ''' <summary>The optional discount.</summary>
    Public Discount As String = String.Empty

    ''' <summary>The optional operator note.</summary>
    Public Note As String = String.Empty

    ''' <summary>The exchange rate.</summary>
    Public Rate As String = String.Empty

    ''' <summary>The credit account name.</summary>
    Public CreditAccountName As String

    ''' <summary>The reminder date.</summary>
    Public ReminderDate As String = String.Empty

    ''' <summary>The reminder time.</summary>
    Public ReminderTime As String = String.Empty

    ''' <summary>The reminder note.</summary>
    Public ReminderNote As String

    ''' <summary>The amount in local currency.</summary>
    Public LocalAmount As String = String.Empty

    ''' <summary>The debit cost-center ID.</summary>
    Public DebitCostCenterId As Long?

    ''' <summary>The credit cost-center ID.</summary>
    Public CreditCostCenterId As Long?

    ''' <summary>The selected branch.</summary>
    Public BranchId As Long

    ''' <summary>The selected project.</summary>
    Public ProjectId As Long

    ''' <summary>The selected project item.</summary>
    Public ProjectItemId As Long

    ''' <summary>The record classification.</summary>
    Public Classification As Integer

    ''' <summary>The offline reference.</summary>
    Public [Ref] As String = String.Empty

    ''' <summary>The device identifier.</summary>
    Public Device As String = String.Empty

    ''' <summary>The original UTC capture time supplied by the client.</summary>
    Public CapturedUtc As DateTime

    ''' <summary>The original local calendar date supplied by the client.</summary>
    Public LocalDate As String = String.Empty

End Class

''' <summary>Carries one field change with its old and new value.</summary>
Public NotInheritable Class VelratoBranchFieldChange

    Public Field As String = String.Empty

    Public OldValue As Object

    Public NewValue As Object

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the values exactly as passed. A Nothing field name is kept as Nothing here, replacing
    ''' the empty default.
    ''' </summary>
    Public Sub New(ByVal field As String, ByVal oldValue As Object, ByVal newValue As Object)
        Me.Field = field
        Me.OldValue = oldValue
        Me.NewValue = newValue
    End Sub

End Class

''' <summary>Carries one unit change in the ordinary item-reform authority.</summary>
Public NotInheritable Class VelratoBranchUnitChange
    Public Op As String = String.Empty
    Public UnitId As Long
    Public Name As String = String.Empty
    Public Factor As String = String.Empty
    Public Price As String = String.Empty
    Public ReadOnly Changes As New List(Of VelratoBranchFieldChange)()
End Class

''' <summary>Carries one barcode change in the ordinary item-reform authority.</summary>
Public NotInheritable Class VelratoBranchBarcodeChange
    Public Op As String = String.Empty
    Public Barcode As String = String.Empty
    Public UnitId As Long
    Public UnitName As String = String.Empty
End Class

''' <summary>Carries one ordinary namefile item correction and its related
''' unit and barcode operations while offline.</summary>
Public NotInheritable Class VelratoBranchCardEdit
    Public CardId As Long
    Public StoppedBefore As Boolean?
    ''' <summary>
    ''' These lists are created with each instance and cannot be replaced, only filled.
    ''' </summary>
    Public ReadOnly Changes As New List(Of VelratoBranchFieldChange)()
    Public ReadOnly Units As New List(Of VelratoBranchUnitChange)()
    Public ReadOnly Barcodes As New List(Of VelratoBranchBarcodeChange)()
    Public CategoryRef As String = String.Empty
    Public [Ref] As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As DateTime
    Public LocalDate As String = String.Empty
End Class

''' <summary>Carries one ordinary party master-record creation queued offline.</summary>
Public NotInheritable Class VelratoBranchPartyCreate
    Public PartyId As Long
    Public Name As String = String.Empty
    Public Email As String = String.Empty
    Public TaxNumber As String = String.Empty
    Public Phone As String = String.Empty
    Public Note As String = String.Empty
    Public ControlId As Long
    Public [Ref] As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As DateTime
    Public LocalDate As String = String.Empty
End Class

''' <summary>Carries one ordinary account tree creation queued offline.</summary>
Public NotInheritable Class VelratoBranchAccountCreate
    Public ParentId As Long
    ''' <summary>
    ''' New account creations default to the "customer" kind unless set.
    ''' </summary>
    Public AccountKind As String = "customer"
    Public Name As String = String.Empty
    Public Mobile As String = String.Empty
    Public CountryCode As String = String.Empty
    Public Address As String = String.Empty
    Public Note As String = String.Empty
    Public CurrencyId As Integer
    Public [Ref] As String = String.Empty
    Public Device As String = String.Empty
    Public CapturedUtc As DateTime
    Public LocalDate As String = String.Empty
End Class
