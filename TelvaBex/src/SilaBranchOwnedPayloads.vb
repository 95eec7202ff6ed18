Imports System.Globalization
Imports Newtonsoft.Json.Linq

' Branch-side payloads for the two tools that write into other records the branch only
' read-copied: the payroll run and the fixed-asset movement/sale. A pure builder producing
' the canonical JSON shape the importers read, so the offline outbox carries the branch's
' own figures.
Public NotInheritable Class SilaBranchOwnedPayloads
    ''' <summary>
    ''' Every number and date goes through the invariant culture, so the JSON text does not
    ''' change with the machine's regional settings.
    ''' </summary>
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    ' Columns the importers recompute locally (the line/component ids and parents), dropped
    ' from the payload.
    Public Shared ReadOnly PayrollLineSkipped As String() =
        {"PayrollLineID", "PayrollRunID", "QaidID", "QaidDocumentType", "QaidDocumentID", "Del"}
    Public Shared ReadOnly PayrollComponentSkipped As String() =
        {"PayrollComponentID", "PayrollRunID", "PayrollLineID", "Del"}

    Private Sub New()
    End Sub

    ' Money as a string with 3 decimals, the canonical-JSON representation.
    Public Shared Function Money(ByVal value As Decimal) As String
        ' Rounds first, then always writes exactly three decimals: 12.3456 gives "12.346" and
        ' 5 gives "5.000". Math.Round on a Decimal rounds halves to even, so 0.0005 gives
        ' "0.000" and 0.0015 gives "0.002".
        Return Math.Round(value, 3).ToString("0.000", Inv)
    End Function

    ' The offline seal: reference, device, capture time and optional local date.
    Private Shared Function Offline(ByVal ref As String, ByVal device As String, ByVal stamp As Date, ByVal localDate As String) As JObject
        Dim seal As New JObject From {
            {"ref", ref},
            {"device", device},
            {"captured_utc", SilaOfflineSeal.FormatUtc(stamp)}
        }
        ' With no local date the key is left out entirely, not written empty.
        If Not String.IsNullOrEmpty(localDate) Then seal("local_date") = localDate
        Return seal
    End Function

    ' One import row serialized to a flat JObject, using just the fields the table defines
    ' minus the skipped ones, typed by the table column type.
    Private Shared Function Fields(ByVal r As DataRow, ByVal template As DataTable, ByVal skipped As String()) As JObject
        Dim o As New JObject
        For Each c As DataColumn In template.Columns
            ' Skipped names match ignoring case. A template column missing from the row's own
            ' table is left out of the object, not written as null.
            If Not skipped.Contains(c.ColumnName, StringComparer.OrdinalIgnoreCase) AndAlso r.Table.Columns.Contains(c.ColumnName) Then
                Dim v As Object = r(c.ColumnName)
                If v Is Nothing OrElse IsDBNull(v) Then
                    o(c.ColumnName) = JValue.CreateNull()
                ElseIf c.DataType Is GetType(Decimal) Then
                    ' Decimal columns go out as three-decimal strings through Money, never as
                    ' JSON numbers.
                    o(c.ColumnName) = Money(Convert.ToDecimal(v, Inv))
                ElseIf c.DataType Is GetType(Long) OrElse c.DataType Is GetType(Integer) Then
                    ' Integer and Long columns become JSON integers. Every other type,
                    ' booleans and dates included, is written as its invariant-culture string.
                    o(c.ColumnName) = Convert.ToInt64(v, Inv)
                Else
                    o(c.ColumnName) = Convert.ToString(v, Inv)
                End If
            End If
        Next
        Return o
    End Function

    ' Build the canonical payroll payload and serialize it. The local keys (payroll_group,
    ' source_mode, note, run_no) are carried too.
    Public Shared Function BuildPayroll(ByVal model As SilaBranchPayrollModel, ByVal ref As String,
                                        ByVal device As String, ByVal stamp As Date, ByVal localDate As String) As String
        ' Null text fields become empty strings, so these keys are always present.
        Dim payload As New JObject From {
            {"version", "1"},
            {"sheet_id", model.SheetId},
            {"period_start", model.PeriodStart.ToString("yyyy-MM-dd", Inv)},
            {"period_end", model.PeriodEnd.ToString("yyyy-MM-dd", Inv)},
            {"payroll_group", If(model.PayrollGroup, String.Empty)},
            {"source_mode", If(model.SourceMode, String.Empty)},
            {"note", If(model.Note, String.Empty)},
            {"run_no", If(model.RunNo, String.Empty)},
            {"expense_account_id", model.ExpenseAccountId}
        }
        ' These fresh tables supply only the column names and types. The values always come
        ' from the model's rows.
        Dim lineTemplate As DataTable = SilaPayrollService.CreatePayrollLinesTable()
        Dim componentTemplate As DataTable = SilaPayrollService.CreatePayrollComponentsTable()
        Dim lines As New JArray
        For Each r As DataRow In model.Lines.Rows
            lines.Add(Fields(r, lineTemplate, PayrollLineSkipped))
        Next
        payload("lines") = lines
        Dim components As New JArray
        For Each r As DataRow In model.Components.Rows
            components.Add(Fields(r, componentTemplate, PayrollComponentSkipped))
        Next
        payload("components") = components
        payload("journal") = JournalLines(model.Journal)
        payload("offline") = Offline(ref, device, stamp, localDate)
        Return VelratoOfflineCanonicalJson.Write(payload)
    End Function

    ' The branch's entry as canonical journal lines (account_id / cost_center_id /
    ' debit / credit), one per journal row, from the journal model passed explicitly.
    Private Shared Function JournalLines(ByVal journal As DataTable) As JArray
        Dim lines As New JArray
        ' A missing journal still yields an empty array, so the "journal" key is always
        ' written.
        If journal Is Nothing Then Return lines
        For Each r As DataRow In journal.Rows
            lines.Add(New JObject From {
                {"account_id", VelratoBranchOutboxReader.Lng(r("TreeID"))},
                {"cost_center_id", VelratoBranchOutboxReader.Lng(r("TreeCostID"))},
                {"debit", Money(VelratoBranchOutboxReader.Dec(r("ma")))},
                {"credit", Money(VelratoBranchOutboxReader.Dec(r("da")))}
            })
        Next
        Return lines
    End Function

    ' Build the canonical asset payload (sale or movement) and serialize it; the asset-side
    ' account/cost-center ids are carried from the read-copy.
    Public Shared Function BuildAsset(ByVal model As SilaBranchAssetModel, ByVal sale As Boolean,
                                      ByVal ref As String, ByVal device As String,
                                      ByVal stamp As Date, ByVal localDate As String) As String
        Dim payload As New JObject From {
            {"version", "1"},
            {"asset_id", model.AssetId},
            {"date", model.MovementDate.ToString("yyyy-MM-dd", Inv)},
            {"note", If(model.Note, String.Empty)}
        }
        Dim asset As New JObject From {
            {"cost", Money(model.BeforeCost)},
            {"accumulated", Money(model.BeforeAccumulated)},
            {"book_value", Money(model.BeforeBookValue)},
            {"asset_account_id", model.AssetTreeId},
            {"accumulated_account_id", model.AccumTreeId},
            {"gain_account_id", model.GainTreeId},
            {"loss_account_id", model.LossTreeId},
            {"cost_center_id", model.AssetCostCenterId}
        }
        payload("asset") = asset
        ' Only a sale carries sheet_id, proceeds_account_id and journal lines. Only a movement
        ' carries the movement figures, store, item, unit and posting flag.
        If sale Then
            payload("sheet_id") = model.SheetId
            payload("proceeds") = Money(model.Proceeds)
            payload("proceeds_account_id") = model.ProceedsTreeId
            payload("journal") = JournalLines(model.Journal)
        Else
            payload("movement_type") = model.MovementType
            payload("cost_amount") = Money(model.CostAmount)
            payload("accum_dep_release") = Money(model.AccumDepRelease)
            payload("book_value") = Money(model.BookValue)
            payload("proceeds") = Money(model.Proceeds)
            ' Quantity also goes through Money, so it is a three-decimal string like the
            ' amounts.
            payload("quantity") = Money(model.Quantity)
            payload("store_id") = model.StoreId
            payload("item_id") = model.ItemId
            payload("unit_id") = model.UnitId
            payload("cost_center_id") = model.CostCenterId
            payload("is_posted") = model.IsPosted
        End If
        payload("offline") = Offline(ref, device, stamp, localDate)
        Return VelratoOfflineCanonicalJson.Write(payload)
    End Function

End Class
