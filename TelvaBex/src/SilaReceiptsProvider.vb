' Exposes ordinary receipt and payment vouchers as a report dataset, one row per voucher. Each
' voucher's debit and credit accounts are recast as a counterpart account and a cash account
' according to its canonical type. Describe lists the dimensions, an optional branch name and, for
' users allowed to see amounts, document-currency and base-currency measures. Load checks the
' report flag and resolves dates and branch. It builds the SELECT with the same column probes and
' amount check that Describe uses. It then adds the deletion, type, document-policy, branch,
' cost-centre lock and date filters before reading the rows.
Option Explicit On

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Text
Imports System.Threading
Imports ZaldaTor.Core

''' <summary>
''' سندات القبض والدفع العادية فقط. التحويل 12 (بطرني), صرف/شراء العملة
''' 19/20, والحجوزات 21/22 ثنائية الساق (أعمدتها غير قابلة للتمثيل بعمود
''' مبلغ واحد دون فصل الأرجل) مستبعدة عمدًا حتى تبنى محوّلات مخصصة لها.
''' المقابل هو الطرف غير النقدي في السطر (TreeID_ma/TreeID_da مطبّعين
''' حسب النوع: قبض=دائن، دفع=مدين). الوحدتان قانونيتان: 8=قبض, 9=دفع.
''' </summary>
Friend NotInheritable Class SilaReceiptsProvider
    Inherits SilaReportDatasetProvider

    Public Overrides ReadOnly Property Id As String
        Get
            Return "receipt_headers"
        End Get
    End Property

    Public Overrides ReadOnly Property ReportFlag As String
        Get
            Return "BarEsalHaraka"
        End Get
    End Property

    Friend Overrides ReadOnly Property SupportsYears As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides Function Describe(ByVal ctx As VelratoReportStudioContext) As SilaReportDatasetMetadata
        Dim metadata As New SilaReportDatasetMetadata() With {
            .DatasetId = Id,
            .Title = "سندات القبض والدفع العادية",
            .Grain = "سند (TblEsal.DocumentType,EsalID)",
            .Description = "سندات القبض والدفع العادية فقط (النوعان القانونيان 8 و9)."}
        metadata.Notes.Add("مستبعد عمدًا حتى بناء محوّلات مخصصة: التحويل 12، صرف/شراء العملة 19/20، الحجوزات 21/22 — أعمدتها غير قابلة للتمثيل بعمود مبلغ واحد دون فصل الأرجل.")
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "sheet_id", .Caption = "الدفتر", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "sheet_name", .Caption = "الدفتر", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "document_type", .Caption = "النوع القانوني", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "kind", .Caption = "النوع", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "esal_id", .Caption = "رقم السند", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "document_date", .Caption = "التاريخ", .Type = "date"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "account_tree_id", .Caption = "حساب الطرف المقابل", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "cash_account_id", .Caption = "حساب الخزينة", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "debit_account_id", .Caption = "الحساب المدين", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "credit_account_id", .Caption = "الحساب الدائن", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "currency_id", .Caption = "العملة", .Type = "number"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "currency_name", .Caption = "العملة", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "document_no", .Caption = "رقم المستند", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "account_name", .Caption = "اسم الحساب المقابل", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "account_number", .Caption = "رقم الحساب المقابل", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "cash_account_name", .Caption = "خزينة السند", .Type = "text"})
        metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "note", .Caption = "البيان", .Type = "text"})
        ' Branch name is offered only when both the voucher's BranchID and the branch table's
        ' BranchName exist. Load repeats the same two probes, so the column and the metadata
        ' appear together.
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblEsal", "BranchID") AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblBranch", "BranchName") Then
            metadata.Dimensions.Add(New SilaReportFieldMetadata() With {.Key = "branch_name", .Caption = "الفرع", .Type = "text"})
        End If
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            ' One array is shared, but ToList gives each measure its own list. Amount is in the
            ' voucher's currency and base_amount in the base currency, and they are never summed
            ' together.
            Dim aggregates = {"sum", "min", "max"}
            metadata.Measures.Add(New SilaReportFieldMetadata() With {.Key = "amount", .Caption = "القيمة بعملة المستند", .Type = "number", .Aggregates = aggregates.ToList(), .Currency = "document"})
            metadata.Measures.Add(New SilaReportFieldMetadata() With {.Key = "base_amount", .Caption = "القيمة بالعملة الأساسية", .Type = "number", .Aggregates = aggregates.ToList(), .Currency = "base"})
        Else
            metadata.Notes.Add("قيم المبالغ مخفية لعدم صلاحية عرض المبالغ.")
        End If
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_from", .Caption = "من تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "date_to", .Caption = "إلى تاريخ", .Type = "date"})
        metadata.Params.Add(New SilaReportFieldMetadata() With {.Key = "branch_id", .Caption = "الفرع", .Type = "number"})
        metadata.DateParamKeys.Add("date_from")
        metadata.DateParamKeys.Add("date_to")
        Return metadata
    End Function

    Public Overrides Function Load(ByVal ctx As VelratoReportStudioContext, ByVal definition As VelratoReportDefinition, ByVal resolvedPeriod As KeyValuePair(Of Date, Date), ByVal token As CancellationToken, ByVal errors As List(Of String)) As SilaReportProviderResult
        ' The permission check comes first. A user without the flag gets Denied before any
        ' parameter is parsed.
        If Not ctx.ReportAllowed(ReportFlag) Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "لا تملك صلاحية تقارير حركة السندات.")
        Dim dtFrom As Date? = Nothing
        Dim dtTo As Date? = Nothing
        ' A definition's Period takes priority over date_from and date_to. Only when Period is
        ' absent are the strict parsers run, and they add to errors.
        If definition.Period IsNot Nothing Then
            dtFrom = resolvedPeriod.Key
            dtTo = resolvedPeriod.Value
        Else
            dtFrom = VelratoReportDefinition.StrictDate(definition.Params, "date_from", errors)
            dtTo = VelratoReportDefinition.StrictDate(definition.Params, "date_to", errors)
        End If
        Dim branchId = VelratoReportDefinition.StrictLong(definition.Params, "branch_id", errors)
        If errors.Count > 0 Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Invalid, String.Join(" | ", errors))
        Dim query As New StringBuilder()
        ' a.DocumentType holds the voucher's sheet ID, which is joined to TblSheet.SheetID. The
        ' canonical type 8 or 9 comes from the sheet's own DocumentType. So sheet_id and
        ' document_type can differ.
        query.Append("SELECT a.DocumentType AS sheet_id, s.DocumentType AS document_type, s.SheetName AS sheet_name, ")
        query.Append("CASE s.DocumentType WHEN 8 THEN N'قبض' WHEN 9 THEN N'دفع' ELSE N'أخرى' END AS kind, a.EsalID AS esal_id, ")
        query.Append("CONVERT(varchar(10),a.DocumentDate,23) AS document_date, ")
        ' For a receipt (8), the counterpart is the credit account. For a payment (9), it is the
        ' debit account. For example, a receipt with TreeID_ma 101 and TreeID_da 205 gives
        ' account_tree_id 205.
        query.Append("CASE WHEN s.DocumentType=8 THEN a.TreeID_da ELSE a.TreeID_ma END AS account_tree_id, ")
        ' The cash side is the other account. In the same example, the receipt gives
        ' cash_account_id 101, while a payment with the same pair would give 205.
        query.Append("CASE WHEN s.DocumentType=8 THEN a.TreeID_ma ELSE a.TreeID_da END AS cash_account_id, ")
        query.Append("a.TreeID_ma AS debit_account_id,a.TreeID_da AS credit_account_id,a.CurrID AS currency_id, ")
        query.Append("(SELECT c.CurrName FROM dbo.TblCurrency c WHERE c.CurrID=a.CurrID) AS currency_name")
        query.Append(", ISNULL(a.DocumentNo,N'') AS document_no, ")
        ' The name and number lookups repeat the same CASE expressions as account_tree_id and
        ' cash_account_id. Any change to the mapping must be made in all five places.
        query.Append("(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=CASE WHEN s.DocumentType=8 THEN a.TreeID_da ELSE a.TreeID_ma END) AS account_name, ")
        query.Append("(SELECT t.TreeNum FROM dbo.TblTree t WHERE t.TreeID=CASE WHEN s.DocumentType=8 THEN a.TreeID_da ELSE a.TreeID_ma END) AS account_number, ")
        query.Append("(SELECT t.TreeName FROM dbo.TblTree t WHERE t.TreeID=CASE WHEN s.DocumentType=8 THEN a.TreeID_ma ELSE a.TreeID_da END) AS cash_account_name, ")
        query.Append("ISNULL(a.EsalNote,N'') AS note")
        If VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblEsal", "BranchID") AndAlso VelratoReportStudioColumnProbe.Exists(ctx, "dbo.TblBranch", "BranchName") Then
            query.Append(", (SELECT br.BranchName FROM dbo.TblBranch br WHERE br.BranchID=a.BranchID) AS branch_name")
        End If
        ' The amount columns are selected only under the same check that makes Describe list the
        ' measures. Nulls are returned as 0.
        If SilaInventoryReportQueryPolicy.CanViewAmounts() Then
            query.Append(", ISNULL(a.CurrEsalAlQema,0) AS amount, ISNULL(a.EsalAlQema,0) AS base_amount")
        End If
        ' An inner join drops vouchers whose sheet ID has no TblSheet row.
        query.Append(" FROM dbo.TblEsal a JOIN dbo.TblSheet s ON a.DocumentType=s.SheetID ")
        ' Only canonical types 8 and 9 pass, so the other-kind branch of the kind CASE is never
        ' reached by returned rows.
        query.Append("WHERE ISNULL(a.Del,0)<>1 AND ISNULL(a.DocumentWait,0)<>1 AND s.DocumentType IN (8,9)")
        ' The document policy fragment receives the voucher's sheet column, its SaveUser column, a
        ' list of canonical codes and the subject from the context.
        query.Append(SilaInventoryReportQueryPolicy.DocumentReportFilter("a.DocumentType", "a.SaveUser", New Integer() {8, 9, 12, 19, 20, 21, 22}, True, ctx.Subject))
        ' A missing branch_id is passed as 0.
        query.Append(SilaReportStudioScope.BranchFilter(ctx, "a.BranchID", branchId.GetValueOrDefault()))
        Dim params As New List(Of SqlParameter)()
        Dim userRow = ctx.UserRow
        ' The cost-centre scope must be verifiable. A non-zero Actor with no user row, or a user
        ' row missing either cost-centre column, fails as Denied.
        If (userRow Is Nothing AndAlso ctx.Actor <> 0) OrElse (userRow IsNot Nothing AndAlso (Not userRow.Table.Columns.Contains("TreeCostID") OrElse Not userRow.Table.Columns.Contains("ChangeTreeCost"))) Then Return SilaReportProviderResult.Failed(SilaReportProviderState.Denied, "تعذر التحقق من نطاق مركز التكلفة للمستخدم.")
        Dim lockedCost As Long = If(userRow Is Nothing, 0&, CLng(OBJ.ToDec(userRow("TreeCostID"), Nothing)))
        ' Only users locked to a positive centre, with ChangeTreeCost 0, get this filter. Vouchers
        ' with no cost centre map to 0 and are excluded. This dataset has no user-selectable
        ' centre parameter.
        If lockedCost > 0 AndAlso userRow IsNot Nothing AndAlso OBJ.ToDec(userRow("ChangeTreeCost"), Nothing) = 0 Then
            query.Append(" AND ISNULL(a.TreeCostID,0)=@LockedCost")
            params.Add(New SqlParameter("@LockedCost", SqlDbType.BigInt) With {.Value = lockedCost})
        End If
        ' The params list is created here, after the branch fragment, so the lock and date
        ' parameters are the only ones collected for the reader.
        query.Append(SilaInventoryReportQueryPolicy.DateRange("a.DocumentDate", If(dtFrom.HasValue, DirectCast(dtFrom.Value, Object), Nothing), If(dtTo.HasValue, DirectCast(dtTo.Value, Object), Nothing), params, "@EsalDate"))
        ' Sorting by date, then canonical type, puts receipts before payments on the same day.
        ' EsalID orders vouchers within each type.
        query.Append(" ORDER BY a.DocumentDate,s.DocumentType,a.EsalID")
        Return VelratoReportScopedReader.Read(ctx, query.ToString(), params, token)
    End Function

End Class
